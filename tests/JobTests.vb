Imports System.ComponentModel
Imports System.Reflection
Imports 電子納品閲覧ツール

''' <summary>One test for each job a user does with the viewer.</summary>
Public Class JobTests

    <Fact>
    Public Sub StartCreatesTheMainWindow()
        ' MyApplication is generated by the application framework and is not public, so the test
        ' reaches it by name through reflection.
        Dim appType As Type = GetType(Form1).Assembly.GetType("電子納品閲覧ツール.My.MyApplication")
        Dim app As Object = Activator.CreateInstance(appType, True)
        ' OnCreateMainForm is the startup step that sets MainForm; calling it alone builds the
        ' window without starting a message loop.
        appType.GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
        Dim main As Form = CType(appType.GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(app), Form)
        Assert.IsType(Of Form1)(main)
        Assert.Equal("開く", Ctl(Of Button)(main, "Button1").Text)
        Assert.True(Ctl(Of TextBox)(main, "TextBox1").ReadOnly AndAlso Ctl(Of TextBox)(main, "TextBox2").ReadOnly)
        Dim menu As MenuStrip = main.MainMenuStrip
        ' The top-level items are taken as menu items and their drop-downs are flattened, so the
        ' order across menus matters in the comparison.
        Dim items = menu.Items.Cast(Of ToolStripMenuItem)().SelectMany(Function(m) m.DropDownItems.Cast(Of ToolStripItem)()).Select(Function(i) i.Name)
        Assert.Equal({"成果品を開くToolStripMenuItem", "終了ToolStripMenuItem", "バージョン情報ToolStripMenuItem"}, items.ToArray())
        main.Dispose()
    End Sub

    <Fact>
    Public Sub OpenConstructionShowsTableAndFolderTabs()
        Dim form As Form1 = Open(Construction())
        Assert.Equal("テスト道路改良工事", Ctl(Of TextBox)(form, "TextBox1").Text)
        ' This value is built from メディア番号 1 and メディア総枚数 2.
        Assert.Equal("1/2", Ctl(Of TextBox)(form, "TextBox2").Text)
        ' MEETX is listed under another name and SCHEDULE has no index file: neither gets a tab.
        Assert.Equal({"工事情報", "完成図面", "施工計画書", "検査関係資料"}, TabTexts(form))
        ' An empty column name takes the first grid on the tab.
        Dim table As DataGridView = Grid(form, "工事情報", "")
        ' The two 工種 elements become rows numbered in document order.
        Assert.Equal("舗装工", Row(table, "工種1"))
        Assert.Equal("排水工", Row(table, "工種2"))
        ' The expected text is formatted with the current culture's currency format rather than
        ' fixed text.
        Assert.Equal(2500000000D.ToString("C"), Row(table, "契約金額"))
        Assert.Equal("A棟", Row(table, "名称"))
        Assert.Equal("メモ", Row(table, "予備"))
        Dim plan As DataGridView = Grid(form, "施工計画書")
        Assert.Equal({"計画書A", "計画書B", "計画書C", "計画書D"}, Cells(plan, 1))
        ' B's PLAN0002.PDF and D's pkg\PLAN0001.PDF are not on disk, so both rows show a dash.
        Assert.Equal({"1,536 KB", "-", "1 KB", "-"}, Cells(plan, 2))
        ' ☆ follows an その他 element and ★ an original file entry: A has only an original, B has
        ' both, C has only その他, and D has neither.
        Assert.Equal({"★", "☆ ★", "☆", ""}, Cells(plan, 8))
        Assert.Equal({"平面図"}, Cells(Grid(form, "完成図面", "図面名称"), 1))
        Assert.Equal({"LAYERL_S.PDF"}, Cells(Grid(form, "完成図面", "レイヤリスト"), 0))
        ' The entry pointing outside is still listed; only opening it is refused.
        Assert.Equal({"検査書", "外部"}, Cells(Grid(form, "検査関係資料"), 1))
    End Sub

    <Fact>
    Public Sub OpenServicesShowsWorkTableReportAndDrawingTabs()
        Dim form As Form1 = Open(Services())
        Assert.Equal("測量業務", Ctl(Of TextBox)(form, "TextBox1").Text)
        Assert.Equal({"業務情報", "資料", "図面"}, TabTexts(form))
        Assert.Equal("測量業務", Row(Grid(form, "業務情報", ""), "業務名称"))
        Assert.Equal(3000000000D.ToString("C"), Row(Grid(form, "業務情報", ""), "契約金額"))
        Assert.Equal({"3 KB"}, Cells(Grid(form, "資料"), 2))
        Assert.Equal({"位置図"}, Cells(Grid(form, "図面", "図面名称"), 1))
    End Sub

    <Fact>
    Public Sub OpenOneFolderIndexShowsItsTabAlone()
        Dim index As String = Construction()
        ' A folder index opened alone yields a single tab, with sizes read relative to its own
        ' folder.
        Dim form As Form1 = Open(Path.Combine(Path.GetDirectoryName(index), "PLAN", "PLAN.XML"))
        Assert.Equal({"施工計画書"}, TabTexts(form))
        Assert.Equal("1,536 KB", Cells(Grid(form, "施工計画書"), 2)(0))
        ' A second drop replaces the tabs rather than adding to them.
        Drop(form, Path.Combine(Path.GetDirectoryName(index), "DRAWINGF", "DRAWINGF.XML"))
        Assert.Equal({"完成図面"}, TabTexts(form))
        Assert.Equal({"LAYERL_S.PDF"}, Cells(Grid(form, "完成図面", "レイヤリスト"), 0))
        ' An empty DRAWING.XML in an unrelated folder still gives a 図面 tab, so the kind of list is
        ' taken from the file name.
        Drop(form, PutXml(Path.Combine(NewDir(), "DRAWING.XML"), ""))
        Assert.Equal({"図面"}, TabTexts(form))
        Assert.True(LaysOut(form))
    End Sub

    <Fact>
    Public Sub WrongFileIsRefused()
        Dim file As String = PutXml(Path.Combine(NewDir(), "OTHER.XML"), "")
        Dim form As Form1 = Shown()
        ' OTHER.XML is well-formed XML but not a recognised index name.
        Assert.Equal({"選択したファイルは正しくありません"}, Messages(Sub() Drop(form, file)))
        ' Tabs finds no TabControl1, so the refused drop built none.
        Assert.Null(Tabs(form))
    End Sub

    <Fact>
    Public Sub OrdererCodeShowsItsName()
        ' Known codes gain a name after a full-width separator, while an unknown code is shown
        ' bare in both index kinds.
        Assert.Equal("14000000 ： 国土交通省 関東地方整備局", Row(Grid(Open(Construction()), "工事情報", ""), "発注者コード"))
        Assert.Equal("13000000 ： 国土交通省 東北地方整備局", Row(Grid(Open(Services()), "業務情報", ""), "発注者コード"))
        Assert.Equal("99999999", Row(Grid(Open(Construction("99999999")), "工事情報", ""), "発注者コード"))
        Assert.Equal("99999999", Row(Grid(Open(Services("99999999")), "業務情報", ""), "発注者コード"))
    End Sub

    <Fact>
    Public Sub NameLinkOpensOnlyFilesInsideTheFolder()
        Dim index As String = Construction()
        Dim root As String = Path.GetDirectoryName(index)
        ' Each file is replaced by a script that writes a marker when run, so a marker proves that
        ' this exact file reached Process.Start.
        Dim planMarker As String = PutRunnable(Path.Combine(root, "PLAN", "PLAN0001.PDF"), Path.Combine(root, "plan.txt"))
        Dim inspMarker As String = PutRunnable(Path.Combine(root, "INSPECT", "INSP0001.PDF"), Path.Combine(root, "insp.txt"))
        Dim layerMarker As String = PutRunnable(Path.Combine(root, "DRAWINGF", "LAYERL_S.PDF"), Path.Combine(root, "layer.txt"))
        ' This is the existing file that INSPECT's second entry points to, outside the
        ' deliverable.
        PutBytes(Path.Combine(root, "..", "OUT.PDF"), 10)
        Dim form As Form1 = Open(index)
        Dim plan As DataGridView = Grid(form, "施工計画書")
        Dim insp As DataGridView = Grid(form, "検査関係資料")
        ' Row 0 is 計画書A, whose PLAN0001.PDF sits inside PLAN, so it opens with no message.
        Assert.Empty(Messages(Sub() Click(plan, "資料名称", 0)))
        Assert.True(WaitFor(planMarker))
        ' Row 1's PLAN0002.PDF lies inside PLAN but is absent.
        Assert.Equal({"指定されたファイルが存在しません。"}, Messages(Sub() Click(plan, "資料名称", 1)))
        ' Row 3's name leaves PLAN. Its file is also absent, yet the message is not the
        ' missing-file one, so the folder check comes first.
        Assert.Equal({"このファイルは開けません。"}, Messages(Sub() Click(plan, "資料名称", 3)))
        Assert.Empty(Messages(Sub() Click(insp, "資料名称", 0)))
        Assert.True(WaitFor(inspMarker))
        ' OUT.PDF exists, but it lies outside the deliverable, so it is refused.
        Assert.Equal({"このファイルは開けません。"}, Messages(Sub() Click(insp, "資料名称", 1)))
        Assert.Empty(Messages(Sub() Click(Grid(form, "完成図面", "レイヤリスト"), "レイヤリスト", 0)))
        Assert.True(WaitFor(layerMarker))
    End Sub

    <Fact>
    Public Sub DetailShowsTheEntryAfterSorting()
        Dim form As Form1 = Open(Construction())
        Dim plan As DataGridView = Grid(form, "施工計画書")
        ' Sorting ascending by date gives B (2020-01-01), then C, A and D.
        plan.Sort(plan.Columns("資料作成日"), ListSortDirection.Ascending)
        Assert.Equal("計画書B", plan(1, 0).Value)
        ' Clicking displayed row 0 must open B's details, so the click maps the sorted row to its
        ' entry, not to the document order.
        Click(plan, "詳細情報表示", 0)
        Dim detail As Form3 = Last(Of Form3)()
        Assert.Equal("資料名称：計画書B", detail.Label1.Text)
        Dim rows As DataGridView = detail.DataGridView2
        Assert.Equal("PLAN0002.PDF", Row(rows, "ファイル名"))
        Assert.Equal("副題B", Row(rows, "資料副題"))
        Assert.Equal("-", Row(rows, "作成ソフトウェア名"))
        Assert.Equal("説明B", Row(rows, "受注者説明文"))
        Assert.NotNull(Row(rows, "オリジナルファイル 2"))
        Assert.Equal("ワープロ", Row(rows, "作成ソフト"))
    End Sub

    <Fact>
    Public Sub OriginalsListKindsAndPaths()
        Dim form As Form1 = Open(Construction())
        Dim plan As DataGridView = Grid(form, "施工計画書")
        ' Row 1 is 計画書B, which lists B.DOC and B.JTD.
        Click(plan, "オリジナルで開く", 1)
        Dim originals As Form2 = Last(Of Form2)()
        Assert.Equal("計画書B", originals.Label3.Text)
        ' Kinds follow the extension, not the software name: B.DOC shows WORD although its
        ' software is ワープロ.
        Assert.Equal({"WORD", "一太郎"}, Cells(originals.DataGridView1, 1))
        Dim orgPath As String = CStr(originals.DataGridView1(2, 0).Value)
        ' Originals are looked for in an ORG folder inside the folder of planfile; both sides are
        ' normalised before comparing.
        Assert.Equal(Path.GetFullPath(Path.Combine(Path.GetDirectoryName(CStr(Field(form, "planfile"))), "ORG", "B.DOC")), Path.GetFullPath(orgPath))
        ' Form2's handler is raised directly, and because B.DOC was never written, the
        ' missing-file message appears.
        Assert.Equal({"指定されたファイルが存在しません。"}, Messages(Sub() Raise(originals.DataGridView1, "OnCellContentClick", New DataGridViewCellEventArgs(0, 0))))
        Click(plan, "オリジナルで開く", 3)
        ' D lists no originals, so a single row carries the notice.
        Assert.Equal({"オリジナルファイル情報がありません"}, Cells(Last(Of Form2)().DataGridView1, 0))
    End Sub

    <Fact>
    Public Sub SaveCopiesTheChosenFile()
        Dim form As Form1 = Open(Construction())
        Dim plan As DataGridView = Grid(form, "施工計画書")
        Dim target As String = Path.Combine(NewDir(), "copy.pdf")
        Dim menu As ToolStripItem = form.filesave
        ' A right click records the row's file for the context menu's save item.
        MouseClick(plan, "資料名称", 0, MouseButtons.Right)
        ' The save dialog is modal but not a message box, so the other callback fills in the
        ' target and presses Save.
        Messages(Sub() menu.PerformClick(), other:=
            Sub(dialog)
                ' The file name box starts out holding the chosen document's name.
                dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "PLAN0001.PDF").Text = target
                dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
            End Sub)
        Assert.Equal(1536000, New FileInfo(target).Length)
        ' A left click leaves no file chosen.
        MouseClick(plan, "資料名称", 0, MouseButtons.Left)
        Assert.Equal({"指定されたファイルが存在しません。"}, Messages(Sub() menu.PerformClick()))
    End Sub

    <Fact>
    Public Sub SwitchingTabsPointsTheFolderButton()
        Dim index As String = Construction()
        ' This empties the inspection index while keeping its file.
        PutXml(Path.Combine(Path.GetDirectoryName(index), "INSPECT", "INSPECT.XML"), "")
        Dim form As Form1 = Open(index)
        ' Tab order is 工事情報, 完成図面, 施工計画書, 検査関係資料, so index 2 is the plan tab and actcon follows
        ' planfile.
        Tabs(form).SelectedIndex = 2
        Assert.Equal(Field(form, "planfile"), Field(form, "actcon"))
        Tabs(form).SelectedIndex = 0
        ' The table tab points back at the opened index file.
        Assert.Equal(Field(form, "openfile"), Field(form, "actcon"))
        ' The inspection tab was built, but its index lists nothing, so it names no folder.
        Tabs(form).SelectedIndex = 3
        Assert.Equal({"指定されたフォルダが存在しません。"}, Messages(Sub() form.Button2.PerformClick()))
    End Sub

    <Fact>
    Public Sub MapButtonGetsDegreesMinutesSeconds()
        Dim form As Form1 = Open(Construction())
        ' The map button appears because the index gives both coordinates.
        Assert.True(Ctl(Of Button)(form, "Button3").Visible)
        Assert.Equal("354052", Field(form, "ido"))
        Assert.Equal("1394601", Field(form, "keido"))
    End Sub

    <Fact>
    Public Sub VersionAndExit()
        Dim form As Form1 = Shown()
        Dim about As New List(Of String)
        ' The about box is modal but not a message box, so other collects its labels and closes
        ' it.
        Messages(Sub() form.バージョン情報ToolStripMenuItem.PerformClick(), other:=
            Sub(box)
                about.AddRange(box.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                box.Controls.OfType(Of Button)().First().PerformClick()
            End Sub)
        ' My.Application.Info describes the program that was started: the viewer itself, or here the test runner.
        Dim started As Assembly = Assembly.GetEntryAssembly()
        Assert.Equal({started.GetCustomAttribute(Of AssemblyProductAttribute)().Product, "バージョン " & started.GetName().Version.ToString()}, about.ToArray())
        Assert.Equal("電子納品閲覧ツール", GetType(Form1).Assembly.GetCustomAttribute(Of AssemblyProductAttribute)().Product)
        ' Answering No to the exit prompt keeps the form open.
        Assert.Equal({"電子納品閲覧ツールを終了します"}, Messages(Sub() form.終了ToolStripMenuItem.PerformClick(), DialogResult.No))
        Assert.False(form.IsDisposed)
        Messages(Sub() form.終了ToolStripMenuItem.PerformClick(), DialogResult.Yes)
        Assert.Empty(Application.OpenForms.OfType(Of Form1)())
        ' Takes the quit message that Application.Exit posted off the queue, for the tests that follow.
        Application.DoEvents()
    End Sub
End Class
