' Builds a read-only grid listing every 資料情報 element of the XML file named by procfile, places it
' in TableLayoutPanel8 under two labels, and handles painting and clicks in that grid. procload
' reads the XML once and fills one row per element. A hidden column keeps each row's element
' index, so the click handler can reload procfile and reach the same element, whether it opens the
' file, fills Form3 with details or fills Form2 with the original-file list. File paths are built
' from root, with a PROCESS subfolder unless openfile's name is PROCESS.XML, so procfile, root and
' openfile must be set before procload runs or a cell is clicked.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'root名

    'xml名
    Dim procfile As String

    'タブコントロ＝ル名
    Dim tlp8 As String

    '工程表示ラベル
    Dim procti As Label
    'gridview
    Private WithEvents proc As DataGridView

    ''' <summary>
    ''' Lays out the title label and the legend label first, then the grid with its eleven columns
    ''' in a fixed order. Later code uses column positions 0 to 10 by number, both here and in
    ''' proc_CellContentClick, so adding or reordering columns shifts every such index.
    ''' </summary>
    Private Sub procload()
        Call tabproc()

        ' From here on, any runtime error in this Sub is skipped and execution carries on at the
        ' next statement, so a failure part-way leaves whatever was already added to the panel in
        ' place.
        On Error Resume Next

        'Label追加
        procti = New Label
        With procti
            .Size = New Size(480, 50)
            .Text = "施工関係資料"
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.TableLayoutPanel8.Controls.Add(procti)

        tyu1 = New Label
        With tyu1
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        Me.TableLayoutPanel8.Controls.Add(tyu1)

        'xmlデータ読み込み
        Dim xmlDoc As New System.Xml.XmlDocument()
        ' With no resolver, Load does not fetch external DTDs or entities that the file refers to;
        ' the click handler sets the same option when it reloads the file.
        xmlDoc.XmlResolver = Nothing
        ' Layout is suspended while controls are built; both exit paths below call
        ' ResumeLayout(False), so an early return does not leave layout suspended.
        SuspendLayout()
        xmlDoc.Load(procfile)
        ' GetElementsByTagName returns the 資料情報 elements at any depth in document order. A
        ' position in this list is what column 10 stores, and the click handler reads the file
        ' again and indexes the same list with it.
        Dim node As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("資料情報")

        Dim datafor As Integer

        'gridview実行
        proc = New DataGridView
        '基本的なプロパティの設定
        With proc
            ' Starts with no columns, so the Columns.Add calls below set the indices: 0 number, 1
            ' name link, 2 size, 3 hidden file name, 4 and 5 categories, 6 date, 7 details button,
            ' 8 marks, 9 original button, 10 hidden element index.
            .ColumnCount = 0                                                   '列数
            .ColumnHeadersBorderStyle =
                DataGridViewHeaderBorderStyle.Single                            'ヘッダーの枠
            .ColumnHeadersDefaultCellStyle.BackColor =
                Color.LightCyan                                           '見出しの背景色
            .ColumnHeadersDefaultCellStyle.Alignment =
                DataGridViewContentAlignment.MiddleCenter                 '見出しのテキスト配置
            .RowTemplate.Height = 30                                            '行の高さ
            .RowHeadersVisible = False                                      '行ヘッダーの表示指定
            .ColumnHeadersHeight = 25                                        '列ヘッダーの高さ
            .BackgroundColor = Color.LightYellow                           'DataGridView自体の背景色
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue   '背景色(行)
            .AlternatingRowsDefaultCellStyle.SelectionBackColor =
                Color.AliceBlue                       '背景色(代替)
            .AlternatingRowsDefaultCellStyle.SelectionForeColor =
                Color.Black                           '前景色(代替)
            .BorderStyle = BorderStyle.None                                   'セルの境界線
            .GridColor = Color.Black　　　　　　　　　　                   　 '格子の色
            .AllowUserToAddRows = False                                     '行追加
            .AllowUserToDeleteRows = False                                  '行削除
            .AllowUserToResizeColumns = False                               '列幅のサイズ変更
            .AllowUserToResizeRows = False                                  '行の高さのサイズ変更
            .ColumnHeadersHeightSizeMode =
                DataGridViewColumnHeadersHeightSizeMode.DisableResizing     '列ヘッダーの高さ変更
            .ReadOnly = True                                                '読み取り専用
            .Dock = DockStyle.Fill                                          'ドッキング
            .CurrentCell = Nothing                                          '初期フォーカス無し
            .Margin = New Padding(20, 0, 10, 10)                            'マージン
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3)         'パディング
            .ScrollBars = ScrollBars.Both
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText    'ヘッダー以外テキストコピー可能
        End With

        '列作成
        Dim proc1 As New DataGridViewTextBoxColumn  '資料番号
        With proc1
            .Name = "番号"
            .SortMode = DataGridViewColumnSortMode.Automatic     '昇降ソート可能
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells '幅自動設定
            .DefaultCellStyle.SelectionBackColor = Color.White　　　　　　　　  '背景色(全体)
            .DefaultCellStyle.SelectionForeColor = Color.Black　　　　　　　　   '前景色(全体)

        End With
        proc.Columns.Add(proc1)

        ' Column 1 is the only link column, and the click handler watches for clicks in it by the
        ' name 資料名称.
        Dim proc2 As New DataGridViewLinkColumn  '資料名称
        With proc2
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable     '昇降ソート不可
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells '幅自動設定
            ' With this set to False, each link cell shows its own value, the material name,
            ' rather than one shared column text.
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White　　　　　　　　  '背景色(全体)
            .DefaultCellStyle.SelectionForeColor = Color.Black　　　　　　　　   '前景色(全体)

        End With
        proc.Columns.Add(proc2)

        Dim proc3 As New DataGridViewTextBoxColumn  'ファイルサイズ
        With proc3
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable     '昇降ソート不可
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight     '右寄せ
            .DefaultCellStyle.SelectionBackColor = Color.White　　　　　　　　  '背景色(全体)
            .DefaultCellStyle.SelectionForeColor = Color.Black　　　　　　　　   '前景色(全体)
        End With
        proc.Columns.Add(proc3)

        ' Column 3 holds the file name out of sight; the click handler reaches it as two columns
        ' to the right of the name link.
        Dim proc4 As New DataGridViewTextBoxColumn  'ファイル名
        With proc4
            .Name = "ファイル名"
            .Visible = False                           'ファイル名非表示

        End With
        proc.Columns.Add(proc4)

        Dim proc5 As New DataGridViewTextBoxColumn  '大分類
        With proc5
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable     '昇降ソート不可
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells '幅自動設定
            .DefaultCellStyle.SelectionBackColor = Color.White　　　　　　　　  '背景色(全体)
            .DefaultCellStyle.SelectionForeColor = Color.Black　　　　　　　　   '前景色(全体)
        End With
        proc.Columns.Add(proc5)

        Dim proc6 As New DataGridViewTextBoxColumn  '小分類
        With proc6
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable     '昇降ソート不可
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells '幅自動設定
            .DefaultCellStyle.SelectionBackColor = Color.White　　　　　　　　  '背景色(全体)
            .DefaultCellStyle.SelectionForeColor = Color.Black　　　　　　　　   '前景色(全体)
        End With
        proc.Columns.Add(proc6)

        Dim proc7 As New DataGridViewTextBoxColumn  '資料作成日
        With proc7
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic     '昇降ソート可能
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells '幅自動設定
            .DefaultCellStyle.SelectionBackColor = Color.White　　　　　　　　  '背景色(全体)
            .DefaultCellStyle.SelectionForeColor = Color.Black　　　　　　　　   '前景色(全体)
        End With
        proc.Columns.Add(proc7)

        ' Column 7 shows the same caption on every row; a click in it reads the name from column
        ' 1, six columns to its left.
        Dim proc8 As New DataGridViewButtonColumn    '詳細情報表示画面
        With proc8
            .Name = "詳細情報表示"
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        proc.Columns.Add(proc8)

        Dim proc9 As New DataGridViewTextBoxColumn    '詳細
        With proc9
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable     '昇降ソート不可
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        proc.Columns.Add(proc9)


        ' Column 9 likewise reads the name from column 1, eight columns to its left.
        Dim proc10 As New DataGridViewButtonColumn    'オリジナルで開く
        With proc10
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        proc.Columns.Add(proc10)

        ' Column 10 keeps the zero-based position of the row's 資料情報 element. Rows may be sorted by
        ' column 0 or 6, so the click handler reads this cell instead of relying on the row index.
        Dim proc11 As New DataGridViewTextBoxColumn    'xmlノードの数字
        With proc11
            .Name = "番号"
            .Visible = False
        End With
        proc.Columns.Add(proc11)

        '読みだした資料数がゼロのときに終了
        If node.Count = 0 Then
            Me.ResumeLayout(False)
            Exit Sub
        End If

        'セルに値の挿入
        For datafor = 0 To node.Count - 1
            ' The grid starts with no rows and new rows are added at the end, so right after this
            ' Add the new row is row datafor.
            proc.Rows.Add()

            ' Shown numbers are 1-based, so the first element gets 1.
            proc.Rows(datafor).Cells(0).Value = datafor + 1

            ' A missing child element shows "-". When the element is present, the default indexer
            ' on the node returns its first child element with that name.
            If node(datafor).SelectNodes("資料名称").Count = 0 Then
                proc.Rows(datafor).Cells(1).Value = "-"
            Else
                proc.Rows(datafor).Cells(1).Value = node(datafor)("資料名称").InnerText
            End If
            If node(datafor).SelectNodes("資料ファイル名").Count = 0 Then
                proc.Rows(datafor).Cells(3).Value = "-"
            Else
                proc.Rows(datafor).Cells(3).Value = node(datafor)("資料ファイル名").InnerText
            End If

            'ファイルサイズ取得
            Dim fileNameWithPath As String
            ' Dir returns only the file-name part of openfile. When that is PROCESS.XML, the
            ' material files sit directly under root; otherwise they sit under root\PROCESS. With
            ' root "D:\data" and a file name "a.pdf", this gives "D:\data\a.pdf" or
            ' "D:\data\PROCESS\a.pdf".
            If Dir(openfile) = "PROCESS.XML" Then

                ' When the file name cell is "-", the path ends in "-", and the existence check
                ' below decides the size text.
                fileNameWithPath = root + "\" + proc.Rows(datafor).Cells(3).Value
            Else
                fileNameWithPath = root + "\PROCESS\" + proc.Rows(datafor).Cells(3).Value
            End If
            Dim fi As New System.IO.FileInfo(fileNameWithPath)   '　パスからファイルのサイズを得る
            ' The FileInfo is made before this check, but its Length is read only when the file
            ' exists; otherwise the size cell shows "-".
            If System.IO.File.Exists(fileNameWithPath) Then
                Dim byteLength As Long = fi.Length
                Dim k As Double
                ' Decimal kilobytes rounded to whole numbers: 2,345,678 bytes gives 2345.678 and
                ' shows "2,346 KB". Anything under 500 bytes rounds to 0 and shows "0 KB".
                k = byteLength / 1000
                proc.Rows(datafor).Cells(2).Value = Format$(k, "#,0") & " KB"
            Else
                proc.Rows(datafor).Cells(2).Value = "-"
            End If

            If node(datafor).SelectNodes("資料大分類").Count = 0 Then
                proc.Rows(datafor).Cells(4).Value = "-"
            Else
                proc.Rows(datafor).Cells(4).Value = node(datafor)("資料大分類").InnerText
            End If
            If node(datafor).SelectNodes("資料小分類").Count = 0 Then
                proc.Rows(datafor).Cells(5).Value = "-"
            Else
                proc.Rows(datafor).Cells(5).Value = node(datafor)("資料小分類").InnerText
            End If
            If node(datafor).SelectNodes("資料作成日").Count = 0 Then
                proc.Rows(datafor).Cells(6).Value = "-"
            Else
                proc.Rows(datafor).Cells(6).Value = node(datafor)("資料作成日").InnerText
            End If
            '詳細表示
            If node(datafor).SelectNodes("その他").Count <> 0 Then
                If node(datafor).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    proc.Rows(datafor).Cells(8).Value = "☆ " & "★"
                Else
                    proc.Rows(datafor).Cells(8).Value = "☆"
                End If
            Else
                If node(datafor).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    proc.Rows(datafor).Cells(8).Value = "★"
                Else
                    proc.Rows(datafor).Cells(8).Value = ""
                End If
            End If

            '番号
            proc.Rows(datafor).Cells(10).Value = datafor

        Next
        'タブにdatagrivviewを張り付け
        Me.TableLayoutPanel8.Controls.Add(proc)
        ' Passing False resumes layout without forcing an immediate layout pass.
        Me.ResumeLayout(False)
        Me.TableLayoutPanel8.Select()

        '詳細表示ボタン用コントロール
        Button2.Visible = True

        'タブコントロール用
        tlp8 = procfile

        ' tlp8 and actcon are both set to the path of the XML file just loaded.
        actcon = tlp8

    End Sub

    'パスがフォルダ内に収まっているか確認
    Private Function IsPathInFolder(ByVal folder As String, ByVal target As String) As Boolean
        ' Compares absolute paths. Both inputs go through GetFullPath, which resolves ".." and "."
        ' segments. Any exception from that step, such as an invalid path, is caught and gives
        ' False.
        Try
            Dim basePath As String = System.IO.Path.GetFullPath(folder)
            ' Ending the base path with a separator keeps a sibling folder from matching by
            ' prefix. For example, "D:\r\PROCESS" becomes "D:\r\PROCESS\", so
            ' "D:\r\PROCESS2\a.pdf" does not match.
            If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                basePath &= System.IO.Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = System.IO.Path.GetFullPath(target)
            ' The prefix test ignores case with an ordinal comparison, so "d:\R\PROCESS\x" counts
            ' as inside "D:\r\PROCESS\".
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    '工程_セルの書式設定（細部）
    Public Sub proc_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles proc.CellPainting

        ' Only body cells are painted here; header cells, which have index -1, keep the default
        ' painting.
        If (e.ColumnIndex >= 0) And (e.RowIndex >= 0) Then

            'セルの値をクリック時にもつけたままへ
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus

            'フォーカス枠を除いてセルを描画
            e.Paint(e.ClipBounds, paintParts)

            ' Setting Handled stops the grid from painting the cell again itself, which would
            ' bring the focus frame back.
            e.Handled = True
        End If
    End Sub


    '工程_リンクをクリックしたときに起こる処理、xmlデータを基にデータを表示
    Private Sub proc_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles proc.CellContentClick

        Dim dgv As DataGridView = DirectCast(sender, DataGridView)

        '資料名称をクリックするとファイルを開く
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then

            Dim celldata As String
            ' Column 1 plus 2 is hidden column 3, the file name stored in the row, so the name
            ' comes from the grid and not from the XML.
            celldata = dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value()

            Dim readfilename As String
            Dim readfolder As String

            ' Chooses the folder by the same PROCESS.XML rule used for the size lookup in
            ' procload, so the file opened matches the file whose size was shown.
            If Dir(openfile) = "PROCESS.XML" Then
                readfolder = root & "\"
            Else
                readfolder = root & "\PROCESS\"
            End If
            readfilename = readfolder & celldata
            ' A name that resolves outside readfolder, such as "..\x.pdf", gets a message and is
            ' not opened. A "-" name passes this check and ends up in the not-exists branch.
            If Not IsPathInFolder(readfolder, readfilename) Then
                MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
            ElseIf System.IO.File.Exists(readfilename) Then
                Try
                    ' Any exception from Process.Start is caught and reported with the same
                    ' message as the folder check.
                    System.Diagnostics.Process.Start(readfilename)
                Catch ex As Exception
                    'エラーが発生したとき
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If
        End If


        ' Fills a new Form3 for the row. Each DataGridView2 row takes the first character of its
        ' label in the first cell, the rest of the label in the second cell and the value in the
        ' third.
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "詳細情報表示" Then

            Dim f As New Form3

            ' Column 7 minus 6 is column 1, the material name.
            f.Label1.Text = "資料名称：" + dgv.Item(e.ColumnIndex - 6, e.RowIndex).Value()

            'xmlデータ取得
            Dim xmlDoc As New System.Xml.XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim seleno As Integer
            ' The stored index is looked up in a fresh read of procfile, so the details reflect
            ' the file as it is at click time.
            seleno = proc.Rows(e.RowIndex).Cells(10).Value
            xmlDoc.Load(procfile)
            Dim node As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("資料情報")

            Dim fyou As Integer

            'gridviewに要素挿入

            If node(seleno).SelectNodes("資料ファイル名").Count = 0 Then
                f.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                f.DataGridView2.Rows.Add("フ", "ァイル名", node(seleno)("資料ファイル名").InnerText)
            End If

            ' The subtitle row is added only when the element exists; there is no "-" row for it.
            If node(seleno).SelectNodes("資料副題").Count = 0 Then
            Else
                f.DataGridView2.Rows.Add("資", "料副題", node(seleno)("資料副題").InnerText)
            End If

            If node(seleno).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                f.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                f.DataGridView2.Rows.Add("作", "成ソフトウェア名", node(seleno)("資料ファイル作成ソフトウェア名").InnerText)
            End If

            ' A SeaShell-shaded header row starts the その他 section. fyou - 1 is taken as the index
            ' of the row just added.
            If node(seleno).SelectNodes("その他").Count = 0 Then
            Else
                f.DataGridView2.Rows.Add("そ", "の他", "")
                fyou = f.DataGridView2.RowCount
                With f.DataGridView2
                    .Rows(fyou - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(fyou - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(fyou - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With

                ' Only the first その他 child is read, and for 受注者説明文 only its first match.
                If node(seleno).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then
                Else
                    f.DataGridView2.Rows.Add("受", "注者説明文", node(seleno).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If

                If node(seleno).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                Else
                    ' Each 予備 child under the first その他 gets its own row, in document order.
                    For ynedkbl As Integer = 0 To node(seleno).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1

                        f.DataGridView2.Rows.Add("予", "備", node(seleno).SelectNodes("その他").Item(0).SelectNodes("予備").Item(ynedkbl).InnerText)

                    Next
                End If

            End If

            Dim spcount As Integer

            ' Each 資料オリジナルファイル情報 entry adds a numbered sub-header (1-based) with a light-yellow
            ' value cell, then a file-name row and a software row whose label cells are orange,
            ' using "-" when a value is missing. Two entries give the section header plus 2 × 3 =
            ' 7 rows.
            If node(seleno).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
            Else
                f.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                fyou = f.DataGridView2.RowCount
                With f.DataGridView2
                    .Rows(fyou - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(fyou - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(fyou - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With

                For ynedkbl As Integer = 0 To node(seleno).SelectNodes("資料オリジナルファイル情報").Count - 1
                    spcount = ynedkbl + 1
                    Dim spstr As String
                    spstr = spcount.ToString


                    f.DataGridView2.Rows.Add("オ", "リジナルファイル " & spstr, "")
                    fyou = f.DataGridView2.RowCount
                    f.DataGridView2(2, fyou - 1).Style.BackColor = Color.LightYellow
                    f.DataGridView2(2, fyou - 1).Style.SelectionBackColor = Color.LightYellow

                    If node(seleno).SelectNodes("資料オリジナルファイル情報").Item(ynedkbl).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        f.DataGridView2.Rows.Add("", "ファイル名", "-")
                        fyou = f.DataGridView2.RowCount
                        f.DataGridView2(1, fyou - 1).Style.BackColor = Color.Orange
                        f.DataGridView2(1, fyou - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        f.DataGridView2.Rows.Add("", "ファイル名", node(seleno).SelectNodes("資料オリジナルファイル情報").Item(ynedkbl).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        fyou = f.DataGridView2.RowCount
                        f.DataGridView2(1, fyou - 1).Style.BackColor = Color.Orange
                        f.DataGridView2(1, fyou - 1).Style.SelectionBackColor = Color.Orange
                    End If

                    If node(seleno).SelectNodes("資料オリジナルファイル情報").Item(ynedkbl).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        f.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        fyou = f.DataGridView2.RowCount
                        f.DataGridView2(1, fyou - 1).Style.BackColor = Color.Orange
                        f.DataGridView2(1, fyou - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        f.DataGridView2.Rows.Add("", "作成ソフト", node(seleno).SelectNodes("資料オリジナルファイル情報").Item(ynedkbl).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        fyou = f.DataGridView2.RowCount
                        f.DataGridView2(1, fyou - 1).Style.BackColor = Color.Orange
                        f.DataGridView2(1, fyou - 1).Style.SelectionBackColor = Color.Orange
                    End If

                Next

            End If

            ' Show is not modal, and each click makes a new Form3, so several detail windows can
            ' be open at once.
            f.Show()

        End If


        ' Fills a new Form2 with one row per original file: the file name, a software name taken
        ' from the extension, and the full path.
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then

            Dim e2 As New Form2
            ' Column 9 minus 8 is column 1, the material name.
            e2.Label3.Text = dgv.Item(e.ColumnIndex - 8, e.RowIndex).Value()

            'xmlデータ取得
            Dim xmlDoc As New System.Xml.XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim seleno As Integer
            seleno = proc.Rows(e.RowIndex).Cells(10).Value
            xmlDoc.Load(procfile)
            Dim node As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("資料情報")


            Dim tumeiei As String
            Dim tikuna As String
            Dim tumei As String
            Dim forlup As Integer
            '資料オリジナルファイル情報要素がない場合
            If node(seleno).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                ' With no original-file entries, Form2 gets a single message row with two empty
                ' cells.
                e2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                For forlup = 0 To node(seleno).SelectNodes("資料オリジナルファイル情報").Count - 1

                    ' Item(0) gives Nothing when the entry has no file-name child; the ?. operator
                    ' then yields Nothing and If substitutes "-".
                    tikuna = If(node(seleno).SelectNodes("資料オリジナルファイル情報").Item(forlup).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")

                    tumeiei = If(node(seleno).SelectNodes("資料オリジナルファイル情報").Item(forlup).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    ' The last three characters decide the software: "A.XLS" gives "XLS" and shows
                    ' EXCEL, "B.PDF" shows "PDF", "C.XLSX" shows "LSX", and "-" shows "-".
                    tumei = Strings.Right(tumeiei, 3)

                    '拡張子から使われているソフトを推測
                    Select Case tumei
                        Case "XLS"
                            tumeiei = "EXCEL"
                        Case "DOC"
                            tumeiei = "WORD"
                        Case "JTD"
                            tumeiei = "一太郎"
                        Case Else
                            tumeiei = tumei
                    End Select

                    ' Original files sit in an ORG subfolder, either root\ORG or root\PROCESS\ORG.
                    ' The inner check avoids a doubled separator, so root "D:\" gives
                    ' "D:\PROCESS\ORG\A.XLS".
                    If Dir(openfile) = "PROCESS.XML" Then
                        tumei = root & "\ORG\" & tikuna
                    Else
                        If Strings.Right(root, 1) = "\" Then
                            tumei = root & "PROCESS\ORG\" & tikuna
                        Else
                            tumei = root & "\PROCESS\ORG\" & tikuna
                        End If
                    End If

                    ' The row holds the file name, the software name and the full path, in that
                    ' order.
                    e2.DataGridView1.Rows.Add(tikuna, tumeiei, tumei)
                Next
            End If
            ' Form2 is also shown without blocking, with a new instance for each click.
            e2.Show()
        End If

    End Sub

End Class
