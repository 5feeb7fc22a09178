' Handles clicks in the drawing list grid `zumen` and builds the layer-list grid `layer`. A left
' click on a link cell opens the referenced file with its associated application. The detail
' column fills a new `Form3` from the matching `図面情報` element of `drafile`. A right click stores
' the resolved path in `safile` and pops up `ContextMenuStrip1`. The base folder always depends on
' which XML is open (`openfile`), and for index files also on `drafile`, so both must be set
' before these handlers run.
Option Explicit On
Imports System.Xml
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleared on every mouse click in either grid, so it holds a path only after a right click on
    ''' a link cell.
    ''' </summary>
    Dim safile As String

    Private WithEvents meet As System.Windows.Forms.DataGridView

    Private Sub zumen_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles zumen.CellContentClick

        Dim datagrid = CType(sender, DataGridView)

        ' The file name is read from the cell two columns to the right of the `図面名称` link column,
        ' so the grid's column order must keep that offset.
        If (e.RowIndex >= 0) And (datagrid.Columns(e.ColumnIndex).Name = "図面名称") Then
            Dim filepath As String
            Dim datatmp As String = CStr(datagrid(e.ColumnIndex + 2, e.RowIndex).Value)

            ' When a drawing XML itself is open, the files sit directly under `root`. When an
            ' index XML is open, they sit in the subfolder named after `drafile`. Any other
            ' combination leaves the path empty.
            If Dir(openfile) = "DRAWINGF.XML" Or Dir(openfile) = "DRAWING.XML" Then
                filepath = CombineInside(root & "\", datatmp)
            ElseIf Dir(openfile) = "INDEX_C.XML" And Dir(drafile) = "DRAWINGF.XML" Then
                filepath = CombineInside(root & "\DRAWINGF\", datatmp)
            ElseIf Dir(openfile) = "INDEX_D.XML" And Dir(drafile) = "DRAWING.XML" Then
                filepath = CombineInside(root & "\DRAWING\", datatmp)
            Else
                filepath = ""
            End If

            ' An empty or rejected path from `CombineInside` fails `File.Exists`, so it reaches
            ' the not-found message rather than `Process.Start`.
            If File.Exists(filepath) Then
                Try
                    ' Opens the file through the shell association; a failure to launch is caught
                    ' and shown as a message.
                    Process.Start(filepath)

                Catch ex As Exception
                    MsgBox("関連付けされたアプリケーションがありません。", vbInformation, "ファイルを開く")

                End Try

            Else
                MsgBox("指定されたファイルが存在しません。", vbInformation, "ファイルを開く")
            End If

        End If

        If (e.RowIndex >= 0) And (datagrid.Columns(e.ColumnIndex).Name = "詳細情報表示") Then
            Dim frm3 As Form3 = New Form3()

            ' The drawing name is eight columns to the left of the detail column.
            frm3.Label1.Text = "図面名称：" + datagrid(e.ColumnIndex - 8, e.RowIndex).Value

            'まず、XML文書を読み込む
            Try
                Dim doc As New XmlDocument
                ' Cell 11 holds the zero-based position of this drawing among the `図面情報` elements,
                ' not a key, so it must match the document order in `drafile`.
                Dim intdrawmei As Integer = CInt(zumen.Rows(e.RowIndex).Cells(11).Value)

                ' With no resolver, external entities or DTDs referenced by the file are not
                ' fetched while loading.
                doc.XmlResolver = Nothing
                doc.Load(drafile)

                Dim xnl As XmlNodeList = doc.GetElementsByTagName("図面情報")

                ' Each detail row has three cells, with the label split into its first character
                ' and the rest. A missing element shows `-` instead of being skipped.
                If xnl(intdrawmei).SelectNodes("図面ファイル名").Count = 0 Then
                    frm3.DataGridView2.Rows.Add("フ", "ァイル名", "-")
                Else
                    frm3.DataGridView2.Rows.Add("フ", "ァイル名", xnl(intdrawmei).Item("図面ファイル名").InnerText)
                End If
                If xnl(intdrawmei).SelectNodes("施設識別コード").Count = 0 Then
                    frm3.DataGridView2.Rows.Add("施", "設識別コード", "-")
                Else
                    frm3.DataGridView2.Rows.Add("施", "設識別コード", xnl(intdrawmei).Item("施設識別コード").InnerText)
                End If
                If xnl(intdrawmei).SelectNodes("建築物識別コード").Count = 0 Then
                    frm3.DataGridView2.Rows.Add("建", "築物識別コード", "-")
                Else
                    frm3.DataGridView2.Rows.Add("建", "築物識別コード", xnl(intdrawmei).Item("建築物識別コード").InnerText)
                End If
                If xnl(intdrawmei).SelectNodes("電子成果物の有無").Count = 0 Then
                    frm3.DataGridView2.Rows.Add("電", "子成果物の有無", "-")
                Else
                    ' Only empty, `0` and `1` produce a row. Any other value adds nothing for this
                    ' item.
                    If xnl(intdrawmei).Item("電子成果物の有無").InnerText = "" Then
                        frm3.DataGridView2.Rows.Add("電", "子成果物の有無", "-")
                    ElseIf xnl(intdrawmei).Item("電子成果物の有無").InnerText = "0" Then
                        frm3.DataGridView2.Rows.Add("電", "子成果物の有無", "0：紙による納品")
                    ElseIf xnl(intdrawmei).Item("電子成果物の有無").InnerText = "1" Then
                        frm3.DataGridView2.Rows.Add("電", "子成果物の有無", "1：電子納品")
                    Else
                    End If
                End If

                If xnl(intdrawmei).SelectNodes("図面オリジナルファイル情報").Count = 0 Then
                Else
                    frm3.DataGridView2.Rows.Add("オ", "リジナルファイル情報", "")
                    Dim rcount As Integer = frm3.DataGridView2.RowCount
                    With frm3.DataGridView2
                        ' Section header rows use the same colour for normal and selected states,
                        ' so selecting them causes no visible change.
                        .Rows(rcount - 1).DefaultCellStyle.BackColor = Color.SeaShell
                        .Rows(rcount - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                        .Rows(rcount - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                    End With

                    ' Every `図面オリジナルファイル情報` group is listed. Within each group, only the first
                    ' name and the first software element are shown, and absent ones add no row.
                    For i As Integer = 0 To xnl(intdrawmei).SelectNodes("図面オリジナルファイル情報").Count - 1
                        If xnl(intdrawmei).SelectNodes("図面オリジナルファイル情報").Item(i).SelectNodes("図面オリジナルファイル名").Count = 0 Then
                        Else
                            frm3.DataGridView2.Rows.Add("フ", "ァイル名", xnl(intdrawmei).SelectNodes("図面オリジナルファイル情報").Item(i).SelectNodes("図面オリジナルファイル名").Item(0).InnerText)
                        End If
                        If xnl(intdrawmei).SelectNodes("図面オリジナルファイル情報").Item(i).SelectNodes("図面オリジナルファイル作成ソフトウェア名").Count = 0 Then
                        Else
                            frm3.DataGridView2.Rows.Add("作", "成ソフトウェア", xnl(intdrawmei).SelectNodes("図面オリジナルファイル情報").Item(i).SelectNodes("図面オリジナルファイル作成ソフトウェア名").Item(0).InnerText)
                        End If
                    Next
                End If

                If xnl(intdrawmei).SelectNodes("その他").Count = 0 Then
                Else
                    frm3.DataGridView2.Rows.Add("そ", "の他", "")
                    Dim rcount As Integer = frm3.DataGridView2.RowCount
                    With frm3.DataGridView2
                        .Rows(rcount - 1).DefaultCellStyle.BackColor = Color.SeaShell
                        .Rows(rcount - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
                        .Rows(rcount - 1).DefaultCellStyle.SelectionForeColor = Color.Black
                    End With

                    ' Only the first `その他` element is read. All of its `予備` children are listed,
                    ' one row each.
                    If xnl(intdrawmei).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Count = 0 Then
                    Else
                        frm3.DataGridView2.Rows.Add("受", "注者説明文", xnl(intdrawmei).SelectNodes("その他").Item(0).SelectNodes("受注者説明文").Item(0).InnerText)

                    End If
                    If xnl(intdrawmei).SelectNodes("その他").Item(0).SelectNodes("予備").Count = 0 Then
                    Else
                        For i As Integer = 0 To xnl(intdrawmei).SelectNodes("その他").Item(0).SelectNodes("予備").Count - 1
                            frm3.DataGridView2.Rows.Add("予", "備", xnl(intdrawmei).SelectNodes("その他").Item(0).SelectNodes("予備").Item(i).InnerText)
                        Next
                    End If

                End If

            Catch ex As Exception
                ' Any failure, such as a bad index in cell 11, a non-numeric cell or an unreadable
                ' `drafile`, abandons the form silently without showing it.
                Exit Sub
            End Try
            frm3.Show()

        End If
    End Sub

    Private Sub zumen_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles zumen.CellMouseClick
        ' Reset before the button check, so a left click also discards a path kept from an earlier
        ' right click.
        safile = ""

        Dim datagrid = CType(sender, DataGridView)


        If e.Button = Windows.Forms.MouseButtons.Right Then

            If (e.RowIndex >= 0) And (datagrid.Columns(e.ColumnIndex).Name = "図面名称") Then
                Dim datatmp As String = CStr(datagrid(e.ColumnIndex + 2, e.RowIndex).Value)

                If Dir(openfile) = "DRAWINGF.XML" Or Dir(openfile) = "DRAWING.XML" Then
                    safile = CombineInside(root & "\", datatmp)
                ElseIf Dir(openfile) = "INDEX_C.XML" And Dir(drafile) = "DRAWINGF.XML" Then
                    safile = CombineInside(root & "\DRAWINGF\", datatmp)
                ElseIf Dir(openfile) = "INDEX_D.XML" And Dir(drafile) = "DRAWING.XML" Then
                    safile = CombineInside(root & "\DRAWING\", datatmp)
                Else
                    safile = ""
                End If

                ' The menu opens for any right click on a `図面名称` cell, even when the path resolved
                ' to an empty string.
                ContextMenuStrip1.Show(MousePosition)
            Else

            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns `baseDir &amp; name` only when the normalised result stays inside `baseDir`, and
    ''' otherwise returns "". For example, with base `C:\r\DRAWING\` and name `..\x.pdf`, the full
    ''' path `C:\r\x.pdf` lacks the prefix and is rejected. An empty name yields the folder itself,
    ''' which `File.Exists` then rejects.
    ''' </summary>
    Private Function CombineInside(ByVal baseDir As String, ByVal name As String) As String
        Try
            Dim basePath As String = Path.GetFullPath(baseDir)
            ' The trailing separator stops a sibling such as `C:\r\DRAWING2\a.pdf` from passing
            ' the prefix test for `C:\r\DRAWING`.
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                basePath &= Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = Path.GetFullPath(baseDir & name)
            If fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
                ' The unnormalised concatenation is returned, so callers see the same form of the
                ' path as before the check.
                Return baseDir & name
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Private Sub layerload()
        ' Errors in any statement are skipped and execution continues. A missing or unresolved
        ' layer file therefore still lets the grid be created and added.
        On Error Resume Next
        ' Assigning a new grid to the `WithEvents` field `layer` attaches the `Handles layer`
        ' handlers below to it.
        layer = New DataGridView()

        With layer
            .ColumnCount = 0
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
            .CurrentCell = Nothing
            .Margin = New Padding(20, 0, 10, 10)
            .RowsDefaultCellStyle.Padding = New Padding(8, 3, 8, 3)
            .ScrollBars = ScrollBars.Vertical
        End With

        Dim lc1 As DataGridViewLinkColumn = New DataGridViewLinkColumn()
        With lc1
            .Name = "レイヤリスト"
            .Width = 150
            ' With the flag off, each link cell shows its own value, so the row supplies the
            ' displayed text.
            .UseColumnTextForLinkValue = False
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .SortMode = DataGridViewColumnSortMode.NotSortable

        End With

        layer.Columns.Add(lc1)

        Dim lc2 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        With lc2
            .Name = "ファイルサイズ"
            .Width = 85
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .SortMode = DataGridViewColumnSortMode.NotSortable
        End With
        layer.Columns.Add(lc2)

        ' The hidden third column carries the full path, which `layer_CellContentClick` reads two
        ' columns right of the link.
        Dim lc3 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        lc3.Name = "ファイル名"
        lc3.Visible = False
        layer.Columns.Add(lc3)

        Dim lfile As String = ""

        ' The same folder rules as the drawing files apply, but with a fixed file name and no
        ' `drafile` check.
        If Dir(openfile) = "INDEX_C.XML" Then
            lfile = (root & "\DRAWINGF\LAYERL_S.PDF")
        ElseIf Dir(openfile) = "DRAWINGF.XML" Then
            lfile = (root & "\LAYERL_S.PDF")
        ElseIf Dir(openfile) = "DRAWING.XML" Then
            lfile = (root & "\LAYERL_S.PDF")
        ElseIf Dir(openfile) = "INDEX_D.XML" Then
            lfile = (root & "\DRAWING\LAYERL_S.PDF")
        End If

        Dim finfo As FileInfo = New FileInfo(lfile)
        Dim fsize As Long = finfo.Length
        Dim ret As String

        ' Sizes use 1000 bytes per KB and round to whole units. For example, 123456 bytes becomes
        ' 123.456, which shows as `123 KB`.
        ret = Format(fsize / 1000, "#,0") & " KB"

        layer.Rows.Add("LAYERL_S.PDF", ret, lfile)

        Dim rowCount As Integer = layer.RowCount

        If rowCount > 4 Then
            layer.Size = New Size(350, 147)

        Else
            ' Height is 30 per row plus 27 for the 25-pixel header and borders, so one row gives
            ' 57. Beyond four rows it is capped at 147 (4×30+27) and the vertical scroll bar takes
            ' over.
            layer.Size = New Size(350, rowCount * 30 + 27)
        End If

        TableLayoutPanel3.Controls.Add(layer)

    End Sub

    Public Sub layer_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles layer.CellPainting

        ' Header cells (index -1) keep default painting. Data cells are drawn without the focus
        ' rectangle, and `Handled` stops the grid from painting them a second time.
        If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then
            'フォーカス枠を描画しないようにする
            Dim parts As DataGridViewPaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
            'セルを描画する
            e.Paint(e.ClipBounds, parts)
            '描画が完了したことを知らせる
            e.Handled = True
        End If
    End Sub

    Private Sub layer_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles layer.CellContentClick

        Dim datagrid = CType(sender, DataGridView)

        If (e.RowIndex >= 0) And (datagrid.Columns(e.ColumnIndex).Name = "レイヤリスト") Then
            Dim filepath As String
            ' Reads the full path from the hidden `ファイル名` column two places to the right.
            filepath = CStr(datagrid(e.ColumnIndex + 2, e.RowIndex).Value)

            If File.Exists(filepath) Then
                Try
                    Process.Start(filepath)

                Catch ex As Exception
                    MsgBox("このファイルは開けません。", vbInformation, "ファイルを開く")

                End Try

            Else
                MsgBox("指定されたファイルが存在しません。", vbInformation, "ファイルを開く")
            End If

        End If

        ' Focus moves off the grid after every content click, so no cell remains as the current
        ' cell.
        TableLayoutPanel3.Select()

    End Sub

    Private Sub layer_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles layer.CellMouseClick
        safile = ""

        Dim datagrid = CType(sender, DataGridView)

        If e.Button = Windows.Forms.MouseButtons.Right Then

            If (e.RowIndex >= 0) And (datagrid.Columns(e.ColumnIndex).Name = "レイヤリスト") Then
                ' Mirrors the folder choice in `layerload`, so the menu receives the same path
                ' that the link opens.
                If Dir(openfile) = "INDEX_C.XML" Then
                    safile = (root & "\DRAWINGF\LAYERL_S.PDF")
                ElseIf Dir(openfile) = "DRAWING.XML" Then
                    safile = (root & "\LAYERL_S.PDF")
                ElseIf Dir(openfile) = "DRAWINGF.XML" Then
                    safile = (root & "\LAYERL_S.PDF")
                ElseIf Dir(openfile) = "INDEX_D.XML" Then
                    safile = (root & "\DRAWING\LAYERL_S.PDF")
                End If

                ContextMenuStrip1.Show(MousePosition)
            Else

            End If

        End If

    End Sub


End Class
