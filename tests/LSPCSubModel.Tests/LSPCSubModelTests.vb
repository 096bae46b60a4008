Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Part 004's jobs through its own window: open a model database, copy it and list its subbasins, choose
''' subbasins and cut the copy down to them. out/LSPCSubModel.exe runs through its own Main in an application
''' domain of its own (so it finds its folder as when installed); a thread in that domain clicks its buttons
''' and answers its dialogs (Mono's dialogs are forms of their own).
''' </summary>
Public Class LSPCSubModelTests
    ''' <summary>
    ''' Each wait for one step gives up after this many milliseconds; the test thread allows the
    ''' whole run three times as long before it calls it hung.
    ''' </summary>
    Const Timeout As Integer = 60000
    ''' <summary>
    ''' Shared fields are kept separately in each application domain, so only the program's domain,
    ''' where Drive sets it, ever holds the main window here.
    ''' </summary>
    Shared MainForm As Form

    ''' <summary>
    ''' Climbs from the test's base folder one parent at a time until a folder holds
    ''' out/LSPCSubModel.exe; the trailing "/" is trimmed first, otherwise GetDirectoryName would
    ''' return the same folder.
    ''' </summary>
    Private Shared Function OutDir() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "out", "LSPCSubModel.exe"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return Path.Combine(dir, "out")
    End Function

    ''' <summary>
    ''' A fresh connection for each statement; FailIfMissing=True makes a wrong path raise an error
    ''' instead of creating an empty database.
    ''' </summary>
    Private Shared Sub Execute(db As String, sql As String)
        Using cn As New SqliteConnection("Data Source=" & db & ";FailIfMissing=True")
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Only the first column of each row is read, converted to text, so results compare directly
    ''' with string arrays.
    ''' </summary>
    Private Shared Function Query(db As String, sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & db & ";FailIfMissing=True")
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        rows.Add(Convert.ToString(r.GetValue(0)))
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>The tables keyed by subbasin, and the reach network.</summary>
    Shared ReadOnly SubbasinTables As String() = {"Landuse", "SelWatershed", "ModelMapping", "WATERSHED_PHYSICAL", "ReachModel", "SelDischarge",
                                                  "PS_Withdrawal_Target", "WeatherMapping", "TMDLTable", "TMDLTablePS", "PS_Timeseries"}

    <Fact>
    Public Sub SubmodelKeepsOnlyTheChosenSubbasins()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "lspcsub" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(dir)
        Dim source As String = Path.Combine(dir, "model.mdb"), copy As String = Path.Combine(dir, "sub.mdb")
        File.Copy(Path.Combine(OutDir(), "Plugins", "LSPC", "LSPCDefault.mdb"), source)
        ' three subbasins, each with its reach (RCHID = SUBBASIN) flowing to the next
        For Each basin As Integer In {101, 102, 103}
            For Each t As String In SubbasinTables
                Execute(source, "INSERT INTO [" & t & "] (SUBBASIN) VALUES (" & basin & ")")
            Next
            Execute(source, "UPDATE ReachModel SET RCHID = SUBBASIN")
            Execute(source, "INSERT INTO ReachNetwork (RCHID, OUTLET, TARGETRCH) VALUES (" & basin & ", " & If(basin = 103, "1, 0", "0, " & (basin + 1)) & ")")
        Next

        ' The new domain reuses this domain's setup, so it resolves the same assemblies.
        Dim domain As AppDomain = AppDomain.CreateDomain("LSPCSubModel", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' The paths cross into the other domain as domain data, since shared fields are not seen
        ' across domains.
        domain.SetData("data", New String() {source, copy})
        ' The driver thread starts in the program's domain before its Main runs; it waits for the
        ' main window to appear.
        domain.DoCallBack(AddressOf StartDriver)
        Dim failed As Exception = Nothing
        ' ExecuteAssembly blocks until the program's Main returns, so it runs on its own thread
        ' and any exception is kept to be rethrown here.
        Dim app As New Thread(Sub()
                                  Try
                                      domain.ExecuteAssembly(Path.Combine(OutDir(), "LSPCSubModel.exe"))
                                  Catch ex As Exception
                                      failed = ex
                                  End Try
                              End Sub)
        app.IsBackground = True
        app.Start()
        If Not app.Join(3 * Timeout) Then Throw New TimeoutException("LSPCSubModel did not close (a step or dialog hung)")
        If failed IsNot Nothing Then Throw failed
        ' Drive stores a failure as text in its domain's data, which this domain reads back after
        ' the program exits.
        Dim err As String = CStr(domain.GetData("error"))
        If err IsNot Nothing Then Throw New Xunit.Sdk.XunitException(err)
        Assert.Equal({"101", "102", "103"}, CType(domain.GetData("listed"), String()))

        ' The copy keeps only 101 and 103 in every keyed table and in the reach network, while the
        ' source keeps all three.
        For Each t As String In SubbasinTables
            Assert.Equal({"101", "103"}, Query(copy, "SELECT SUBBASIN FROM [" & t & "] ORDER BY SUBBASIN"))
            Assert.Equal({"101", "102", "103"}, Query(source, "SELECT SUBBASIN FROM [" & t & "] ORDER BY SUBBASIN"))
        Next
        Assert.Equal({"101", "103"}, Query(copy, "SELECT RCHID FROM ReachNetwork ORDER BY RCHID"))
        ' LandUseMap holds no subbasin key, so the copy keeps every row of it.
        Assert.Equal(Query(source, "SELECT COUNT(*) FROM LandUseMap"), Query(copy, "SELECT COUNT(*) FROM LandUseMap"))
    End Sub

    ' ---- in the program's domain
    Private Shared Sub StartDriver()
        Dim t As New Thread(AddressOf Drive)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Shared Sub Drive()
        Dim data As String() = CType(AppDomain.CurrentDomain.GetData("data"), String())
        Try
            ' Polled off the window's thread, because UI needs MainForm, which is not known yet.
            MainForm = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "frmModel" AndAlso f.Visible), "the main window", False)

            Later(Sub() Ctl(Of Button)(MainForm, "btnOpen").PerformClick())
            AnswerFileDialog(data(0), "Open")
            ' the source database itself picked as the copy (and replacing it confirmed): the copy fails, says so,
            ' and the source stays
            Later(Sub() Ctl(Of Button)(MainForm, "btnSubmodel").PerformClick())
            ' The editable (DropDown style) combo box is the file-name box; the source's own path
            ' is typed there.
            Dim d As Form = Dialog("the file dialog")
            UI(Sub() d.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = data(0))
            Later(Sub() Ctl(Of Button)(d, text:="Save").PerformClick())
            ' Two boxes in turn: the overwrite question and then the error. Each is a visible form
            ' other than the window and the file dialog with an OK button, and the wait for it to
            ' close keeps the next search from finding it again.
            For Each question As String In {"overwrite it?", "the error"}
                Dim asked As Form = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot MainForm AndAlso f IsNot d AndAlso f.Visible AndAlso
                                                                                                            Ctl(Of Button)(f, text:="OK") IsNot Nothing), "a message box: " & question)
                Later(Sub() Ctl(Of Button)(asked, text:="OK").PerformClick())
                WaitFor(Function() If(asked.Visible, Nothing, asked), "the message box to close")
            Next
            Assert.True(File.Exists(data(0)))
            Later(Sub() Ctl(Of Button)(MainForm, "btnSubmodel").PerformClick())
            ' The first real copy goes to sub1.mdb, so the later copy to sub.mdb is a second copy
            ' made after a pick.
            AnswerFileDialog(data(1).Replace(".mdb", "1.mdb"), "Save")

            Dim grid As DataGridView = Ctl(Of DataGridView)(MainForm, "dgvBasins")
            WaitFor(Function() If(grid.Rows.Count > 0, grid, Nothing), "the subbasins listed")
            ' The listed subbasins are read on the window's thread and handed to the test's
            ' domain.
            AppDomain.CurrentDomain.SetData("listed", UI(Function() grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()))

            ' choose subbasins in the list, as clicking them does, and add them
            Dim pick = Sub(keep As Func(Of Integer, Boolean)) UI(Sub()
                                                                    For Each r As DataGridViewRow In grid.Rows
                                                                        r.Selected = keep(CInt(r.Cells(0).Value))
                                                                    Next
                                                                    GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {EventArgs.Empty})
                                                                    Ctl(Of Button)(MainForm, "btnAdd").PerformClick()
                                                                End Sub)
            ' a pick for one copy is dropped, on screen too, when SubModel makes another copy
            pick(Function(b) b = 102)
            Later(Sub() Ctl(Of Button)(MainForm, "btnSubmodel").PerformClick())
            AnswerFileDialog(data(1), "Save")
            ' After 102 was picked and a new copy made, the picked list is empty and Save is off,
            ' so the pair is {0, 0}.
            Assert.Equal({0, 0}, UI(Function() {Ctl(Of DataGridView)(MainForm, "dgvNewBasins").Rows.Count, If(Ctl(Of Button)(MainForm, "btnSave").Enabled, 1, 0)}))
            pick(Function(b) b <> 102)
            Later(Sub() Ctl(Of Button)(MainForm, "btnSave").PerformClick())
            Dim box As Form = Dialog("the message box")
            UI(Sub() Ctl(Of Button)(box, text:="OK").PerformClick())
        Catch ex As Exception
            ' A call made through reflection arrives wrapped in TargetInvocationException; its
            ' inner exception is the one reported.
            AppDomain.CurrentDomain.SetData("error", If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex).ToString())
            ' Closing the program lets Main return, so the test thread's wait ends at once instead
            ' of running out its time.
            If MainForm IsNot Nothing AndAlso Not MainForm.IsDisposed Then MainForm.BeginInvoke(New Action(AddressOf Application.Exit))
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the window's thread and blocks until done, returning the result.
    ''' </summary>
    Private Shared Function UI(Of T)(f As Func(Of T)) As T
        Return CType(MainForm.Invoke(f), T)
    End Function

    Private Shared Sub UI(a As Action)
        MainForm.Invoke(a)
    End Sub

    ''' <summary>For steps that open a modal dialog: queued on the window's thread, not waited for.</summary>
    Private Shared Sub Later(a As Action)
        ' BeginInvoke returns at once, so the driver can answer the modal dialog the step opens;
        ' Invoke would block until that dialog closed.
        MainForm.BeginInvoke(a)
    End Sub

    ''' <summary>
    ''' Polls every 100 ms until the function returns something other than Nothing, on the window's
    ''' thread unless onUI is False; Timeout counts from this call's start.
    ''' </summary>
    Private Shared Function WaitFor(Of T As Class)(f As Func(Of T), what As String, Optional onUI As Boolean = True) As T
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Dim r As T = If(onUI, UI(f), f())
                If r IsNot Nothing Then Return r
            Catch ex As InvalidOperationException   ' the form list changed while read off the window's thread
            End Try
            If sw.ElapsedMilliseconds > Timeout Then Throw New TimeoutException("waited in vain for " & what)
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>
    ''' Depth-first search of the control tree; the first control of type T matching the given name
    ''' and text wins, and Nothing comes back if none does.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(root As Control, Optional name As String = Nothing, Optional text As String = Nothing) As T
        For Each c As Control In root.Controls
            If TypeOf c Is T AndAlso (name Is Nothing OrElse c.Name = name) AndAlso (text Is Nothing OrElse c.Text = text) Then Return CType(c, T)
            Dim r As T = Ctl(Of T)(c, name, text)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    Private Shared Function Dialog(what As String) As Form
        ' The first visible form that is not the main window counts as the dialog, so only one
        ' should be open.
        Return WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot MainForm AndAlso f.Visible), what)
    End Function

    ''' <summary>Types the file name into the file dialog and presses its Open or Save button.</summary>
    Private Shared Sub AnswerFileDialog(file As String, button As String)
        Dim d As Form = Dialog("the file dialog")
        ' Typing and pressing happen in one call on the window's thread, then the wait lasts until
        ' the dialog is hidden, so the next step sees the dialog's result.
        UI(Sub()
               d.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
               Ctl(Of Button)(d, text:=button).PerformClick()
           End Sub)
        WaitFor(Function() If(d.Visible, Nothing, d), "the file dialog to close")
    End Sub
End Class
