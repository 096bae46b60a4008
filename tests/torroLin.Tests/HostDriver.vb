Imports System.Threading

''' <summary>
''' What every test's driver shares inside the host's application domain: the host window, calls on its
''' thread, the search for a control, the file dialog and the activation of a form.
''' </summary>
Friend Module HostDriver

    ''' <summary>The host's main window in this application domain.</summary>
    Friend MainForm As Form

    Friend Function UI(Of T)(f As Func(Of T)) As T
        Return CType(MainForm.Invoke(f), T)
    End Function

    Friend Sub UI(a As Action)
        MainForm.Invoke(a)
    End Sub

    ''' <summary>For steps that open a modal dialog: queued on the window thread, not waited for.</summary>
    Friend Sub Later(a As Action)
        MainForm.BeginInvoke(a)
    End Sub

    ''' <summary>The first control under root of type T with that name and text (either may be left out).</summary>
    Friend Function Ctl(Of T As Control)(root As Control, Optional name As String = Nothing, Optional text As String = Nothing) As T
        For Each c As Control In root.Controls
            If TypeOf c Is T AndAlso (name Is Nothing OrElse c.Name = name) AndAlso (text Is Nothing OrElse c.Text = text) Then Return CType(c, T)
            Dim r As T = Ctl(Of T)(c, name, text)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Starts the driver's thread: once the host has started, the steps on the data the test handed over. A step that
    ''' fails leaves its error for the test and closes what it left open (a modal dialog keeps the host from
    ''' exiting); then the host exits.
    ''' </summary>
    Friend Sub Drive(steps As Action(Of String()))
        Dim t As New Thread(Sub()
                                Try
                                    WaitHost()
                                    steps(CType(AppDomain.CurrentDomain.GetData("data"), String()))
                                Catch ex As Exception
                                    AppDomain.CurrentDomain.SetData("error", If(TypeOf ex Is Reflection.TargetInvocationException, ex.InnerException, ex).ToString())
                                    CloseLeftOpen()
                                End Try
                                If MainForm IsNot Nothing Then MainForm.BeginInvoke(New Action(AddressOf Application.Exit))
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>Closes the forms a failed step left open over the host window (a modal dialog keeps the host from closing).</summary>
    Friend Sub CloseLeftOpen()
        Try
            UI(Sub()
                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot MainForm).ToList()
                       f.Close()
                   Next
               End Sub)
        Catch
        End Try
    End Sub

    ''' <summary>Waits for the host's window and the end of its start: it has loaded its plug-ins and shown its status.</summary>
    Friend Sub WaitHost()
        MainForm = Poll(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmMain" AndAlso f.Visible), "the host window")
        ' Mono's window thread now and then sleeps on with a call queued for it, until the next event comes; with no
        ' user at the display, a call queued every half second is that event.
        Dim waker As New Thread(Sub()
                                    Try
                                        Do
                                            Thread.Sleep(500)
                                            MainForm.BeginInvoke(New Action(Sub()
                                                                            End Sub))
                                        Loop
                                    Catch   ' the window has closed
                                    End Try
                                End Sub)
        waker.IsBackground = True
        waker.Start()
        Poll(Function() If(UI(Function() MainForm.Controls.OfType(Of StatusStrip)().First().Items(0).Text) <> "", MainForm, Nothing), "the plug-ins to load")
        Thread.Sleep(500)
    End Sub

    ''' <summary>Mono's file dialogs are forms of type CommonDialog+DialogForm.</summary>
    Friend Function IsFileDialog(f As Form) As Boolean
        Return f.GetType().FullName.Contains("CommonDialog") OrElse f.GetType().FullName.Contains("FileDialog")
    End Function

    ''' <summary>
    ''' Names the file in the file dialog that opens and presses its button (Open or Save). Watched from this
    ''' thread: calls into the window thread while Mono builds the dialog can stall it. Mono's note that the folder
    ''' it last used no longer exists is answered OK. The dialog is answered once it has been open a while: Mono
    ''' makes thumbnails of the images in its folder on a thread of its own, and closing it while that thread works
    ''' can deadlock the window.
    ''' </summary>
    Friend Sub AnswerFileDialog(file As String, Optional button As String = "Open")
        Dim d As Form = Poll(Function()
                                 Dim open As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList()
                                 Dim box As Form = open.FirstOrDefault(Function(f) f.GetType().FullName.Contains("MessageBox"))
                                 If box IsNot Nothing Then
                                     Thread.Sleep(500)
                                     UI(Sub() Ctl(Of Button)(box, text:="OK")?.PerformClick())
                                     Return Nothing
                                 End If
                                 Return open.FirstOrDefault(AddressOf IsFileDialog)
                             End Function, "the file dialog")
        Thread.Sleep(1500)
        UI(Sub()
               d.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
               Ctl(Of Button)(d, text:=button).PerformClick()
           End Sub)
        Poll(Function() If(d.Visible, Nothing, d), "the file dialog to close")
    End Sub

    ''' <summary>
    ''' Waits until the form shows that it has been activated (Mono raises Activated only when the window manager
    ''' gives the window the focus); when that is slow to come, the window asks the window manager for the focus,
    ''' as the user's click would.
    ''' </summary>
    Friend Sub WaitActivated(frm As Form, activated As Func(Of Boolean))
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Poll(Function()
                 If UI(activated) Then Return frm
                 If sw.ElapsedMilliseconds > 2000 Then
                     UI(Sub() frm.Activate())
                     sw.Restart()
                 End If
                 Return Nothing
             End Function, "the " & frm.GetType().Name & " window to be activated")
    End Sub

    ''' <summary>Polls f from this thread until it returns something (one minute at most).</summary>
    Private Function Poll(Of T As Class)(f As Func(Of T), what As String) As T
        AppDomain.CurrentDomain.SetData("step", what)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Dim r As T = f()
                If r IsNot Nothing Then Return r
            Catch ex As InvalidOperationException   ' the form list changed while read off the window's thread
            End Try
            If sw.ElapsedMilliseconds > 60000 Then Throw New TimeoutException("waited in vain for " & what)
            Thread.Sleep(200)
        Loop
    End Function

End Module
