''' <summary>
''' What every test's driver shares inside the host's application domain: the host window, calls on its
''' thread, and the search for a control.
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

End Module
