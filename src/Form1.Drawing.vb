' Builds the drawing-list view of the form and adjusts how two grids paint their cells. draload
' reads the XML file at drafile and adds a title, an optional layer table and a legend to
' TableLayoutPanel3. It then adds a grid with one row per 図面情報 element, filling it from that
' element's children and from the size and extension of the matching file on disk. The folder
' searched for each file depends on the file names of openfile and drafile together with root, so
' these three fields must be set before draload runs. Both CellPainting handlers hide the focus
' rectangle, and the hyoukouji handler also merges cell borders.
Imports System.IO
Imports System.Xml
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' openfile and drafile are compared only by their file-name part (through Dir), while root is
    ''' the folder prefix for every layer and drawing path built below.
    ''' </summary>
    Dim openfile, drafile, root As String
    Dim tlp3 As String
    ''' <summary>
    ''' Treated as the number of rows in hyoukouji: only the row at index row_c - 1 gets its bottom
    ''' border back when painted.
    ''' </summary>
    Dim row_c As Integer
    ''' <summary>
    ''' Cleared to empty at the end of each successful draload.
    ''' </summary>
    Dim codefile, beforcode, aftercode As String
    ''' <summary>
    ''' Both labels are created anew on every draload call and added to TableLayoutPanel3.
    ''' </summary>
    Dim title, tyu1 As Label

    Friend WithEvents Button2 As Button

    ''' <summary>
    ''' Rewrites each cell's border so that groups of rows read as merged blocks, keyed on the
    ''' column, on empty first-column values and on the cell back colour. On Error Resume Next makes
    ''' a failing comparison skip to the next statement instead of stopping the paint.
    ''' </summary>
    Public Sub hyoukouji_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles hyoukouji.CellPainting
        On Error Resume Next
        ' Bottom borders are removed for every cell first, so only the rule for the last row
        ' (row_c - 1) draws a closing line under the grid.
        e.AdvancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
        If e.ColumnIndex = 0 Then
            e.AdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
        End If
        ' This test runs after the column 0 rule, so for an empty column 0 cell it overrides the
        ' None just set. A cell holding a value joins column 1 with no right line, while an empty
        ' one keeps a single line.
        If e.ColumnIndex = 0 And e.Value = "" Then
            e.AdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
        End If
        ' The empty branch leaves empty column 0 cells with the top border the event arrived with.
        ' Every other cell takes the grid's own top style.
        If e.ColumnIndex = 0 And e.Value = "" Then
        Else
            e.AdvancedBorderStyle.Top = hyoukouji.AdvancedCellBorderStyle.Top
        End If
        ' The back colours mark row kinds. In column 1, Yellow or SeaShell rows lose their right
        ' border. In column 2, LightYellow rows lose it and Yellow or SeaShell rows get a single
        ' line. The colour tests exclude each other, so their order does not matter.
        If e.ColumnIndex = 1 And (e.CellStyle.BackColor = Color.Yellow Or e.CellStyle.BackColor = Color.SeaShell) Then
            e.AdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
        End If
        If e.ColumnIndex = 2 And e.CellStyle.BackColor = Color.LightYellow Then
            e.AdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
        End If
        If e.ColumnIndex = 2 And (e.CellStyle.BackColor = Color.Yellow Or e.CellStyle.BackColor = Color.SeaShell) Then
            e.AdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
        End If
        If e.RowIndex = row_c - 1 Then
            e.AdvancedBorderStyle.Bottom = hyoukouji.AdvancedCellBorderStyle.Bottom
        End If
        ' Data cells paint every part except the focus rectangle, and Handled stops the default
        ' painting. Header cells (index -1) are left to the grid.
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
            e.Paint(e.ClipBounds, paintParts)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs in a fixed order: title, layer table, legend, then the drawing grid. TableLayoutPanel3
    ''' therefore receives its controls in that order. On Error Resume Next skips any failing
    ''' statement rather than abandoning the load.
    ''' </summary>
    Private Sub draload()
        On Error Resume Next
        title = New Label
        With title
            .Size = New Size(480, 50)
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter

        End With
        ' Dir returns only the file name when the file exists and "" otherwise. Any other or
        ' missing file therefore leaves the title text empty.
        If Dir(drafile, FileAttribute.Normal) = "DRAWINGF.XML" Then
            title.Text = "完成図面"
        ElseIf Dir(drafile, FileAttribute.Normal) = "DRAWING.XML" Then
            title.Text = "図面"
        End If


        TableLayoutPanel3.Controls.Add(title)

        Dim layerpath As String = ""
        ' A root\DRAWINGF subfolder is used for INDEX_C.XML and a root\DRAWING subfolder for
        ' INDEX_D.XML. For DRAWING.XML or DRAWINGF.XML the folder is root itself. Any other name
        ' leaves the path empty, so no layer table is loaded.
        If Dir(openfile, FileAttribute.Normal) = "INDEX_C.XML" Then
            layerpath = root & "\DRAWINGF\LAYERL_S.PDF"
        ElseIf Dir(openfile, FileAttribute.Normal) = "DRAWING.XML" Or Dir(openfile, FileAttribute.Normal) = "DRAWINGF.XML" Then
            layerpath = root & "\LAYERL_S.PDF"
        ElseIf Dir(openfile, FileAttribute.Normal) = "INDEX_D.XML" Then
            layerpath = root & "\DRAWING\LAYERL_S.PDF"
        End If


        ' layerload runs between adding the title and the legend, so anything it places in the
        ' panel sits between them.
        If File.Exists(layerpath) Then
            layerload()
        End If

        ' Explains the ☆ and ★ marks that the loop writes into the 詳細 column.
        tyu1 = New Label
        With tyu1
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        TableLayoutPanel3.Controls.Add(tyu1)

        Dim n As XmlNodeList
        Dim dom As New XmlDocument

        ' Layout stays suspended while the grid is built. Both the early exit for zero rows and
        ' the normal end call ResumeLayout(False).
        Me.SuspendLayout()

        dom.Load(drafile)

        ' Collects every 図面情報 element in document order. Each one becomes one grid row, and its
        ' position is stored in the hidden 番号 column.
        n = dom.GetElementsByTagName("図面情報")

        ' The loop writes cells by position: 0 number/total, 1 name link, 2 size, 3 hidden file
        ' name, 4 format, 5 kind, 6 floor, 7 scale, 8 work type, 9 detail button, 10 marks, 11
        ' hidden index. Reordering the Columns.Add calls would shift these meanings.
        zumen = New DataGridView
        With zumen
            .ColumnCount = 1
            .Columns(0).HeaderText = "番号/総枚数"
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(0).DefaultCellStyle.SelectionBackColor = Color.White
            .Columns(0).DefaultCellStyle.SelectionForeColor = Color.Black
            .Columns(0).Width = 80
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
            .ScrollBars = ScrollBars.Both

        End With

        ' With UseColumnTextForLinkValue off, each link cell shows its own drawing name, not one
        ' shared text.
        Dim column1 As New DataGridViewLinkColumn

        With column1
            .Name = "図面名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column1)

        Dim column3 As New DataGridViewTextBoxColumn

        With column3
            .Name = "ファイルサイズ"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column3)


        Dim column10 As New DataGridViewTextBoxColumn

        With column10
            .Name = "ファイル名"
            .Visible = False
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        End With
        zumen.Columns.Add(column10)

        Dim column4 As New DataGridViewTextBoxColumn

        With column4
            .Name = "ファイル形式"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column4)


        Dim column5 As New DataGridViewTextBoxColumn

        With column5
            .Name = "図面種類"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column5)

        Dim column6 As New DataGridViewTextBoxColumn

        With column6
            .Name = "階数"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column6)

        Dim column7 As New DataGridViewTextBoxColumn

        With column7
            .Name = "尺　度"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column7)

        Dim column11 As New DataGridViewTextBoxColumn

        With column11
            .Name = "工事種別"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column11)

        ' With UseColumnTextForButtonValue on, every row shows the same 詳細情報 button text.
        Dim column12 As New DataGridViewButtonColumn

        With column12
            .Name = "詳細情報表示"
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black


        End With
        zumen.Columns.Add(column12)

        Dim column8 As New DataGridViewTextBoxColumn

        With column8
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        zumen.Columns.Add(column8)


        Dim column9 As New DataGridViewTextBoxColumn

        With column9
            .Name = "番号"
            .Visible = False
        End With
        zumen.Columns.Add(column9)

        ' With no 図面情報 elements, the grid is built but never added to the panel. Button2, tlp3 and
        ' actcon are also left unchanged.
        If n.Count = 0 Then Me.ResumeLayout(False) : Exit Sub

        ' AllowUserToAddRows is False, so there is no placeholder row and Rows(i) is always the
        ' row just added.
        For i = 0 To n.Count - 1
            '番号/総枚数
            zumen.Rows.Add()

            ' A child is missing when SelectNodes finds no direct child of that name, and the cell
            ' then shows "-". For example, 図面番号 3 with 図面総数 10 gives "3/10", and without 図面総数 it
            ' gives "3".
            If n.Item(i).SelectNodes("図面番号").Count = 0 Then
                zumen.Rows(i).Cells(0).Value = "-"
            Else
                Dim zumennum As String = n.Item(i).Item("図面番号").InnerText
                If n.Item(i).SelectNodes("図面総数").Count = 0 Then
                    zumen.Rows(i).Cells(0).Value = zumennum
                Else
                    Dim zumensum As String = n.Item(i).Item("図面総数").InnerText
                    zumen.Rows(i).Cells(0).Value = zumennum & "/" & zumensum
                End If
            End If

            '図面名称
            If n.Item(i).SelectNodes("図面名称").Count = 0 Then
                zumen.Rows(i).Cells(1).Value = "-"
            Else
                zumen.Rows(i).Cells(1).Value = n.Item(i).Item("図面名称").InnerText
            End If

            'ファイル名
            If n.Item(i).SelectNodes("図面ファイル名").Count = 0 Then
                zumen.Rows(i).Cells(3).Value = "-"
            Else
                zumen.Rows(i).Cells(3).Value = n.Item(i).Item("図面ファイル名").InnerText
            End If

            'PDF
            Dim PDF As String
            ' The drawing's folder follows the same pairing as the layer path. INDEX_C.XML needs
            ' drafile DRAWINGF.XML, and INDEX_D.XML needs DRAWING.XML. Any other pairing gives an
            ' empty path, so size and format show "-".
            If Dir(openfile, FileAttribute.Normal) = "DRAWINGF.XML" Or Dir(openfile, FileAttribute.Normal) = "DRAWING.XML" Then
                PDF = root & "\" & zumen.Rows(i).Cells(3).Value
            ElseIf Dir(openfile, FileAttribute.Normal) = "INDEX_C.XML" And Dir(drafile, FileAttribute.Normal) = "DRAWINGF.XML" Then
                PDF = root & "\DRAWINGF\" & zumen.Rows(i).Cells(3).Value
            ElseIf Dir(openfile, FileAttribute.Normal) = "INDEX_D.XML" And Dir(drafile, FileAttribute.Normal) = "DRAWING.XML" Then
                PDF = root & "\DRAWING\" & zumen.Rows(i).Cells(3).Value
            Else
                PDF = ""
            End If

            'ファイルサイズ
            Dim fi As New FileInfo(PDF)

            ' File.Exists is False for an empty or missing path, which covers rows whose file name
            ' cell holds "-".
            If File.Exists(PDF) Then
                Dim fileSize As Long
                Dim fileSizek As Double
                fileSize = fi.Length
                ' Divides by 1000 and formats with thousands separators and no decimals. For
                ' example, 1,234,567 bytes becomes 1234.567 and shows as "1,235 KB".
                fileSizek = fileSize / 1000
                zumen.Rows(i).Cells(2).Value = Format(fileSizek, "#,0") & " KB"

                'ファイル形式
                Dim aExt As String
                aExt = IO.Path.GetExtension(PDF)
                ' Keeps the last three characters of the extension, so ".pdf" shows as "pdf".
                zumen.Rows(i).Cells(4).Value = Microsoft.VisualBasic.Right(aExt, 3)
            Else
                zumen.Rows(i).Cells(2).Value = "-"
                zumen.Rows(i).Cells(4).Value = "-"
            End If

            '図面種類
            If n.Item(i).SelectNodes("図面種類").Count = 0 Then
                zumen.Rows(i).Cells(5).Value = "-"
            Else
                zumen.Rows(i).Cells(5).Value = n.Item(i).Item("図面種類").InnerText
            End If

            '階数
            If n.Item(i).SelectNodes("階数").Count = 0 Then
                zumen.Rows(i).Cells(6).Value = "-"
            Else
                zumen.Rows(i).Cells(6).Value = n.Item(i).Item("階数").InnerText
            End If

            '尺　度
            If n.Item(i).SelectNodes("図面尺度").Count = 0 Then
                zumen.Rows(i).Cells(7).Value = "-"
            Else
                zumen.Rows(i).Cells(7).Value = n.Item(i).Item("図面尺度").InnerText
            End If

            '工事種別
            If n.Item(i).SelectNodes("工事種別").Count = 0 Then
                zumen.Rows(i).Cells(8).Value = "-"
            Else
                zumen.Rows(i).Cells(8).Value = n.Item(i).Item("工事種別").InnerText
            End If

            'その他特記事項
            If n.Item(i).SelectNodes("その他").Count <> 0 Then
                If n.Item(i).SelectNodes("図面オリジナルファイル情報").Count <> 0 Then
                    zumen.Rows(i).Cells(10).Value = "☆" & " " & "★"
                Else
                    zumen.Rows(i).Cells(10).Value = "☆"
                End If
            Else
                If n.Item(i).SelectNodes("図面オリジナルファイル情報").Count <> 0 Then
                    zumen.Rows(i).Cells(10).Value = "★"
                Else
                    zumen.Rows(i).Cells(10).Value = ""
                End If
            End If

            zumen.Rows(i).Cells(11).Value = i

        Next

        ' The grid is added after the legend, so it appears last in the panel.
        TableLayoutPanel3.Controls.Add(zumen)
        codefile = ""
        beforcode = ""
        aftercode = ""
        Me.ResumeLayout(False)

        TableLayoutPanel3.Select()

        Button2.Visible = True
        ' Records drafile as the file now shown, in both tlp3 and actcon.
        tlp3 = drafile

        actcon = tlp3

    End Sub

    ''' <summary>
    ''' Applies only the focus-rectangle suppression to the drawing grid and changes no borders.
    ''' </summary>
    Public Sub zumen_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles zumen.CellPainting
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
            e.Paint(e.ClipBounds, paintParts)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A new zumen is assigned on every draload. Because the field is WithEvents, the Handles
    ''' clause wires zumen_CellPainting to each new instance.
    ''' </summary>
    Private WithEvents zumen As DataGridView
    Private WithEvents kyoutu As DataGridView
    Private WithEvents layer As DataGridView
    Dim actcon As String

End Class
