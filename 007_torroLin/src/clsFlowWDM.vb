Imports System.Globalization
Imports atcData
Imports atcWDM

''' <summary>
''' Observed streamflow gages kept in a WDM file: lists the flow datasets with their period of
''' record, and reads one of them as a daily series.
''' </summary>
Public Class clsFlowWDM
    Implements IDisposable

    Private mWDMFile As String = String.Empty
    Private mWDM As atcDataSourceWDM
    Private mGages As New SortedDictionary(Of String, String)

    Public Sub New()
    End Sub

    Public Sub Initialize(ByVal aWDMFile As String)
        mWDMFile = aWDMFile
        mWDM = New atcDataSourceWDM
        If Not mWDM.Open(mWDMFile) Then
            MessageBox.Show("Error reading WDM file!" & vbCrLf & mWDM.LastError)
        End If
    End Sub

    ''' <summary>
    ''' Fills GetNWISGagesAttribute with one entry per flow dataset: the station id mapped to
    ''' "dsn_begin_end" (dates as M/d/yyyy).
    ''' </summary>
    Public Sub GetFlowSeriesAttributes()
        mGages.Clear()
        For Each ts As atcTimeseries In mWDM.DataSets
            If Not CStr(ts.Attributes.GetValue("Constituent", "")).Trim.ToUpper.Equals("FLOW") Then Continue For
            If ts.numValues < 1 Then Continue For
            Dim dsn As Integer = CInt(ts.Attributes.GetValue("ID"))
            Dim gage As String = CStr(ts.Attributes.GetValue("StaId", "")).Trim
            If gage = "" Then gage = dsn.ToString
            Dim begDate As Date = Date.FromOADate(ts.Dates.Value(0))
            Dim endDate As Date = Date.FromOADate(ts.Dates.Value(ts.numValues - 1))
            If Not mGages.ContainsKey(gage) Then
                mGages.Add(gage, dsn.ToString & "_" & begDate.ToString("M/d/yyyy", CultureInfo.InvariantCulture) &
                           "_" & endDate.ToString("M/d/yyyy", CultureInfo.InvariantCulture))
            End If
        Next
    End Sub

    ''' <summary>Gage id mapped to "dsn_begin_end" of its flow dataset.</summary>
    Public ReadOnly Property GetNWISGagesAttribute As SortedDictionary(Of String, String)
        Get
            Return mGages
        End Get
    End Property

    ''' <summary>The dataset dsn of the file; the file is read again when it was closed.</summary>
    Public Function ReadGageData(ByVal aDsn As Integer) As atcTimeseries
        If mWDM Is Nothing Then Initialize(mWDMFile)
        Return mWDM.DataSet(aDsn)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mWDM IsNot Nothing Then mWDM.Dispose()
        mWDM = Nothing
    End Sub

End Class
