''' <summary>
''' The weather stations assigned to one subbasin.
''' </summary>
Public Class clsWeather
    Public Subbasin As String
    Public PrecSta As String
    Public TempSta As String
    Public PevtSta As String
    Public AirFile As String

    ''' <summary>
    ''' Arguments are stored as given, with no checks, so an empty or Nothing subbasin or station
    ''' name passes through unchanged.
    ''' </summary>
    Public Sub New(ByVal aSubbasin As String, ByVal aPrecSta As String, ByVal aTempSta As String, ByVal aPevtSta As String, ByVal aAirFile As String)
        Subbasin = aSubbasin
        PrecSta = aPrecSta
        TempSta = aTempSta
        PevtSta = aPevtSta
        AirFile = aAirFile
    End Sub
End Class
