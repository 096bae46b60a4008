' Stands in for MapWinUtility, the host's utility library: Logger (status line, progress and message
' boxes), IProgressStatus and ProgressLevel, as the LSPC plug-in calls them.
Namespace MapWinUtility

    ''' <summary>
    ''' Receives Logger's status and progress. The host sets Logger.ProgressStatus to one that shows them in
    ''' its status line; a plug-in may put its own in front (and pass the calls on to the one it replaced).
    ''' </summary>
    Public Interface IProgressStatus
        ''' <summary>Progress: aCurrent of aLast done; aCurrent &gt;= aLast means finished.</summary>
        Sub Progress(ByVal aCurrentLabel As String, ByVal aCurrent As Integer, ByVal aLast As Integer)
        ''' <summary>A status line; "" clears it.</summary>
        Sub Status(ByVal aStatusMessage As String)
    End Interface

    ''' <summary>A nested progress scope (Using New ProgressLevel(...)); progress inside it is reported as is.</summary>
    Public Class ProgressLevel
        Implements IDisposable
        Public Sub New(Optional ByVal aShowProgress As Boolean = True, Optional ByVal aShowAsSubProgress As Boolean = False)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class Logger
        Private Shared mProgressStatus As IProgressStatus
        Private Shared mLastLabel As String = ""

        Public Shared Property ProgressStatus As IProgressStatus
            Get
                Return mProgressStatus
            End Get
            Set(value As IProgressStatus)
                mProgressStatus = value
            End Set
        End Property

        Public Shared Sub Status(ByVal aStatus As String)
            If mProgressStatus IsNot Nothing Then
                mProgressStatus.Status(aStatus)
            Else
                Console.WriteLine(aStatus)
            End If
        End Sub

        Public Shared Sub Progress(ByVal aLabel As String, ByVal aCurrent As Integer, ByVal aLast As Integer)
            mLastLabel = If(aLabel, "")
            If mProgressStatus IsNot Nothing Then mProgressStatus.Progress(mLastLabel, aCurrent, aLast)
        End Sub

        ''' <summary>Progress under the label of the last labelled call.</summary>
        Public Shared Sub Progress(ByVal aCurrent As Integer, ByVal aLast As Integer)
            If mProgressStatus IsNot Nothing Then mProgressStatus.Progress(mLastLabel, aCurrent, aLast)
        End Sub

        Public Shared Function Msg(ByVal aMessage As String, Optional ByVal aTitle As String = "") As MsgBoxResult
            Return MsgBox(aMessage, MsgBoxStyle.OkOnly, aTitle)
        End Function

        Public Shared Function Message(ByVal aMessage As String, ByVal aTitle As String, ByVal aButtons As MessageBoxButtons,
                                       ByVal aIcon As MessageBoxIcon, ByVal aDefaultResult As DialogResult) As DialogResult
            Return MessageBox.Show(aMessage, aTitle, aButtons, aIcon)
        End Function
    End Class

End Namespace
