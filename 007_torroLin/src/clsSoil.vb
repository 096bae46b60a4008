''' <summary>
''' A soil of SoilNames.txt: its code, name and hydrologic soil group.
''' </summary>
Public Class clsSoil
    Public Code As String
    Public Name As String
    Public Group As String

    Public Sub New(ByVal aCode As String, ByVal aName As String, ByVal aGroup As String)
        Code = aCode
        Name = aName
        Group = aGroup
    End Sub
End Class
