Imports System.IO
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Starts out/LSPCRun.exe through its own Main, in an application domain of its own (so that, as when
''' installed, it finds its folder and the model engine in Plugins/LSPC beside it), and drives its window
''' from a thread in that domain: clicks its buttons and answers the dialogs it opens. A script is a Shared
''' Sub of the test class, run in that domain; a failure there is handed back and raised by Run.
''' </summary>
Public Class AppDriver
    Public Shared MainForm As Form
    Const Timeout As Integer = 60000

    Public Shared Function OutDir() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "out", "LSPCRun.exe"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return Path.Combine(dir, "out")
    End Function

    Public Shared Sub Run(script As String, ParamArray data() As String)
        RunFrom(OutDir(), script, data)
    End Sub

    ''' <summary>Runs the LSPCRun.exe of the given folder (a copy without the model engine beside it).</summary>
    Public Shared Sub RunFrom(folder As String, script As String, ParamArray data() As String)
        Dim domain As AppDomain = AppDomain.CreateDomain("LSPCRun-" & script, Nothing, AppDomain.CurrentDomain.SetupInformation)
        domain.SetData("script", script)
        domain.SetData("data", data)
        domain.DoCallBack(AddressOf StartDriver)
        Dim failed As Exception = Nothing
        Dim app As New Thread(Sub()
                                  Try
                                      domain.ExecuteAssembly(Path.Combine(folder, "LSPCRun.exe"))
                                  Catch ex As Exception
                                      failed = ex
                                  End Try
                              End Sub)
        app.IsBackground = True
        app.Start()
        If Not app.Join(3 * Timeout) Then Throw New TimeoutException("LSPCRun did not close (a step or dialog hung)")
        If failed IsNot Nothing Then Throw failed
        Dim err As String = CStr(domain.GetData("error"))
        If err IsNot Nothing Then Throw New Xunit.Sdk.XunitException(err)
    End Sub

    Public Shared Function Data() As String()
        Return CType(AppDomain.CurrentDomain.GetData("data"), String())
    End Function

    Private Shared Sub StartDriver()
        Dim t As New Thread(AddressOf Drive)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Shared Sub Drive()
        Try
            MainForm = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "frmLSPCrun" AndAlso f.Visible), "the main window", False)
            GetType(LSPCRunTests).GetMethod(CStr(AppDomain.CurrentDomain.GetData("script"))).Invoke(Nothing, Nothing)
        Catch ex As Exception
            AppDomain.CurrentDomain.SetData("error", If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex).ToString())
        Finally
            If MainForm IsNot Nothing Then MainForm.BeginInvoke(New Action(AddressOf Application.Exit))
        End Try
    End Sub

    ' ---- the window
    Public Shared Function UI(Of T)(f As Func(Of T)) As T
        Return CType(MainForm.Invoke(f), T)
    End Function

    Public Shared Sub UI(a As Action)
        MainForm.Invoke(a)
    End Sub

    ''' <summary>For steps that open a modal dialog: queued on the window's thread, not waited for.</summary>
    Public Shared Sub Later(a As Action)
        MainForm.BeginInvoke(a)
    End Sub

    Public Shared Function WaitFor(Of T As Class)(f As Func(Of T), what As String, Optional onUI As Boolean = True) As T
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Dim r As T = If(onUI, UI(f), f())
                If r IsNot Nothing Then Return r
            Catch ex As InvalidOperationException   ' the form list changed while read off the window's thread
            End Try
            If sw.ElapsedMilliseconds > Timeout Then Throw New TimeoutException("waited in vain for " & what & OpenDialogs())
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>What open dialogs show (an error dialog's text box holds the error), for a failure message.</summary>
    Private Shared Function OpenDialogs() As String
        If MainForm Is Nothing Then Return ""
        Return UI(Function() String.Concat(Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot MainForm).Select(
            Function(f) vbLf & "open: " & f.Text & " " & String.Join(" ", f.Controls.OfType(Of TextBox).Select(Function(t) t.Text)))))
    End Function

    Public Shared Function Ctl(Of T As Control)(root As Control, Optional name As String = Nothing, Optional text As String = Nothing) As T
        For Each c As Control In root.Controls
            If TypeOf c Is T AndAlso (name Is Nothing OrElse c.Name = name) AndAlso (text Is Nothing OrElse c.Text = text) Then Return CType(c, T)
            Dim r As T = Ctl(Of T)(c, name, text)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    Public Shared Sub Click(name As String)
        UI(Sub() Ctl(Of Button)(MainForm, name).PerformClick())
    End Sub

    Public Shared Function Grid() As DataGridView
        Return UI(Function() Ctl(Of DataGridView)(MainForm, "dgvInput"))
    End Function

    ''' <summary>The grid's rows as "input file|output folder".</summary>
    Public Shared Function Rows() As List(Of String)
        Return UI(Function() Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value) & "|" & CStr(r.Cells(1).Value)).ToList())
    End Function

    ''' <summary>A left mouse button press on a cell, as the grid gets it from the mouse.</summary>
    Public Shared Sub PressCell(row As Integer, col As Integer)
        Dim g As DataGridView = Grid()
        Dim r As Rectangle = UI(Function() g.GetCellDisplayRectangle(col, row, False))
        Dim onMouseDown As MethodInfo = GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        Later(Sub() onMouseDown.Invoke(g, New Object() {New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)}))
    End Sub

    ' ---- dialogs (Mono's dialogs are forms of their own)
    Public Shared Function Dialog(what As String) As Form
        Return WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot MainForm AndAlso f.Visible), what)
    End Function

    ''' <summary>Presses a button of the dialog and waits until the dialog has closed.</summary>
    Private Shared Sub Press(d As Form, button As String)
        UI(Sub() Ctl(Of Button)(d, text:=button).PerformClick())
        WaitFor(Function() If(d.Visible, Nothing, "closed"), "the dialog to close")
    End Sub

    Public Shared Sub AnswerOpenFile(file As String)
        Dim d As Form = Dialog("the file dialog")
        UI(Sub() d.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file)
        Press(d, "Open")
    End Sub

    Public Shared Sub AnswerMessage()
        Press(Dialog("a message box"), "OK")
    End Sub

    ''' <summary>Picks a folder in the folder dialog's tree (its nodes carry their paths) and presses OK.</summary>
    Public Shared Sub AnswerFolder(folder As String)
        Dim d As Form = Dialog("the folder dialog")
        UI(Sub()
               Dim tree As TreeView = Ctl(Of TreeView)(d)
               Dim node As TreeNode = FindNode(tree.Nodes, folder.TrimEnd("/"c))
               If node Is Nothing Then Throw New DirectoryNotFoundException(folder & " is not in the folder dialog")
               tree.SelectedNode = node
           End Sub)
        Press(d, "OK")
    End Sub

    Private Shared Function FindNode(nodes As TreeNodeCollection, folder As String) As TreeNode
        For Each n As TreeNode In nodes
            Dim p As String = TryCast(n.Tag, String)
            If p Is Nothing Then Continue For
            If p.TrimEnd("/"c) = folder Then Return n
            If folder.StartsWith(p.TrimEnd("/"c) & "/") OrElse (p.Contains("://") AndAlso Not p.Contains("Personal")) Then
                n.Expand()
                Dim r As TreeNode = FindNode(n.Nodes, folder)
                If r IsNot Nothing Then Return r
            End If
        Next
        Return Nothing
    End Function

    ' ---- the model engine
    ''' <summary>Waits until no model engine runs on a file under the folder.</summary>
    Public Shared Sub WaitForEngines(folder As String)
        WaitFor(Function() If(Process.GetProcesses().Any(Function(p) CmdLine(p.Id).Contains("LSPCModel50.exe") AndAlso CmdLine(p.Id).Contains(folder)), Nothing, "done"), "the model runs to finish", False)
    End Sub

    Private Shared Function CmdLine(pid As Integer) As String
        Try
            Return File.ReadAllText("/proc/" & pid & "/cmdline")
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
