' Handles clicks on the oth grid, whose rows are document records read from the othfile XML. A
' click on the name cell opens the referenced file with its associated application. The details
' button fills a new Form3 grid from the matching 資料情報 element. The original-files button fills a
' new Form2 grid with each original file's name, type label and full path. A right click on the
' name cell stores the resolved path in safile and shows ContextMenuStrip1. Every branch relies on
' fixed column offsets around the name column, on cell 10 holding the record's position in the
' XML, and on root and openfile to pick the base folder.
Imports System.Windows
Imports System.IO
Imports System.Xml


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Column positions matter: the relative file path sits two columns right of 資料名称, the details
    ''' button six to its right, the original-files button eight to its right, and cell 10 holds the
    ''' record index.
    ''' </summary>
    Private WithEvents oth As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Branches on the clicked column's name; the three checks are separate Ifs, and each one skips
    ''' header clicks where RowIndex is -1.
    ''' </summary>
    Private Sub oth_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oth.CellContentClick

        Dim dg As DataGridView = CType(sender, DataGridView)

        'クリック場所が資料名称ならファイルを開く
        If e.RowIndex >= 0 And dg.Columns(e.ColumnIndex).Name = "資料名称" Then

            '選択セルの情報を取得
            Dim path As String = dg.Item(e.ColumnIndex + 2, e.RowIndex).Value
            Dim selfile As String
            Dim baseDir As String

            ' Dir returns the file name part of openfile when that file exists. So when the opened
            ' file is OTHRS.XML, relative paths resolve against root itself; otherwise they
            ' resolve against its OTHRS subfolder.
            If Dir(openfile) = "OTHRS.XML" Then
                baseDir = root & "\"
            Else
                baseDir = root & "\OTHRS\"
            End If
            selfile = baseDir & path

            ' The file is opened only if IsUnderFolder accepts it against baseDir and it exists on
            ' disk; a path rejected by IsUnderFolder gets the same not-found message as a missing
            ' file.
            If IsUnderFolder(baseDir, selfile) AndAlso IO.File.Exists(selfile) Then
                Try
                    ' Process.Start on a document path launches the application registered for it;
                    ' any exception is caught and reported as a file that cannot be opened.
                    Process.Start(selfile) '選択された情報をもとに関連付けられたアプリケーションで起動
                Catch ex As Exception
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If

        End If


        '詳細情報表示ボタンの処理

        If e.RowIndex >= 0 And dg.Columns(e.ColumnIndex).Name = "詳細情報表示" Then

            Dim iinn As Integer
            Dim danngo As String
            Dim rowsCount As Integer
            Dim frm3 As New Form3

            ' The name comes from six columns left of the details button, which is the 資料名称
            ' column.
            frm3.Label1.Text = "資料名称：" + dg.Item(e.ColumnIndex - 6, e.RowIndex).Value

            'XMLにおいて、キーを元にレコード格納位置を検索する（Select、使いたい）
            Dim xmlDoc As New XmlDocument
            'レコードから、DataGridViewのインデックスを取り出す　※単一選択前提
            Dim keyIdx As Integer = oth.Rows(e.RowIndex).Cells(10).Value '　← Codeを使用する場合
            ' Clearing XmlResolver stops Load from fetching external DTDs or entities referenced
            ' by the file.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(othfile)
            ' The element at position keyIdx, in document order, is this row's record. keyIdx must
            ' be inside the list: an out-of-range index yields Nothing, and the SelectNodes calls
            ' below would then fail.
            Dim docNodes As XmlNodeList = xmlDoc.GetElementsByTagName("資料情報") '検索を始めるノードを指定する
            '更新対象を特定する
            Dim docNode As XmlNode = docNodes(keyIdx)

            ' Each detail row splits its label into its first character and the rest across two
            ' cells, then adds the value. Required items show "-" when absent, while optional ones
            ' such as 資料副題 are left out entirely.
            If docNode.SelectNodes("資料ファイル名").Count = 0 Then
                frm3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                frm3.DataGridView2.Rows.Add("フ", "ァイル名", docNode("資料ファイル名").InnerText)
            End If


            If docNode.SelectNodes("資料副題").Count = 0 Then
            Else
                frm3.DataGridView2.Rows.Add("資", "料副題", docNode("資料副題").InnerText)
            End If

            If docNode.SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                frm3.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                frm3.DataGridView2.Rows.Add("作", "成ソフトウェア名", docNode("資料ファイル作成ソフトウェア名").InnerText)
            End If


            ' その他 adds a SeaShell header row whose selection colours match its background. It is
            ' followed by its 受注者説明文 and one row per 予備 child; only the first その他 element is read.
            If docNode.SelectNodes("その他").Count = 0 Then
            Else
                frm3.DataGridView2.Rows.Add("そ", "の他", "")

                ' RowCount - 1 addresses the last row, which the code treats as the header just
                ' added.
                rowsCount = frm3.DataGridView2.RowCount

                With frm3.DataGridView2
                    .Rows(rowsCount - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowsCount - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowsCount - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With

                If docNode.SelectNodes("その他")(0).SelectNodes("受注者説明文").Count = 0 Then
                Else
                    frm3.DataGridView2.Rows.Add("受", "注者説明文", docNode.SelectNodes("その他")(0).SelectNodes("受注者説明文")(0).InnerText)
                End If

                If docNode.SelectNodes("その他")(0).SelectNodes("予備").Count = 0 Then
                Else
                    For iinn = 0 To docNode.SelectNodes("その他")(0).SelectNodes("予備").Count - 1
                        frm3.DataGridView2.Rows.Add("予", "備", docNode.SelectNodes("その他")(0).SelectNodes("予備")(iinn).InnerText)
                    Next
                End If

            End If

            ' Each 資料オリジナルファイル情報 element gets a numbered heading row. For example, the second
            ' element yields "リジナルファイル 2", with its value cell in LightYellow. File name and
            ' software rows follow with Orange label cells, and missing children show "-".
            If docNode.SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                '何も出力を行わない
            Else
                frm3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")

                rowsCount = frm3.DataGridView2.RowCount

                With frm3.DataGridView2
                    .Rows(rowsCount - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowsCount - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowsCount - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With


                'オリジナルファイル項目内で繰り返し
                For iinn = 0 To docNode.SelectNodes("資料オリジナルファイル情報").Count - 1
                    danngo = (iinn + 1).ToString
                    frm3.DataGridView2.Rows.Add("オ", "リジナルファイル " & danngo, "")
                    rowsCount = frm3.DataGridView2.RowCount
                    frm3.DataGridView2(2, rowsCount - 1).Style.BackColor = Color.LightYellow
                    frm3.DataGridView2(2, rowsCount - 1).Style.SelectionBackColor = Color.LightYellow

                    If docNode.SelectNodes("資料オリジナルファイル情報")(iinn).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        frm3.DataGridView2.Rows.Add("", "ファイル名", "-")
                        rowsCount = frm3.DataGridView2.RowCount
                        frm3.DataGridView2(1, rowsCount - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2(1, rowsCount - 1).Style.SelectionBackColor = Color.Orange

                    Else
                        frm3.DataGridView2.Rows.Add("", "ファイル名", docNode.SelectNodes("資料オリジナルファイル情報")(iinn).SelectNodes("資料オリジナルファイル名")(0).InnerText)
                        rowsCount = frm3.DataGridView2.RowCount
                        frm3.DataGridView2(1, rowsCount - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2(1, rowsCount - 1).Style.SelectionBackColor = Color.Orange

                    End If

                    If docNode.SelectNodes("資料オリジナルファイル情報")(iinn).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        frm3.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        rowsCount = frm3.DataGridView2.RowCount
                        frm3.DataGridView2(1, rowsCount - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2(1, rowsCount - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        frm3.DataGridView2.Rows.Add("", "作成ソフト", docNode.SelectNodes("資料オリジナルファイル情報")(iinn).SelectNodes("資料オリジナルファイル作成ソフトウェア名")(0).InnerText)
                        rowsCount = frm3.DataGridView2.RowCount
                        frm3.DataGridView2(1, rowsCount - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2(1, rowsCount - 1).Style.SelectionBackColor = Color.Orange
                    End If

                Next


            End If

            ' A new Form3 is built and shown modeless on every click.
            frm3.Show()

        End If


        '「オリジナルで開く」ボタンのときの処理

        If e.RowIndex >= 0 And dg.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then

            Dim iinn As Integer
            Dim file As String
            Dim ext As String
            Dim orgpath As String
            Dim frm2 As New Form2

            Dim orgname As String

            ' Label3 gets the 資料名称 value, eight columns left of this button.
            frm2.Label3.Text = dg.Item(e.ColumnIndex - 8, e.RowIndex).Value
            'XMLにおいて、キーを元にレコード格納位置を検索する（Select、使いたい）
            Dim xmlDoc As New XmlDocument
            'レコードから、DataGridViewのインデックスを取り出す　※単一選択前提
            Dim keyIdx As Integer = oth.Rows(e.RowIndex).Cells(10).Value '　← Codeを使用する場合
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(othfile)
            Dim docNodes As XmlNodeList = xmlDoc.GetElementsByTagName("資料情報") '検索を始めるノードを指定する
            '更新対象を特定する
            Dim docNode As XmlNode = docNodes(keyIdx)
            If docNode.SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                frm2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                For iinn = 0 To docNode.SelectNodes("資料オリジナルファイル情報").Count - 1

                    '<資料オリジナルファイル情報>
                    '・・・<資料オリジナルファイル名> ー> "DataGridView1に格納"
                    'INFO_SYORUI.XMLの資料オリジナルファイル名を格納しておく
                    orgname = If(docNode.SelectNodes("資料オリジナルファイル情報")(iinn).SelectNodes("資料オリジナルファイル名")(0)?.InnerText, "-")
                    ' orgname and file read the same first 資料オリジナルファイル名 text; the null-conditional
                    ' plus If fall back to "-" when that element is missing.
                    file = If(docNode.SelectNodes("資料オリジナルファイル情報")(iinn).SelectNodes("資料オリジナルファイル名")(0)?.InnerText, "-")

                    '拡張子がXLS,DOC,JTDならソフト名、他は末尾３文字とする
                    ext = Strings.Right(file, 3)
                    ' Only the last three characters are checked. For example, "REPORT.XLS" gives
                    ' "XLS" and becomes "EXCEL", while "DATA.PDF" keeps "PDF" as its type label.
                    Select Case ext
                        Case "XLS"
                            ext = "EXCEL"
                        Case "DOC"
                            ext = "WORD"
                        Case "JTD"
                            ext = "一太郎"
                    End Select

                    ' Originals live in an ORG folder under the same base chosen for opening
                    ' files. In the OTHRS case, a trailing backslash on root is checked so the
                    ' path gets a single separator before OTHRS.
                    If Dir(openfile) = "OTHRS.XML" Then
                        '最後に「ORG」を追加する
                        orgpath = root & "\ORG\" & file
                    Else
                        If Strings.Right(root, 1) = "\" Then
                            orgpath = root & "OTHRS\ORG\" & file
                        Else
                            orgpath = root & "\OTHRS\ORG\" & file
                        End If
                    End If

                    'DataGridViewにoriginalファイルを追加する
                    frm2.DataGridView1.Rows.Add(orgname, ext, orgpath)

                Next

            End If

            ' Form2 lists one row per original file as name, type label and full path; the path is
            ' built here, not checked for existence.
            frm2.Show()

        End If

    End Sub

    ''' <summary>
    ''' Runs for every mouse click on a cell. safile is cleared first so that a path from an earlier
    ''' right click is not left behind when this click does not set one.
    ''' </summary>
    Private Sub oth_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles oth.CellMouseClick

        safile = ""

        'マウスの右クリックの場合、コンテキストメニューを表示する
        Dim dg As DataGridView = CType(sender, DataGridView)

        If e.Button = Windows.Forms.MouseButtons.Right Then

            'クリック場所が資料名称ならファイルを開く
            If e.RowIndex >= 0 And dg.Columns(e.ColumnIndex).Name = "資料名称" Then

                '選択セルの情報を取得
                Dim path As String = dg.Item(e.ColumnIndex + 2, e.RowIndex).Value

                Dim baseDir As String
                ' Same base-folder choice as in the left-click branch.
                If Dir(openfile) = "OTHRS.XML" Then
                    baseDir = root & "\"
                Else
                    baseDir = root & "\OTHRS\"
                End If

                ' safile is set only when IsUnderFolder accepts the path. The context menu is
                ' shown either way, with safile left empty when the path is rejected.
                If IsUnderFolder(baseDir, baseDir & path) Then
                    safile = baseDir & path
                End If

                ContextMenuStrip1.Show(Control.MousePosition)

            End If

        End If

    End Sub


End Class
