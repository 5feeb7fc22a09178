Imports System.Reflection
Imports System.Text
Imports 電子納品閲覧ツール

''' <summary>
''' Drives Form1 the way a user does: drops files on TableLayoutPanel1, clicks grid cells and
''' buttons, and closes Mono's modal message boxes from a timer while recording what they said.
''' </summary>
Module Ui
    Private ReadOnly Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "nohin" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Writes an XML file whose root element holds body, creating its folder.</summary>
    Function PutXml(file As String, body As String) As String
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        System.IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""UTF-8""?><data>" & body & "</data>", Encoding.UTF8)
        Return file
    End Function

    Sub PutBytes(file As String, size As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        System.IO.File.WriteAllBytes(file, New Byte(size - 1) {})
    End Sub

    ''' <summary>
    ''' A document that Mono's Process.Start can run: an executable script that writes the path it
    ''' was started with into marker. It shows that the code handed that file to the open step.
    ''' </summary>
    Function PutRunnable(file As String, marker As String) As String
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        System.IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo ""$0"" > '" & marker & "'" & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x """ & file & """") With {.UseShellExecute = False}).WaitForExit()
        Return marker
    End Function

    Function WaitFor(file As String) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(10)
        While Not System.IO.File.Exists(file) AndAlso DateTime.Now < limit
            Threading.Thread.Sleep(50)
        End While
        Return System.IO.File.Exists(file)
    End Function

    Function Doc(name As String, file As String, Optional more As String = "") As String
        Return "<資料情報><資料名称>" & name & "</資料名称><資料ファイル名>" & file & "</資料ファイル名>" & more & "</資料情報>"
    End Function

    Function Shown() As Form1
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    ''' <summary>Drops one file on the main window, as from a file manager.</summary>
    Function Drop(form As Form1, file As String) As Form1
        Dim data As New DataObject(DataFormats.FileDrop, New String() {file})
        Raise(form.TableLayoutPanel1, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Return form
    End Function

    Function Open(file As String) As Form1
        Return Drop(Shown(), file)
    End Function

    Function Ctl(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).FirstOrDefault(), T)
    End Function

    Sub Raise(target As Object, method As String, args As EventArgs)
        target.GetType().GetMethod(method, Flags, Nothing, New Type() {args.GetType()}, Nothing).Invoke(target, New Object() {args})
    End Sub

    Function Field(form As Form1, name As String) As Object
        Return GetType(Form1).GetField(name, Flags).GetValue(form)
    End Function

    Function Tabs(form As Form1) As TabControl
        Return Ctl(Of TabControl)(form, "TabControl1")
    End Function

    Function TabTexts(form As Form1) As String()
        Return Tabs(form).TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray()
    End Function

    ''' <summary>The grid on the tab titled page that has a column named column, or its first grid.</summary>
    Function Grid(form As Form1, page As String, Optional column As String = "資料名称") As DataGridView
        Dim tab As TabPage = Tabs(form).TabPages.Cast(Of TabPage)().First(Function(p) p.Text = page)
        Return tab.Controls(0).Controls.OfType(Of DataGridView)().First(Function(g) column = "" OrElse g.Columns.Contains(column))
    End Function

    Function Cells(grid As DataGridView, column As Integer) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(column).Value)).ToArray()
    End Function

    ''' <summary>The value of the first three-cell row whose label reads label.</summary>
    Function Row(grid As DataGridView, label As String) As String
        For Each r As DataGridViewRow In grid.Rows
            If CStr(r.Cells(0).Value) & CStr(r.Cells(1).Value) = label Then Return CStr(r.Cells(2).Value)
        Next
        Return Nothing
    End Function

    Sub Click(grid As DataGridView, column As String, row As Integer)
        Raise(grid, "OnCellContentClick", New DataGridViewCellEventArgs(grid.Columns(column).Index, row))
    End Sub

    Sub MouseClick(grid As DataGridView, column As String, row As Integer, button As MouseButtons)
        Raise(grid, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(grid.Columns(column).Index, row, 0, 0, New MouseEventArgs(button, 1, 0, 0, 0)))
    End Sub

    ''' <summary>How many pixels inside a cell differ from its background, as the grid draws it on its tab.</summary>
    Function Ink(grid As DataGridView, column As Integer, row As Integer) As Integer
        CType(grid.Parent.Parent.Parent, TabControl).SelectedTab = CType(grid.Parent.Parent, TabPage)
        Using picture As New Bitmap(grid.Width, grid.Height)
            grid.DrawToBitmap(picture, New Rectangle(Point.Empty, grid.Size))
            Dim cell As Rectangle = grid.GetCellDisplayRectangle(column, row, False)
            cell.Inflate(-2, -2)
            Dim back As Color = picture.GetPixel(cell.Left, cell.Top)
            Return (From x In Enumerable.Range(cell.Left, cell.Width) From y In Enumerable.Range(cell.Top, cell.Height) Where picture.GetPixel(x, y) <> back).Count()
        End Using
    End Function

    ''' <summary>Whether the window still lays out its controls: the panel below the buttons follows a wider window.</summary>
    Function LaysOut(form As Form1) As Boolean
        Dim before As Integer = form.TableLayoutPanel1.Width
        form.Width += 100
        Return form.TableLayoutPanel1.Width = before + 100
    End Function

    Function Last(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().LastOrDefault()
    End Function

    ''' <summary>
    ''' Runs action while a timer answers every message box with answer and records its text. A
    ''' modal form that is not a message box is handed to other, once.
    ''' </summary>
    Function Messages(action As Action, Optional answer As DialogResult = DialogResult.OK, Optional other As Action(Of Form) = Nothing) As List(Of String)
        Dim said As New List(Of String)
        Dim seen As New List(Of Form)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.GetType().Name = "MessageBoxForm" Then
                        said.Add(CStr(f.GetType().GetField("msgbox_text", Flags).GetValue(f)))
                        Dim b As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.Text = answer.ToString())
                        If b Is Nothing Then f.Close() Else b.PerformClick()
                    ElseIf f.Modal AndAlso other IsNot Nothing AndAlso Not seen.Contains(f) Then
                        seen.Add(f)
                        other(f)
                    End If
                Next
            End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return said
    End Function
End Module
