Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics.Distributions

''' <summary>
''' Annual flow-duration curves: for each calendar year of the analysis period, the daily flows of
''' that year give a flow at each non-exceedance probability; the curves of all years are then
''' averaged, and the observed mean gets a Student-t confidence band at level alphaCI.
''' </summary>
Public Class clsAFDC

    Private AlphaCI As Double
    Private Gage As String
    Private fCalib As Object
    Private mTable As DataTable
    Private mProbability As New List(Of Double)

    ''' <param name="_alphaCI">Confidence level of the band, e.g. 0.95.</param>
    ''' <param name="_obs">Observed daily flows (text values keyed by date).</param>
    ''' <param name="_sim">Simulated daily flows (text values keyed by date).</param>
    Public Sub New(ByVal _alphaCI As Double, ByVal _gage As String, ByVal _obs As SortedDictionary(Of Date, String),
                   ByVal _sim As SortedDictionary(Of Date, String), ByVal _begDate As Date, ByVal _endDate As Date,
                   ByVal _fCalib As Object)
        AlphaCI = _alphaCI
        Gage = _gage
        fCalib = _fCalib

        mTable = New DataTable
        mTable.Columns.Add("Exceedance", GetType(Double))
        mTable.Columns.Add("USGS Mean", GetType(Double))
        mTable.Columns.Add("LSPC Mean", GetType(Double))
        mTable.Columns.Add("95% LC Mean", GetType(Double))
        mTable.Columns.Add("95% UC Mean", GetType(Double))

        For i As Integer = 1 To 99
            mProbability.Add(i / 100.0)
        Next

        Dim obsCurves As List(Of Double()) = AnnualCurves(_obs, _begDate, _endDate)
        Dim simCurves As List(Of Double()) = AnnualCurves(_sim, _begDate, _endDate)
        If obsCurves.Count = 0 OrElse simCurves.Count = 0 Then
            mProbability.Clear()
            Return
        End If

        Dim n As Integer = obsCurves.Count
        Dim tval As Double = 0.0
        If n > 1 Then tval = StudentT.InvCDF(0.0, 1.0, n - 1, (1.0 + AlphaCI) / 2.0)

        For k As Integer = 0 To mProbability.Count - 1
            Dim obsAtP As New List(Of Double)
            For Each c As Double() In obsCurves
                obsAtP.Add(c(k))
            Next
            Dim simAtP As New List(Of Double)
            For Each c As Double() In simCurves
                simAtP.Add(c(k))
            Next
            Dim obsMean As Double = Statistics.Mean(obsAtP)
            Dim half As Double = 0.0
            If n > 1 Then half = tval * Statistics.StandardDeviation(obsAtP) / Math.Sqrt(n)

            Dim row As DataRow = mTable.NewRow
            row.Item("Exceedance") = Math.Round(1.0 - mProbability(k), 2)
            row.Item("USGS Mean") = Math.Round(obsMean, 3)
            row.Item("LSPC Mean") = Math.Round(Statistics.Mean(simAtP), 3)
            ' The chart's flow axis is logarithmic: a band reaching zero or below is cut at the
            ' lowest annual flow of that probability, which is still a flow that was seen.
            row.Item("95% LC Mean") = Math.Round(Math.Max(obsMean - half, obsAtP.Min), 3)
            row.Item("95% UC Mean") = Math.Round(obsMean + half, 3)
            mTable.Rows.Add(row)
        Next
    End Sub

    ''' <summary>One flow per probability for each year that has flows in [begDate, endDate].</summary>
    Private Function AnnualCurves(ByVal dlyQ As SortedDictionary(Of Date, String), ByVal begDate As Date, ByVal endDate As Date) As List(Of Double())
        Dim curves As New List(Of Double())
        If dlyQ Is Nothing Then Return curves

        Dim byYear As New SortedDictionary(Of Integer, List(Of Double))
        For Each kvp As KeyValuePair(Of Date, String) In dlyQ
            If kvp.Key.Date < begDate.Date OrElse kvp.Key.Date > endDate.Date Then Continue For
            Dim q As Double
            If Not Double.TryParse(kvp.Value, q) OrElse Double.IsNaN(q) Then Continue For
            If Not byYear.ContainsKey(kvp.Key.Year) Then byYear.Add(kvp.Key.Year, New List(Of Double))
            byYear(kvp.Key.Year).Add(q)
        Next

        For Each yr As KeyValuePair(Of Integer, List(Of Double)) In byYear
            Dim curve(mProbability.Count - 1) As Double
            For k As Integer = 0 To mProbability.Count - 1
                curve(k) = Statistics.Quantile(yr.Value, mProbability(k))
            Next
            curves.Add(curve)
        Next
        Return curves
    End Function

    ''' <summary>Exceedance, the observed and simulated mean flows and the band, one row per probability.</summary>
    Public ReadOnly Property TableAFDC As DataTable
        Get
            Return mTable
        End Get
    End Property

    ''' <summary>The non-exceedance probability of each row of TableAFDC.</summary>
    Public ReadOnly Property Probability As List(Of Double)
        Get
            Return mProbability
        End Get
    End Property

End Class
