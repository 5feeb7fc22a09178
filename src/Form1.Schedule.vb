' Builds and handles a schedule grid on the form and a right-click menu on the plan grid. scheload
' reads every 資料情報 element from the XML file in schefile, fills one read-only grid row per element
' with fixed column positions, and adds the grid to TableLayoutPanel6. For file paths, both the
' plan handler and scheload check whether the open file's name is the list file itself, and fall
' back to a subfolder of root when it is not. The painting handler removes the focus rectangle
' from the schedule grid's data cells.
Imports System.IO
Imports System.IO.Path
Imports System.Security.Permissions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the XML file that scheload loads; it must be set before scheload is called.
    ''' </summary>
    Dim schefile As String
    ''' <summary>
    ''' Takes the value of schefile only when scheload gets to its end, and is then copied into
    ''' actcon.
    ''' </summary>
    Dim tlp6 As String
    Private scheti As Label
    ''' <summary>
    ''' WithEvents lets sche_CellPainting attach to each new grid that scheload assigns here.
    ''' </summary>
    Private WithEvents sche As DataGridView

    Private Sub plan_CellMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles plan.CellMouseClick
        ' Cleared on every click, so only a right-click on a data row of 資料名称 leaves a path in
        ' safile.
        safile = ""
        Dim plan1 As DataGridView = CType(sender, DataGridView)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim msg As String
            ' Row -1 is the header, so header clicks are ignored.
            If e.RowIndex >= 0 And plan1.Columns(e.ColumnIndex).Name = "資料名称" Then
                ' The file name is read two columns to the right of the name column. In the
                ' schedule grid's layout that is column 3, the hidden file-name column, beside the
                ' name in column 1.
                msg = plan1(e.ColumnIndex + 2, e.RowIndex).Value
                ' Dir returns only the file name of openfile, or an empty string if it does not
                ' exist. When PLAN.XML itself is open, the files sit beside it in root; otherwise
                ' they are under root\PLAN.
                If Dir(openfile) = "PLAN.XML" Then
                    safile = root & "\" & msg
                Else
                    safile = root & "\PLAN\" & msg
                End If
                ' The menu opens at the screen position of the mouse, not at the cell.
                ContextMenuStrip1.Show(MousePosition)
            End If
        End If
    End Sub
    Private Sub scheload()
        tabsche()
        ' From here on, a runtime error in any statement is skipped and execution continues with
        ' the next one.
        On Error Resume Next
        scheti = New Label
        With scheti
            .Size = New System.Drawing.Size(480, 50)
            .Text = "工程表"
            .Font = New System.Drawing.Font(15, 15)
            ' Dock Fill makes the panel cell decide the final size, so the Size set above is only
            ' a starting value.
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        TableLayoutPanel6.Controls.Add(scheti)
        tyu1 = New Label
        With tyu1
            .Size = New System.Drawing.Size(480, 15)
            ' This legend explains the ☆/★ values that the loop writes into column 8.
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New System.Drawing.Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        TableLayoutPanel6.Controls.Add(tyu1)
        Dim doc As New Xml.XmlDocument 'XML宣言
        Dim nodelist As Xml.XmlNodeList '複数のノードを取得する場合
        ' Layout stays suspended while the grid is built. Every path that returns must call
        ' ResumeLayout, as both exits do.
        Me.SuspendLayout()
        doc.Load(schefile)
        ' All 資料情報 elements anywhere in the document are returned, each of which becomes one row.
        nodelist = doc.GetElementsByTagName("資料情報")
        sche = New DataGridView
        With sche
            .ColumnCount = 0
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowTemplate.Height = 30
            .RowHeadersVisible = False
            .ColumnHeadersHeight = 25
            .BackgroundColor = Color.LightYellow
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.SelectionBackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.Black
            .BorderStyle = BorderStyle.None
            .GridColor = Color.Black
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .ReadOnly = True
            .Dock = DockStyle.Fill
            .CurrentCell = Nothing
            .Margin = New Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3)
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End With
        ' The loop writes cells by index, so columns must be added in this order: 0 番号, 1 資料名称, 2
        ' size, 3 hidden file name, 4 大分類, 5 小分類, 6 作成日, 7 詳細情報 button, 8 詳細 marks, 9 オリジナル
        ' button, 10 hidden 番号. Inserting a column shifts every index after it.
        Dim column1 As New DataGridViewTextBoxColumn
        With column1
            .Name = "番号"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column1)
        Dim column2 As New DataGridViewLinkColumn
        With column2
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column2)
        Dim column3 As New DataGridViewTextBoxColumn
        With column3
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column3)
        Dim column5 As New DataGridViewTextBoxColumn
        With column5
            .Name = "ファイル名"
            .Visible = False
        End With
        sche.Columns.Add(column5)
        Dim column4 As New DataGridViewTextBoxColumn
        With column4
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column4)
        Dim column6 As New DataGridViewTextBoxColumn
        With column6
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column6)
        Dim column7 As New DataGridViewTextBoxColumn
        With column7
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column7)
        Dim column12 As New DataGridViewButtonColumn
        With column12
            .Name = "詳細情報表示"
            ' With UseColumnTextForButtonValue, each button shows the column Text "詳細情報" rather
            ' than a cell value.
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column12)
        Dim column16 As New DataGridViewTextBoxColumn
        With column16
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column16)
        Dim column11 As New DataGridViewButtonColumn
        With column11
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        sche.Columns.Add(column11)
        Dim column8 As New DataGridViewTextBoxColumn
        With column8
            .Name = "番号"
            .Visible = False
        End With
        sche.Columns.Add(column8)
        Dim memo As String
        ' With no 資料情報 nodes, the method resumes layout and returns here. The grid is never added
        ' to the panel, and Button2 and tlp6/actcon are not reached.
        If nodelist.Count = 0 Then
            Me.ResumeLayout(False)
            Exit Sub
        End If
        ' Rows are appended in order, so Rows(s) is the row just added for node s.
        For s = 0 To nodelist.Count - 1
            sche.Rows.Add()
            ' The visible number starts at 1, so the third node shows 3.
            sche.Rows(s).Cells(0).Value = s + 1
            ' SelectNodes with a bare name matches only direct child elements. A missing child
            ' gives "-" instead of an error from Item returning Nothing.
            If nodelist(s).SelectNodes("資料名称").Count = 0 Then
                sche.Rows(s).Cells(1).Value = "-"
            Else
                sche.Rows(s).Cells(1).Value = nodelist(s).Item("資料名称").InnerText
            End If
            If nodelist(s).SelectNodes("資料ファイル名").Count = 0 Then
                sche.Rows(s).Cells(3).Value = "-"
            Else
                sche.Rows(s).Cells(3).Value = nodelist(s).Item("資料ファイル名").InnerText
            End If
            ' This follows the same rule as the plan handler. If the file-name cell is "-", the
            ' path ends in "\-", and the size column usually shows "-".
            If Dir(openfile) = "SCHEDULE.XML" Then
                memo = root + "\" + sche.Rows(s).Cells(3).Value
            Else
                memo = root + "\SCHEDULE\" + sche.Rows(s).Cells(3).Value
            End If
            Dim finfo As System.IO.FileInfo = New System.IO.FileInfo(memo)
            If System.IO.File.Exists(memo) Then
                Dim fs As Long = finfo.Length
                ' Size is divided by 1000, not 1024. For example, 1,234,567 bytes gives 1234.567
                ' and shows "1,235 KB". Files under 500 bytes round to zero and show "0 KB".
                Dim fsa As Double = fs / (1000)
                sche.Rows(s).Cells(2).Value = Format(fsa, "#,0") & " KB"
            Else
                sche.Rows(s).Cells(2).Value = "-"
            End If
            If nodelist(s).SelectNodes("資料大分類").Count = 0 Then
                sche.Rows(s).Cells(4).Value = "-"
            Else
                sche.Rows(s).Cells(4).Value = nodelist(s).Item("資料大分類").InnerText
            End If
            If nodelist(s).SelectNodes("資料小分類").Count = 0 Then
                sche.Rows(s).Cells(5).Value = "-"
            Else
                sche.Rows(s).Cells(5).Value = nodelist(s).Item("資料小分類").InnerText
            End If
            If nodelist(s).SelectNodes("資料作成日").Count = 0 Then
                sche.Rows(s).Cells(6).Value = "-"
            Else
                sche.Rows(s).Cells(6).Value = nodelist(s).Item("資料作成日").InnerText
            End If
            ' The marks combine as follows: その他 alone gives ☆, original-file info alone gives ★,
            ' both give "☆ ★", and neither gives an empty cell.
            If nodelist(s).SelectNodes("その他").Count <> 0 Then
                If nodelist(s).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    sche.Rows(s).Cells(8).Value = "☆ ★"
                Else
                    sche.Rows(s).Cells(8).Value = "☆"
                End If
            Else
                If nodelist(s).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    sche.Rows(s).Cells(8).Value = "★"
                Else
                    sche.Rows(s).Cells(8).Value = ""
                End If
            End If
            ' Column 10 stores the zero-based node position. The value stays with the row when the
            ' user sorts by column 0 or 6.
            sche.Rows(s).Cells(10).Value = s
        Next
        ' The grid is added after the title and note labels, so it takes the next panel cell after
        ' them.
        TableLayoutPanel6.Controls.Add(sche)
        Me.ResumeLayout(False)
        TableLayoutPanel6.Select()
        Button2.Visible = True
        ' These run only after the grid has been added, so actcon points at this schedule file
        ' only when a grid was built.
        tlp6 = schefile
        actcon = tlp6
    End Sub

    Public Sub sche_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles sche.CellPainting
        ' Only data cells are custom-painted. Headers (row -1) and the row-header column (-1) keep
        ' default painting.
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then

            ' The paint flags are masked to remove only Focus, so background, borders, content and
            ' selection are still drawn.
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And (Not DataGridViewPaintParts.Focus)
            e.Paint(e.ClipBounds, paintParts)

            ' Handled stops the grid from painting the cell again with its default focus
            ' rectangle.
            e.Handled = True

        End If

    End Sub

End Class
