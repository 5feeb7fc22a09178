' Lets the user pick or drop an XML index file of a deliverable set, then builds a tab view to
' show it. Both opend and the drag-drop handler set openfile, call check to dispose any earlier
' TabControl1 and blank the shared file-name, path, code and row variables, and then call xmlload.
' xmlload takes the file's folder as root and chooses what to do from the bare file name. Each
' known name first builds a fresh TabControl1 with tab(), may add a tab page, and then runs its
' loader. Tab pages must be built after tab(), because they add themselves to TabControl1.
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports System.Runtime.InteropServices
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ヘルプToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents バージョン情報ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents filesave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog

#Region "変数（リージョン)"
    ''' <summary>
    ''' Set at load to the application's startup folder.
    ''' </summary>
    Dim FolderName As String
    Dim draffile As String
    Dim conname As Label

#End Region

#Region "起動／終了"

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'カレントパスをフォルダ名にセット
        FolderName = System.Windows.Forms.Application.StartupPath

    End Sub

#End Region

#Region "ファイルを開く（コントロール)"

    '開くボタン押下時
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        opend()
    End Sub
    '成果品を開くメニュー選択時
    Private Sub 成果品を開くToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 成果品を開くToolStripMenuItem.Click
        opend()
    End Sub
    'バージョン情報ダイアログを表示
    Private Sub バージョン情報ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles バージョン情報ToolStripMenuItem.Click
        AboutBox1.ShowDialog()
    End Sub
    'インデックスファイルをドラッグした時の動き
    Private Sub TableLayoutPanel1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TableLayoutPanel1.DragEnter
        ' Only file drops get the Copy effect. For anything else the effect stays None, so
        ' DragDrop is not raised for it.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            'ファイルのときはコピーとする
            e.Effect = DragDropEffects.Copy
        End If
    End Sub
    'インデックスファイルをドロップしたとき
    Private Sub TableLayoutPanel1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TableLayoutPanel1.DragDrop
        ' FileDrop data is an array of paths and only the first is taken, so dropping several
        ' files opens just one. No extension filter applies on this path; xmlload rejects names it
        ' does not know.
        openfile = e.Data.GetData(DataFormats.FileDrop)(0)
        'ファイル名をセット
        check()
        '成果品を開く
        xmlload()
    End Sub
    Private Sub opend()
        ' The dialog is disposed when the Using block ends, on both the OK and the cancel path.
        Using opendlg As New OpenFileDialog()
            With opendlg
                .Title = "管理ファイル（XML)を選択してください。"
                .Filter = "xml files (*.xml)|*.xml"
                .FilterIndex = 1
                ' RestoreDirectory puts the process's current directory back after the dialog
                ' closes, so browsing does not change it.
                .RestoreDirectory = True

                ' Only OK goes on. check must run before xmlload so the old TabControl1 is gone
                ' before tab() adds a new one; otherwise TableLayoutPanel1 would hold two.
                If ((opendlg.ShowDialog()) = System.Windows.Forms.DialogResult.OK) Then
                    'ファイル名をクリア
                    openfile = ""
                    'ファイル名をセット
                    openfile = opendlg.FileName
                    '選択した成果品がが正しいか、タブコントロールがすでに表示されているか検査
                    check()
                    '成果品を開く
                    xmlload()
                Else
                    .Dispose()
                    'キャンセル時は何もしない
                    Exit Sub
                End If
                .Dispose()
            End With

        End Using
    End Sub
#End Region

#Region "成果品のチェックと初期化（関数）"
    ''' <summary>
    ''' Resets the form before a new file is opened. It removes any TabControl1 built earlier,
    ''' blanks both text boxes, clears the file-name, root, code, tlp, ido and keido variables, and
    ''' hides Button2 and Button3. openfile is left as the caller set it.
    ''' </summary>
    Private Sub check()
        'タブコントロールが表示されていたら解放する[2010/3/1]
        Dim oTabs() As System.Windows.Forms.Control = Me.Controls.Find("TabControl1", True)
        ' Find searches child controls recursively by Name. tab() names its control TabControl1,
        ' so a match exists only after a file has been opened. The guard also keeps Dispose from
        ' being called while the field is still Nothing.
        If oTabs.Length > 0 Then
            ' Disposing removes the TabControl from TableLayoutPanel1 along with its pages and
            ' panels. The field still points at the disposed object until tab() replaces it.
            TabControl1.Dispose()
        End If
        'テキストボックスをクリア
        TextBox1.Text = ""
        TextBox2.Text = ""
        'なりゆきファイル名をクリア
        drafile = ""
        draffile = ""
        meetfile = ""
        planfile = ""
        othfile = ""
        schefile = ""
        matefile = ""
        procfile = ""
        inspfile = ""
        salvfile = ""
        mainfile = ""
        repofile = ""
        'なりゆきパスをクリア
        root = ""
        'コードファイルをクリア
        codefile = ""
        beforcode = ""
        aftercode = ""
        'テーブルレイアウトコントロールの行を示す変数をクリア
        tlp2 = ""
        tlp3 = ""
        tlp4 = ""
        tlp5 = ""
        tlp6 = ""
        tlp7 = ""
        tlp8 = ""
        tlp9 = ""
        tlp10 = ""
        tlp11 = ""
        tlp12 = ""
        ido = ""
        keido = ""
        Button2.Visible = False
        Button3.Visible = False

    End Sub
#End Region

#Region "成果品を開く（関数）"
    'XMLファイルで記録されてるファイル(ex:drawingf.xml)を開く
    Private Sub xmlload()
        ' Any runtime error raised while this method runs is passed over and execution resumes at
        ' the next statement. A failing step therefore shows no error and the remaining steps
        ' still run.
        On Error Resume Next
        '選択されたファイルを開く
        'なりゆきパス作成
        root = Path.GetDirectoryName(openfile)
        'なりゆきファイル名をコントロール式で作成

        Select Case Dir(openfile, FileAttribute.Normal)
            ' Dir returns only the file-name part of an existing path, so the Case labels match
            ' the bare name, and a path that does not exist reaches Case Else. Example: a path
            ' ending in \DRAWINGF.XML sets drafile, adds the 完成図面 page through tabdraf, and then
            ' runs draload.
            Case "INDEX_D.XML"
                ' The two index cases build their own page, and neither sets any per-file name
                ' variable here.
                tab()
                tabindd()
                inddload()
            Case "INDEX_C.XML"
                tab()
                tabindc()
                indcload()
            Case "DRAWINGF.XML"
                tab()
                drafile = openfile
                tabdraf()
                draload()
            ' In this case and the next several, only the empty TabControl1 is built here,
            ' followed by the per-file variable and the loader. No page builder is called for them
            ' in this method.
            Case "MEET.XML"
                tab()
                meetfile = openfile
                meetload()
            Case "PLAN.XML"
                tab()
                planfile = openfile
                planload()
            Case "SCHEDULE.XML"
                tab()
                schefile = openfile
                scheload()
            Case "MATERIAL.XML"
                tab()
                matefile = openfile
                mateload()
            Case "PROCESS.XML"
                tab()
                procfile = openfile
                procload()
            Case "INSPECT.XML"
                tab()
                inspfile = openfile
                inspload()
            Case "SALVAGE.XML"
                tab()
                salvfile = openfile
                salvload()
            Case "MAINT.XML"
                tab()
                mainfile = openfile
                mainload()
            Case "OTHRS.XML"
                tab()
                othfile = openfile
                othload()
            ' DRAWING.XML also stores its path in drafile and runs the same draload as
            ' DRAWINGF.XML. It differs only in building its page with tabdra instead of tabdraf.
            Case "DRAWING.XML"
                tab()
                drafile = openfile
                tabdra()
                draload()
            Case "REPORT.XML"
                tab()
                repofile = openfile
                repoload()
            Case Else
                ' check has already cleared the previous view by now, so an unrecognised file
                ' leaves the form empty.
                MessageBox.Show("選択したファイルは正しくありません")
        End Select

    End Sub
#End Region

#Region "タブコントロールの作成"
    'タブコントロール
    Private WithEvents TabControl1 As TabControl

    ''' <summary>
    ''' Each page field gets a new instance whenever its builder runs. The previous page was
    ''' disposed together with the old TabControl1.
    ''' </summary>
    Private WithEvents TabPage1 As TabPage
    Private WithEvents TabPage2 As TabPage
    Private WithEvents TabPage3 As TabPage
    Private WithEvents TabPage4 As TabPage
    Private WithEvents TabPage5 As TabPage
    Private WithEvents TabPage6 As TabPage
    Private WithEvents TabPage7 As TabPage
    Private WithEvents TabPage8 As TabPage
    Private WithEvents TabPage9 As TabPage
    Private WithEvents TabPage10 As TabPage
    Private WithEvents TabPage11 As TabPage

    ''' <summary>
    ''' For the pages built here, TableLayoutPanel N sits on TabPage N-1. For example, TabPage2
    ''' holds TableLayoutPanel3.
    ''' </summary>
    Private WithEvents TableLayoutPanel2 As TableLayoutPanel
    Private WithEvents TableLayoutPanel3 As TableLayoutPanel
    Private WithEvents TableLayoutPanel4 As TableLayoutPanel
    Private WithEvents TableLayoutPanel5 As TableLayoutPanel
    Private WithEvents TableLayoutPanel6 As TableLayoutPanel
    Private WithEvents TableLayoutPanel7 As TableLayoutPanel
    Private WithEvents TableLayoutPanel8 As TableLayoutPanel
    Private WithEvents TableLayoutPanel9 As TableLayoutPanel
    Private WithEvents TableLayoutPanel10 As TableLayoutPanel
    Private WithEvents TableLayoutPanel11 As TableLayoutPanel
    Private WithEvents TableLayoutPanel12 As TableLayoutPanel


    ''' <summary>
    ''' Creates a new, empty TabControl1 that fills TableLayoutPanel1, and it is rebuilt on every
    ''' open rather than reused. With Right alignment, WinForms switches the control to multiline
    ''' tabs.
    ''' </summary>
    Private Sub tab()
        TabControl1 = New TabControl
        With TabControl1
            .Name = "TabControl1"
            .Text = "成果品"
            .Alignment = TabAlignment.Right
            ' The font is then rebuilt with the same family, size, style, unit and character set.
            ' Only the last argument, the GDI vertical-font flag, becomes True, which suits tab
            ' labels standing along the right edge.
            .Dock = DockStyle.Fill
        End With
        '成果品ラベルフォントサイズ変更
        TabControl1.Font = New Font( _
         TabControl1.Font.FontFamily, _
         TabControl1.Font.Size, _
         TabControl1.Font.Style, _
         TabControl1.Font.Unit, _
         TabControl1.Font.GdiCharSet, True)

        ' Adding the control places it in TableLayoutPanel1's next free cell. check disposes it
        ' again before the next open.
        TableLayoutPanel1.Controls.Add(TabControl1)
    End Sub
    ''' <summary>
    ''' Builds the 工事情報 page with TableLayoutPanel2 and must run after tab(). The panel starts with
    ''' two rows and one column and grows by rows, so content added past row two extends it
    ''' downward, and AutoScroll lets it scroll.
    ''' </summary>
    Private Sub tabindc()
        TabPage1 = New TabPage
        With TabPage1
            .Name = "TabPage1"
            .Text = "工事情報"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage1)

        TableLayoutPanel2 = New TableLayoutPanel
        With TableLayoutPanel2
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage1.Controls.Add(TableLayoutPanel2)

    End Sub
    ''' <summary>
    ''' Same layout as tabindc, for the 完成図面 page, and likewise needs TabControl1 to exist already.
    ''' </summary>
    Private Sub tabdraf()
        TabPage2 = New TabPage
        With TabPage2
            .Name = "TabPage2"
            .Text = "完成図面"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage2)

        TableLayoutPanel3 = New TableLayoutPanel
        With TableLayoutPanel3
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage2.Controls.Add(TableLayoutPanel3)

    End Sub
    ''' <summary>
    ''' Same layout, giving 打合せ簿 its own page and panel.
    ''' </summary>
    Private Sub tabmeet()
        TabPage3 = New TabPage
        With TabPage3
            .Name = "TabPage3"
            .Text = "打合せ簿"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage3)

        TableLayoutPanel4 = New TableLayoutPanel
        With TableLayoutPanel4
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage3.Controls.Add(TableLayoutPanel4)

    End Sub
    ''' <summary>
    ''' Same layout for 施工計画書, with TabPage4 and TableLayoutPanel5.
    ''' </summary>
    Private Sub tabplan()
        TabPage4 = New TabPage
        With TabPage4
            .Name = "TabPage4"
            .Text = "施工計画書"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage4)

        TableLayoutPanel5 = New TableLayoutPanel
        With TableLayoutPanel5
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage4.Controls.Add(TableLayoutPanel5)

    End Sub
    ''' <summary>
    ''' Same layout for 工程表, with TabPage5 and TableLayoutPanel6.
    ''' </summary>
    Private Sub tabsche()
        TabPage5 = New TabPage
        With TabPage5
            .Name = "TabPage5"
            .Text = "工程表"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage5)

        TableLayoutPanel6 = New TableLayoutPanel
        With TableLayoutPanel6
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage5.Controls.Add(TableLayoutPanel6)

    End Sub
    ''' <summary>
    ''' Same layout for 機材関係資料, with TabPage6 and TableLayoutPanel7.
    ''' </summary>
    Private Sub tabmate()

        TabPage6 = New TabPage
        With TabPage6
            .Name = "TabPage6"
            .Text = "機材関係資料"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage6)

        TableLayoutPanel7 = New TableLayoutPanel
        With TableLayoutPanel7
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage6.Controls.Add(TableLayoutPanel7)

    End Sub
    ''' <summary>
    ''' Same layout for 施工関係資料, with TabPage7 and TableLayoutPanel8.
    ''' </summary>
    Private Sub tabproc()
        TabPage7 = New TabPage
        With TabPage7
            .Name = "TabPage7"
            .Text = "施工関係資料"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage7)

        TableLayoutPanel8 = New TableLayoutPanel
        With TableLayoutPanel8
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage7.Controls.Add(TableLayoutPanel8)

    End Sub
    ''' <summary>
    ''' Same layout for 検査関係資料, with TabPage8 and TableLayoutPanel9. Like the other builders,
    ''' calling it before tab() would find TabControl1 either Nothing or already disposed.
    ''' </summary>
    Private Sub tabinsp()
        TabPage8 = New TabPage
        With TabPage8
            .Name = "TabPage8"
            .Text = "検査関係資料"
            .BackColor = Color.White
            .ForeColor = Color.Black
            .BorderStyle = BorderStyle.None
        End With
        TabControl1.TabPages.Add(TabPage8)


        TableLayoutPanel9 = New TableLayoutPanel
        With TableLayoutPanel9
            .RowCount = 2
            .ColumnCount = 1
            .Dock = DockStyle.Fill
            .BackColor = Color.LightYellow
            .GrowStyle = TableLayoutPanelGrowStyle.AddRows
            .CellBorderStyle = TableLayoutPanelCellBorderStyle.None
            .AutoScroll = True
        End With
        TabPage8.Controls.Add(TableLayoutPanel9)

    End Sub
#End Region

End Class
