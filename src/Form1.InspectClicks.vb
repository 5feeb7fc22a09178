' Handles clicks in the inspection grid `insp`. A left click on a material name opens the linked
' file. A details cell fills Form3 with that entry's metadata, and an "open original" cell lists
' the entry's original files in Form2. A right click on a name stores the resolved path in the
' shared field safile and shows ContextMenuStrip1. Paths are built from root, depending on whether
' openfile is INSPECT.XML, and name clicks check them with IsUnderRoot; the detail and original
' views reload inspfile and pick the 資料情報 element whose position is held in the row's cell 10.
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "データグリッドビューセルクリック"
    ''' <summary>
    ''' データグリッドビューセルクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub insp_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles insp.CellContentClick
        ' sender is the grid that raised the event. The three If blocks below each test a
        ' different column name, so at most one of them runs per click.
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        '条件①：行番号が０以上、条件②、クリックされたセルに応じた処理を行う

        '資料名称クリック
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
            '資料ファイルのリンク先へ
            Dim sfilen As String ' ファイル名
            Dim rinkfilen As String
            ' The file name sits two columns to the right of 資料名称. The details cell is six columns
            ' to its right and the original cell eight, which is why the later blocks subtract 6
            ' and 8 to reach the name.
            rinkfilen = dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value
            ' Dir$ returns only the file name of openfile when that file exists. When it is
            ' INSPECT.XML, files lie directly under root; otherwise the INSPECT subfolder is
            ' added, so root C:\CD and A.PDF give C:\CD\INSPECT\A.PDF.
            If Dir$(openfile) = "INSPECT.XML" Then
                sfilen = root & "\" & rinkfilen
            Else
                sfilen = root & "\INSPECT\" & rinkfilen
            End If
            If File.Exists(sfilen) Then
                ' IsUnderRoot turns away names such as ..\x.txt that resolve outside root. The
                ' user sees the same message as for a failed launch.
                If Not IsUnderRoot(sfilen) Then
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                Else
                    Try
                        ' Process.Start with a document path opens it in the program tied to its
                        ' extension. Any exception, such as a missing association, ends in the
                        ' message box instead of escaping the handler.
                        System.Diagnostics.Process.Start(sfilen)
                    Catch ex As Exception
                        MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                    End Try
                End If
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If
        End If

        '詳細情報
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "詳細情報表示" Then
            Dim rinknum As Integer  ' 選択した行
            Dim muitem As Integer  ' 資料情報数
            Dim Form3 As New Form3
            Form3.Label1.Text = "資料名称：" + dgv.Item(e.ColumnIndex - 6, e.RowIndex).Value
            ' XMLファイルを開く
            Dim xdoc As New XmlDocument()
            ' Cell 10 holds the zero-based position of this entry among the 資料情報 elements in
            ' document order, and it is used directly as the index into mainnode.
            rinknum = insp.Rows(e.RowIndex).Cells(10).Value
            ' The XML is loaded again on every click, so the view shows the file as it is on disk
            ' at that moment.
            xdoc.Load(inspfile)
            'XMLを解析する
            Dim mainnode As XmlNodeList = xdoc.GetElementsByTagName("資料情報")

            '資料ファイル名
            If mainnode(rinknum).SelectNodes("資料ファイル名").Count = 0 Then
                ' Each caption is split across the first two columns, first character then the
                ' rest. File name and software show "-" when missing, while subtitle, その他 and
                ' original-file sections add no row when absent.
                Form3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                Form3.DataGridView2.Rows.Add("フ", "ァイル名", mainnode(rinknum).Item("資料ファイル名").InnerText)
            End If
            '資料副題のタイトル名
            If mainnode(rinknum).SelectNodes("資料副題").Count = 0 Then
            Else
                Form3.DataGridView2.Rows.Add("資", "料副題", mainnode(rinknum).Item("資料副題").InnerText)
            End If
            '作成ソフト
            If mainnode(rinknum).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                Form3.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                Form3.DataGridView2.Rows.Add("作", "成ソフトウェア名", mainnode(rinknum).Item("資料ファイル作成ソフトウェア名").InnerText)
            End If
            'その他
            If mainnode(rinknum).SelectNodes("その他").Count = 0 Then
            Else
                Form3.DataGridView2.Rows.Add("そ", "の他", "")
                ' Taking RowCount after the Add makes muitem - 1 the section heading just added.
                ' It gets SeaShell in both normal and selected state, so selecting it does not
                ' change its look.
                muitem = Form3.DataGridView2.RowCount
                With Form3.DataGridView2
                    .Rows(muitem - 1).DefaultCellStyle.BackColor = System.Drawing.Color.SeaShell
                    .Rows(muitem - 1).DefaultCellStyle.SelectionBackColor = System.Drawing.Color.SeaShell
                    .Rows(muitem - 1).DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
                End With

                '受注者説明文
                If mainnode(rinknum).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then
                Else
                    ' Only the first その他 element and its first 受注者説明文 are read, but every 予備 under
                    ' that first その他 gets its own row.
                    Form3.DataGridView2.Rows.Add("受", "注者説明文", mainnode(rinknum).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If
                '予備
                If mainnode(rinknum).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                Else
                    For i As Integer = 0 To mainnode(rinknum).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        Form3.DataGridView2.Rows.Add("予", "備", mainnode(rinknum).SelectNodes("その他").Item(0).SelectNodes("予備").Item(i).InnerText)
                    Next
                End If
            End If
            '資料オリジナルファイル情報
            If mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
            Else
                Form3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                muitem = Form3.DataGridView2.RowCount
                With Form3.DataGridView2
                    .Rows(muitem - 1).DefaultCellStyle.BackColor = System.Drawing.Color.SeaShell
                    .Rows(muitem - 1).DefaultCellStyle.SelectionBackColor = System.Drawing.Color.SeaShell
                    .Rows(muitem - 1).DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
                End With
                ' Each original file gets a numbered heading, starting at オリジナルファイル 1, with a
                ' light yellow value cell. It is followed by file-name and software rows with an
                ' orange caption cell, showing "-" when the child element is missing.
                For i As Integer = 0 To mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Count - 1
                    Dim ic As Integer
                    Dim num As String
                    ic = i + 1
                    num = ic.ToString
                    Form3.DataGridView2.Rows.Add(("オ"), "リジナルファイル " & num, "")
                    muitem = Form3.DataGridView2.RowCount
                    Form3.DataGridView2.Item(2, muitem - 1).Style.BackColor = Color.LightYellow
                    Form3.DataGridView2.Item(2, muitem - 1).Style.SelectionBackColor = Color.LightYellow
                    ' オリジナルファイルの場合ファイル名
                    If mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        Form3.DataGridView2.Rows.Add((""), ("ファイル名"), ("-"))
                        muitem = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, muitem - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, muitem - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        Form3.DataGridView2.Rows.Add((""), ("ファイル名"), (mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0).InnerText))
                        muitem = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, muitem - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, muitem - 1).Style.SelectionBackColor = Color.Orange
                    End If

                    ' --- 資料オリジナルファイル作成ソフトウェア名を挿入 ---
                    If mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        Form3.DataGridView2.Rows.Add((""), ("作成ソフト"), ("-"))
                        muitem = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, muitem - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, muitem - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        Form3.DataGridView2.Rows.Add((""), ("作成ソフト"), (mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText))
                        muitem = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, muitem - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, muitem - 1).Style.SelectionBackColor = Color.Orange
                    End If

                Next
            End If
            ' Show is modeless, so every click opens another Form3 window.
            Form3.Show()
        End If

        ' オリジナルで開く
        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then
            Dim Form2 As New Form2

            ' The material name is eight columns to the left of this cell.
            Form2.Label3.Text = dgv.Item(e.ColumnIndex - 8, e.RowIndex).Value
            ' XMLファイルを開く
            Dim xdoc As New XmlDocument()
            Dim rinknum As Integer  ' 選択した行
            rinknum = insp.Rows(e.RowIndex).Cells(10).Value
            xdoc.Load(inspfile)
            'XMLを解析する
            Dim mainnode As XmlNodeList = xdoc.GetElementsByTagName("資料情報")
            '資料オリジナルファイル情報
            If mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                Form2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")

            Else
                For i As Integer = 0 To mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Count - 1
                    ' --- 資料オリジナルファイル情報 必須（複数設定可能）-----
                    ' --- 資料オリジナルファイル名 必須（11 ファイル名）-----
                    Dim sfilen As String         ' 資料オリジナルファイル名
                    Dim kdata As String          '形式名
                    Dim rinkfilen As String      'パス付ファイル名　リンク

                    ' The ?. operator yields Nothing when the entry has no 資料オリジナルファイル名, and If
                    ' then falls back to "-". sfilen keeps the bare name for display, while
                    ' rinkfilen is turned into a full path below.
                    sfilen = If(mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    rinkfilen = If(mainnode(rinknum).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    Dim Fileext As String
                    ' The type comes from the last three characters. With binary string
                    ' comparison, REPORT.XLS gives EXCEL, while report.xls or PLAN.PDF fall to
                    ' Case Else and show xls or PDF; a missing name "-" shows as "-".
                    Fileext = Strings.Right(rinkfilen, 3)
                    Select Case (Fileext)
                        Case "XLS"
                            kdata = "EXCEL"
                        Case "DOC"
                            kdata = "WORD"
                        Case "JTD"
                            kdata = "一太郎"
                        Case Else
                            kdata = Fileext
                    End Select
                    'オリジナルファイルへのパス
                    If Dir$(openfile) = "INSPECT.XML" Then
                        rinkfilen = root & "\ORG\" & rinkfilen
                    Else
                        If Strings.Right(root, 1) = "\" Then
                            rinkfilen = root & "INSPECT\ORG\" & rinkfilen
                        Else
                            rinkfilen = root & "\INSPECT\ORG\" & rinkfilen
                        End If
                    End If

                    ' Form2 receives display name, type and full path as its three columns; the
                    ' path is not checked with IsUnderRoot here.
                    Form2.DataGridView1.Rows.Add(sfilen, kdata, rinkfilen)

                Next
            End If
            Form2.Show()
        End If
    End Sub

    Private Sub insp_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles insp.CellMouseClick

        ' safile is cleared on every mouse click, so it is non-empty only after a right click on a
        ' name that resolves inside root.
        safile = ""
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
                Dim sfilen As String ' ファイル名
                ' The offset and path rule match the left click on 資料名称, but the file need not
                ' exist for the menu to appear.
                sfilen = dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value
                If Dir$(openfile) = "INSPECT.XML" Then
                    safile = root & "\" & sfilen
                Else
                    safile = root & "\INSPECT\" & sfilen
                End If
                If IsUnderRoot(safile) Then
                    ' MousePosition is in screen coordinates, which is what
                    ' ContextMenuStrip.Show(Point) expects.
                    ContextMenuStrip1.Show(MousePosition)
                Else
                    safile = ""
                End If
            End If
        End If

    End Sub

    Private Function IsUnderRoot(ByVal target As String) As Boolean
        Try
            ' GetFullPath resolves . and .. segments, so C:\CD\INSPECT\..\..\x.txt becomes
            ' C:\x.txt and fails the prefix test against C:\CD\.
            Dim basePath As String = Path.GetFullPath(root & "\")
            ' Ending the base with a separator stops root C:\CD from matching C:\CDX\file.
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then basePath &= Path.DirectorySeparatorChar
            Dim fullPath As String = Path.GetFullPath(target)
            ' The prefix test ignores case. Any exception from path resolution, such as invalid
            ' characters, returns False through the Catch.
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' WithEvents lets methods of the form bind to this grid's events through Handles clauses.
    ''' </summary>
    Private WithEvents salv As System.Windows.Forms.DataGridView

End Class
