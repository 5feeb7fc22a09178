' Handles clicks on the schedule grid `sche` by resolving the clicked row's document name to a
' file path and acting on it, based on which named column was clicked. A right-click stores the
' path in `safile` for `ContextMenuStrip1`. A content click opens the file, shows its XML details
' in a `Form3`, or lists its original files in a `Form2`. The base folder comes from `root` and
' from whether `openfile` is SCHEDULE.XML. `IsInFolder` is checked before any resolved path is
' used to open a file. Each detail view reloads `schefile` and finds the row's `資料情報` element by
' the index held in cell 10.
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private WithEvents mate As System.Windows.Forms.DataGridView

    '------------------------------------------------------------------------------------------------------------------
    '工程情報の取得処理
    Private Sub sche_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles sche.CellMouseClick
        ' Cleared first, so a right-click outside the name column leaves no path from an earlier
        ' click.
        safile = ""
        Dim datan As DataGridView = CType(sender, DataGridView)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.RowIndex >= 0 And datan.Columns(e.ColumnIndex).Name = "資料名称" Then
                ' The file name sits two columns to the right of the `資料名称` column.
                Dim fol As String = datan.Item(e.ColumnIndex + 2, e.RowIndex).Value
                Dim safolder As String
                ' Dir returns the bare file name when `openfile` exists. With SCHEDULE.XML the
                ' documents sit directly under `root`, otherwise under `root\SCHEDULE`. Example:
                ' root "C:\data" and fol "A.PDF" give "C:\data\SCHEDULE\A.PDF".
                If Dir(openfile) = "SCHEDULE.XML" Then
                    safolder = root + "\"
                    safile = root + "\" + fol
                Else
                    safolder = root + "\" + "SCHEDULE\"
                    safile = root + "\" + "SCHEDULE\" + fol
                End If
                ' A name such as "..\x.pdf" resolves outside the folder, so the stored path is
                ' emptied instead.
                If Not IsInFolder(safolder, safile) Then
                    safile = ""
                End If
                ' The menu opens even when the path was cleared, so its items then see an empty
                ' `safile`.
                ContextMenuStrip1.Show(Control.MousePosition)
            End If
        End If
    End Sub

    Private Sub sche_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles sche.CellContentClick
        Dim datan As DataGridView = CType(sender, DataGridView)
        If e.RowIndex >= 0 And datan.Columns(e.ColumnIndex).Name = "資料名称" Then
            Dim fol As String = datan.Item(e.ColumnIndex + 2, e.RowIndex).Value
            Dim kaiku As String
            Dim kaikufolder As String
            If Dir(openfile) = "SCHEDULE.XML" Then
                kaikufolder = root + "\"
                kaiku = root + "\" + fol
            Else
                kaikufolder = root + "\SCHEDULE\"
                kaiku = root + "\SCHEDULE\" + fol
            End If

            ' The path must both stay inside the folder and exist before the associated program is
            ' started.
            If IsInFolder(kaikufolder, kaiku) AndAlso System.IO.File.Exists(kaiku) Then
                Try
                    'ファイルを関連付けられたソフトで開く
                    System.Diagnostics.Process.Start(kaiku)
                Catch ex As Exception
                    ' Process.Start throws when the file cannot be launched, for example when no
                    ' program is associated with it; the user gets a message instead of an
                    ' unhandled error.
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If
        End If


        ' The document name is six columns to the left of the detail column.
        If e.RowIndex >= 0 And datan.Columns(e.ColumnIndex).Name = "詳細情報表示" Then
            Dim Form3 As New Form3
            Form3.Label1.Text = "資料名称：" + datan(e.ColumnIndex - 6, e.RowIndex).Value

            Dim doc As XmlDocument = New XmlDocument()
            ' With no resolver, external entities and DTDs referenced by the file are not fetched.
            doc.XmlResolver = Nothing
            ' Cell 10 holds the zero-based position of this row's `資料情報` element in document
            ' order. A value of 3 selects the fourth such element.
            Dim cellse As Integer = sche.Rows(e.RowIndex).Cells(10).Value
            ' Reloaded on every click, so the details reflect the file as it is on disk now.
            doc.Load(schefile)
            Dim XmlDocList As XmlNodeList = doc.GetElementsByTagName("資料情報")
            ' `Nothing` converts to 0 for an Integer, so this test is true when no such child
            ' exists. A missing file name still gets a row, with "-".
            If XmlDocList(cellse).SelectNodes("資料ファイル名").Count = Nothing Then
                ' Each label is split so its first character goes in column 0 and the rest in
                ' column 1.
                Form3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                Form3.DataGridView2.Rows.Add("フ", "ァイル名", XmlDocList(cellse).Item("資料ファイル名").InnerText)
            End If
            ' The subtitle row is left out entirely when absent, unlike the file name and software
            ' rows.
            If XmlDocList(cellse).SelectNodes("資料副題").Count = Nothing Then
            Else
                Form3.DataGridView2.Rows.Add("資", "料副題", XmlDocList(cellse).Item("資料副題").InnerText)
            End If
            If XmlDocList(cellse).SelectNodes("資料ファイル作成ソフトウェア名").Count = Nothing Then
                Form3.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                Form3.DataGridView2.Rows.Add("作", "成ソフトウェア名", XmlDocList(cellse).Item("資料ファイル作成ソフトウェア名").InnerText)
            End If
            If XmlDocList(cellse).SelectNodes("その他").Count = Nothing Then
            Else
                ' Section header row with an empty value. Its selection colours match its normal
                ' colours, so it never looks selected.
                Form3.DataGridView2.Rows.Add("そ", "の他", "")
                Dim rowCount As Integer
                rowCount = Form3.DataGridView2.RowCount
                With Form3.DataGridView2
                    .Rows(rowCount - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowCount - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowCount - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                ' Only the first `その他` element is read for the description and spare entries.
                If XmlDocList(cellse).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = Nothing Then
                Else
                    Form3.DataGridView2.Rows.Add("受", "注者説明文", XmlDocList(cellse).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If
                If XmlDocList(cellse).SelectNodes("その他").Item(0).SelectNodes("予備").Count = Nothing Then
                Else
                    Dim i As Integer
                    ' Every `予備` child gets its own row, in document order.
                    For i = 0 To XmlDocList(cellse).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        Form3.DataGridView2.Rows.Add("予", "備", XmlDocList(cellse).SelectNodes("その他").Item(0).SelectNodes("予備").Item(i).InnerText)
                    Next
                End If
            End If

            If XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Count = Nothing Then
            Else
                ' Unlike `その他`, every `資料オリジナルファイル情報` element is listed, each under its own
                ' numbered sub-header.
                Form3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                Dim rowCount As Integer
                rowCount = Form3.DataGridView2.RowCount
                With Form3.DataGridView2
                    .Rows(rowCount - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(rowCount - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(rowCount - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                Dim i As Integer
                For i = 0 To XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Count - 1
                    ' Numbering is one-based: i = 0 labels the row "オリジナルファイル 1".
                    Dim mojiwari As Integer = i + 1
                    Dim kadj As String
                    kadj = mojiwari.ToString
                    Form3.DataGridView2.Rows.Add("オ", "リジナルファイル " + kadj, "")
                    rowCount = Form3.DataGridView2.RowCount
                    ' Only the value cell of the numbered row is tinted. The name and software
                    ' rows below tint their label cell instead.
                    Form3.DataGridView2.Item(2, rowCount - 1).Style.BackColor = Color.LightYellow
                    Form3.DataGridView2.Item(2, rowCount - 1).Style.SelectionBackColor = Color.LightYellow
                    If XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Count = Nothing Then
                        ' Sub-rows leave column 0 blank and always appear, using "-" when the
                        ' element is missing.
                        Form3.DataGridView2.Rows.Add("", "ファイル名", "-")
                        Dim rowCount2 As Integer
                        rowCount2 = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        Form3.DataGridView2.Rows.Add("", "ファイル名", XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        Dim rowCount2 As Integer
                        rowCount2 = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.SelectionBackColor = Color.Orange
                    End If
                    If XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = Nothing Then
                        Form3.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        Dim rowCount2 As Integer
                        rowCount2 = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        Form3.DataGridView2.Rows.Add("", "作成ソフト", XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        Dim rowCount2 As Integer
                        rowCount2 = Form3.DataGridView2.RowCount
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.BackColor = Color.Orange
                        Form3.DataGridView2.Item(1, rowCount2 - 1).Style.SelectionBackColor = Color.Orange
                    End If
                Next
            End If
            ' Shown modeless, so several detail windows can be open at once.
            Form3.Show()
        End If

        If e.RowIndex >= 0 And datan.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then
            Dim Form2 As New Form2
            ' The document name is eight columns to the left of this column.
            Form2.Label3.Text = datan(e.ColumnIndex - 8, e.RowIndex).Value
            Dim ogup As String, atpath As String, atsyub As String, atfile As String, orgpath As String

            Dim doc As XmlDocument = New XmlDocument()
            doc.XmlResolver = Nothing
            Dim cellse As Integer = sche.Rows(e.RowIndex).Cells(10).Value
            doc.Load(schefile)
            Dim XmlDocList As XmlNodeList = doc.GetElementsByTagName("資料情報")
            If XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Count = Nothing Then
                ' With no original-file entries, a single message row replaces the list.
                Form2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                Dim i As Integer
                For i = 0 To XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Count - 1
                    ' `?.` yields Nothing when no file name element exists, and If then
                    ' substitutes "-".
                    atfile = If(XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    ogup = If(XmlDocList(cellse).SelectNodes("資料オリジナルファイル情報").Item(i).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    ' The last three characters pick the type label, with a case-sensitive match.
                    ' "REPORT.XLS" gives "XLS" and then "EXCEL". Other endings, including "-", are
                    ' shown as they are.
                    atsyub = Strings.Right(ogup, 3)
                    Select Case atsyub
                        Case "XLS"
                            atpath = "EXCEL"
                        Case "DOC"
                            atpath = "WORD"
                        Case "JTD"
                            atpath = "一太郎"
                        Case Else
                            atpath = atsyub
                    End Select

                    ' Originals live in an ORG subfolder of the same base folder used for the
                    ' documents.
                    If Dir(openfile) = "SCHEDULE.XML" Then
                        orgpath = root + "\ORG\" + ogup
                    Else
                        ' Avoids a doubled separator: root "C:\data\" and "A.XLS" give
                        ' "C:\data\SCHEDULE\ORG\A.XLS".
                        If Strings.Right(root, 1) = "\" Then
                            orgpath = root + "SCHEDULE\ORG\" + ogup
                        Else
                            orgpath = root + "\SCHEDULE\ORG\" + ogup
                        End If
                    End If
                    ' The columns are the file name, the type label and the full path.
                    Form2.DataGridView1.Rows.Add(atfile, atpath, orgpath)
                Next
            End If
            Form2.Show()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when `target` resolves to a location under `baseDir`. Any exception from
    ''' path resolution, such as invalid characters, yields False.
    ''' </summary>
    Private Function IsInFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        Try
            ' GetFullPath resolves ".." segments and relative parts before the comparison, so
            ' "C:\data\..\x" becomes "C:\x".
            Dim basePath As String = Path.GetFullPath(baseDir)
            ' The trailing separator stops a sibling such as "C:\dataX\f" matching base "C:\data".
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                basePath += Path.DirectorySeparatorChar.ToString()
            End If
            Dim fullPath As String = Path.GetFullPath(target)
            ' The comparison ignores case to match the case-insensitive Windows file system.
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
