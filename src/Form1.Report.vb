' Builds the REPORT tab. repoload reads the XML file at repofile and turns each 資料情報 element into
' one row of a read-only DataGridView inside TableLayoutPanel4, looking up each file's size on
' disk. Hidden column 10 keeps each row's XML position, so after the user sorts, the click handler
' reloads the same file and finds the matching element by that position. A name link opens the
' listed file, the 詳細情報 button fills a new Form3 with the element's sub-entries, and the オリジナル
' button lists its original files in a new Form2. When openfile is itself REPORT.XML the files are
' looked for directly under root, otherwise under root\REPORT.
Option Explicit On
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the XML file read by repoload and read again on every 詳細情報 or オリジナル click, so those
    ''' windows show the file as it is on disk at click time.
    ''' </summary>
    Dim repofile As String
    Dim repoti As Label '2010/10/13追加 TLP4のタイトル REPORTタブの見出し=【資料】
    ''' <summary>
    ''' WithEvents is what lets the CellPainting and CellContentClick handlers below attach with
    ''' Handles report.
    ''' </summary>
    Private WithEvents report As DataGridView
    '
    ' REPORTタブの中身の処理
    '
    Private Sub repoload()
        ' tabrepo runs before On Error Resume Next, so an error inside it still stops repoload.
        Call tabrepo()
        ' From here on, a statement that raises an error is skipped and execution continues with
        ' the next one, so a missing or malformed file does not stop the method.
        On Error Resume Next

        '見出し
        repoti = New Label
        With repoti
            .Size = New Size(480, 50)
            .Text = "資" & "　" & "料"
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter '中央寄せ
        End With
        Me.TableLayoutPanel4.Controls.Add(repoti)

        'レポート特記
        tyu1 = New Label
        With tyu1
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合" & "　" & "★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft '左寄せ
        End With
        Me.TableLayoutPanel4.Controls.Add(tyu1)


        Dim docreport As New XmlDocument() 'XMLファイルを扱うための下準備
        Dim nlistreport As XmlNodeList 'XMLファイルを扱うための下準備

        ' Layout is suspended while the grid is built; both exits below resume it with False,
        ' which does not force an immediate layout pass.
        Me.SuspendLayout()

        'report.XML 読み込み
        docreport.Load(repofile)

        '資料情報要素を選択する
        nlistreport = docreport.GetElementsByTagName("資料情報")

        'DatagridView1の見た目
        report = New DataGridView
        ' The grid is created fresh on every call and is only added to TableLayoutPanel4 after all
        ' rows are filled.
        With report
            'DataGridView1の外観設定
            .ColumnCount = 0 '列数
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single '列ヘッダーの境界線の表示を設定(1つにしないと境目が白くなる)
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan '列ヘッダーの背景色を設定
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter 'ヘッダーテキストの配置設定
            .RowTemplate.Height = 30 '行の高さを設定
            .RowHeadersVisible = False '行ヘッダーを非表示
            .ColumnHeadersHeight = 25 '列ヘッダーの高さを設定
            .BackgroundColor = Color.LightYellow 'DataGridView1の背景色を設定
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue '全ての交互に並ぶセルの背景色
            .AlternatingRowsDefaultCellStyle.SelectionBackColor = Color.AliceBlue '選択時に背景真っ青になるので
            .AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.Black
            .BorderStyle = BorderStyle.None 'DataGridView1の枠線を表示しない
            .GridColor = Color.Black 'DataGridView1のグリッド線の色を設定
            .AllowUserToAddRows = False '行を追加出来ないようにする
            .AllowUserToDeleteRows = False '行を削除出来ないようにする
            .AllowUserToResizeColumns = False '列サイズを変更出来ないようにする
            .AllowUserToResizeRows = False '行サイズを変更出来ないようにする
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing '列ヘッダーのサイズ変更を禁止する
            .ReadOnly = True '編集を出来るかどうか
            .Dock = DockStyle.Fill 'パネルクライアント全体を使う
            ' Clearing CurrentCell keeps the grid from showing a selected cell when it is first
            ' displayed.
            .CurrentCell = Nothing 'フォーカスを当たらなくする
            .Margin = New Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3) 'テーブル内の文字と文字の間隔を広げる
            .ScrollBars = ScrollBars.Both
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText 'DataGridView1の内容をコピーするときの設定
        End With

        '列の設定（番号）
        Dim clo1 As New DataGridViewTextBoxColumn
        With clo1
            .Name = "番号"
            ' Only this column and 資料作成日 can be sorted by the user. Cells here hold Integers, so
            ' they sort numerically: 1, 2, 10 rather than 1, 10, 2.
            .SortMode = DataGridViewColumnSortMode.Automatic 'ソート
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo1)

        '列の設定（資料名称）※「開く」機能に変更
        Dim clo2 As New DataGridViewLinkColumn
        With clo2
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable 'ソート不可にした
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' With False, each link cell shows its own value, which is the 資料名称 text or "-".
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo2)

        '列の設定（ファイルサイズ）
        Dim clo3 As New DataGridViewTextBoxColumn
        With clo3
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable 'ソート不可にした
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo3)

        '列の設定（ファイル名）
        '開く機能のxml探索に使う
        Dim clo4 As New DataGridViewTextBoxColumn
        ' Column index 3. It holds the file name used to build the file path here and in
        ' report_CellContentClick, which reaches it as the link column index plus 2.
        With clo4
            .Name = "ファイル名"
            .Visible = False
        End With
        report.Columns.Add(clo4)

        '列の設定（大分類）
        Dim clo46 As New DataGridViewTextBoxColumn
        With clo46
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable 'ソート不可にした
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo46)

        '列の設定（小分類）
        Dim clo47 As New DataGridViewTextBoxColumn
        With clo47
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable 'ソート不可にした
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo47)

        '列の設定（資料作成日）
        Dim clo5 As New DataGridViewTextBoxColumn
        With clo5
            .Name = "資料作成日"
            ' Values here are InnerText strings, so sorting compares them as text, not as dates.
            .SortMode = DataGridViewColumnSortMode.Automatic 'ソート
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo5)

        '列の設定（ボタン）
        Dim clo6 As New DataGridViewButtonColumn
        With clo6
            .Name = "詳細情報表示" '2010/10/18追加　オリジナルで開くボタンと識別する
            ' With True, every row's button shows the column's Text, 詳細情報, whatever value the cell
            ' holds.
            .UseColumnTextForButtonValue = True 'ボタンの値と表示するテキストを同じにする(これをTrueにしていると表示が変えられないよう)
            .Text = "詳細情報"
            .Width = 85 '横幅
            .DefaultCellStyle.SelectionBackColor = Color.White '選択の色が変わらないように白にする
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo6)

        '列の設定（予備,特記事項の有無アイコン表示）
        Dim clo8 As New DataGridViewTextBoxColumn
        With clo8
            ' Column index 8. It holds the ☆/★ marks set in the loop, matching the legend in tyu1.
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White '選択の色が変わらないように白にする
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clo8)

        '列の設定（ボタン）オリジナルを開く
        Dim clob As New DataGridViewButtonColumn
        With clob
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True 'ボタンの値と表示するテキストを同じにする
            .Text = "オリジナル"
            .Width = 85 '横幅
            .DefaultCellStyle.SelectionBackColor = Color.White '選択の色が変わらないように白にする
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        report.Columns.Add(clob)

        '列の設定（XML順番を記録、表示にしない）
        Dim clo7 As New DataGridViewTextBoxColumn
        With clo7
            ' Column index 10. It shares the name 番号 with column 0, so the code reaches it by
            ' index 10 and never by name.
            .Name = "番号"
            .Visible = False
        End With
        report.Columns.Add(clo7)

        '資料情報要素が複数ある場合、行とセルを追加
        If nlistreport.Count = 0 Then Me.ResumeLayout(False) : Exit Sub 'ファイルが存在しない場合to処理中断
        Dim report_count As Integer '行カウント用
        Dim fileInfo As System.IO.FileInfo 'リポート用ルート設定対応
        Dim filed As String 'リポート用ルート設定対応
        Dim filebyte As Long
        Dim filesize As Double

        ' Rows are added in XML order before any sort is possible, so row index report_count is
        ' also the element's position in nlistreport.
        For report_count = 0 To nlistreport.Count - 1
            '行作成
            report.Rows.Add()
            '第一列目に番号を表示させる
            report.Rows(report_count).Cells(0).Value = report_count + 1
            ' SelectNodes counts direct child elements of that name. When there is at least one,
            ' Item returns the first, so only the first 資料名称 is shown. Missing tags are shown as
            ' "-".
            If nlistreport.Item(report_count).SelectNodes("資料名称").Count = 0 Then '資料名称タグ存在せず
                report.Rows(report_count).Cells(1).Value = "-"
            Else
                report.Rows(report_count).Cells(1).Value = nlistreport.Item(report_count).Item("資料名称").InnerText
            End If
            If nlistreport.Item(report_count).SelectNodes("資料ファイル名").Count = 0 Then '資料ファイル名タグ存在せず
                report.Rows(report_count).Cells(3).Value = "-"
            Else
                report.Rows(report_count).Cells(3).Value = nlistreport.Item(report_count).Item("資料ファイル名").InnerText
            End If

            '2010/10/05;追加;オリジナルで開くで使う
            If Dir(openfile) = "REPORT.XML" Then
                ' If the file name cell is "-", the path ends in "\-". That file is normally
                ' absent, so the size shows "-".
                filed = root + "\" + report.Rows(report_count).Cells(3).Value
            Else
                filed = root + "\REPORT\" + report.Rows(report_count).Cells(3).Value
            End If
            fileInfo = New FileInfo(filed)
            If File.Exists(filed) Then
                filebyte = fileInfo.Length 'ファイルのデータ量
                ' Divides by 1000, not 1024. For example, 2,500,000 bytes gives 2500 and shows
                ' "2,500 KB", and 1,499 bytes shows "1 KB". Files under 500 bytes round to zero,
                ' which shows "0 KB".
                filesize = filebyte / 1000.0 'Byteから1000.0の除算をしてKBに変更
                report.Rows(report_count).Cells(2).Value = Format(filesize, "#,0") & " KB"
            Else
                report.Rows(report_count).Cells(2).Value = "-"
            End If
            '2010/10/13;REPOcls用
            If nlistreport.Item(report_count).SelectNodes("資料大分類").Count = 0 Then '資料大分類タグ存在せず
                report.Rows(report_count).Cells(4).Value = "-"
            Else
                report.Rows(report_count).Cells(4).Value = nlistreport.Item(report_count).Item("資料大分類").InnerText
            End If
            If nlistreport.Item(report_count).SelectNodes("資料小分類").Count = 0 Then '資料小分類タグ存在せず
                report.Rows(report_count).Cells(5).Value = "-"
            Else
                report.Rows(report_count).Cells(5).Value = nlistreport.Item(report_count).Item("資料小分類").InnerText
            End If
            If nlistreport.Item(report_count).SelectNodes("資料作成日").Count = 0 Then '資料作成日タグ存在せず
                report.Rows(report_count).Cells(6).Value = "-"
            Else
                report.Rows(report_count).Cells(6).Value = nlistreport.Item(report_count).Item("資料作成日").InnerText
            End If
            ' Marks combine the two optional children: neither gives empty, only 資料オリジナルファイル情報
            ' gives ★, only その他 gives ☆, and both give "☆ ★".
            If nlistreport.Item(report_count).SelectNodes("その他").Count = 0 Then
                If nlistreport.Item(report_count).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                    report.Rows(report_count).Cells(8).Value = ""
                Else
                    report.Rows(report_count).Cells(8).Value = "★"
                End If
            Else
                If nlistreport.Item(report_count).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                    report.Rows(report_count).Cells(8).Value = "☆"
                Else
                    report.Rows(report_count).Cells(8).Value = "☆ ★"
                End If
            End If
            ' The row's XML position, kept so that after sorting by column 0 or 6 the click
            ' handlers still read the right 資料情報 element.
            report.Rows(report_count).Cells(10).Value = report_count '列非表示の表示順を常に昇順にするための番号列
        Next
        TableLayoutPanel4.Controls.Add(report)
        Me.ResumeLayout(False)

        TableLayoutPanel4.Select()
        Button2.Visible = True
        ' tlp4 and actcon both receive the path of the loaded XML file.
        tlp4 = repofile '開いているフォルダがわかる変数名
        actcon = tlp4
    End Sub '100919 追加  レポートタブの中身*************************

    '一覧クリック
    '2010/10/18修正　ボタン押下ですクリックしないとダメ仕様に
    Public Sub report_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles report.CellPainting
        ' Header cells have a negative index and keep the default painting.
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then

            'セルをデフォルトで描画する
            'ただしフォーカス枠は描画しない
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
            e.Paint(e.ClipBounds, paintParts)
            ' Marking the event handled keeps the grid from painting the cell again with the focus
            ' rectangle.
            e.Handled = True


        End If
    End Sub
    ''' <summary>
    ''' Three independent checks on the clicked column's name choose the action. Clicks on the
    ''' header row, which have RowIndex -1, do nothing.
    ''' </summary>
    Private Sub report_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles report.CellContentClick
        Dim dgv As DataGridView = CType(sender, DataGridView)

        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
            Dim da_ As String
            Dim noi_ As String
            ' The link column is index 1, so index 3 is the hidden ファイル名 column of the same row.
            noi_ = dgv(e.ColumnIndex + 2, e.RowIndex).Value


            Dim dabase As String
            ' Uses the same folder rule as repoload: directly under root when openfile is
            ' REPORT.XML, otherwise under root\REPORT.
            If Dir(openfile) = "REPORT.XML" Then
                dabase = root & "\"
            Else
                dabase = root & "\REPORT\"
            End If
            da_ = dabase & noi_
            ' The file is started only when IsInFolder accepts the path and the file exists.
            ' Otherwise the not-found message is shown, for example when the name cell is "-".
            If IsInFolder(dabase, da_) AndAlso System.IO.File.Exists(da_) Then
                Try
                    ' Process.Start opens the file with whatever program the system associates
                    ' with its extension. Any failure is reported by the message below.
                    System.Diagnostics.Process.Start(da_)

                Catch ex As Exception
                    MsgBox("このファイルは開けません。", vbInformation, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", vbInformation, "ファイルを開く")
            End If
        End If

        Dim menue As Form3
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "詳細情報表示" Then
            menue = New Form3
            ' The button column is index 7, so index 1 is the 資料名称 link cell of the same row.
            menue.Label1.Text = "資料名称：" + dgv(e.ColumnIndex - 6, e.RowIndex).Value 'ここは消してはいけない
            Dim docreport As New XmlDocument() 'XMLファイルを扱うための下準備
            Dim nlistreport As XmlNodeList 'XMLファイルを扱うための下準備
            ' Reads the XML position from hidden column 10 instead of using RowIndex, which
            ' changes when the grid is sorted.
            Dim iden As Integer = report.Rows(e.RowIndex).Cells(10).Value
            docreport.Load(repofile)
            nlistreport = docreport.GetElementsByTagName("資料情報")
            If nlistreport.Item(iden).SelectNodes("資料ファイル名").Count = 0 Then
                ' Each heading is split over the first two cells, for example "フ" and "ァイル名", and
                ' the value goes in the third. A missing tag shows "-".
                menue.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                menue.DataGridView2.Rows.Add("フ", "ァイル名", nlistreport.Item(iden).Item("資料ファイル名").InnerText)
            End If
            '2010/10/30;追加
            If nlistreport.Item(iden).SelectNodes("資料副題").Count = 0 Then
            Else
                menue.DataGridView2.Rows.Add("資", "料副題", nlistreport.Item(iden).Item("資料副題").InnerText)
            End If
            If nlistreport.Item(iden).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                menue.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                menue.DataGridView2.Rows.Add("作", "成ソフトウェア名", nlistreport.Item(iden).Item("資料ファイル作成ソフトウェア名").InnerText)
            End If
            If nlistreport.Item(iden).SelectNodes("その他").Count = 0 Then
            Else
                menue.DataGridView2.Rows.Add("そ", "の他", "")
                ' RowCount minus one is the row just added, the その他 section heading, which is
                ' shaded SeaShell.
                Dim rowc As Integer = menue.DataGridView2.RowCount
                With menue.DataGridView2 '2010/9/30,複数二階層目の背景色
                    .Rows(rowc - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowc - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowc - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                ' Only the first その他 element is read. Its first 受注者説明文 and every 予備 child each add
                ' one row.
                If nlistreport.Item(iden).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then
                Else
                    menue.DataGridView2.Rows.Add("受", "注者説明文", nlistreport.Item(iden).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If
                If nlistreport.Item(iden).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                Else
                    For sono As Integer = 0 To nlistreport.Item(iden).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        menue.DataGridView2.Rows.Add("予", "備", nlistreport.Item(iden).SelectNodes("その他").Item(0).SelectNodes("予備").Item(sono).InnerText)
                    Next
                End If
            End If
            '2010/10/30;追加
            If nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
            Else
                menue.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                Dim rowc As Integer = menue.DataGridView2.RowCount
                With menue.DataGridView2 '2010/9/30,複数二階層目の背景色
                    .Rows(rowc - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowc - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowc - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                ' Each 資料オリジナルファイル情報 element gets a numbered heading starting at 1, for example
                ' "オリジナルファイル 1" and "オリジナルファイル 2" for two elements. Its file name and software
                ' rows follow, with the label cell shaded orange.
                For sono As Integer = 0 To nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Count - 1
                    Dim nuum As Integer = sono + 1
                    Dim namae As String = nuum.ToString
                    menue.DataGridView2.Rows.Add("オ", "リジナルファイル " & namae, "")
                    rowc = menue.DataGridView2.RowCount
                    ' Only the value cell of the numbered heading row is shaded light yellow.
                    menue.DataGridView2(2, rowc - 1).Style.BackColor = Color.LightYellow
                    menue.DataGridView2(2, rowc - 1).Style.SelectionBackColor = Color.LightYellow
                    If nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Item(sono).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        menue.DataGridView2.Rows.Add("", "ファイル名", "-")
                        Dim rowc2 As Integer = menue.DataGridView2.RowCount
                        menue.DataGridView2(1, rowc2 - 1).Style.BackColor = Color.Orange
                        menue.DataGridView2(1, rowc2 - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        menue.DataGridView2.Rows.Add("", "ファイル名", nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Item(sono).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        Dim rowc2 As Integer = menue.DataGridView2.RowCount
                        menue.DataGridView2(1, rowc2 - 1).Style.BackColor = Color.Orange
                        menue.DataGridView2(1, rowc2 - 1).Style.SelectionBackColor = Color.Orange
                    End If
                    If nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Item(sono).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        menue.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        Dim rowc2 As Integer = menue.DataGridView2.RowCount
                        menue.DataGridView2(1, rowc2 - 1).Style.BackColor = Color.Orange
                        menue.DataGridView2(1, rowc2 - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        menue.DataGridView2.Rows.Add("", "作成ソフト", nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Item(sono).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        Dim rowc2 As Integer = menue.DataGridView2.RowCount
                        menue.DataGridView2(1, rowc2 - 1).Style.BackColor = Color.Orange
                        menue.DataGridView2(1, rowc2 - 1).Style.SelectionBackColor = Color.Orange
                    End If
                Next
            End If
            ' Show is not modal, so each click opens another Form3 and the grid stays usable.
            menue.Show()
        End If

        Dim orgform As Form2
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then
            orgform = New Form2
            ' The button column is index 9, so index 1 is the 資料名称 cell of the same row, used as
            ' the window's title label.
            orgform.Label3.Text = dgv(e.ColumnIndex - 8, e.RowIndex).Value
            Dim docreport As New XmlDocument() 'XMLファイルを扱うための下準備
            Dim nlistreport As XmlNodeList 'XMLファイルを扱うための下準備
            Dim iden As Integer = report.Rows(e.RowIndex).Cells(10).Value
            docreport.Load(repofile)
            nlistreport = docreport.GetElementsByTagName("資料情報")
            If nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                ' With no original-file elements, a single explanatory row is shown instead.
                orgform.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                Dim orgname As String 'オリジナルファイル名;2010/10/15追加
                Dim orgtype As String 'オリジナルファイルの種類;2010/10/18追加
                Dim orgpass As String 'オリジナルファイルのパス;2010/10/25追加
                For contcount As Integer = 0 To nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Count - 1
                    '2010/10/25;オリジナルファイルのパス;追加
                    orgname = If(nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Item(contcount).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    Dim ccfile As String = If(nlistreport.Item(iden).SelectNodes("資料オリジナルファイル情報").Item(contcount).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    Dim styl As String '拡張子取得用

                    ' The last three characters choose the type label. The match is
                    ' case-sensitive, so "plan.XLS" gives EXCEL but "plan.xls" shows "xls", and a
                    ' name of "-" shows "-".
                    styl = Microsoft.VisualBasic.Right(ccfile, 3)
                    Select Case styl
                        Case Is = "XLS"
                            orgtype = "EXCEL"
                        Case Is = "DOC"
                            orgtype = "WORD"
                        Case Is = "JTD"
                            orgtype = "一太郎"
                        Case Else
                            orgtype = styl
                    End Select

                    ' Originals sit in an ORG folder beside the listed files. For a root of "D:\"
                    ' in the REPORT folder case, the check below gives "D:\REPORT\ORG\" followed
                    ' by the name.
                    If Dir(openfile) = "REPORT.XML" Then
                        orgpass = root & "\ORG\" & ccfile
                    Else
                        'ルートに"\"が付いいていた場合を考慮したソース；パスに\が2つ重ならないよう()
                        If Microsoft.VisualBasic.Right(root, 1) = "\" Then
                            orgpass = root & "REPORT\ORG\" & ccfile
                        Else
                            orgpass = root & "\REPORT\ORG\" & ccfile
                        End If
                    End If

                    ' One row per original file: name, type label, and full path.
                    orgform.DataGridView1.Rows.Add(orgname, orgtype, orgpass)
                Next
            End If
            ' Like Form3, this window is shown modeless and is created anew on every click.
            orgform.Show()
        End If
    End Sub

End Class
