''' <summary>
''' A land use class: its code (or codes joined with "; "), description and area.
''' </summary>
Public Class clsLanduse
    Public ID As String
    Public Name As String
    Public Area As Single

    Public Sub New(ByVal aID As String, ByVal aName As String, ByVal aArea As Single)
        ID = aID
        Name = aName
        Area = aArea
    End Sub
End Class
