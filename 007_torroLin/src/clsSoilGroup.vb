''' <summary>
''' A hydrologic soil group and its area.
''' </summary>
Public Class clsSoilGroup
    Public Group As String
    Public Area As Single
End Class
