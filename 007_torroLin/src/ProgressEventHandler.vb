''' <summary>
''' Progress of a long task: a status text and the current step of the total.
''' </summary>
Public Delegate Sub ProgressEventHandler(ByVal aStatus As String, ByVal aCurrent As Integer, ByVal aTotal As Integer)
