' Builds a read-only grid of material documents and handles clicks on it. mateload reads every
' 資料情報 element from the XML file at matefile into the DataGridView mate and adds it to
' TableLayoutPanel7 below a title label and a legend label. The click handlers map a grid row back
' to its XML element through hidden column 10, which stores the element's zero-based index. They
' reload matefile on each click to fill Form3 with details or Form2 with original-file entries.
' Document paths are built from root, with \MATERIAL added unless openfile is named MATERIAL.XML,
' and IsUnderFolder must accept a path before it is opened or put in safile.
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the XML file that mateload reads; the detail and original-file handlers reload this
    ''' same path, so it must still name that file when they run.
    ''' </summary>
    Dim matefile As String
    Dim tlp7 As String
    ''' <summary>
    ''' Title label, created anew on each mateload call.
    ''' </summary>
    Dim mateti As Label

    Private Sub mateload()
        tabmate()

        '---機材関係一覧の生成
        On Error Resume Next   'エラーの場合は次を実行
        mateti = New Label
        With mateti
            .Size = New Size(480, 50)
            .Text = "機材関係資料"
            .Font = New Font(15, 15)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.TableLayoutPanel7.Controls.Add(mateti)

        tyu1 = New Label
        With tyu1
            .Size = New Size(480, 15)
            .Text = "<詳細>に星印が表示されている場合　★：オリジナルファイル有り ☆：その他特記事項有り"
            .Font = New Font(9, 9)
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleLeft
        End With
        Me.TableLayoutPanel7.Controls.Add(tyu1)

        'XMLを読み込む(機材関係ファイル)
        Dim xmlDoc As New XmlDocument
        Dim nodeList As XmlNodeList
        ' Layout stays suspended while the grid is built; both exits call ResumeLayout(False), so
        ' no layout pass is forced at that point.
        Me.SuspendLayout()
        xmlDoc.Load(matefile)
        ' GetElementsByTagName matches 資料情報 elements at any depth, in document order; that order
        ' fixes the index each row keeps in column 10.
        nodeList = xmlDoc.GetElementsByTagName("資料情報")

        'DataGridViewオブジェクトをつくる
        mate = New DataGridView()
        ' Selection colours on every column match the unselected background. With the focus
        ' rectangle removed in mate_CellPainting, a clicked cell looks unselected.
        With mate
            '列数を指定する
            .ColumnCount = 0
            '列ヘッダー外観を設定する
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightCyan
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            '高さを指定する
            .RowTemplate.Height = 30
            .RowHeadersVisible = False
            .ColumnHeadersHeight = 25
            .BackgroundColor = Color.LightYellow
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.SelectionBackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.Black
            .BorderStyle = BorderStyle.None
            .GridColor = Color.Black
            '行を追加できないようにする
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
            .ClipboardCopyMode = _
                DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        End With

        '第１列目の列を作成する
        Dim clm1 As New DataGridViewTextBoxColumn()
        ' The order of the columns added below fixes the indices used elsewhere: 0 number, 1 name
        ' link, 2 size, 3 hidden file name, 4 and 5 categories, 6 date, 7 details button, 8 star
        ' marks, 9 original button, 10 hidden XML index.
        With clm1
            '名前を指定する
            .Name = "番号"
            ' Only this column and the date column sort automatically. Sorting reorders the rows,
            ' so the handlers take the XML index from column 10 and never from the row index.
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        'DataGridViewオブジェクトに追加
        mate.Columns.Add(clm1)

        '第2列目の列を作成する
        Dim clm2 As New DataGridViewLinkColumn()
        With clm2
            .Name = "資料名称"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' With this False, each link shows its own cell value, the document name, and not the
            ' column text.
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        'DataGridViewオブジェクトに追加
        mate.Columns.Add(clm2)

        Dim clm3 As New DataGridViewTextBoxColumn()
        With clm3
            .Name = "ファイルサイズ"
            .Width = 85
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        mate.Columns.Add(clm3)

        Dim clm4 As New DataGridViewTextBoxColumn()
        With clm4
            .Name = "ファイル名"
            ' Hidden file name; the name-column handlers reach it as column 1 + 2 = 3.
            .Visible = False
        End With
        mate.Columns.Add(clm4)

        Dim clm5 As New DataGridViewTextBoxColumn()
        With clm5
            .Name = "大分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        mate.Columns.Add(clm5)

        Dim clm6 As New DataGridViewTextBoxColumn()
        With clm6
            .Name = "小分類"
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        mate.Columns.Add(clm6)

        Dim clm7 As New DataGridViewTextBoxColumn()
        With clm7
            .Name = "資料作成日"
            .SortMode = DataGridViewColumnSortMode.Automatic
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        mate.Columns.Add(clm7)

        '詳細情報追加
        Dim clmn As New DataGridViewButtonColumn()
        With clmn
            .Name = "詳細情報表示"
            ' Every cell in this column shows the fixed caption set in Text, whatever its cell
            ' value.
            .UseColumnTextForButtonValue = True
            .Text = "詳細情報"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        mate.Columns.Add(clmn)

        Dim clm9 As New DataGridViewTextBoxColumn()
        With clm9
            ' Holds the ☆/★ marks explained by the legend label tyu1.
            .Name = "詳細"
            .Width = 50
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        mate.Columns.Add(clm9)

        Dim clmn2 As New DataGridViewButtonColumn()
        With clmn2
            .Name = "オリジナルで開く"
            .UseColumnTextForButtonValue = True
            .Text = "オリジナル"
            .Width = 85
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        mate.Columns.Add(clmn2)

        Dim clm10 As New DataGridViewTextBoxColumn()
        With clm10
            ' Hidden zero-based XML index. It has the same name 番号 as column 0, but every read of
            ' it uses index 10.
            .Name = "番号"
            .Visible = False
        End With
        mate.Columns.Add(clm10)

        ' With no 資料情報 elements the method ends here. The empty grid is never added to the panel,
        ' and Button2, tlp7 and actcon stay unchanged.
        If nodeList.Count = 0 Then
            Me.ResumeLayout(False)
            Exit Sub
        End If
        For i As Integer = 0 To nodeList.Count - 1
            ' Rows.Add() on this new, unsorted grid appends at the end, so the new row has index
            ' i.
            mate.Rows.Add()
            mate.Rows(i).Cells(0).Value = i + 1
            ' SelectNodes with a bare name counts direct children with that name. When there are
            ' none the cell shows "-". Otherwise nodeList(i)(name) returns the first such child
            ' and its text is used; the same pattern repeats for each field.
            If nodeList(i).SelectNodes("資料名称").Count = 0 Then
                mate.Rows(i).Cells(1).Value = "-"
            Else
                mate.Rows(i).Cells(1).Value = nodeList(i)("資料名称").InnerText
            End If

            If nodeList(i).SelectNodes("資料ファイル名").Count = 0 Then
                mate.Rows(i).Cells(3).Value = "-"
            Else
                mate.Rows(i).Cells(3).Value = nodeList(i)("資料ファイル名").InnerText
            End If

            'サイズ
            Dim open As String
            ' Dir returns openfile's file name when that file exists. Only when that name is
            ' exactly MATERIAL.XML are documents looked for directly under root; otherwise they
            ' are looked for under root\MATERIAL. A "-" file name makes the path end in "\-".
            If Dir(openfile, FileAttribute.Normal) = "MATERIAL.XML" Then
                open = root + "\" + mate.Rows(i).Cells(3).Value
            Else
                open = root + "\MATERIAL\" + mate.Rows(i).Cells(3).Value
            End If
            Dim fi As FileInfo = New FileInfo(open)
            ' fi is created first, but Length is read only after File.Exists confirms the file, so
            ' a missing file shows "-".
            If File.Exists(open) Then
                Dim size As Long
                Dim sizekb As Double
                size = fi.Length    'ファイルサイズ
                ' Decimal kilobytes: 1,536,000 bytes gives "1,536 KB", and 1,499 bytes rounds to
                ' "1 KB". Under 500 bytes it shows "0 KB".
                sizekb = size / 1000 'ファイルサイズ
                mate.Rows(i).Cells(2).Value = Format(sizekb, "#,0") + " KB"
            Else
                mate.Rows(i).Cells(2).Value = "-"
            End If

            If nodeList(i).SelectNodes("資料大分類").Count = 0 Then
                mate.Rows(i).Cells(4).Value = "-"
            Else
                mate.Rows(i).Cells(4).Value = nodeList(i)("資料大分類").InnerText
            End If

            If nodeList(i).SelectNodes("資料小分類").Count = 0 Then
                mate.Rows(i).Cells(5).Value = "-"
            Else
                mate.Rows(i).Cells(5).Value = nodeList(i)("資料小分類").InnerText
            End If

            If nodeList(i).SelectNodes("資料作成日").Count = 0 Then
                mate.Rows(i).Cells(6).Value = "-"
            Else
                mate.Rows(i).Cells(6).Value = nodeList(i)("資料作成日").InnerText
            End If

            ' その他 gives ☆ and 資料オリジナルファイル情報 gives ★. Both give "☆ ★", and neither leaves the cell
            ' empty.
            If nodeList(i).SelectNodes("その他").Count <> 0 Then
                If nodeList(i).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    mate.Rows(i).Cells(8).Value = "☆ ★"
                Else
                    mate.Rows(i).Cells(8).Value = "☆"
                End If
            Else
                If nodeList(i).SelectNodes("資料オリジナルファイル情報").Count <> 0 Then
                    mate.Rows(i).Cells(8).Value = "★"
                Else
                    mate.Rows(i).Cells(8).Value = ""
                End If
            End If

            ' Zero-based, unlike column 0: for the third element, column 0 holds 3 and column 10
            ' holds 2.
            mate.Rows(i).Cells(10).Value = i
        Next

        ' The grid is added after all rows are filled, so it follows mateti and tyu1 in the panel.
        Me.TableLayoutPanel7.Controls.Add(mate)
        Me.ResumeLayout(False)
        Me.TableLayoutPanel7.Select()
        Button2.Visible = True
        tlp7 = matefile
        actcon = tlp7
    End Sub

    'セルを描画する時
    Public Sub mate_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles mate.CellPainting

        ' Header cells have index -1, so they skip this branch and get default painting.
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            'フォーカス枠を除いて描画する
            Dim mateir As DataGridViewPaintParts
            ' Clearing the Focus bit means the dotted focus rectangle is never drawn, while every
            ' other part is painted.
            mateir = e.PaintParts And Not DataGridViewPaintParts.Focus

            ' Setting Handled below stops the default painting, so the cell is not drawn a second
            ' time with its focus rectangle.
            e.Paint(e.ClipBounds, mateir)

            '描画が完了したことを知らせる
            e.Handled = True
        End If

    End Sub

    'クリック時のイベントハンドラ
    Private Sub mate_CellContentClick( _
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DataGridViewCellEventArgs _
            ) Handles mate.CellContentClick
        'クリックされたセルのある列の名前で判断する
        Dim dgv As DataGridView = CType(sender, DataGridView)

        ' Each of the three checks below matches on the clicked column's name, so a click runs at
        ' most one branch, and header clicks (row -1) run none.
        Dim openmate As String

        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
            Dim openfname As String
            Dim openbase As String
            ' From link column 1, an offset of +2 reaches hidden column 3, which holds the file
            ' name.
            openfname = dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value
            If Dir(openfile, FileAttribute.Normal) = "MATERIAL.XML" Then
                openbase = root + "\"
            Else
                openbase = root + "\MATERIAL\"
            End If
            openmate = openbase + openfname
            ' IsUnderFolder rejects file names such as "..\x" that resolve outside openbase.
            ' Process.Start opens the file with its associated program, and any exception shows a
            ' message instead.
            If IsUnderFolder(openbase, openmate) AndAlso System.IO.File.Exists(openmate) = True Then
                Try
                    System.Diagnostics.Process.Start(openmate)
                Catch ex As Exception
                    MsgBox("このファイルは開けません。", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "ファイルを開く")
                End Try
            Else
                MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, _
                        "ファイルを開く")
            End If
        End If

        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "詳細情報表示" Then
            Dim frm3 As New Form3
            ' Button column 7 minus 6 is column 1, the document name.
            frm3.Label1.Text = "資料名称：" + dgv.Item(e.ColumnIndex - 6, e.RowIndex).Value
            Dim xmlDoc As New XmlDocument
            Dim nodeList As XmlNodeList
            Dim i As Integer
            ' Taken from column 10, this index stays correct after the grid has been sorted by
            ' column 0 or 6.
            i = mate.Rows(e.RowIndex).Cells(10).Value
            ' Reloading reads the file's current contents; index i assumes the element order has
            ' not changed since mateload ran.
            xmlDoc.Load(matefile)
            nodeList = xmlDoc.GetElementsByTagName("資料情報")
            If nodeList(i).SelectNodes("資料ファイル名").Count = 0 Then
                ' Each label is split over two cells, its first character and the rest. The file
                ' name and software rows always appear, using "-" when the field is missing.
                frm3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
            Else
                frm3.DataGridView2.Rows.Add("フ", "ァイル名", nodeList(i)("資料ファイル名").InnerText)
            End If
            ' The subtitle row is added only when a 資料副題 child exists.
            If nodeList(i).SelectNodes("資料副題").Count = 0 Then
            Else
                frm3.DataGridView2.Rows.Add("資", "料副題", nodeList(i)("資料副題").InnerText)
            End If
            If nodeList(i).SelectNodes("資料ファイル作成ソフトウェア名").Count = 0 Then
                frm3.DataGridView2.Rows.Add("作", "成ソフトウェア名", "-")
            Else
                frm3.DataGridView2.Rows.Add("作", "成ソフトウェア名", nodeList(i)("資料ファイル作成ソフトウェア名").InnerText)
            End If
            If nodeList(i).SelectNodes("その他").Count = 0 Then
            Else
                frm3.DataGridView2.Rows.Add("そ", "の他", "")
                ' Row RowCount - 1 gets SeaShell colours and serves as the section heading for the
                ' rows that follow.
                Dim row As Integer = frm3.DataGridView2.RowCount
                With frm3.DataGridView2
                    .Rows(row - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(row - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(row - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                ' Only the first その他 child is read. From it the first 受注者説明文 is shown, and every
                ' 予備 gets its own row.
                If nodeList(i).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then
                Else
                    frm3.DataGridView2.Rows.Add("受", "注者説明文", nodeList(i).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)
                End If
                If nodeList(i).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                Else
                    For j As Integer = 0 To nodeList(i).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                        frm3.DataGridView2.Rows.Add("予", "備", nodeList(i).SelectNodes("その他").Item(0).SelectNodes("予備").Item(j).InnerText)
                    Next

                End If
            End If
            If nodeList(i).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
            Else
                frm3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                Dim row2 As Integer = frm3.DataGridView2.RowCount
                With frm3.DataGridView2
                    .Rows(row2 - 1).DefaultCellStyle.BackColor = Color.SeaShell
                    .Rows(row2 - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                    .Rows(row2 - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                End With
                ' Each original-file block is numbered from 1, so the second block gives the label
                ' "リジナルファイル 2".
                For j As Integer = 0 To nodeList(i).SelectNodes("資料オリジナルファイル情報").Count - 1
                    Dim k As Integer
                    k = j + 1
                    Dim kk As String
                    kk = k.ToString

                    frm3.DataGridView2.Rows.Add("オ", "リジナルファイル " + kk, "")
                    Dim row3 As Integer = frm3.DataGridView2.RowCount
                    frm3.DataGridView2.Item(2, row3 - 1).Style.BackColor = Color.LightYellow
                    frm3.DataGridView2.Item(2, row3 - 1).Style.SelectionBackColor = Color.LightYellow

                    ' The name and software rows get an orange label cell whether the value is
                    ' present or "-".
                    If nodeList(i).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Count = 0 Then
                        frm3.DataGridView2.Rows.Add("", "ファイル名", "-")
                        Dim row4 As Integer = frm3.DataGridView2.RowCount
                        frm3.DataGridView2.Item(1, row4 - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2.Item(1, row4 - 1).Style.SelectionBackColor = Color.Orange
                    Else
                        frm3.DataGridView2.Rows.Add("", "ファイル名", nodeList(i).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Item(0).InnerText)
                        Dim row4 As Integer = frm3.DataGridView2.RowCount
                        frm3.DataGridView2.Item(1, row4 - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2.Item(1, row4 - 1).Style.SelectionBackColor = Color.Orange
                    End If

                    If nodeList(i).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        frm3.DataGridView2.Rows.Add("", "作成ソフト", "-")
                        Dim row4 As Integer = frm3.DataGridView2.RowCount
                        frm3.DataGridView2.Item(1, row4 - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2.Item(1, row4 - 1).Style.SelectionBackColor = Color.Orange
                    Else

                        frm3.DataGridView2.Rows.Add("", "作成ソフト", nodeList(i).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        Dim row4 As Integer = frm3.DataGridView2.RowCount
                        frm3.DataGridView2.Item(1, row4 - 1).Style.BackColor = Color.Orange
                        frm3.DataGridView2.Item(1, row4 - 1).Style.SelectionBackColor = Color.Orange
                    End If

                Next

            End If
            ' Show is non-modal, so each click opens another Form3.
            frm3.Show()
        End If

        If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "オリジナルで開く" Then
            Dim frm2 As New Form2
            ' Button column 9 minus 8 is column 1, the document name.
            frm2.Label3.Text = dgv.Item(e.ColumnIndex - 8, e.RowIndex).Value

            Dim xmlDoc As New XmlDocument
            Dim nodeList As XmlNodeList
            Dim ii As Integer
            ii = mate.Rows(e.RowIndex).Cells(10).Value

            xmlDoc.Load(matefile)
            nodeList = xmlDoc.GetElementsByTagName("資料情報")

            If nodeList(ii).SelectNodes("資料オリジナルファイル情報").Count = 0 Then
                frm2.DataGridView1.Rows.Add("オリジナルファイル情報がありません", "", "")
            Else

                For j As Integer = 0 To nodeList(ii).SelectNodes("資料オリジナルファイル情報").Count - 1
                    Dim filename, orifi As String
                    Dim operate As String
                    Dim openma As String

                    ' Item(0) on an empty XmlNodeList returns Nothing, so ?. and If give "-" when
                    ' a block has no 資料オリジナルファイル名.
                    filename = If(nodeList(ii).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    ' Same value as filename; it is used for the extension and the path.
                    orifi = If(nodeList(ii).SelectNodes("資料オリジナルファイル情報").Item(j).SelectNodes("資料オリジナルファイル名").Item(0)?.InnerText, "-")
                    ' Takes the last three characters and matches them case-sensitively:
                    ' "PLAN.XLS" shows EXCEL, "plan.xls" shows "xls", and other extensions appear
                    ' as they are.
                    operate = Strings.Right(orifi, 3)

                    Select Case operate
                        Case "XLS"
                            operate = "EXCEL"
                        Case "DOC"
                            operate = "WORD"
                        Case "JTD"
                            operate = "一太郎"
                        Case Else

                    End Select

                    ' Originals sit in an ORG subfolder. Only the MATERIAL branch checks for a
                    ' trailing "\" on root, so that branch never doubles the separator.
                    If Dir(openfile, FileAttribute.Normal) = "MATERIAL.XML" Then
                        openma = root + "\ORG\" + orifi
                    Else
                        If Strings.Right(root, 1) = "\" Then
                            openma = root + "MATERIAL\ORG\" + orifi
                        Else
                            openma = root + "\MATERIAL\ORG\" + orifi
                        End If
                    End If

                    ' Each row passes the name, program label and full path to Form2; the path's
                    ' existence is not checked here.
                    frm2.DataGridView1.Rows.Add(filename, operate, openma)
                Next

            End If

            frm2.Show()

        End If

    End Sub

    'クリック時のイベントハンドラ
    Private Sub mate_CellMouseClick( _
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs _
            ) Handles mate.CellMouseClick
        ' safile is cleared on every click, whatever the button, so it stays empty unless a
        ' right-click passes the checks below.
        safile = ""

        Dim dgv As DataGridView = CType(sender, DataGridView)
        Dim openmate As String

        If e.Button = Windows.Forms.MouseButtons.Right Then

            If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then
                Dim openfname As String
                Dim openbase As String
                openfname = dgv.Item(e.ColumnIndex + 2, e.RowIndex).Value
                If Dir(openfile, FileAttribute.Normal) = "MATERIAL.XML" Then

                    openbase = root + "\"
                Else
                    openbase = root + "\MATERIAL\"

                End If
                openmate = openbase + openfname
                ' Unlike the left-click path, the file's existence is not checked here. safile
                ' holds the path, and the menu appears at the cursor.
                If IsUnderFolder(openbase, openmate) Then
                    safile = openmate

                    Me.ContextMenuStrip1.Show(Control.MousePosition)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when target resolves inside baseDir. GetFullPath resolves "..", and relative
    ''' paths against the current directory. Adding a trailing separator keeps base C:\A\MATERIAL
    ''' from accepting C:\A\MATERIAL2\x. The prefix test ignores case, and any exception from bad
    ''' input returns False.
    ''' </summary>
    Private Function IsUnderFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        Try
            Dim basePath As String = Path.GetFullPath(baseDir)
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                basePath += Path.DirectorySeparatorChar.ToString()
            End If
            Dim fullPath As String = Path.GetFullPath(target)
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function


End Class
