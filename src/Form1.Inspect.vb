' Builds the screen that lists the inspection documents named in the XML index at inspfile, and
' handles right-clicks on the document list in the proc grid. inspload lays out a title, a legend
' and a read-only grid in TableLayoutPanel9, then fills one row per 資料情報 element with its name,
' category, date, markers and the size of the file on disk. insp_CellPainting paints that grid
' without focus rectangles. proc_CellMouseClick builds the full path of the right-clicked document
' into safile and opens ContextMenuStrip1, which then works on that path. File locations depend on
' the shared root and openfile values.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the XML index that inspload reads; it is copied into tlp9 once a grid has been
    ''' filled from it.
    ''' </summary>
    Dim inspfile As String 'Listインデックスのパス
    Dim tlp9 As String
#Region "検査対象書類等"

#Region "データグリッドビューへの表示"
    Dim inspti As Label '資料種別の表示
    Dim WithEvents insp As DataGridView

    ''' <summary>
    ''' Calls tabinsp first so that the panel is reset before the new labels and grid are added to
    ''' TableLayoutPanel9.
    ''' </summary>
    Sub inspload() '検査対象書類一覧の読込

        Call tabinsp() 'テキストボックス等の初期化

        ' From here on, a statement that raises an error is skipped and execution goes on with the
        ' next one. A failure to load the XML or read a file therefore does not stop the method.
        On Error Resume Next

        inspti = New Label
        With inspti
            .Size = New Size(480, 50)
            .Text = "検査関係資料"
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        TableLayoutPanel9.Controls.Add(inspti)

        tyu1 = New Label
        With tyu1
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        TableLayoutPanel9.Controls.Add(tyu1)

        Dim insp_xmldoc As Xml.XmlDocument = New Xml.XmlDocument
        Dim insp_xmlnode As Xml.XmlNodeList

        ' Paired with ResumeLayout(False) on both exits below, so the controls added in between
        ' are laid out once.
        Call SuspendLayout() 'flickering回避

        insp_xmldoc.Load(inspfile) 'particular contents(XML)
        insp_xmlnode = insp_xmldoc.GetElementsByTagName("資料情報")

        ' Rows are filled by column position, so the order of the Columns.Add calls below fixes
        ' the indexes: 0 番号, 1 資料名称, 2 ファイルサイズ, 3 ファイル名 (hidden), 4 大分類, 5 小分類, 6 資料作成日, 7 詳細情報
        ' button, 8 詳細 markers, 9 オリジナル button, 10 hidden 番号.
        insp = New DataGridView
        With insp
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
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .GridColor = Color.Black
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .ReadOnly = True
            .Dock = DockStyle.Fill
            ' Clears the current cell while the grid is still empty.
            .CurrentCell = Nothing '初回起動の時に出てくる謎の点線を消す
            .Margin = New Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3)
            .ScrollBars = ScrollBars.Both
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End With


        Dim c1 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c1
            .Name = "番号"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c1)

        Dim c2 As DataGridViewLinkColumn = New DataGridViewLinkColumn
        With c2
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c2)

        Dim c3 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c3
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c3)

        ' Hidden column that holds each entry's file name. The loop reads it to build the path for
        ' the size column.
        Dim c6 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c6
            .Name = "ファイル名"
            .Visible = False
        End With
        insp.Columns.Add(c6)

        Dim c4 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c4
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c4)

        Dim c5 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c5
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c5)

        Dim c7 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c7
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c7)

        Dim c9 As DataGridViewButtonColumn = New DataGridViewButtonColumn
        With c9
            .Name = "詳細情報表示"
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c9)

        Dim c10 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c10
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c10)

        Dim c8 As DataGridViewButtonColumn = New DataGridViewButtonColumn
        With c8
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        insp.Columns.Add(c8)

        ' Hidden column holding the zero-based position of the entry in the XML. Sorting by the
        ' visible 番号 or 資料作成日 reorders rows, and this value stays with its row.
        Dim c11 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With c11
            .Name = "番号"
            .Visible = False
        End With
        insp.Columns.Add(c11)

        'Table作成
        Dim cnt10 As Integer
        ' With no 資料情報 entries the method resumes layout and returns here. The grid is then never
        ' added, and the steps after the loop (showing Button2, setting tlp9 and actcon) do not run.
        If insp_xmlnode.Count = 0 Then Call Me.ResumeLayout(False) : Exit Sub
        ' Row cnt10 is added just before it is filled, so Rows(cnt10) is the row for the cnt10-th
        ' 資料情報 element. Any child element that is missing shows "-".
        For cnt10 = 0 To insp_xmlnode.Count - 1
            insp.Rows.Add()
            insp.Rows(cnt10).Cells(0).Value = cnt10 + 1
            If insp_xmlnode(cnt10).SelectNodes("資料名称").Count = 0 Then
                insp.Rows(cnt10).Cells(1).Value = "-"
            Else
                insp.Rows(cnt10).Cells(1).Value = insp_xmlnode(cnt10)("資料名称").InnerText
            End If
            If insp_xmlnode(cnt10).SelectNodes("資料ファイル名").Count = 0 Then
                insp.Rows(cnt10).Cells(3).Value = "-"
            Else
                insp.Rows(cnt10).Cells(3).Value = insp_xmlnode(cnt10)("資料ファイル名").InnerText
            End If
            Dim fipath As String
            ' Dir returns only the file-name part of openfile. If the opened file is INSPECT.XML
            ' itself, documents sit directly under root (root\a.pdf); otherwise they sit under
            ' root\INSPECT (root\INSPECT\a.pdf). When the file name cell holds "-", the path ends
            ' in "-".
            If Dir(openfile) = "INSPECT.XML" Then
                fipath = root + "\" + insp.Rows(cnt10).Cells(3).Value
            Else
                fipath = root + "\INSPECT\" + insp.Rows(cnt10).Cells(3).Value
            End If
            Dim finane As System.IO.FileInfo
            finane = New System.IO.FileInfo(fipath)

            ' The FileInfo is created for every row, but Length is read only when the file exists.
            ' A missing file shows "-" rather than a size.
            If System.IO.File.Exists(fipath) = True Then
                Dim fisize As Long
                fisize = finane.Length

                Dim fikb As Double
                ' Sizes are in units of 1000 bytes and rounded by "#,0": 1,234,567 bytes gives
                ' "1,235 KB". Below 0.5 KB, including empty files, it shows "0 KB".
                fikb = fisize / 1000
                insp.Rows(cnt10).Cells(2).Value = Format(fikb, "#,0") & " KB"
            Else
                insp.Rows(cnt10).Cells(2).Value = "-"
            End If
            If insp_xmlnode(cnt10).SelectNodes("資料大分類").Count = 0 Then
                insp.Rows(cnt10).Cells(4).Value = "-"
            Else
                insp.Rows(cnt10).Cells(4).Value = insp_xmlnode(cnt10)("資料大分類").InnerText
            End If
            If insp_xmlnode(cnt10).SelectNodes("資料小分類").Count = 0 Then
                insp.Rows(cnt10).Cells(5).Value = "-"
            Else
                insp.Rows(cnt10).Cells(5).Value = insp_xmlnode(cnt10)("資料小分類").InnerText
            End If
            If insp_xmlnode(cnt10).SelectNodes("資料作成日").Count = 0 Then
                insp.Rows(cnt10).Cells(6).Value = "-"
            Else
                insp.Rows(cnt10).Cells(6).Value = insp_xmlnode(cnt10)("資料作成日").InnerText
            End If

            ' Sets the markers explained in the legend label. その他 gives ☆ and 資料オリジナルファイル情報 gives
            ' ★. Both give "☆ ★", and neither leaves the cell empty.
            If insp_xmlnode(cnt10).SelectNodes("その他").Count <> 0 Then
                If insp_xmlnode(cnt10).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    insp.Rows(cnt10).Cells(8).Value = "☆ ★"
                Else
                    insp.Rows(cnt10).Cells(8).Value = "☆"
                End If
            Else
                If insp_xmlnode(cnt10).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    insp.Rows(cnt10).Cells(8).Value = "★"
                Else
                    insp.Rows(cnt10).Cells(8).Value = ""
                End If
            End If

            ' Stores the unsorted position. The visible 番号 in column 0 is this value plus one.
            insp.Rows(cnt10).Cells(10).Value = cnt10
        Next cnt10

        ' The grid is added only after all rows are filled, while layout is still suspended.
        TableLayoutPanel9.Controls.Add(insp)

        Call Me.ResumeLayout(False)
        TableLayoutPanel9.Select()
        Button2.Visible = True
        ' Records which index the panel now shows, and makes it the active content through actcon.
        tlp9 = inspfile
        actcon = tlp9

    End Sub

    Sub insp_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles insp.CellPainting

        ' Header cells have index -1 and keep the default painting. Data cells are painted with
        ' every part except the focus rectangle. Setting Handled stops the default painting, which
        ' would otherwise draw it again.
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            ' フォーカス枠を描画対象から除外する
            Dim paintParts As DataGridViewPaintParts = _
                e.PaintParts And Not DataGridViewPaintParts.Focus

            ' セルを描画する
            e.Paint(e.ClipBounds, paintParts)

            ' イベントが処理されたことを示す
            e.Handled = True

        End If

    End Sub

#End Region

#Region "右クリックファイル開く"

    Private Sub proc_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles proc.CellMouseClick

        ' Cleared on every click, whichever button, so safile holds a path only after a
        ' right-click on a 資料名称 cell.
        safile = ""

        Dim hYouso As System.Windows.Forms.DataGridView
        hYouso = CType(sender, System.Windows.Forms.DataGridView)

        If e.Button = Windows.Forms.MouseButtons.Right Then

            Dim fname As String
            ' The file name is read two columns to the right of the clicked 資料名称 column. In the
            ' insp layout this offset lands on the hidden ファイル名 column.
            If (e.RowIndex >= 0) And (hYouso.Columns(e.ColumnIndex).Name = "資料名称") Then
                fname = hYouso(e.ColumnIndex + 2, e.RowIndex).Value
                ' Uses the same rule as inspload, here with PROCESS.XML and a PROCESS subfolder.
                ' The path is root\name if the opened file is PROCESS.XML itself, and
                ' root\PROCESS\name otherwise.
                If Dir(openfile) = "PROCESS.XML" Then
                    safile = root & "\" & fname
                Else
                    safile = root & "\PROCESS\" & fname
                End If
                ' Control.MousePosition is in screen coordinates, so the menu appears at the
                ' cursor. Its items are expected to act on safile.
                ContextMenuStrip1.Show(Control.MousePosition)
            End If

        End If

    End Sub

#End Region


#End Region

End Class
