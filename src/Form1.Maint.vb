' Builds a list of maintenance documents from the XML file named by mainfile and handles clicks on
' that list. mainload reads every 資料情報 element into a new read-only DataGridView of eleven
' columns, writes "-" for each missing child element, takes the file size from disk, marks the 詳細
' column with stars, and then places the grid in TableLayoutPanel11. CellPainting stops the focus
' frame from being drawn, and CellContentClick acts according to the column name: the title link
' opens the listed file, 詳細情報 fills a Form3 grid, and オリジナル fills a Form2 grid. Both dialogs
' reload mainfile and find their element through the hidden index in column 10, so mainload must
' run before any click.
Imports System.Xml  'XMLを扱う名前空間
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '変数の設定
    Dim mainfile As String '起動メインファイル設定
    ''' <summary>
    ''' Gets a copy of mainfile at the end of mainload and passes it on to actcon.
    ''' </summary>
    Dim tlp11 As String   'テーブルレイアウトパネル11のテキスト
    Dim mainti As Label        'メインタイトルラベルの作成
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever grid mainload assigns here,
    ''' with no manual AddHandler.
    ''' </summary>
    WithEvents main As DataGridView 'メインのデータグリッドビューの作成

    ''' <summary>
    ''' Creates the title label, the note label and the document grid. It then adds one grid row per
    ''' 資料情報 element, in document order.
    ''' </summary>
    Private Sub mainload()
        'メインデータグリッドビューの作成
        Call tabmain()
        ' From this line on, any runtime error skips to the next statement. If doc.Load fails, the
        ' document stays empty, elemList.Count is 0, and the early exit below is taken.
        On Error Resume Next
        mainti = New Label
        With mainti   'タイトルラベルの作成
            .Size = New Size(480, 50)
            .Text = "保全に関する資料"
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill                  '全領域を覆う
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        TableLayoutPanel11.Controls.Add(mainti)
        ' tyu1 holds the legend for the marks that the loop writes into column 8. ★ means
        ' 資料オリジナルファイル情報 is present, and ☆ means その他 is present.
        tyu1 = New Label
        With tyu1   '注釈ラベルの作成
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            .Dock = DockStyle.Fill                  '全領域を覆う
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        TableLayoutPanel11.Controls.Add(tyu1)
        Dim doc As New XmlDocument
        'データグリッドビューの作成
        SuspendLayout()
        ' Throughout this method, the column order set below is relied on by cell index. The
        ' indexes are 0 番号, 1 資料名称, 2 size, 3 hidden file name, 4 and 5 classes, 6 date, 7 detail
        ' button, 8 marks, 9 original button and 10 hidden index.
        doc.Load(mainfile)		'XML文書を取得
        Dim elemList As XmlNodeList = doc.GetElementsByTagName("資料情報")
        Dim i As Integer
        ' A new grid is created on every call. The WithEvents field moves the handlers to this new
        ' instance.
        main = New DataGridView

        ' 列の数
        With main
            .ColumnCount = 0

            ' 列ヘッダーのスタイルを設定
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter


            ' 行のスタイルを設定
            .RowTemplate.Height = 30

            '行ヘッダーは非表示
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
            ' ReadOnly blocks editing only. Link and button cells still raise CellContentClick,
            ' which the handler below uses.
            .ReadOnly = True
            .Dock = DockStyle.Fill                  '全領域を覆う
            ' The grid has no rows yet, so this only makes sure that no cell starts out current.
            .CurrentCell = Nothing
            .Margin = New Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3)
            .ScrollBars = ScrollBars.Both
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End With


        '列設定：チェックは無し20101225mod
        Dim number As New DataGridViewTextBoxColumn
        ' Column 0 is a 1-based serial number. Automatic sorting can reorder rows, which is why
        ' the XML position is also kept in column 10.
        With number
            .Name = "番号"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' Each column sets a white selection background with black text. Together with the
            ' alternating-row settings, a selected cell looks the same as an unselected one.
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(number)

        Dim fileti As New DataGridViewLinkColumn
        With fileti
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' With False, each link shows the title stored in its own cell rather than one shared
            ' column text.
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(fileti)

        '各種列を追加
        Dim filesize As New DataGridViewTextBoxColumn
        With filesize
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(filesize)

        Dim filename As New DataGridViewTextBoxColumn
        ' This hidden column 3 holds the file name. The size lookup and the title link both build
        ' their paths from it.
        With filename
            .Name = "ファイル名"
            .Visible = False
        End With
        main.Columns.Add(filename)

        Dim daibun As New DataGridViewTextBoxColumn
        With daibun
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(daibun)

        Dim syobun As New DataGridViewTextBoxColumn
        With syobun
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(syobun)

        Dim crda As New DataGridViewTextBoxColumn
        With crda
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(crda)

        Dim detail As New DataGridViewButtonColumn
        With detail
            .Name = "詳細情報表示"
            ' With True, every button in the column shows the same caption "詳細情報", whatever the
            ' cell value is.
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(detail)


        Dim sosa As New DataGridViewTextBoxColumn
        With sosa
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(sosa)


        Dim ori As New DataGridViewButtonColumn
        With ori
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        main.Columns.Add(ori)

        ' This is a second column named "番号", at index 10. The click handler reads it by index to
        ' map a possibly re-sorted row back to its 資料情報 element.
        Dim gyonumber As New DataGridViewTextBoxColumn
        With gyonumber
            .Name = "番号"
            .Visible = False
        End With
        main.Columns.Add(gyonumber)
        ' With no elements, layout is resumed and the method returns. The grid is then never added
        ' to the panel, and Button2 and actcon are left unchanged.
        If elemList.Count = 0 Then
            ResumeLayout(False)
            Exit Sub
        End If

        For i = 0 To elemList.Count - 1
            ' Rows are appended one per element, so Rows(i) is always the row just added for
            ' elemList(i).
            main.Rows.Add()
            main.Rows(i).Cells(0).Value = i + 1			'通し番号
            ' SelectNodes with a bare name matches child elements only. The count check comes
            ' first because the element indexer returns Nothing when no such child exists.
            If elemList(i).SelectNodes("資料名称").Count = 0 Then '資料名称
                main.Rows(i).Cells(1).Value = "-"
            Else
                main.Rows(i).Cells(1).Value = elemList(i)("資料名称").InnerText
            End If
            If elemList(i).SelectNodes("資料ファイル名").Count = 0 Then '資料ファイル名（非表示）
                main.Rows(i).Cells(3).Value = "-"
            Else
                main.Rows(i).Cells(3).Value = elemList(i)("資料ファイル名").InnerText
            End If
            'ファイル容量の取得 20110512add
            Dim fpath As String       ' フルパス名
            Dim flen As Long          ' バイト数
            Dim fkb As Double         ' kb
            ' Dir returns just the file name when the file exists, so the base folder depends on
            ' which file openfile names. For MAINT.XML, the file is looked up at root\name. For
            ' any other file, it is root\MAINT\name.
            If Dir(openfile) = "MAINT.XML" Then
                fpath = root & "\" & main.Rows(i).Cells(3).Value
            Else
                fpath = root & "\MAINT\" & main.Rows(i).Cells(3).Value
            End If
            ' The FileInfo is created before the existence check. Its Length is read only when
            ' File.Exists is True, and otherwise column 2 gets "-".
            Dim fi As New FileInfo(fpath)          ' ファイル情報取得用
            If System.IO.File.Exists(fpath) = True Then       'open時にファイルが存在しているか否か
                flen = fi.Length                        ' バイト数を取得
                ' This divides by 1000, not 1024. For example, 1,234,567 bytes becomes 1234.567,
                ' which "#,0" shows as "1,235 KB".
                fkb = flen / 1000          ' kb換算
                main.Rows(i).Cells(2).Value = Format(fkb, "#,0") & " KB"        'ファイルサイズ
            Else
                main.Rows(i).Cells(2).Value = "-"
            End If

            'ファイル容量の取得ここまで 20110512add
            If elemList(i).SelectNodes("資料大分類").Count = 0 Then '資料大分類
                main.Rows(i).Cells(4).Value = "-"
            Else
                main.Rows(i).Cells(4).Value = elemList(i)("資料大分類").InnerText
            End If

            If elemList(i).SelectNodes("資料小分類").Count = 0 Then  '資料小分類
                main.Rows(i).Cells(5).Value = "-"
            Else
                main.Rows(i).Cells(5).Value = elemList(i)("資料小分類").InnerText
            End If

            If elemList(i).SelectNodes("資料作成日").Count = 0 Then '資料作成日
                main.Rows(i).Cells(6).Value = "-"
            Else
                main.Rows(i).Cells(6).Value = elemList(i)("資料作成日").InnerText
            End If
            ' An Integer count used as the condition is True when nonzero. Both counts together
            ' choose one of four marks: "☆ ★", "☆", "★" or empty.
            If elemList(i).SelectNodes("その他").Count Then
                If elemList(i).SelectNodes("資料オリジナルファイル情報").Count Then
                    main.Rows(i).Cells(8).Value = "☆ ★"  'その他情報 特記事項とオリジナルファイル情報
                Else
                    main.Rows(i).Cells(8).Value = "☆" 'その他情報 特記事項のみ
                End If
            Else
                If elemList(i).SelectNodes("資料オリジナルファイル情報").Count Then
                    main.Rows(i).Cells(8).Value = "★" 'オリジナルファイル情報のみ
                Else
                    main.Rows(i).Cells(8).Value = "" 'その他情報 オリジナルファイル情報ともになし
                End If
            End If

            ' This stores the zero-based XML position. For example, the fourth element stores 3,
            ' even after the user sorts by date.
            main.Rows(i).Cells(10).Value = i '番号
        Next

        ' The grid is added only after all rows are filled, and layout resumes afterwards, so the
        ' panel lays it out once.
        TableLayoutPanel11.Controls.Add(main)
        ResumeLayout(False)
        TableLayoutPanel11.Select()
        Button2.Visible = True              '版数選択ボタン
        'テーブルレイアウトパネル11にテキストを追加（戻る処理を行うために追加）
        tlp11 = mainfile
        actcon = tlp11
        '戻り先変数にテキスト挿入
    End Sub

    'ペイントイベントハンドラ
    Public Sub main_CellPainting(ByVal sender As Object, ByVal e As     _
       System.Windows.Forms.DataGridViewCellPaintingEventArgs) _
       Handles main.CellPainting
        'フォーカス枠以外が描画されるようにする
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            '描画が必要な部分を取得する
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
            '指定された部分を描画する
            e.Paint(e.ClipBounds, paintParts)

            '描画が完了したことを知らせる
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Each branch first checks RowIndex &gt;= 0, so clicks on column headers do nothing. The
    ''' branches are chosen by column name, and at most one can match a given click.
    ''' </summary>
    Private Sub main_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles main.CellContentClick
        'セルをクリックされたときの処理
        'ボタンセルを押された時の処理
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        '資料名称のプロシージャ
        If e.RowIndex >= 0 And dgv.Columns.Item(e.ColumnIndex).Name = "資料名称" Then
            '資料名称セル＋2をパスにする。
            Dim filew As String
            ' The 資料名称 column is at index 1, so +2 reaches the hidden file-name column 3. That
            ' value is either the stored file name or "-".
            Dim filei As String = dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value
            Dim basew As String
            ' This uses the same base-folder rule as the size lookup in mainload, so a file that
            ' showed a size is also the file that opens.
            If Dir(openfile) = "MAINT.XML" Then
                basew = root & "\"
            Else
                basew = root & "\MAINT\"
            End If
            filew = basew & filei
            'パス名をファイル指定した時に開くプログラム
            If IsInsideFolder(basew, filew) AndAlso System.IO.File.Exists(filew) = True Then
                Try
                    System.Diagnostics.Process.Start(filew)
                Catch ex As Exception
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If
        End If
        '詳細情報表示のプロシージャ
        If e.RowIndex >= 0 And dgv.Columns.Item(e.ColumnIndex).Name = "詳細情報表示" Then
            Dim frm As New Form3() '別フォームFormをインスタンス化する
            Dim rowNum As Integer
            ' The detail button is column 7, and 7 - 6 = 1 is the 資料名称 column, so the label shows
            ' the clicked row's title.
            frm.Label1.Text = "資料名称：" & dgv.Item(e.ColumnIndex - 6, e.RowIndex).Value
            Dim doc As New XmlDocument
            ' The hidden index from column 10 is used, not e.RowIndex. After a sort, the visible
            ' row number no longer matches the element's position.
            Dim tr As Integer = main.Rows(e.RowIndex).Cells(10).Value
            ' mainfile is reloaded on every click, so the dialog shows the file as it is now. It
            ' relies on the element order still matching the stored indexes.
            doc.Load(mainfile)
            Dim ElemList As XmlNodeList = doc.GetElementsByTagName("資料情報")
            'cellにデータを入力していく処理
            Dim i As Integer
            If ElemList(tr).SelectNodes("資料ファイル名").Count = 0 Then
                ' Each Form3 row splits its label across the first two cells, with the first
                ' character in cell 0 and the rest in cell 1. The value goes in cell 2.
                frm.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                frm.DataGridView2.Rows.Add("フ", "ァイル名", ElemList(tr)("資料ファイル名").InnerText)
            End If
            ' 資料副題 gets a row only when present, while the file name and the software get "-" when
            ' missing.
            If ElemList(tr).SelectNodes("資料副題").Count = 0 Then

            Else
                frm.DataGridView2.Rows.Add("資", "料副題", ElemList(tr)("資料副題").InnerText)
            End If
            If ElemList(tr).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                frm.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                frm.DataGridView2.Rows.Add("作", "成ソフトウェア名", ElemList(tr)("資料ファイル作成ソフトウェア名").InnerText)
            End If
            If ElemList(tr).SelectNodes("その他").Count = 0 Then

            Else
                frm.DataGridView2.Rows.Add("そ", "の他", "")
                ' RowCount minus one is used as the row just added, and that row is then colored
                ' as a section header.
                rowNum = frm.DataGridView2.RowCount
                With frm.DataGridView2
                    .Rows(rowNum - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowNum - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowNum - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                ' Only the first その他 element is read. Every 予備 child under it becomes its own row.
                If ElemList(tr).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then
                Else
                    frm.DataGridView2.Rows.Add("受", "注者説明文", ElemList(tr).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If
                If ElemList(tr).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                Else
                    For i = 0 To ElemList(tr).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        frm.DataGridView2.Rows.Add("予", "備", ElemList(tr).SelectNodes("その他").Item(0).SelectNodes("予備").Item(i).InnerText)
                    Next
                End If
            End If
            If ElemList(tr).SelectNodes("資料オリジナルファイル情報").Count = 0 Then

            Else
                frm.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                rowNum = frm.DataGridView2.RowCount
                With frm.DataGridView2
                    .Rows(rowNum - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowNum - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowNum - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                Dim k As String
                ' For each original-file entry, the code adds a numbered header row with a
                ' light-yellow value cell. It then adds file-name and software rows whose label
                ' cells are orange. For example, two entries give the headers "リジナルファイル 1" and
                ' "リジナルファイル 2".
                For i = 0 To ElemList(tr).SelectNodes("資料オリジナルファイル情報").Count - 1
                    k = (i + 1).ToString
                    frm.DataGridView2.Rows.Add("オ", "リジナルファイル " & k, "")
                    rowNum = frm.DataGridView2.RowCount
                    frm.DataGridView2(2, rowNum - 1).Style.BackColor = Color.LightYellow
                    frm.DataGridView2(2, rowNum - 1).Style.SelectionBackColor = Color.LightYellow

                    If ElemList(tr).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        frm.DataGridView2.Rows.Add("", "ファイル名", "-")
                        rowNum = frm.DataGridView2.RowCount
                        frm.DataGridView2(1, rowNum - 1).Style.BackColor = Color.Orange
                        frm.DataGridView2(1, rowNum - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        frm.DataGridView2.Rows.Add("", "ファイル名", ElemList(tr).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        rowNum = frm.DataGridView2.RowCount
                        frm.DataGridView2(1, rowNum - 1).Style.BackColor = Color.Orange
                        frm.DataGridView2(1, rowNum - 1).Style.SelectionBackColor = Color.Orange
                    End If
                    If ElemList(tr).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        frm.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        rowNum = frm.DataGridView2.RowCount
                        frm.DataGridView2(1, rowNum - 1).Style.BackColor = Color.Orange
                        frm.DataGridView2(1, rowNum - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        frm.DataGridView2.Rows.Add("", "作成ソフト", ElemList(tr).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        rowNum = frm.DataGridView2.RowCount
                        frm.DataGridView2(1, rowNum - 1).Style.BackColor = Color.Orange
                        frm.DataGridView2(1, rowNum - 1).Style.SelectionBackColor = Color.Orange
                    End If
                Next
            End If
            frm.Show() 'フォームを表示する
        End If

        'オリジナルで開くのプロシージャ
        'オリジナルで開くは詳細ファイルにおいてXML内の情報を表示。
        '表示されるのはファイル名、ソフトウェア、パス名。
        'パス名をダブルクリックでそのファイルを開く。
        If e.RowIndex >= 0 And dgv.Columns.Item(e.ColumnIndex).Name = "オリジナルで開く" Then
            Dim orf As New Form2()       '別フォームFormをインスタンス化する
            ' The original button is column 9, and 9 - 8 = 1 is the 資料名称 column, so Label3 shows
            ' the title.
            orf.Label3.Text = dgv.Item(e.ColumnIndex - 8, e.RowIndex).Value
            Dim opath, orign, orpath, gazou, ormat As String
            Dim doc2 As New XmlDocument
            Dim tr As Integer = main.Rows(e.RowIndex).Cells(10).Value
            doc2.Load(mainfile)
            Dim ElemList2 As XmlNodeList = doc2.GetElementsByTagName("資料情報")
            If ElemList2(tr).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                orf.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                Dim j As Integer
                For j = 0 To ElemList2(tr).SelectNodes("資料オリジナルファイル情報").Count - 1
                    ' The null-conditional operator and the two-argument If give "-" when an entry
                    ' has no 資料オリジナルファイル名. opath and orign both come from that same element.
                    opath = If(ElemList2(tr).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    orign = If(ElemList2(tr).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    ' The last three characters pick the display format. For example, "PLAN.XLS"
                    ' gives "EXCEL", while an unlisted extension such as "PDF" is shown unchanged.
                    ' For "-", Right returns "-" itself.
                    gazou = Microsoft.VisualBasic.Right(orign, 3)
                    Select Case gazou
                        Case "XLS"
                            ormat = "EXCEL"
                        Case "DOC"
                            ormat = "WORD"
                        Case "JTD"
                            ormat = "一太郎"
                        Case Else
                            ormat = gazou
                    End Select
                    ' The original files sit under an ORG subfolder. When root already ends in a
                    ' backslash, only "MAINT\ORG\" is appended, so no double backslash appears.
                    ' For example, root "D:\DATA\" with "A.DOC" gives "D:\DATA\MAINT\ORG\A.DOC".
                    If Dir(openfile) = "MAINT.XML" Then
                        orpath = root & "\ORG\" & orign
                    Else
                        If Microsoft.VisualBasic.Right(root, 1) = "\" Then
                            orpath = root & "MAINT\ORG\" & orign
                        Else
                            orpath = root & "\MAINT\ORG\" & orign
                        End If
                    End If
                    ' Each Form2 row holds the file name, the format label and the full path, in
                    ' that column order.
                    orf.DataGridView1.Rows.Add(opath, ormat, orpath)
                Next
            End If
            orf.Show()               'フォームを表示する
        End If
    End Sub
End Class
