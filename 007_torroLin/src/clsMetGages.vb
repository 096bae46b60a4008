''' <summary>
''' One weather data set (gage) of the weather database: its DSN, station, constituent, source
''' and location.
''' </summary>
Public Class clsMetGages
    Public DSN As Integer
    Public staID As String
    Public Pcode As String
    Public Scenario As String
    Public Lat As Double
    Public Lon As Double
    Public DataSrc As String
    Public Location As String
    Public Description As String

    Public Sub New(ByVal aDSN As Integer, ByVal aStaID As String, ByVal aPcode As String, ByVal aScenario As String,
                   ByVal aLat As String, ByVal aLon As String, ByVal aDataSrc As String, ByVal aLocation As String,
                   ByVal aDescription As String)
        DSN = aDSN
        staID = aStaID
        Pcode = aPcode
        Scenario = aScenario
        Double.TryParse(aLat, Lat)
        Double.TryParse(aLon, Lon)
        DataSrc = If(aDataSrc, String.Empty)
        Location = aLocation
        Description = aDescription
    End Sub
End Class
