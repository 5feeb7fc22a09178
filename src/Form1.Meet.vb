' Builds and drives the meeting-records tab: meetload reads the XML file named by meetfile, turns
' each 資料情報 element into one row of a read-only DataGridView, and places that grid under a title
' and a legend in TableLayoutPanel4. The grid's handlers then react to clicks: the link column
' opens the document file, the two button columns open Form3 with details or Form2 with the
' original-file list, and a right-click stores a path in safile and shows ContextMenuStrip1. The
' click handlers reload meetfile and find the matching element through hidden column 10, which
' holds the element's position, so they rely on meetfile still naming the file that was loaded.
' File paths are built from root, with or without a MEET subfolder depending on Dir(openfile), and
' IsInsideFolder checks the paths that are opened or handed to the menu.
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "実行用変数定義"

    ''' <summary>
    ''' Path of the XML file read by meetload; the detail and original-file handlers load it again
    ''' on every click, so it must be set before meetload runs.
    ''' </summary>
    Private meetfile As String
    ''' <summary>
    ''' Receives meetfile only at the very end of a load that found at least one 資料情報 element; an
    ''' empty or unreadable file leaves it unchanged.
    ''' </summary>
    Private tlp4 As String
    Dim meetti As Label

#End Region

#Region "打合せタブ"
    'TableLayoutPanel4において使用(打ち合わせタブ)
    Private Sub meetload()
        tabmeet()
        ' From here on, any runtime error in this procedure skips to the next statement instead of
        ' being raised. For example, if meetfile cannot be loaded, xmlDoc stays empty, the tag
        ' search returns no nodes and the early exit below is taken.
        On Error Resume Next

        'タイトル
        meetti = New Label
        With meetti
            .Size = New Size(480, 50)
            .Text = "打合せ簿"
            .Font = New System.Drawing.Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        TableLayoutPanel4.Controls.Add(meetti)

        tyu1 = New Label
        With tyu1
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New System.Drawing.Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        TableLayoutPanel4.Controls.Add(tyu1)

        'XMLファイルの読み込み
        Dim xmlDoc As New XmlDocument()
        Dim xmlNodes As XmlNodeList
        ' Suspends form layout while the controls are built; both exits below call
        ' ResumeLayout(False) to match it.
        SuspendLayout()
        xmlDoc.Load(meetfile)
        '「資料情報」タグのリストを取得する
        xmlNodes = xmlDoc.GetElementsByTagName("資料情報")

        ' Columns are later read by position, not by name: 0 row number, 1 資料名称 link, 2 size, 3
        ' hidden file name, 4 and 5 categories, 6 date, 7 detail button, 8 star marks, 9 original
        ' button, 10 hidden node index. The click handlers rely on these offsets, so inserting or
        ' reordering a column breaks them.
        meet = New DataGridView
        With meet
            'DataGridViewの列数を設定する
            .ColumnCount = 0
            .ColumnHeadersBorderStyle = Windows.Forms.DataGridViewHeaderBorderStyle.Single
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowTemplate.Height = 30
            .RowHeadersVisible = False
            .ColumnHeadersHeight = 25
            .BackgroundColor = Color.LightYellow
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.SelectionBackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.Black
            .BorderStyle = Windows.Forms.BorderStyle.None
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
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End With

        ''列の作成
        Dim TextColumn1 As New DataGridViewTextBoxColumn
        With TextColumn1
            .Name = "番号"
            ' Users can sort on this column and on 資料作成日, so a row's on-screen position may stop
            ' matching its XML node; column 10 keeps the node index for that reason. The date
            ' column sorts as text because its cells hold the raw InnerText strings.
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(TextColumn1)

        Dim linkColumn1 As New DataGridViewLinkColumn
        With linkColumn1
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' With this False, each link cell shows the document name stored in that row rather
            ' than one shared label.
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(linkColumn1)

        Dim TextColumn2 As New DataGridViewTextBoxColumn
        With TextColumn2
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(TextColumn2)

        Dim TextColumn3 As New DataGridViewTextBoxColumn
        With TextColumn3
            .Name = "ファイル名"
            ' Holds the 資料ファイル名 text; the click handlers read it as the cell two columns right of
            ' 資料名称 (1 + 2 = 3) to build the file path.
            .Visible = False
        End With
        meet.Columns.Add(TextColumn3)

        Dim TextColumn4 As New DataGridViewTextBoxColumn
        With TextColumn4
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(TextColumn4)

        Dim TextColumn5 As New DataGridViewTextBoxColumn
        With TextColumn5
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(TextColumn5)

        Dim TextColumn6 As New DataGridViewTextBoxColumn
        With TextColumn6
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(TextColumn6)

        Dim buttonColumn2 As New DataGridViewButtonColumn
        With buttonColumn2
            '名前の設定
            .Name = "詳細情報表示"
            ' Every row's button shows the same column text, so no per-row value has to be set for
            ' this column or for the オリジナル button column.
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(buttonColumn2)
        '「詳細」列
        Dim TextColumn8 As New DataGridViewTextBoxColumn
        With TextColumn8
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(TextColumn8)

        Dim buttonColumn1 As New DataGridViewButtonColumn
        With buttonColumn1
            '名前の設定
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        meet.Columns.Add(buttonColumn1)

        Dim TextColumn9 As New DataGridViewTextBoxColumn
        With TextColumn9
            .Name = "番号"
            .Visible = False
        End With
        meet.Columns.Add(TextColumn9)

        Dim i As Integer


        Dim confirmValue As String
        Dim objInfo As System.IO.FileInfo
        Dim lngFileSize As Long
        Dim dblFileSize As Double
        'XMLファイルから取得したノードを、リストの上から順番に処理をする
        If xmlNodes.Count = 0 Then
            ResumeLayout(False)
            Exit Sub
        End If
        ' Rows are added in document order, so before any sort row i shows node i. A missing child
        ' element shows "-" instead of leaving the cell empty.
        For i = 0 To xmlNodes.Count - 1
            '上から順に行を追加する
            meet.Rows.Add()
            '追加した行に順にデータを追加
            meet.Rows.Item(i).Cells(0).Value = (i + 1)
            ' SelectNodes with a bare name matches direct child elements; when there is one or
            ' more, the indexer returns the first child of that name, so duplicates after the
            ' first are ignored.
            If xmlNodes.Item(i).SelectNodes("資料名称").Count = 0 Then
                meet.Rows.Item(i).Cells(1).Value = "-"
            Else
                meet.Rows.Item(i).Cells(1).Value = xmlNodes.Item(i)("資料名称").InnerText
            End If

            If xmlNodes.Item(i).SelectNodes("資料ファイル名").Count = 0 Then
                meet.Rows.Item(i).Cells(3).Value = "-"
            Else
                meet.Rows.Item(i).Cells(3).Value = xmlNodes.Item(i)("資料ファイル名").InnerText
            End If

            'System.IO.FileInfoオブジェクトの作成
            If Dir(openfile) = "MEET.XML" Then
                confirmValue = root & "\" & meet.Rows.Item(i).Cells(3).Value
            Else
                confirmValue = root & "\MEET\" & meet.Rows.Item(i).Cells(3).Value
            End If
            ' The FileInfo is created for any path, but Length is read only after File.Exists
            ' passes; a missing file shows "-" in the size column.
            objInfo = New System.IO.FileInfo(confirmValue)
            If System.IO.File.Exists(confirmValue) = True Then
                lngFileSize = objInfo.Length
                ' Divides by 1000, not 1024. For example, 1,536,000 bytes shows as "1,536 KB". A
                ' value below 0.5 rounds to zero and shows "0 KB".
                dblFileSize = lngFileSize / 1000
                meet.Rows.Item(i).Cells(2).Value = Format(dblFileSize, "#,0") & " KB"
            Else
                meet.Rows.Item(i).Cells(2).Value = "-"
            End If
            '大分類(兼資料名称)

            If xmlNodes.Item(i).SelectNodes("資料大分類").Count = 0 Then
                meet.Rows.Item(i).Cells(4).Value = "-"
            Else
                meet.Rows.Item(i).Cells(4).Value = xmlNodes.Item(i)("資料大分類").InnerText
            End If

            '小分類
            If xmlNodes.Item(i).SelectNodes("資料小分類").Count = 0 Then
                meet.Rows.Item(i).Cells(5).Value = "-"
            Else
                meet.Rows.Item(i).Cells(5).Value = xmlNodes.Item(i)("資料小分類").InnerText
            End If

            '資料作成日
            If xmlNodes.Item(i).SelectNodes("資料作成日").Count = 0 Then
                meet.Rows.Item(i).Cells(6).Value = "-"
            Else
                meet.Rows.Item(i).Cells(6).Value = xmlNodes.Item(i)("資料作成日").InnerText
            End If
            'その他の有無
            If xmlNodes.Item(i).SelectNodes("その他").Count = 0 Then
                'なし
                If xmlNodes.Item(i).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                    'なし
                    meet.Rows.Item(i).Cells(8).Value = ""
                Else
                    'あり
                    meet.Rows.Item(i).Cells(8).Value = "★"
                End If
            Else
                'あり
                If xmlNodes.Item(i).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                    'なし
                    meet.Rows.Item(i).Cells(8).Value = "☆"
                Else
                    'あり
                    meet.Rows.Item(i).Cells(8).Value = "☆ ★"
                End If
            End If

            'ソート用
            meet.Rows.Item(i).Cells(10).Value = i
        Next
        TableLayoutPanel4.Controls.Add(meet)
        '再配置時の一時非表示
        ResumeLayout(False)
        TableLayoutPanel4.Select()
        Button2.Visible = True


        tlp4 = meetfile
        actcon = tlp4
    End Sub
    ''' <summary>
    ''' For data cells (both indexes 0 or more), paints every part except the focus rectangle and
    ''' marks the event handled, so the selected cell shows no dotted outline. Header cells, whose
    ''' index is -1, keep default painting.
    ''' </summary>
    Public Sub meet_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles meet.CellPainting
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            Dim paintParts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
            e.Paint(e.ClipBounds, paintParts)
            e.Handled = True
        End If
    End Sub
    'ボタンを押下、ファイルを開く
    Private Sub meet_CellContentClick( _
    ByVal sender As Object, _
    ByVal e As DataGridViewCellEventArgs) Handles meet.CellContentClick
        ' A single click lands in at most one of the three column checks below, each chosen by the
        ' column's Name.
        Dim dgv As DataGridView = CType(sender, DataGridView)
        'ボタンが押された時は資料の本体を開く
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
            Dim confirmValue As String
            Dim confirmName As String
            Dim baseFolder As String
            ' The file name comes from the hidden column two to the right of the link. For a link
            ' in column 1 that is column 3, whose value was set from 資料ファイル名 during load.
            confirmName = CStr(dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value)

            If Dir(openfile) = "MEET.XML" Then
                baseFolder = root & "\"
            Else
                baseFolder = root & "\MEET\"
            End If
            confirmValue = baseFolder & confirmName

            '存在チェック
            If Not IsInsideFolder(baseFolder, confirmValue) Then
                MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
            ElseIf System.IO.File.Exists(confirmValue) = True Then
                'ファイルを開く
                Try
                    ' Hands the path to the shell, which opens it with the associated program; any
                    ' failure, such as no association, is reported by the same message as a
                    ' rejected path.
                    System.Diagnostics.Process.Start(confirmValue)
                Catch ex As Exception
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If
        End If
        '詳細情報を表示
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "詳細情報表示" Then
            Dim Form3 As New Form3
            '資料名称の移動
            Form3.Label1.Text = "資料名称：" + dgv.Item(e.ColumnIndex - 6, e.RowIndex).Value

            '再度rootを読み込み
            Dim xmlDoc As New XmlDocument()
            ' The stored node index, not the visible row number, selects the element, so the right
            ' element is found after the user has sorted the grid.
            Dim hit1 As Integer = CInt(meet.Rows.Item(e.RowIndex).Cells(10).Value)
            xmlDoc.Load(meetfile)
            Dim xmlNodes As XmlNodeList
            xmlNodes = xmlDoc.GetElementsByTagName("資料情報")
            If xmlNodes(hit1).SelectNodes("資料ファイル名").Count = 0 Then
                ' Form3's grid takes three values per row: the label is split after its first
                ' character across the first two cells, and the value goes in the third.
                Form3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                Form3.DataGridView2.Rows.Add("フ", "ァイル名", xmlNodes(hit1)("資料ファイル名").InnerText)
            End If

            ' A missing 資料副題 adds no row at all, unlike file name and software, which show "-".
            If xmlNodes(hit1).SelectNodes("資料副題").Count = 0 Then
            Else
                Form3.DataGridView2.Rows.Add("資", "料副題", xmlNodes(hit1)("資料副題").InnerText)
            End If

            If xmlNodes(hit1).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                Form3.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                Form3.DataGridView2.Rows.Add("作", "成ソフトウェア名", xmlNodes(hit1)("資料ファイル作成ソフトウェア名").InnerText)
            End If

            If xmlNodes(hit1).SelectNodes("その他").Count = 0 Then
                'なし。何もしない
            Else
                'あり
                Form3.DataGridView2.Rows.Add("そ", "の他", "")
                Dim num As Integer
                num = Form3.DataGridView2.RowCount
                With Form3.DataGridView2
                    ' Shades the row at index RowCount - 1 in SeaShell to mark it as a section
                    ' header for the entries that follow.
                    .Rows(num - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(num - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(num - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                ' Only the first その他 element and its first 受注者説明文 are shown; every 予備 under that
                ' first その他 gets its own row, in document order.
                If xmlNodes(hit1).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then
                Else
                    Form3.DataGridView2.Rows.Add("受", "注者説明文", xmlNodes(hit1).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If

                If xmlNodes(hit1).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                Else
                    Dim num1 As Integer
                    For num1 = 0 To xmlNodes(hit1).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        Form3.DataGridView2.Rows.Add("予", "備", xmlNodes(hit1).SelectNodes("その他").Item(0).SelectNodes("予備").Item(num1).InnerText)
                    Next
                End If
            End If
            '「オリジナルファイル情報」タグによる繰り返し
            If xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                'なし
            Else
                'あり
                Form3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                Dim num As Integer
                num = Form3.DataGridView2.RowCount
                With Form3.DataGridView2
                    .Rows(num - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(num - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(num - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With


                Dim i As Integer
                Dim istring As String
                ' Each 資料オリジナルファイル情報 element gets a numbered header row, counting from 1, with its
                ' value cell in LightYellow, followed by a file-name row and a software row whose
                ' label cells are Orange.
                For i = 0 To xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Count - 1
                    istring = (i + 1).ToString
                    Form3.DataGridView2.Rows.Add("オ", "リジナルファイル " & istring, "")
                    num = Form3.DataGridView2.RowCount
                    Form3.DataGridView2(2, num - 1).Style.BackColor = Color.LightYellow
                    Form3.DataGridView2(2, num - 1).Style.SelectionBackColor = Color.LightYellow

                    If xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        Form3.DataGridView2.Rows.Add("", "ファイル名", "-")
                        num = Form3.DataGridView2.RowCount
                        Form3.DataGridView2(1, num - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2(1, num - 1).Style.SelectionBackColor = Color.Orange

                    Else
                        Form3.DataGridView2.Rows.Add("", "ファイル名", xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        num = Form3.DataGridView2.RowCount
                        Form3.DataGridView2(1, num - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2(1, num - 1).Style.SelectionBackColor = Color.Orange

                    End If


                    If xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        Form3.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        num = Form3.DataGridView2.RowCount
                        Form3.DataGridView2(1, num - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2(1, num - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        Form3.DataGridView2.Rows.Add("", "作成ソフト", xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        num = Form3.DataGridView2.RowCount
                        Form3.DataGridView2(1, num - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2(1, num - 1).Style.SelectionBackColor = Color.Orange
                    End If
                Next
            End If
            ' Show is non-modal, so each click opens another independent Form3 window.
            Form3.Show()
        End If
        'オリジナルファイルを開く
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then
            Dim Form2 As New Form2
            ' Column 9 minus 8 is column 1, so Form2's label gets the 資料名称 of the clicked row.
            Form2.Label3.Text = dgv.Item(e.ColumnIndex - 8, e.RowIndex).Value
            Dim xmlDoc As New XmlDocument()
            Dim hit1 As Integer = CInt(meet.Rows.Item(e.RowIndex).Cells(10).Value)
            xmlDoc.Load(meetfile)
            Dim xmlNodes As XmlNodeList
            xmlNodes = xmlDoc.GetElementsByTagName("資料情報")
            If xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                Form2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                Dim i As Integer
                Dim orgcon As String
                Dim konchan As String
                Dim softname As String
                Dim orgpath As String
                Dim highance As String
                For i = 0 To xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Count - 1
                    ' Item(0) gives Nothing when the element has no 資料オリジナルファイル名 child, and the
                    ' null-conditional then yields Nothing, so If falls back to "-". konchan and
                    ' orgcon are read from the same element.
                    konchan = If(xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    orgcon = If(xmlNodes(hit1).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    ' Uses the last three characters of the file name as the type. For example,
                    ' PLAN.XLS gives XLS and shows EXCEL, PLAN.PDF shows PDF as is, and a missing
                    ' name "-" shows "-".
                    highance = Microsoft.VisualBasic.Right(orgcon, 3)
                    Select Case highance
                        Case "XLS"
                            softname = "EXCEL"
                        Case "DOC"
                            softname = "WORD"
                        Case "JTD"
                            softname = "一太郎"
                        Case Else
                            softname = highance
                    End Select

                    'rootの末尾に\がないと面倒なので対応
                    If Dir(openfile) = "MEET.XML" Then
                        orgpath = root & "\ORG\" & orgcon
                    ElseIf Microsoft.VisualBasic.Right(root, 1) = "\" Then
                        orgpath = root & "MEET\ORG\" & orgcon
                    Else
                        orgpath = root & "\MEET\ORG\" & orgcon
                    End If
                    ' Each row carries the displayed name, the derived software label and the full
                    ' path; this path is not passed through IsInsideFolder here.
                    Form2.DataGridView1.Rows.Add(konchan, softname, orgpath)
                Next
            End If

            Form2.Show()
        End If
    End Sub
    '打合せタブでの右クリックの場合(ロード時に手動で作成)
    Private Sub meet_CellMouseClick( _
   ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs _
   ) Handles meet.CellMouseClick
        ' Cleared on every click, left or right, so safile holds a path only while a right-click
        ' on a 資料名称 cell that passed the folder check is being handled.
        safile = ""
        Dim dgv As DataGridView = CType(sender, DataGridView)
        'RightClick---------------------------------------------
        If e.Button = MouseButtons.Right Then
            '「資料名称」列であるか調べる
            If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
                Dim confirmName As String
                Dim baseFolder As String
                confirmName = CStr(dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value)
                If Dir(openfile) = "MEET.XML" Then
                    baseFolder = root & "\"
                Else
                    baseFolder = root & "\MEET\"
                End If

                ' The context menu appears only when the built path stays inside the base folder;
                ' otherwise the right-click does nothing and safile stays empty.
                If IsInsideFolder(baseFolder, baseFolder & confirmName) Then
                    safile = baseFolder & confirmName
                    ContextMenuStrip1.Show(Control.MousePosition)
                End If

            End If
            '----------------------------------------------------------------------

        End If
    End Sub

    ''' <summary>
    ''' Tells whether path, once resolved, lies under baseFolder. GetFullPath resolves relative
    ''' parts such as .. before the prefix test.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal path As String) As Boolean
        Try
            Dim basePath As String = System.IO.Path.GetFullPath(baseFolder)
            ' Ensures the base ends with a separator so a sibling folder is not accepted by
            ' prefix. For example, base C:\R\MEET becomes C:\R\MEET\, and C:\R\MEETING\a.doc then
            ' fails StartsWith.
            If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                basePath &= System.IO.Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = System.IO.Path.GetFullPath(path)
            ' The comparison ignores case, so C:\r\meet\A.DOC is accepted under C:\R\MEET\.
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            ' Any exception from resolving either path, such as invalid characters in the name, is
            ' treated as outside the folder.
            Return False
        End Try
    End Function

#End Region

End Class
