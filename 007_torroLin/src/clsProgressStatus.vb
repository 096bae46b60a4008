Imports MapWinUtility

''' <summary>
''' The progress status of the plug-in: shows status and progress in its label (the project form's
''' status line) and passes them on to the status it replaced.
''' </summary>
Public Class clsProgressStatus
    Implements IProgressStatus

    Public ProgressLabel As System.Windows.Forms.Label
    Public ProgressStatusOther As IProgressStatus

    Public Sub Progress(ByVal aCurrentLabel As String, ByVal aCurrent As Integer, ByVal aLast As Integer) Implements IProgressStatus.Progress
        If aLast > 0 AndAlso aCurrent < aLast Then
            ShowText(aCurrentLabel & " (" & aCurrent.ToString & " of " & aLast.ToString & ")")
        Else
            ShowText(aCurrentLabel)
        End If
        If ProgressStatusOther IsNot Nothing Then ProgressStatusOther.Progress(aCurrentLabel, aCurrent, aLast)
    End Sub

    Public Sub Status(ByVal aStatusMessage As String) Implements IProgressStatus.Status
        ShowText(aStatusMessage)
        If ProgressStatusOther IsNot Nothing Then ProgressStatusOther.Status(aStatusMessage)
    End Sub

    Private Sub ShowText(ByVal aText As String)
        If ProgressLabel Is Nothing OrElse ProgressLabel.IsDisposed Then Exit Sub
        ProgressLabel.Text = aText
        ProgressLabel.Refresh()
    End Sub
End Class
