' Lists the documents in a plan XML file in a read-only grid and opens the document, its details
' or its original files when a cell is clicked. planload reads every 資料情報 element from planfile
' into the grid, one row per element, and keeps each element's zero-based index in hidden column
' 10. plan_CellContentClick uses that index to reload the same file and find the element again, so
' planload must run before any click. Both methods find document files from root: directly under
' it when openfile is named PLAN.XML, and under root\PLAN otherwise. plan_CellPainting only
' changes how data cells are drawn.
Option Explicit On

Imports System.Xml
Imports System.IO
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the plan XML. planload reads it, and every detail or original-file click reloads it,
    ''' so it must stay valid while the grid is shown.
    ''' </summary>
    Dim planfile As String
    ''' <summary>
    ''' Set to planfile only after a non-empty list has been built, then copied to actcon.
    ''' </summary>
    Dim tlp5 As String
    Dim planti As Label
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to the grid that planload creates at run
    ''' time.
    ''' </summary>
    Dim WithEvents plan As DataGridView

    ''' <summary>
    ''' Adds a title label, a note label and the document grid to TableLayoutPanel5. With no 資料情報
    ''' elements, the labels appear but the grid is never added.
    ''' </summary>
    Private Sub planload()

        tabplan()

        Dim xmlDoc As XmlDocument
        Dim elems As XmlNodeList

        ' Any run-time error from here to the end of the method is ignored, and execution
        ' continues at the next statement instead of leaving the method.
        On Error Resume Next

        planti = New Label
        With planti
            .Size = New System.Drawing.Size(480, 50)
            .Text = "施工計画書"
            .Font = New System.Drawing.Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        TableLayoutPanel5.Controls.Add(planti)


        tyu1 = New Label
        With tyu1
            .Size = New System.Drawing.Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New System.Drawing.Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        TableLayoutPanel5.Controls.Add(tyu1)

        '一覧表作成
        Dim i As Integer
        '配置ファイル読込み用
        '１．オブジェクト作成ｘｍｌ読み込み用
        xmlDoc = New XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities that the plan file
        ' refers to.
        xmlDoc.XmlResolver = Nothing

        ' Holds back layout while the grid is built; ResumeLayout(False) on both exit paths ends
        ' the suspension without forcing an immediate layout pass.
        Me.SuspendLayout()

        '資料情報作成
        xmlDoc.Load(planfile)
        '資料情報数取得
        elems = xmlDoc.GetElementsByTagName("資料情報")
        ' The grid is read-only and users cannot add, delete or resize anything, so it changes
        ' only through this method and column sorting.
        plan = New DataGridView
        With plan
            .ColumnCount = 0                        '第１ヶ列に文頭に番号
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
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .ReadOnly = True
            .Dock = DockStyle.Fill
            ' Starts with no current cell, so no row looks selected when the list first appears.
            .CurrentCell = Nothing
            .Margin = New System.Windows.Forms.Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New System.Windows.Forms.Padding(8, 3, 8, 3)
            .ScrollBars = ScrollBars.Both
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End With

        ' Automatic sorting on this column and on the creation-date column can reorder rows, which
        ' is why the element index is also stored in column 10.
        Dim gnum As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With gnum
            .Name = "番号"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(gnum)
        ' With UseColumnTextForLinkValue False, each link shows its own cell value, the document
        ' name, rather than one shared text.
        Dim gname As DataGridViewLinkColumn = New DataGridViewLinkColumn()
        With gname
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(gname)
        Dim fsize As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With fsize
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(fsize)
        ' Hidden file name column; the click handler reads it two columns to the right of the name
        ' link (1 + 2 = 3).
        Dim fname As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With fname
            .Name = "ファイル名"
            .Visible = False
        End With
        plan.Columns.Add(fname)
        Dim daib As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With daib
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(daib)
        Dim sho As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With sho
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(sho)
        Dim plansakusei As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With plansakusei
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(plansakusei)
        ' UseColumnTextForButtonValue puts the same caption on every row's button, so the cells
        ' need no values.
        Dim siyo As DataGridViewButtonColumn = New DataGridViewButtonColumn()
        With siyo
            .Name = "詳細情報表示"
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black

        End With
        plan.Columns.Add(siyo)
        Dim syosai As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With syosai
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(syosai)
        Dim ori As DataGridViewButtonColumn = New DataGridViewButtonColumn()
        With ori
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        plan.Columns.Add(ori)
        ' Hidden column at position 10 holding the element index; all code reads it by position,
        ' not by name.
        Dim zfname As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With zfname
            .Name = "番号"
            .Visible = False
        End With
        plan.Columns.Add(zfname)


        ' With no elements, the empty grid is never added to the panel, and Button2, tlp5 and
        ' actcon are left unchanged.
        If elems.Count = 0 Then
            Me.ResumeLayout(False)
            Exit Sub
        End If

        Dim fname1 As String
        Dim fk As FileInfo

        ' Rows(i) is the row just added, because rows are appended in element order and cannot be
        ' sorted while this loop runs.
        For i = 0 To elems.Count - 1

            plan.Rows.Add()

            ' Shows a one-based number, so element 0 is shown as 1.
            plan.Rows(i).Cells(0).Value = i + 1                  '番号

            '資料名称
            If elems(i).SelectNodes("資料名称").Count = 0 Then
                plan.Rows(i).Cells(1).Value = "-"
            Else
                ' Item returns the first child element with this name, so when there are several
                ' only the first is shown; a missing element shows "-".
                plan.Rows(i).Cells(1).Value = elems(i).Item("資料名称").InnerText
            End If

            '資料ファイル名
            If elems(i).SelectNodes("資料ファイル名").Count = 0 Then
                plan.Rows(i).Cells(3).Value = "-"
            Else
                plan.Rows(i).Cells(3).Value = elems(i).Item("資料ファイル名").InnerText
            End If

            ' Dir returns only the file-name part of openfile. When that name is PLAN.XML,
            ' documents sit directly under root; otherwise they are under root\PLAN.
            If Dir(openfile, FileAttribute.Normal) = "PLAN.XML" Then
                fname1 = root + "\" + plan.Rows(i).Cells(3).Value
            Else
                fname1 = root + "\PLAN\" + plan.Rows(i).Cells(3).Value
            End If
            ' The size is read only if the file exists; a missing file shows "-" in the size
            ' column.
            fk = New FileInfo(fname1)

            'ファイルサイズ
            If File.Exists(fname1) Then
                Dim fls As Long
                Dim fls_kb As Double
                fls = fk.Length
                ' Sizes use 1000 bytes per KB, so 1,536,000 bytes shows as "1,536 KB". A value
                ' that rounds to zero, such as 400 bytes, shows "0 KB".
                fls_kb = (fls / 1000)
                plan.Rows(i).Cells(2).Value = Format(fls_kb, "#,0") & " KB"                 'ファイルサイズ
            Else
                plan.Rows(i).Cells(2).Value = "-"
            End If

            '資料大分類
            If elems(i).SelectNodes("資料大分類").Count = 0 Then
                plan.Rows(i).Cells(4).Value = "-"
            Else
                plan.Rows(i).Cells(4).Value = elems(i).Item("資料大分類").InnerText
            End If
            '資料小分類
            If elems(i).SelectNodes("資料小分類").Count = 0 Then
                plan.Rows(i).Cells(5).Value = "-"
            Else
                plan.Rows(i).Cells(5).Value = elems(i).Item("資料小分類").InnerText
            End If
            '資料作成日
            If elems(i).SelectNodes("資料作成日").Count = 0 Then
                plan.Rows(i).Cells(6).Value = "-"
            Else
                plan.Rows(i).Cells(6).Value = elems(i).Item("資料作成日").InnerText
            End If
            ' その他
            '※その他があれば「☆」：オリジナルが有れば「★」

            If elems(i).SelectNodes("その他").Count <> 0 Then
                ' Only whether the その他 and 資料オリジナルファイル情報 elements exist decides the marks; their
                ' contents are not examined here.
                If elems(i).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    '★：オリジナル有(その他あり)
                    plan.Rows(i).Cells(8).Value = "☆ ★"
                Else
                    '☆：オリジナル無(その他あり)
                    plan.Rows(i).Cells(8).Value = "☆"
                End If
            Else
                If elems(i).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    '★：オリジナル有(その他なし)
                    plan.Rows(i).Cells(8).Value = "★"
                Else
                    '-：オリジナル無(その他なし)
                    plan.Rows(i).Cells(8).Value = ""
                End If

            End If
            ' Zero-based element index; the click handler uses it to find this row's element after
            ' the rows have been sorted.
            plan.Rows(i).Cells(10).Value = i

        Next i

        ' The grid is added only after all rows are filled, while layout is still suspended.
        TableLayoutPanel5.Controls.Add(plan)

        '画面描画再開
        Me.ResumeLayout(False)


        TableLayoutPanel5.Select()

        Button2.Visible = True

        ' Records the loaded plan file as the active content through tlp5 and actcon.
        tlp5 = planfile
        actcon = tlp5

    End Sub
    ''' <summary>
    ''' For data cells only, paints every part except the focus rectangle and sets Handled so
    ''' default painting does not draw it again; header cells keep default painting.
    ''' </summary>
    Public Sub plan_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles plan.CellPainting

        '列ヘッダー／行ヘッダー以外の場合
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            'セルの部分のみ任意に描画する（セル境界線、セル背景、セル内容描画指定）
            Dim parts = e.PaintParts And Not DataGridViewPaintParts.Focus

            '指定された部分を通常描画とする
            e.Paint((e.ClipBounds), parts)

            'セル描画処理完了
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Acts on three columns, each matched by name: the name link opens the document, 詳細情報表示 opens
    ''' a Form3 detail list, and オリジナルで開く opens a Form2 list of original files. Header clicks are
    ''' ignored because each branch needs a row index of 0 or more.
    ''' </summary>
    Private Sub plan_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles plan.CellContentClick
        Dim dgv As DataGridView = CType(sender, DataGridView)

        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
            Dim fname As String
            Dim baseDir As String
            ' The link is in column 1, so 1 + 2 = 3 reads the hidden file name column.
            Dim seikei As String = dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value
            If Dir(openfile, FileAttribute.Normal) = "PLAN.XML" Then
                baseDir = root & "\"
            Else
                baseDir = root & "\PLAN\"
            End If
            fname = baseDir & seikei
            ' If IsInsideFolder rejects the combined path, a message is shown and nothing is
            ' opened or checked further.
            If Not IsInsideFolder(baseDir, fname) Then
                MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
            ElseIf File.Exists(fname) Then
                Try
                    ' Launches the file through the process start machinery; any exception, such
                    ' as a file type with no program to open it, shows a message instead.
                    System.Diagnostics.Process.Start(fname)
                Catch ex As Exception
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを開く")
            End If
        End If
        '詳細情報


        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "詳細情報表示" Then
            ' Builds a new modeless Form3 on every click; the rows are rebuilt from the XML as it
            ' is on disk at that moment.
            Dim p3 As Form3 = New Form3
            ' The button is in column 7, so 7 - 6 = 1 reads the document name.
            p3.Label1.Text = "資料名称：" + dgv.Item(e.ColumnIndex - 6, e.RowIndex).Value
            Dim xmlDoc3 As New XmlDocument
            Dim elems3 As XmlNodeList
            Dim rows As Integer
            Dim mov As Integer
            Dim cc As String
            Dim cnum As Integer

            ' Element index from hidden column 10, so the right element is found even after
            ' sorting.
            rows = Me.plan.Rows(e.RowIndex).Cells(10).Value

            xmlDoc3.XmlResolver = Nothing
            ' Reloads planfile rather than reusing planload's document, so the details reflect the
            ' file's current contents.
            xmlDoc3.Load(planfile)
            elems3 = xmlDoc3.GetElementsByTagName("資料情報")

            If elems3(rows).SelectNodes("資料ファイル名").Count = 0 Then
                ' Each detail label is split across the first two columns, with its first
                ' character in column 0 and the rest in column 1; the value goes in column 2.
                p3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                p3.DataGridView2.Rows.Add("フ", "ァイル名", elems3(rows).Item("資料ファイル名").InnerText)
            End If

            ' A missing subtitle adds no row, while a missing file name or creation software adds
            ' a row showing "-".
            If elems3(rows).SelectNodes("資料副題").Count = 0 Then

            Else
                p3.DataGridView2.Rows.Add("資", "料副題", elems3(rows).Item("資料副題").InnerText)
            End If

            If elems3(rows).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                p3.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                p3.DataGridView2.Rows.Add("作", "成ソフトウェア名", elems3(rows).Item("資料ファイル作成ソフトウェア名").InnerText)
            End If

            If elems3(rows).SelectNodes("その他").Count = 0 Then

            Else
                ' Section heading row with an empty value, shaded SeaShell in both normal and
                ' selected states to set it apart from data rows.
                p3.DataGridView2.Rows.Add("そ", "の他", "")
                'セルの設定
                cnum = p3.DataGridView2.RowCount
                With p3.DataGridView2
                    .Rows(cnum - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(cnum - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(cnum - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With

                ' Only the first その他 element and its first 受注者説明文 are read.
                If elems3(rows).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then

                Else
                    p3.DataGridView2.Rows.Add("受", "注者説明文", elems3(rows).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If

                If elems3(rows).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then

                Else
                    ' Every 予備 under the first その他 gets its own row, in document order.
                    For mov = 0 To elems3(rows).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        p3.DataGridView2.Rows.Add("予", "備", elems3(rows).SelectNodes("その他").Item(0).SelectNodes("予備").Item(mov).InnerText)
                    Next
                End If

            End If

            If elems3(rows).SelectNodes("資料オリジナルファイル情報").Count = 0 Then

            Else
                p3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")

                'セルの設定
                cnum = p3.DataGridView2.RowCount
                With p3.DataGridView2
                    .Rows(cnum - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(cnum - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(cnum - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With

                ' Each original-file entry gets a numbered heading with a one-based count, so the
                ' third entry is "オリジナルファイル 3", followed by its file name and software rows with
                ' orange label cells.
                For mov = 0 To elems3(rows).SelectNodes("資料オリジナルファイル情報").Count - 1
                    Dim gros As Integer = mov + 1
                    cc = gros.ToString
                    p3.DataGridView2.Rows.Add("オ", "リジナルファイル " & cc, "")
                    cnum = p3.DataGridView2.RowCount
                    '三列目の背景色を設定
                    p3.DataGridView2.Item(2, cnum - 1).Style.BackColor = Color.LightYellow
                    p3.DataGridView2.Item(2, cnum - 1).Style.SelectionBackColor = Color.LightYellow
                    ' Missing child elements still produce a row showing "-", so every entry has
                    ' the same three-row layout.
                    If elems3(rows).SelectNodes("資料オリジナルファイル情報").Item(mov).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        p3.DataGridView2.Rows.Add("", "ファイル名", "-")
                        '二列目の背景色を設定
                        cnum = p3.DataGridView2.RowCount
                        p3.DataGridView2.Item(1, cnum - 1).Style.BackColor = Color.Orange
                        p3.DataGridView2.Item(1, cnum - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        p3.DataGridView2.Rows.Add("", "ファイル名", elems3(rows).SelectNodes("資料オリジナルファイル情報").Item(mov).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        '二列目の背景色を設定
                        cnum = p3.DataGridView2.RowCount
                        p3.DataGridView2.Item(1, cnum - 1).Style.BackColor = Color.Orange
                        p3.DataGridView2.Item(1, cnum - 1).Style.SelectionBackColor = Color.Orange
                    End If
                    If elems3(rows).SelectNodes("資料オリジナルファイル情報").Item(mov).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        p3.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        '二列目の背景色を設定
                        cnum = p3.DataGridView2.RowCount
                        p3.DataGridView2.Item(1, cnum - 1).Style.BackColor = Color.Orange
                        p3.DataGridView2.Item(1, cnum - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        p3.DataGridView2.Rows.Add("", "作成ソフト", elems3(rows).SelectNodes("資料オリジナルファイル情報").Item(mov).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        '二列目の背景色を設定
                        cnum = p3.DataGridView2.RowCount
                        p3.DataGridView2.Item(1, cnum - 1).Style.BackColor = Color.Orange
                        p3.DataGridView2.Item(1, cnum - 1).Style.SelectionBackColor = Color.Orange
                    End If

                Next mov
            End If

            ' Show is modeless, so several detail windows can be open at once next to the list.
            p3.Show()

        End If

        'オリジナル

        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then
            ' Lists every original file of the clicked document in a new Form2, one row per
            ' 資料オリジナルファイル情報 element.
            Dim p2 As Form2 = New Form2
            ' The button is in column 9, so 9 - 8 = 1 reads the document name for the form's
            ' label.
            p2.Label3.Text = dgv.Item(e.ColumnIndex - 8, e.RowIndex).Value
            Dim xmlDoc2 As New XmlDocument
            Dim elems2 As XmlNodeList
            Dim rows As Integer
            Dim j As Integer
            Dim o_file As String
            Dim o_hantei As String
            Dim o_sapu As String
            Dim o_gr As String

            rows = Me.plan.Rows(e.RowIndex).Cells(10).Value
            xmlDoc2.XmlResolver = Nothing
            xmlDoc2.Load(planfile)
            elems2 = xmlDoc2.GetElementsByTagName("資料情報")

            If elems2(rows).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                p2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else
                For j = 0 To elems2(rows).SelectNodes("資料オリジナルファイル情報").Count - 1

                    ' Both values start as the first original file name, or "-" when there is
                    ' none; o_file stays the bare name, and o_gr is later turned into a full path.
                    o_file = If(elems2(rows).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    o_gr = If(elems2(rows).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")

                    '拡張子から作成ソフトウェアを判定
                    o_hantei = Microsoft.VisualBasic.Right(o_gr, 3)
                    ' Maps the last three characters of the name to a program name: "A.XLS" gives
                    ' EXCEL, "A.DOC" gives WORD, "A.JTD" gives 一太郎, and "A.PDF" shows "PDF". A
                    ' missing name gives "-".
                    Select Case o_hantei
                        Case "XLS"
                            o_sapu = "EXCEL"
                        Case "DOC"
                            o_sapu = "WORD"
                        Case "JTD"
                            o_sapu = "一太郎"
                        Case Else
                            o_sapu = o_hantei
                    End Select
                    If Dir(openfile, FileAttribute.Normal) = "PLAN.XML" Then
                        o_gr = root & "\ORG\" & o_gr
                    Else
                        ' Avoids a doubled backslash. A root of "D:\DATA\" gives
                        ' "D:\DATA\PLAN\ORG\A.XLS", and "D:\DATA" gives the same result. The
                        ' PLAN.XML branch does not make this check.
                        If Microsoft.VisualBasic.Right(root, 1) = "\" Then
                            o_gr = root & "PLAN\ORG\" & o_gr
                        Else
                            o_gr = root & "\PLAN\ORG\" & o_gr
                        End If
                    End If

                    ' Columns are the bare name, the program name and the full path under the ORG
                    ' folder; the path is only shown here and is not checked for existence.
                    p2.DataGridView1.Rows.Add(o_file, o_sapu, o_gr)
                Next j

            End If
            p2.Show()
        End If

    End Sub


End Class
