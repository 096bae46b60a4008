''' <summary>
''' Messages of the LSPC plug-in.
''' </summary>
Public Module modLSPC

    ''' <summary>The open project form (frmLSPCBasins), Nothing when none is open.</summary>
    Public WCSForm As frmLSPCBasins

    ''' <summary>
    ''' Shows a warning; the text is a format string with {0}, {1} … taking the arguments.
    ''' </summary>
    Public Sub WarningMsg(ByVal aFormat As String, ByVal ParamArray aArgs() As Object)
        MessageBox.Show(String.Format(aFormat, aArgs), "LSPC Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Shows an error: the text followed by the exception's message, when there is one.
    ''' </summary>
    Public Sub ErrorMsg(ByVal aMessage As String, Optional ByVal ex As Exception = Nothing)
        Dim msg As String = aMessage
        If ex IsNot Nothing Then msg &= IIf(String.IsNullOrEmpty(msg), "", vbCrLf & vbCrLf) & ex.Message
        MessageBox.Show(msg, "LSPC Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Module
