Imports atcData
Imports atcWDM

''' <summary>
''' A weather database (WDM file): the list of its datasets (gages) and the time series of each.
''' </summary>
Public Class clsDataWDM
    Inherits clsData

    Private mWDM As atcDataSourceWDM

    Public Overrides Function PercentComplete() As Double
        Return IIf(mWDM Is Nothing, 0.0, 100.0)
    End Function

    Public Overrides Sub Initialize(ByVal _Filename As String)
        MyBase.Initialize(_Filename)
        mDataType = enumDataType.WDM
        OpenWDM()
    End Sub

    Private Sub OpenWDM()
        mWDM = New atcDataSourceWDM()
        If Not mWDM.Open(mFilename) Then Throw New ApplicationException("Unable to open WDM file " & mFilename & ": " & mWDM.LastError)
    End Sub

    ''' <summary>
    ''' The datasets of the file: DSN => "DSN_StaId_Constituent_Scenario_Latitude_Longitude_Description".
    ''' </summary>
    Public Function GetGagesAttributeTable() As Dictionary(Of Integer, String)
        If mWDM Is Nothing Then OpenWDM()
        Dim table As New Dictionary(Of Integer, String)
        For Each ts As atcTimeseries In mWDM.DataSets
            Dim dsn As Integer = CInt(ts.Attributes.GetValue("ID", 0))
            table(dsn) = String.Join("_", New String() {dsn.ToString, Attr(ts, "StaId"), Attr(ts, "Constituent"), Attr(ts, "Scenario"),
                                                        Attr(ts, "Latitude"), Attr(ts, "Longitude"), Attr(ts, "Description")})
        Next
        Return table
    End Function

    Private Function Attr(ByVal ts As atcTimeseries, ByVal aName As String) As String
        Return Convert.ToString(ts.Attributes.GetValue(aName, ""), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The time series of a dataset (Nothing when the file has no such DSN).
    ''' </summary>
    Public Function ReadGageData(ByVal aDSN As Integer) As atcTimeseries
        If mWDM Is Nothing Then OpenWDM()
        Return mWDM.DataSet(aDSN)
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If mWDM IsNot Nothing Then
            mWDM.Dispose()
            mWDM = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
