''' <summary>
''' One line of the land use map: model land use (DELUID, DELUNAME) for a land use code and
''' description, with its fraction and percent impervious.
''' </summary>
Public Class clsLanduseMap
    Public DELUID As Integer
    Public DELUNAME As String
    Public LUCODE As Integer
    Public LUDESC As String
    Public Fraction As Single
    Public PERIMP As Integer

    Public Sub New(ByVal aDELUID As Integer, ByVal aDELUNAME As String, ByVal aLUCODE As Integer, ByVal aLUDESC As String, ByVal aFraction As Single, ByVal aPERIMP As Integer)
        DELUID = aDELUID
        DELUNAME = aDELUNAME
        LUCODE = aLUCODE
        LUDESC = aLUDESC
        Fraction = aFraction
        PERIMP = aPERIMP
    End Sub
End Class
