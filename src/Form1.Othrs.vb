' Builds a read-only grid of the 資料情報 entries in an XML file and handles right-clicks on the
' document-name column of the main grid. othload adds a title and a legend label to
' TableLayoutPanel12, loads othfile, and creates a new grid oth with eleven columns. It fills one
' row per entry with the name, a file size looked up on disk, the categories, the date, star
' markers and a hidden index. It then adds the grid, shows Button2 and copies othfile into tlp12
' and actcon. The right-click handler builds a path into safile from root and the clicked row,
' then opens ContextMenuStrip1.
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the XML file that othload reads with doc.Load; it is copied into tlp12 only when the
    ''' load yields at least one entry.
    ''' </summary>
    Dim othfile As String

    ''' <summary>
    ''' Holds othfile after a grid with rows has been built, and is passed on to actcon.
    ''' </summary>
    Dim tlp12 As String

    ''' <summary>
    ''' Title label; othload creates a new one on each call and adds it to the panel.
    ''' </summary>
    Dim othti As Label


    '資料一覧データグリッド定義

    Private Sub main_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles main.CellMouseClick

        ' Cleared first so that every early return (a button other than right, a header row,
        ' another column) leaves safile empty instead of holding an earlier row's path.
        safile = ""

        Dim dgv As DataGridView = CType(sender, DataGridView)

        If e.Button <> MouseButtons.Right Then Return
        If e.RowIndex < 0 Or dgv.Columns(e.ColumnIndex).Name <> "資料名称" Then Return

        Dim v As String
        ' Takes the cell two columns to the right in the same row; in oth's layout that is the
        ' same offset as from 資料名称 (column 1) to the hidden ファイル名 (column 3).
        v = CStr(dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value)


        ' Dir returns only the file-name part of an existing path, so this tests which XML is
        ' open: for MAINT.XML the file sits directly under root, otherwise under a MAINT
        ' subfolder, e.g. root "D:\x" and v "a.pdf" give "D:\x\a.pdf" or "D:\x\MAINT\a.pdf".
        If Dir(openfile) = "MAINT.XML" Then
            safile = root & "\" & v
        Else
            safile = root & "\MAINT\" & v
        End If


        ' Shown at the cursor's screen position, after safile has been set for this row.
        ContextMenuStrip1.Show(Control.MousePosition)

    End Sub

    'その他資料一覧ロード処理
    Private Sub othload()

        taboth()

        ' From here on, a failing statement is skipped and execution goes on with the next line;
        ' if doc.Load fails, nodes is empty and the method leaves through the nodes.Count = 0
        ' branch.
        On Error Resume Next

        '字フォントの設定とタイトル指定(その他資料一覧)
        othti = New Label
        With othti
            .Size = New System.Drawing.Size(480, 50)
            .Text = "その他資料"
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        '資料一覧ヘッダー追加
        TableLayoutPanel12.Controls.Add(othti)

        ' The legend explains the star markers that the loop writes into column 8 (詳細).
        tyu1 = New Label
        With tyu1
            .Size = New System.Drawing.Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With

        '資料一覧ヘッダー追加
        TableLayoutPanel12.Controls.Add(tyu1)


        'XMLオブジェクト
        Dim doc As New XmlDocument

        Dim i As Integer '行数カウント

        ' Paired with ResumeLayout(False) on both exit paths, so the panel is not laid out again
        ' for each control added in between.
        Me.SuspendLayout()

        'XMLファイルの読み込み
        doc.Load(othfile)

        ' GetElementsByTagName finds 資料情報 elements at any depth in document order; row i is filled
        ' from nodes(i).
        Dim nodes As XmlNodeList = doc.GetElementsByTagName("資料情報")

        'データグリッドを再度生成
        oth = New DataGridView

        'データグリッド(その他資料一覧)
        With oth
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
            ' Rows come only from the XML; users cannot add, delete or edit them.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .ReadOnly = True
            .Dock = DockStyle.Fill
            .CurrentCell = Nothing
            .Margin = New System.Windows.Forms.Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3)
            .ScrollBars = ScrollBars.Both
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End With

        ' The order of the Columns.Add calls fixes the indices the loop writes to: 0 番号, 1 資料名称, 2
        ' size, 3 hidden file name, 4 and 5 categories, 6 date, 7 details button, 8 詳細 markers, 9
        ' original button, 10 hidden 番号. Reordering the columns breaks every Cells(n) write.
        Dim noColumn As New DataGridViewTextBoxColumn

        '列　項目番号
        With noColumn
            .Name = "番号"
            ' Values are stored as Integers (i + 1), so automatic sorting compares numbers, not
            ' text.
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(noColumn)

        Dim koumokuColumn As New DataGridViewLinkColumn

        '列　項目名称
        With koumokuColumn
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' False makes each link show its own cell value, which is the document name.
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(koumokuColumn)

        Dim SinkuColumn As New DataGridViewTextBoxColumn

        '列　項目名称
        With SinkuColumn
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(SinkuColumn)

        Dim shiColumn As New DataGridViewTextBoxColumn

        '列　項目名称
        With shiColumn
            .Name = "ファイル名"
            .Visible = False
        End With
        oth.Columns.Add(shiColumn)

        Dim skColumn As New DataGridViewTextBoxColumn

        '列　施工区分
        With skColumn
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(skColumn)

        Dim flColumn As New DataGridViewTextBoxColumn

        '列　種類
        With flColumn
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(flColumn)

        Dim sakujyoColumn As New DataGridViewTextBoxColumn

        '列　項目名称
        With sakujyoColumn
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(sakujyoColumn)

        Dim syosai As New DataGridViewButtonColumn

        '列　項目名称
        With syosai
            .Name = "詳細情報表示"
            ' Every button shows the column text 詳細情報, so the loop never writes to column 7;
            ' column 9 works the same way.
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(syosai)

        Dim syosaitext As New DataGridViewTextBoxColumn

        '列　項目名称
        With syosaitext
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(syosaitext)

        Dim openhp As New DataGridViewButtonColumn

        '列　項目名称
        With openhp
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        oth.Columns.Add(openhp)

        Dim noColumn2 As New DataGridViewTextBoxColumn

        '列　項目番号
        With noColumn2
            ' Shares the name 番号 with column 0; the loop addresses both only by index.
            .Name = "番号"
            .Visible = False
        End With
        oth.Columns.Add(noColumn2)


        ' With no 資料情報 entries the method resumes layout and returns here, so the grid is never
        ' added to the panel, Button2 stays as it was and tlp12/actcon keep their old values.
        If nodes.Count = 0 Then
            Me.ResumeLayout(False)
            Exit Sub
        Else
            For i = 0 To nodes.Count - 1

                '行を追加
                oth.Rows.Add()

                '項目番号列
                oth.Rows(i).Cells(0).Value = i + 1

                '列　項目名称
                If nodes(i).SelectNodes("資料名称").Count = 0 Then
                    ' Used when the entry has no direct 資料名称 child; when there are several, the
                    ' Else branch takes the first one.
                    oth.Rows(i).Cells(1).Value = "-"
                Else
                    oth.Rows(i).Cells(1).Value = nodes(i)("資料名称").InnerText
                End If

                ' Column 3 is filled before the size lookup because the path below is built from
                ' Cells(3).Value; a missing name puts "-" into that path.
                If nodes(i).SelectNodes("資料ファイル名").Count = 0 Then
                    oth.Rows(i).Cells(3).Value = "-"
                Else
                    oth.Rows(i).Cells(3).Value = nodes(i)("資料ファイル名").InnerText
                End If

                ' As in the right-click handler, the folder depends on the open XML: with
                ' OTHRS.XML the files sit directly under root, otherwise under root\OTHRS.
                If Dir(openfile) = "OTHRS.XML" Then
                    Dim strFileName As String = root + "\" + oth.Rows(i).Cells(3).Value
                    Dim fi As New System.IO.FileInfo(strFileName)
                    If IO.File.Exists(strFileName) = True Then
                        '検索パスにはファイルあり
                        Dim filesize As Long
                        Dim kbsize As Double
                        filesize = fi.Length
                        ' Sizes use 1000 bytes per KB and are rounded to whole KB, so 1,536,000
                        ' bytes shows "1,536 KB". Under 500 bytes it shows "0 KB".
                        kbsize = filesize / 1000
                        oth.Rows(i).Cells(2).Value = Format(kbsize, "#,0") & " KB"
                    Else
                        '検索パスにはファイルなし
                        oth.Rows(i).Cells(2).Value = "-"
                    End If
                Else
                    Dim strFileName As String = root + "\OTHRS\" + oth.Rows(i).Cells(3).Value
                    Dim fi As New System.IO.FileInfo(strFileName)
                    If IO.File.Exists(strFileName) = True Then
                        '検索パスにはファイルあり
                        Dim filesize As Long
                        Dim kbsize As Double
                        filesize = fi.Length
                        kbsize = filesize / 1000
                        oth.Rows(i).Cells(2).Value = Format(kbsize, "#,0") & " KB"
                    Else
                        '検索パスにはファイルなし
                        oth.Rows(i).Cells(2).Value = "-"
                    End If
                End If


                ' Missing category or date elements show "-", the same as a missing name.
                If nodes(i).SelectNodes("資料大分類").Count = 0 Then
                    oth.Rows(i).Cells(4).Value = "-"
                Else
                    oth.Rows(i).Cells(4).Value = nodes(i)("資料大分類").InnerText
                End If

                If nodes(i).SelectNodes("資料小分類").Count = 0 Then
                    oth.Rows(i).Cells(5).Value = "-"
                Else
                    oth.Rows(i).Cells(5).Value = nodes(i)("資料小分類").InnerText
                End If

                If nodes(i).SelectNodes("資料作成日").Count = 0 Then
                    oth.Rows(i).Cells(6).Value = "-"
                Else
                    oth.Rows(i).Cells(6).Value = nodes(i)("資料作成日").InnerText
                End If

                ' Parsed as (Count = 0) = False, which is true when at least one その他 child exists.
                ' The four cases give "☆ ★" (both), "☆" (その他 only), "★" (original-file info only)
                ' and "" (neither), matching the legend.
                If nodes(i).SelectNodes("その他").Count = 0 = False Then
                    If nodes(i).SelectNodes("資料オリジナルファイル情報").Count = 0 = False Then
                        oth.Rows(i).Cells(8).Value = "☆ ★"
                    Else
                        oth.Rows(i).Cells(8).Value = "☆"
                    End If
                Else
                    If nodes(i).SelectNodes("資料オリジナルファイル情報").Count = 0 = False Then
                        oth.Rows(i).Cells(8).Value = "★"
                    Else
                        oth.Rows(i).Cells(8).Value = ""
                    End If
                End If

                ' Stores the zero-based position in nodes. Column 0 shows i + 1 and can be
                ' re-sorted, but this hidden value still links the row to its XML entry after
                ' sorting by 番号 or 資料作成日.
                oth.Rows(i).Cells(10).Value = i

            Next

        End If

        'フォームにデータグリッドを追加
        TableLayoutPanel12.Controls.Add(oth)

        ' False defers the pending layout instead of forcing it now.
        Me.ResumeLayout(False)

        '遷移先フォームにフォーカスを移動
        TableLayoutPanel12.Select()

        ' Reached only when at least one row was loaded.
        Button2.Visible = True

        ' Updated last, so both keep their old values on the empty-list exit.
        tlp12 = othfile
        actcon = tlp12

    End Sub

    ''' <summary>
    ''' Because Handles binds to the WithEvents variable oth, each grid that othload assigns to it
    ''' is hooked up again. Only data cells are painted here; header cells fall through to default
    ''' painting. Removing the Focus flag from PaintParts stops the focus rectangle from being
    ''' drawn, and Handled = True keeps the grid from painting the cell a second time.
    ''' </summary>
    Public Sub oth_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles oth.CellPainting
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then

            Dim paintParts As DataGridViewPaintParts
            paintParts = e.PaintParts And Not DataGridViewPaintParts.Focus

            e.Paint(e.ClipBounds, paintParts)
            e.Handled = True
        End If
    End Sub

End Class
