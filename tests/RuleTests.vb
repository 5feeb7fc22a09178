Imports System.Reflection
Imports 電子納品閲覧ツール

''' <summary>The rules the jobs rest on: the folder checks, the ☆/★ marks, the KB sizes, the drawing and the originals of every list.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Each case names the index element, the folder it points to and the expected tab title; every
    ''' list kind must behave alike.
    ''' </summary>
    <Theory>
    <InlineData("打合せ簿フォルダ名", "MEET", "打合せ簿")>
    <InlineData("施工計画書フォルダ名", "PLAN", "施工計画書")>
    <InlineData("工程表フォルダ名", "SCHEDULE", "工程表")>
    <InlineData("機材関係資料フォルダ名", "MATERIAL", "機材関係資料")>
    <InlineData("施工関係資料フォルダ名", "PROCESS", "施工関係資料")>
    <InlineData("検査関係資料フォルダ名", "INSPECT", "検査関係資料")>
    <InlineData("発生材関係資料フォルダ名", "SALVAGE", "発生材関係資料")>
    <InlineData("保全に関する資料フォルダ名", "MAINT", "保全に関する資料")>
    <InlineData("その他資料フォルダ名", "OTHRS", "その他資料")>
    <InlineData("資料フォルダ名", "REPORT", "資料")>
    Public Sub EveryListMarksSizesAndFindsItsEntries(element As String, folder As String, page As String)
        Dim root As String = NewDir()
        Dim original As String = "<資料オリジナルファイル情報><資料オリジナルファイル名>O.XLS</資料オリジナルファイル名></資料オリジナルファイル情報>"
        ' D1 has an original, D2 only その他, D3 both, D4 neither, and D5 an empty original element,
        ' which still earns ★.
        Dim xml As String = PutXml(Path.Combine(root, folder, folder & ".XML"),
            Doc("D1", "F1.PDF", original) & Doc("D2", "F2.PDF", "<その他/>") & Doc("D3", "F3.PDF", "<その他/>" & original) & Doc("D4", "F4.PDF") &
            Doc("D5", "F5.PDF", "<資料オリジナルファイル情報/>"))
        PutBytes(Path.Combine(root, folder, "F1.PDF"), 1536000)
        PutBytes(Path.Combine(root, folder, "F2.PDF"), 1499)
        ' REPORT belongs to the services index and the rest to the construction one; the index
        ' names just this one folder.
        Dim index As String = PutXml(Path.Combine(root, If(folder = "REPORT", "INDEX_D.XML", "INDEX_C.XML")), "<基礎情報><" & element & ">" & folder & "</" & element & "></基礎情報>")
        Dim form As Form1 = Open(index)
        Dim list As DataGridView = Grid(form, page)
        ' Only F1 and F2 are written, and their 1,536,000 and 1499 bytes give 1,536 KB and 1 KB.
        Assert.Equal({"1,536 KB", "1 KB", "-", "-", "-"}, Cells(list, 2))
        Assert.Equal({"★", "☆", "☆ ★", "", "★"}, Cells(list, 8))
        ' The name cell of the first row must actually draw something rather than render blank.
        Assert.NotEqual(0, Ink(list, 1, 0))
        ' Row 2 is D3, which has both an その他 element and an original.
        Click(list, "詳細情報表示", 2)
        Assert.Equal("資料名称：D3", Last(Of Form3)().Label1.Text)
        Assert.Equal("F3.PDF", Row(Last(Of Form3)().DataGridView2, "ファイル名"))
        Click(list, "オリジナルで開く", 2)
        ' An .XLS original is shown as EXCEL.
        Assert.Equal({"O.XLS", "EXCEL"}, {Last(Of Form2)().DataGridView1(0, 0).Value, Last(Of Form2)().DataGridView1(1, 0).Value})
        ' The original's path lies in an ORG folder under the list's own folder.
        Assert.EndsWith(folder & "\ORG\O.XLS", CStr(Last(Of Form2)().DataGridView1(2, 0).Value))
        ' An original without its file name is listed with a dash.
        Click(list, "オリジナルで開く", 4)
        Assert.Equal({"-", "-"}, {Last(Of Form2)().DataGridView1(0, 0).Value, Last(Of Form2)().DataGridView1(1, 0).Value})
        ' After a folder index that lists nothing, the window still follows its size.
        PutXml(xml, "")
        Drop(form, index)
        Assert.True(LaysOut(form))
    End Sub

    <Theory>
    <InlineData("IsInsideFolder")>
    <InlineData("IsInFolder")>
    <InlineData("IsUnderFolder")>
    <InlineData("IsPathInFolder")>
    <InlineData("IsPathUnder")>
    <InlineData("CombineInside")>
    Public Sub FolderChecksKeepNamesInsideTheFolder(check As String)
        ' baseDir ends in a separator, and each name is appended to it.
        Dim baseDir As String = NewDir() & "\PLAN\"
        ' The check is found by name among static and instance members, so either kind is
        ' accepted.
        Dim method As MethodInfo = GetType(Form1).GetMethod(check, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static)
        Using form As New Form1()
            Dim inside = Function(name As String)
                             ' CombineInside joins the name itself and returns the path, or "" outside.
                             If check = "CombineInside" Then Return CStr(method.Invoke(form, New Object() {baseDir, name})) <> ""
                             Return CBool(method.Invoke(form, New Object() {baseDir, baseDir & name}))
                         End Function
            Assert.True(inside("A.PDF"))
            ' SUB\..\ resolves back into PLAN, so the name is judged after normalising.
            Assert.True(inside("SUB\..\A.PDF"))
            Assert.False(inside("..\A.PDF"))
            ' PLAN2 shares PLAN's text as a prefix but is a sibling folder.
            Assert.False(inside("..\PLAN2\A.PDF"))
        End Using
    End Sub

    <Fact>
    Public Sub InspectionCheckKeepsNamesUnderTheDeliverable()
        Dim root As String = NewDir()
        Using form As New Form1()
            ' The private root field is set directly instead of opening a deliverable.
            GetType(Form1).GetField("root", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, root)
            Dim under = Function(target As String) CBool(GetType(Form1).GetMethod("IsUnderRoot", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {target}))
            Assert.True(under(root & "\INSPECT\A.PDF"))
            ' INSPECT\..\A.PDF resolves to root\A.PDF, which is still under root.
            Assert.True(under(root & "\INSPECT\..\A.PDF"))
            ' Going two levels up leaves root.
            Assert.False(under(root & "\INSPECT\..\..\A.PDF"))
            ' A sibling folder whose name starts with root's text counts as outside.
            Assert.False(under(root & "2\A.PDF"))
        End Using
    End Sub
End Class
