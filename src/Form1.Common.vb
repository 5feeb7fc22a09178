' Handles the report grid, file saving, tab switching and a few helper actions for the form. A
' right-click on a row's name cell stores a file path in safile, and the context menu's save item
' copies that file and then clears safile. A tab switch stores the active tab's path in actcon,
' which the folder button opens. Other code reads chesokuti to set hensokuti, reads beforcode to
' set aftercode, and builds a map request from ido and keido.
Imports System.IO
Imports System.Xml
Imports System.Text
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path that becomes actcon when the first tab is selected; the other tabs use tlp3 through
    ''' tlp12.
    ''' </summary>
    Dim tlp2 As String
    ''' <summary>
    ''' Code that chsokuti turns into a label in hensokuti.
    ''' </summary>
    Dim chesokuti As String


    ''' <summary>
    ''' Latitude and longitude that Button3 appends, unencoded, as the b and l query values.
    ''' </summary>
    Dim ido As String
    Dim keido As String
    Dim hensokuti As String

    ''' <summary>
    ''' safile is cleared first, so a click outside the name column leaves no stale path. The title
    ''' is read two columns to the right of the clicked cell. It goes directly under root when the
    ''' opened file is REPORT.XML, and under a REPORT subfolder otherwise.
    ''' </summary>
    Private Sub report_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles report.CellMouseClick
        safile = ""
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If e.Button = MouseButtons.Right Then

            If e.RowIndex >= 0 And dgv.Columns(e.ColumnIndex).Name = "資料名称" Then

                Dim title As String = dgv(e.ColumnIndex + 2, e.RowIndex).Value
                If Dir(openfile) = "REPORT.XML" Then
                    safile = root & "\" & title
                Else
                    safile = root & "\REPORT\" & title
                End If
                ContextMenuStrip1.Show(Control.MousePosition)

            End If

        End If

    End Sub
    ''' <summary>
    ''' Colours column 1 of the last row (RowCount - 1), so callers add the row first. The selection
    ''' colour matches the back colour, so the highlight stays when the cell is selected.
    ''' </summary>
    Sub orenge(ByVal detag As DataGridView)
        Dim rowint As Integer = detag.RowCount
        detag.Item(1, rowint - 1).Style.BackColor = Color.Orange
        detag.Item(1, rowint - 1).Style.SelectionBackColor = Color.Orange
    End Sub

    ''' <summary>
    ''' Same as orenge, but for column 2 of the last row.
    ''' </summary>
    Sub lightyellow(ByVal detag As DataGridView)
        Dim rowint As Integer = detag.RowCount
        detag.Item(2, rowint - 1).Style.BackColor = Color.LightYellow
        detag.Item(2, rowint - 1).Style.SelectionBackColor = Color.LightYellow
    End Sub

    ''' <summary>
    ''' Styles the whole last row through DefaultCellStyle, fixes its height at 25 and keeps
    ''' selected text black.
    ''' </summary>
    Sub yellow(ByVal detag As DataGridView)
        Dim rowint As Integer = detag.RowCount
        With detag
            .Rows(rowint - 1).DefaultCellStyle.BackColor = Color.Yellow
            .Rows(rowint - 1).DefaultCellStyle.SelectionBackColor = Color.Yellow
            .Rows(rowint - 1).DefaultCellStyle.SelectionForeColor = Color.Black
            .Rows(rowint - 1).Height = 25
        End With
    End Sub

    Sub SeaShell(ByVal detag As DataGridView)
        Dim rowint As Integer = detag.RowCount
        With detag
            .Rows(rowint - 1).DefaultCellStyle.BackColor = Color.SeaShell
            .Rows(rowint - 1).DefaultCellStyle.SelectionBackColor = Color.SeaShell
            .Rows(rowint - 1).DefaultCellStyle.SelectionForeColor = Color.Black
            .Rows(rowint - 1).Height = 25
        End With
    End Sub

    ''' <summary>
    ''' Scans the Shift-JIS file codefile. The first field of each line, with quotes removed, is
    ''' compared to beforcode. The first match sets aftercode from the second field and stops the
    ''' scan. For example, "A1","B2" with beforcode A1 gives B2. With no match, or no file,
    ''' aftercode keeps its previous value.
    ''' </summary>
    Private Sub codechenge()


        Dim itemnum As String()
        Dim beforitemnum As String
        Dim afteritemnum As String
        If System.IO.File.Exists(codefile) Then
            Using reader As New System.IO.StreamReader(
           codefile, System.Text.Encoding.GetEncoding("Shift-JIS"))
                '内容を一行ずつ読み込む
                Dim line As String = reader.ReadLine()


                While Not IsNothing(line)


                    itemnum = line.Split(",")
                    beforitemnum = itemnum(0)
                    beforitemnum = beforitemnum.Replace("""", "")
                    If beforitemnum = beforcode Then
                        afteritemnum = itemnum(1)
                        afteritemnum = afteritemnum.Replace("""", "")
                        aftercode = afteritemnum
                        Exit While
                    End If

                    '次の行へにうつる
                    line = reader.ReadLine()

                End While

                '閉じる
            End Using
        Else

        End If
    End Sub

    Private Sub chsokuti()

        ' "00" gives the Japanese datum label and "01" the world datum label. Empty input gives an
        ' empty label, and any other code gives the unknown label.
        Select Case chesokuti
            Case "00"
                hensokuti = " ：日本測地系"
            Case "01"
                hensokuti = " ：世界測地系"
            Case ""
                hensokuti = ""
            Case Else
                hensokuti = " ：不明"
        End Select


    End Sub

    ''' <summary>
    ''' The filter is built from the file's extension, so ".pdf" offers "(*.pdf)|*.pdf" first.
    ''' </summary>
    Private Sub filesave_Click(sender As Object, e As EventArgs) Handles filesave.Click

        If File.Exists(safile) Then
            Dim fn As String = Path.GetFileName(safile)
            Dim ext As String = Path.GetExtension(safile)
            Dim sfd As New SaveFileDialog()
            sfd.FileName = fn
            sfd.Filter =
                "(*" & ext & ")|*" & ext & _
                "|すべてのファイル(*.*)|*.*"
            '[ファイルの種類]ではじめに選択されるものを指定する
            '指定しない場合は一番初めのファイルの種類が選択される
            sfd.FilterIndex = 1
            'タイトルを設定する
            sfd.Title = "保存先を選択してください"
            'ダイアログボックスを閉じる前に現在のディレクトリを復元するようにする
            sfd.RestoreDirectory = True
            '既に存在するファイル名を指定したとき警告メッセージを表示する
            sfd.OverwritePrompt = True
            'すでに存在するパスが指定されたとき警告を表示する
            sfd.CheckPathExists = True

            If sfd.ShowDialog() = DialogResult.OK Then
                ' The third argument lets the copy replace an existing file, which the dialog has
                ' already confirmed.
                System.IO.File.Copy(safile, sfd.FileName, True)
            End If

        Else
            MsgBox("指定されたファイルが存在しません。", MsgBoxStyle.Information, "ファイルを保存")
        End If
        ' Cleared on both branches, so each save needs a new right-click on a report row.
        safile = ""
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Any error, such as there being no selected tab, is skipped silently.
        On Error Resume Next
        Dim selectedName As String = TabControl1.SelectedTab.Name
        ' Each tab page focuses its own panel and makes its path the one Button2 opens. Unlisted
        ' names leave actcon unchanged.
        Select Case selectedName
            Case "TabPage1"
                TableLayoutPanel2.Select()
                actcon = tlp2
            Case "TabPage2"
                TableLayoutPanel3.Select()
                actcon = tlp3
            Case "TabPage3"
                TableLayoutPanel4.Select()
                actcon = tlp4
            Case "TabPage4"
                TableLayoutPanel5.Select()
                actcon = tlp5
            Case "TabPage5"
                TableLayoutPanel6.Select()
                actcon = tlp6
            Case "TabPage6"
                TableLayoutPanel7.Select()
                actcon = tlp7
            Case "TabPage7"
                TableLayoutPanel8.Select()
                actcon = tlp8
            Case "TabPage8"
                TableLayoutPanel9.Select()
                actcon = tlp9
            Case "TabPage9"
                TableLayoutPanel10.Select()
                actcon = tlp10
            Case "TabPage10"
                TableLayoutPanel11.Select()
                actcon = tlp11
            Case "TabPage11"
                TableLayoutPanel12.Select()
                actcon = tlp12
        End Select

        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' A path that Path rejects throws, and the catch shows the same message as a missing
            ' folder.
            Dim actfol As String = Path.GetDirectoryName(actcon)

            If Directory.Exists(actfol) Then
                System.Diagnostics.Process.Start(actfol)
            Else
                MsgBox("指定されたフォルダが存在しません。", MsgBoxStyle.Information, "フォルダを開く")
            End If
        Catch ex As Exception
            MsgBox("指定されたフォルダが存在しません。", MsgBoxStyle.Information, "フォルダを開く")
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Opens the request in the default browser with whatever ido and keido currently hold.
        System.Diagnostics.Process.Start("http://watchizu.gsi.go.jp/watchizu.html?b=" & ido & "&l=" & keido)
    End Sub

    Private Sub 終了ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 終了ToolStripMenuItem.Click
        Dim Answer As MsgBoxResult
        ' MessageBox returns a DialogResult. Both it and MsgBoxResult give Yes the value 6, so the
        ' comparison holds.
        Answer = MessageBox.Show("電子納品閲覧ツールを終了します", "終了", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If Answer = MsgBoxResult.Yes Then
            Application.Exit()
        Else

        End If
    End Sub
End Class
