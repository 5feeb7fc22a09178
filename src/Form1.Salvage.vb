' Loads a list of material entries from an XML file into a sortable grid inside TableLayoutPanel10
' and handles clicks on that grid. salvload reads every 資料情報 element of the file named by salvfile
' and writes one row per element. It stores each element's zero-based position in the hidden last
' column. The click handlers read that position and load the same file again to find the element,
' so the file must keep its element order between load and click. Link clicks open the listed
' file, the two buttons fill a new Form3 or Form2, and a right click stores a path in safile
' before showing ContextMenuStrip1; each file path is built from root, with or without a SALVAGE
' folder, depending on the name Dir returns for openfile.
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the XML file that salvload reads; the detail and original button handlers load it
    ''' again on every click.
    ''' </summary>
    Dim salvfile As String
    ''' <summary>
    ''' Set to salvfile only at the end of a load that found at least one entry, and then copied
    ''' into actcon.
    ''' </summary>
    Dim tlp10 As String
    ''' <summary>
    ''' Title label above the grid; a new one is created and added to the panel on every call of
    ''' salvload.
    ''' </summary>
    Private salvti As Label

    ''' <summary>
    ''' Expects salvfile to be set before the call. When the file has no 資料情報 elements the grid is
    ''' built but never added to the panel, and Button2, tlp10 and actcon are left as they were.
    ''' </summary>
    Private Sub salvload()
        Call tabsalv()
        ' From here on a runtime error skips only the failing statement and is not raised to the
        ' caller, so a missing or broken XML file does not stop the form.
        On Error Resume Next

        salvti = New Label
        With salvti
            .Size = New Size(480, 50)
            .Text = "発生材関係資料"
            .Font = New Font(15, 15)
            ' 添付するコントロールをクライアント領域に合わせる
            .Dock = DockStyle.Fill
            ' テキストの表示位置
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        TableLayoutPanel10.Controls.Add(salvti)

        tyu1 = New Label
        With tyu1
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            ' 添付するコントロールをクライアント領域に合わせる
            .Dock = DockStyle.Fill
            ' テキストの表示位置
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        TableLayoutPanel10.Controls.Add(tyu1)

        Dim doc As XmlDocument = New XmlDocument()
        ' Layout is suspended while controls are built; both exits below, the empty-list return
        ' and the normal end, resume it.
        Me.SuspendLayout()

        'salv.xmlの読み込み
        doc.Load(salvfile)
        ' GetElementsByTagName matches at any depth, so nested 資料情報 elements also become rows, in
        ' document order.
        Dim nodeList As XmlNodeList = doc.GetElementsByTagName("資料情報")

        ' A new grid is created on each call and assigned to salv, which the Handles clauses below
        ' use to attach the event handlers.
        salv = New System.Windows.Forms.DataGridView

        Dim colNo As DataGridViewTextBoxColumn
        Dim colLink As DataGridViewLinkColumn
        Dim colSize As DataGridViewTextBoxColumn
        Dim colFile As DataGridViewTextBoxColumn
        Dim colDai As DataGridViewTextBoxColumn
        Dim colSho As DataGridViewTextBoxColumn
        Dim colDateS As DataGridViewTextBoxColumn
        Dim colBu1 As DataGridViewButtonColumn
        Dim colBik As DataGridViewTextBoxColumn
        Dim colBu2 As DataGridViewButtonColumn
        Dim colNum2 As DataGridViewTextBoxColumn

        With salv
            ' Columns are added by position and all code below reads cells by index: 0 number, 1
            ' name link, 2 size, 3 hidden file name, 4 and 5 categories, 6 date, 7 detail button,
            ' 8 star marks, 9 original button, 10 hidden element index.
            .ColumnCount = 0
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single '列ヘッダーの下線を表示する
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan '列ヘッダー背景色
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter '列ヘッダー文字位置
            .RowTemplate.Height = 30
            .RowHeadersVisible = False
            .ColumnHeadersHeight = 25
            .BackgroundColor = Color.LightYellow
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue '行背景色の交互の色
            '行選択色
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
            ' 添付するコントロールをクライアント領域に合わせる
            .Dock = DockStyle.Fill
            .CurrentCell = Nothing
            .Margin = New Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3)

            .ScrollBars = ScrollBars.Both
            'ヘッダーとテキストボックスの値をコピー可能に
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            colNo = New DataGridViewTextBoxColumn
            With colNo
                .Name = "番号"
                ' Sorting by this column or by the date column reorders rows, which is why the
                ' handlers never use the row index to find the XML element.
                .SortMode = DataGridViewColumnSortMode.Automatic '自動ソート
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells 'テキストがすべて表示される
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colNo)

            colLink = New DataGridViewLinkColumn
            With colLink
                .Name = "資料名称"
                .SortMode = DataGridViewColumnSortMode.NotSortable 'ソートしない
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells 'テキストがすべて表示される
                'リンク設定
                .UseColumnTextForLinkValue = False
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colLink)

            colSize = New DataGridViewTextBoxColumn
            With colSize
                .Name = "ファイルサイズ"
                .Width = 85
                .SortMode = DataGridViewColumnSortMode.NotSortable 'ソートしない
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight ' テキストの位置
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colSize)

            colFile = New DataGridViewTextBoxColumn
            With colFile
                .Name = "ファイル名"
                '非表示
                .Visible = False
            End With
            salv.Columns.Add(colFile)

            colDai = New DataGridViewTextBoxColumn
            With colDai
                .Name = "大分類"
                .SortMode = DataGridViewColumnSortMode.NotSortable 'ソートしない
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells 'テキストがすべて表示される
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colDai)

            colSho = New DataGridViewTextBoxColumn
            With colSho
                .Name = "小分類"
                .SortMode = DataGridViewColumnSortMode.NotSortable 'ソートしない
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells 'テキストがすべて表示される
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colSho)

            colDateS = New DataGridViewTextBoxColumn
            With colDateS
                .Name = "資料作成日"
                .SortMode = DataGridViewColumnSortMode.Automatic '自動ソート
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells 'テキストがすべて表示される
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colDateS)

            colBu1 = New System.Windows.Forms.DataGridViewButtonColumn
            With colBu1
                .Name = "詳細情報表示"
                ' The buttons show the column Text on every row rather than a cell value.
                .UseColumnTextForButtonValue = True
                .Text = "詳細情報"
                .Width = 85
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colBu1)

            colBik = New DataGridViewTextBoxColumn
            With colBik
                .Name = "詳細"
                .Width = 50
                .SortMode = DataGridViewColumnSortMode.NotSortable 'ソートしない
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colBik)

            colBu2 = New DataGridViewButtonColumn
            With colBu2
                .Name = "オリジナルで開く"
                .UseColumnTextForButtonValue = True
                .Text = "オリジナル"
                .Width = 85
                '選択時の色
                .DefaultCellStyle.SelectionBackColor = Color.White
                .DefaultCellStyle.SelectionForeColor = Color.Black
            End With
            salv.Columns.Add(colBu2)

            colNum2 = New DataGridViewTextBoxColumn
            With colNum2
                ' Holds the element index; it shares the name 番号 with column 0, so the code
                ' reaches it only by index 10.
                .Name = "番号"
                .Visible = False
            End With
            salv.Columns.Add(colNum2)

        End With

        If nodeList.Count = 0 Then
            Me.ResumeLayout(False)
            Return
        End If

        'DataGridView1に書き込み
        Dim i As Integer
        For i = 0 To nodeList.Count - 1
            salv.Rows.Add()

            '番号の書き込み
            salv.Rows(i).Cells(0).Value = i + 1

            '資料名称の書き込み
            '資料名称がなかった場合
            If nodeList(i).SelectNodes("資料名称").Count = 0 Then
                salv.Rows(i).Cells(1).Value = "-"
            Else
                ' The indexer returns the first 資料名称 child; SelectNodes above counts direct
                ' children only, so a name nested deeper counts as missing and shows "-".
                salv.Rows(i).Cells(1).Value = nodeList(i)("資料名称").InnerText
            End If

            'ファイル名の書き込み
            '資料ファイル名がなかった場合
            If nodeList(i).SelectNodes("資料ファイル名").Count = 0 Then
                ' The "-" placeholder becomes the file name used in the size path below.
                salv.Rows(i).Cells(3).Value = "-"
            Else
                salv.Rows(i).Cells(3).Value = nodeList(i)("資料ファイル名").InnerText
            End If

            'ここからファイルサイズの取得
            'vbDirectoryであればSALVAGEファイル同様の扱いだが、フォルダ名を変更される場合が考えられるので
            Dim d As String
            ' Dir returns the name of openfile when it exists as a normal file; when that name is
            ' SALVAGE.XML the listed files are taken to sit beside it in root, otherwise in
            ' root\SALVAGE. The same test is repeated in every handler, so they must change
            ' together.
            If (Dir(openfile, vbNormal) = "SALVAGE.XML") Then
                d = root + "\" + CStr(salv.Rows(i).Cells(3).Value)
            Else
                d = root + "\SALVAGE\" + CStr(salv.Rows(i).Cells(3).Value)
            End If
            ' Length is read from this FileInfo only after File.Exists has confirmed the path.
            Dim fi As New System.IO.FileInfo(d)

            Dim len As Long  'ファイルの大きさを表すデータ型
            Dim kbsize As Double
            'ファイルの存在チェック
            If System.IO.File.Exists(d) Then
                'ファイルの大きさ（byte）を取得する
                len = fi.Length
                ' Sizes are divided by 1000, not 1024, so 1,234,567 bytes gives 1234.567 and shows
                ' as "1,235 KB". A file under 500 bytes rounds to zero and shows "0 KB".
                kbsize = len / 1000
                '単位(変えたい場合は修正)
                '(kbsize = len / 1000, #,0は桁区切りカンマを表示、KBは単位)
                salv.Rows(i).Cells(2).Value = Format(kbsize, "#,0") + " KB"
            Else
                salv.Rows(i).Cells(2).Value = "-"
            End If

            '資料大分類の書き込み
            If nodeList(i).SelectNodes("資料大分類").Count = 0 Then
                salv.Rows(i).Cells(4).Value = "-"
            Else
                salv.Rows(i).Cells(4).Value = nodeList(i)("資料大分類").InnerText
            End If

            '資料小分類の書き込み
            If nodeList(i).SelectNodes("資料小分類").Count = 0 Then
                salv.Rows(i).Cells(5).Value = "-"
            Else
                salv.Rows(i).Cells(5).Value = nodeList(i)("資料小分類").InnerText
            End If

            '資料作成日の書き込み
            If nodeList(i).SelectNodes("資料作成日").Count = 0 Then
                salv.Rows(i).Cells(6).Value = "-"
            Else
                salv.Rows(i).Cells(6).Value = nodeList(i)("資料作成日").InnerText
            End If

            'その他、オリジナルファイルのあり/なしによって詳細欄の表記を変える
            If Not nodeList(i).SelectNodes("その他").Count = 0 Then
                ' Cell 8 gets ☆ for a その他 child, ★ for an original-file child, "☆ ★" for both and
                ' an empty string for neither, matching the legend in tyu1.
                If Not nodeList(i).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                    salv.Rows(i).Cells(8).Value = "☆ ★"
                Else
                    salv.Rows(i).Cells(8).Value = "☆"
                End If
            Else
                If Not nodeList(i).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                    salv.Rows(i).Cells(8).Value = "★"
                Else
                    salv.Rows(i).Cells(8).Value = ""
                End If
            End If

            ' Zero-based position of this element in nodeList, while cell 0 shows i + 1; the click
            ' handlers index the reloaded node list with it, so it stays correct after the user
            ' sorts.
            salv.Rows(i).Cells(10).Value = i

        Next i

        TableLayoutPanel10.Controls.Add(salv)

        '選択を外す
        Me.ResumeLayout(False)
        ' Focus moves to the panel so the grid starts without a selected cell.
        TableLayoutPanel10.Select()

        'Form1のボタン2（オリジナルで開くのボタン）表示
        Button2.Visible = True
        tlp10 = salvfile
        actcon = tlp10
    End Sub

    ''' <summary>
    ''' Header cells (row or column index -1) keep default painting. For every data cell the focus
    ''' rectangle is left out of the painted parts, and Handled stops the grid from painting the
    ''' cell again.
    ''' </summary>
    Public Sub salv_CellPainting(ByVal sender As System.Object, _
                            ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) _
                            Handles salv.CellPainting

        'CellContentがないセル以外ならば
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            'フォーカス枠以外を描画するようにする
            Dim paintParts As DataGridViewPaintParts = _
                e.PaintParts And Not DataGridViewPaintParts.Focus

            '描画する
            e.Paint(e.ClipBounds, paintParts)

            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Three independent cases chosen by column name; each requires RowIndex &gt;= 0, so clicks on
    ''' the header row do nothing.
    ''' </summary>
    Private Sub salv_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles salv.CellContentClick
        Dim datasalv As DataGridView = DirectCast(sender, DataGridView)

        '資料名称クリック
        If (e.RowIndex >= 0 And datasalv.Columns(e.ColumnIndex).Name = "資料名称") Then
            Dim clpath As String
            Dim cldir As String
            Dim clfile As String
            '資料名称をクリックした時リンク先へジャンプ
            clfile = CType(datasalv.Item(e.ColumnIndex + 2, e.RowIndex).Value, String)

            If (Dir(openfile, vbNormal) = "SALVAGE.XML") Then
                cldir = root + "\"
            Else
                cldir = root + "\SALVAGE\"
            End If
            ' clfile comes from hidden column 3 (link column 1 plus 2); the "-" placeholder gives
            ' a path that then goes through the same existence check.
            clpath = cldir + clfile

            ' IsPathUnder rejects names that resolve outside cldir, such as "..\other.pdf", and
            ' those get the not-found message instead of being opened.
            If IsPathUnder(cldir, clpath) AndAlso System.IO.File.Exists(clpath) Then
                Try
                    ' Opens the file with the program associated with it; any exception, such as
                    ' no association, shows the cannot-open message.
                    System.Diagnostics.Process.Start(clpath)
                Catch ex As Exception
                    MsgBox("このファイルは開けません。", vbInformation, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", vbInformation, "ファイルを開く")
            End If
        End If

        '詳細ボタン押下時
        If (e.RowIndex >= 0 And datasalv.Columns(e.ColumnIndex).Name = "詳細情報表示") Then
            Dim min3 As Integer
            Dim num3 As Integer

            Dim f3 As Form3 = New Form3
            ' Column 7 minus 6 is column 1, the material name.
            f3.Label1.Text = "資料名称：" + datasalv.Item(e.ColumnIndex - 6, e.RowIndex).Value

            Dim doc3 As XmlDocument = New XmlDocument()
            ' Element position from hidden column 10, not e.RowIndex, so the right element is
            ' found after sorting.
            num3 = CType(salv.Rows(e.RowIndex).Cells(10).Value, Integer)

            'salv.xmlの読み込み
            doc3.Load(salvfile)
            ' The file is read again on every click, so num3 points to the right element only if
            ' the order of 資料情報 elements has not changed since salvload.
            Dim nodeList3 As XmlNodeList = doc3.GetElementsByTagName("資料情報")

            'DataGridView2に書き込み
            'ファイル名がなかった場合
            If nodeList3(num3).SelectNodes("資料ファイル名").Count = 0 Then
                ' Each row splits its label across the first two columns, first character then the
                ' rest, with the value in the third.
                f3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                f3.DataGridView2.Rows.Add("フ", "ァイル名", nodeList3(num3)("資料ファイル名").InnerText)
            End If

            '資料副題がなかった場合
            If nodeList3(num3).SelectNodes("資料副題").Count = 0 Then
            Else
                ' The subtitle row is added only when the element is present; no "-" row is
                ' written for it.
                f3.DataGridView2.Rows.Add("資", "料副題", nodeList3(num3)("資料副題").InnerText)
            End If

            '作成ソフトがなかった場合
            If nodeList3(num3).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                f3.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                f3.DataGridView2.Rows.Add("作", "成ソフトウェア名", nodeList3(num3)("資料ファイル作成ソフトウェア名").InnerText)
            End If

            'その他があった場合 
            If nodeList3(num3).SelectNodes("その他").Count = 0 Then

            Else
                f3.DataGridView2.Rows.Add("そ", "の他", "")
                '行色
                min3 = f3.DataGridView2.RowCount
                ' min3 - 1 is taken as the row just added; the same RowCount step follows every
                ' colored row below.
                With f3.DataGridView2
                    .Rows(min3 - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(min3 - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(min3 - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With

                '受注者説明文
                If nodeList3(num3).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then

                Else
                    ' Only the first その他 element and its first 受注者説明文 child are read.
                    f3.DataGridView2.Rows.Add("受", "注者説明文", nodeList3(num3).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If

                '予備があった場合
                If nodeList3(num3).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                Else
                    For n As Integer = 0 To nodeList3(num3).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        ' Each 予備 under the first その他 gets its own row, in document order.
                        f3.DataGridView2.Rows.Add("予", "備", nodeList3(num3).SelectNodes("その他").Item(0).SelectNodes("予備").Item(n).InnerText)
                    Next n
                End If
            End If

            '資料オリジナルファイル情報があった場合
            If nodeList3(num3).SelectNodes("資料オリジナルファイル情報").Count = 0 Then

            Else
                f3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                min3 = f3.DataGridView2.RowCount
                With f3.DataGridView2
                    .Rows(min3 - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(min3 - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(min3 - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                'List定義
                Dim listnum3 As String
                'オリジナルファイル情報(1)～のループ
                For listn3 As Integer = 0 To nodeList3(num3).SelectNodes("資料オリジナルファイル情報").Count - 1
                    '表示番号
                    Dim ln3 As Integer
                    ln3 = listn3 + 1
                    'ln3の数字をlistnum3に代入
                    listnum3 = ln3.ToString()

                    ' Entries are numbered from 1, so the third 資料オリジナルファイル情報 shows as "リジナルファイル
                    ' 3".
                    f3.DataGridView2.Rows.Add("オ", "リジナルファイル " + listnum3, "")

                    min3 = f3.DataGridView2.RowCount
                    f3.DataGridView2.Item(2, min3 - 1).Style.BackColor = Color.LightYellow
                    f3.DataGridView2.Item(2, min3 - 1).Style.SelectionBackColor = Color.LightYellow

                    'ファイル名
                    If nodeList3(num3).SelectNodes("資料オリジナルファイル情報").Item(listn3).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        ' The file name and software rows under each entry get an orange column 1,
                        ' whether the value is present or "-".
                        f3.DataGridView2.Rows.Add("", "ファイル名", "-")
                        min3 = f3.DataGridView2.RowCount
                        f3.DataGridView2.Item(1, min3 - 1).Style.BackColor = Color.Orange
                        f3.DataGridView2.Item(1, min3 - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        f3.DataGridView2.Rows.Add("", "ファイル名", nodeList3(num3).SelectNodes("資料オリジナルファイル情報").Item(listn3).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        min3 = f3.DataGridView2.RowCount
                        f3.DataGridView2.Item(1, min3 - 1).Style.BackColor = Color.Orange
                        f3.DataGridView2.Item(1, min3 - 1).Style.SelectionBackColor = Color.Orange
                    End If
                    '作成ソフト
                    If nodeList3(num3).SelectNodes("資料オリジナルファイル情報").Item(listn3).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        f3.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        min3 = f3.DataGridView2.RowCount
                        f3.DataGridView2.Item(1, min3 - 1).Style.BackColor = Color.Orange
                        f3.DataGridView2.Item(1, min3 - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        f3.DataGridView2.Rows.Add("", "作成ソフト", nodeList3(num3).SelectNodes("資料オリジナルファイル情報").Item(listn3).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        min3 = f3.DataGridView2.RowCount
                        f3.DataGridView2.Item(1, min3 - 1).Style.BackColor = Color.Orange
                        f3.DataGridView2.Item(1, min3 - 1).Style.SelectionBackColor = Color.Orange
                    End If
                Next listn3
            End If

            ' Show is not modal, and every click creates a new Form3.
            f3.Show()

        End If

        'オリジナルファイルボタン押下時
        If (e.RowIndex >= 0 And datasalv.Columns(e.ColumnIndex).Name = "オリジナルで開く") Then
            Dim num2 As Integer

            Dim f2 As New Form2
            ' Column 9 minus 8 is column 1, the material name.
            f2.Label3.Text = CType(datasalv.Item(e.ColumnIndex - 8, e.RowIndex).Value, String)

            Dim doc2 As XmlDocument = New XmlDocument()
            num2 = CType(salv.Rows(e.RowIndex).Cells(10).Value, Integer)

            'salv.xmlの読み込み
            doc2.Load(salvfile)
            Dim nodeList2 As XmlNodeList = doc2.GetElementsByTagName("資料情報")

            'オリジナルファイル情報がなかった場合
            If nodeList2(num2).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                ' One placeholder row when the element has no original-file entries.
                f2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                '番号
                For p As Integer = 0 To nodeList2(num2).SelectNodes("資料オリジナルファイル情報").Count - 1

                    'オリジナルファイル名
                    Dim OfilName As String
                    ' ?. yields Nothing when the entry has no 資料オリジナルファイル名 child, and If then
                    ' supplies "-".
                    OfilName = If(nodeList2(num2).SelectNodes("資料オリジナルファイル情報").Item(p).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    'ファイル名の拡張子抜き取り
                    Dim ex As String = Microsoft.VisualBasic.Right(OfilName, 3)
                    Dim ret1 As String
                    ' The last three characters act as the extension: "REPORT.XLS" gives "XLS" and
                    ' shows EXCEL, "MEMO.DOCX" gives "OCX" shown as is, and "-" stays "-".
                    Select Case ex
                        Case "XLS"
                            ret1 = "EXCEL"
                        Case "DOC"
                            ret1 = "WORD"
                        Case "JTD"
                            ret1 = "一太郎"
                        Case Else
                            ret1 = ex
                    End Select
                    'オリジナルファイルのフォルダパス
                    Dim ofile As String
                    If (Dir(openfile, vbNormal) = "SALVAGE.XML") Then
                        ofile = root + "\ORG\" + OfilName
                    Else
                        ' Only this branch checks for a trailing backslash: root "C:\data\" gives
                        ' "C:\data\SALVAGE\ORG\" rather than a doubled separator.
                        If Microsoft.VisualBasic.Right(root, 1) = "\" Then
                            ofile = root + "SALVAGE\ORG\" + OfilName
                        Else
                            ofile = root + "\SALVAGE\ORG\" + OfilName
                        End If
                    End If
                    'ファイル名,拡張子,オリジナルのフォルダパス
                    f2.DataGridView1.Rows.Add(OfilName, ret1, ofile)
                Next p
            End If
            ' Each row holds name, kind and full path; Show is not modal and every click creates a
            ' new Form2.
            f2.Show()

        End If
    End Sub

    Private Sub salv_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles salv.CellMouseClick
        ' safile is cleared on every click of any mouse button, so a path from an earlier right
        ' click is not kept.
        safile = ""
        Dim datasalv As DataGridView = DirectCast(sender, DataGridView)
        'マウスの右ボタンが押された時
        If e.Button = MouseButtons.Right Then
            '資料名称のセルが押されたのかを調べる
            If (e.RowIndex >= 0 And datasalv.Columns(e.ColumnIndex).Name = "資料名称") Then
                ' This local hides the salvfile field, which keeps the XML path; here it holds the
                ' listed file name from column 3.
                Dim salvfile As String
                Dim sadir As String
                salvfile = CType(datasalv.Item(e.ColumnIndex + 2, e.RowIndex).Value, String)

                If (Dir(openfile, vbNormal) = "SALVAGE.XML") Then
                    sadir = root + "\"
                Else
                    sadir = root + "\SALVAGE\"
                End If
                ' When the name resolves outside sadir, safile stays empty but the menu is still
                ' shown.
                If IsPathUnder(sadir, sadir + salvfile) Then
                    safile = sadir + salvfile
                End If

                '【印刷】メニュー項目を表示する
                ContextMenuStrip1.Show(Control.MousePosition)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when target, after full path resolution, lies inside baseDir.
    ''' </summary>
    Private Function IsPathUnder(ByVal baseDir As String, ByVal target As String) As Boolean
        Try
            Dim basePath As String = System.IO.Path.GetFullPath(baseDir)
            ' The trailing separator keeps a sibling such as "...\SALVAGE2\x" from passing the
            ' prefix test for "...\SALVAGE".
            If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then basePath += System.IO.Path.DirectorySeparatorChar
            ' Case-insensitive ordinal match; ".." segments are resolved first, so "base\..\x"
            ' fails.
            Return System.IO.Path.GetFullPath(target).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch
            ' Any exception from GetFullPath, such as invalid characters or a null argument,
            ' counts as outside.
            Return False
        End Try
    End Function

End Class
