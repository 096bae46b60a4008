' Computes Kling-Gupta Efficiency statistics that compare observed and simulated streamflow,
' surface runoff and derived base flow over an inclusive date range. The constructor does all the
' work: it runs the three calculations, each filling its own dictionary with five labelled values,
' then AppendStats adds one row per label to the caller's stats table with the three values side
' by side. The observed/simulated table must provide "Date", "USGS Flow", "LSPC Flow", "USGS
' Runoff" and "LSPC Runoff" columns. The stats table must provide "Statistics", "Streamflow",
' "Surface Runoff" and "Base Flow" columns. The properties expose the dictionaries after
' construction.
Imports atcData
Imports atcUtility
Imports System.Data
Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics
Public Class clsGOF
    Private BegDate As Date
    Private EndDate As Date
    Private ObsSimTable As DataTable
    Private StatsTable As DataTable
    ''' <summary>
    ''' Each dictionary maps a label padded with leading spaces to its value, and all three use the
    ''' same five labels.
    ''' </summary>
    Private dictFlowKGE As New Dictionary(Of String, Double)
    Private dictSuroKGE As New Dictionary(Of String, Double)
    Private dictBaseKGE As New Dictionary(Of String, Double)
    Private nobs As Integer

    Public Sub New(ByRef _aDataTable As DataTable, _
                   ByRef _aTableStats As DataTable, _
                    _BegDate As Date, _EndDate As Date)

        BegDate = _BegDate
        EndDate = _EndDate
        ObsSimTable = _aDataTable
        StatsTable = _aTableStats

        ' Each calculation must run before AppendStats, which reads their dictionaries. Each must
        ' also run only once, because Dictionary.Add fails on a key that is already present.
        CalculateFlowKGE()
        CalculateSuroKGE()
        CalculateBaseKGE()
        AppendStats()

    End Sub
    Private Sub AppendStats()
        For Each item As KeyValuePair(Of String, Double) In dictFlowKGE
            ' Rows are added to the table object the caller passed, so the caller sees them after
            ' construction.
            Dim newRow As DataRow = StatsTable.NewRow()
            Dim KGEFLow As Double = item.Value
            Dim KGESURO As Double = 0.0
            Dim KGEBaseFlow As Double = 0.0
            ' The label is trimmed for display only; the lookups below still use the padded key,
            ' which matches because every dictionary uses the same padded labels.
            newRow("Statistics") = item.Key.Trim
            newRow("Streamflow") = KGEFLow.ToString("0.000")
            ' TryGetValue leaves 0 in the variable if the label is missing, so a missing entry
            ' would show as 0.000.
            dictSuroKGE.TryGetValue(item.Key, KGESURO)
            newRow("Surface Runoff") = KGESURO.ToString("0.000")
            dictBaseKGE.TryGetValue(item.Key, KGEBaseFlow)
            newRow("Base Flow") = KGEBaseFlow.ToString("0.000")
            StatsTable.Rows.Add(newRow)
            newRow = Nothing
        Next
    End Sub
    Private Sub CalculateFlowKGE()
        Dim lObs As New List(Of Double)
        Dim lSim As New List(Of Double)
        Dim lErr As New List(Of Double)
        Dim bsobs As Double
        Dim bssim As Double
        Dim bserr As Double
        Dim bsdate As Date
        Dim mu_obs As Double
        Dim mu_sim As Double
        Dim mu_err As Double
        Dim sd_obs As Double
        Dim sd_sim As Double
        Dim sd_err As Double
        Dim rho As Double = 0.0
        Dim alpha As Double = 0.0
        Dim beta As Double = 0.0
        Dim epsilon As Double = 0.0
        Dim gamma As Double = 0.0
        Dim nused As Integer = 0
        For Each mrow As DataRow In ObsSimTable.Rows
            bsdate = mrow("Date")
            ' Both ends of the date range are inclusive.
            If bsdate >= BegDate And bsdate <= EndDate Then
                ' Only the observed value is tested for emptiness; the simulated value is
                ' converted as it stands.
                If Not String.IsNullOrEmpty(mrow("USGS Flow").ToString) Then
                    bsobs = Convert.ToDouble(mrow("USGS Flow"))
                    bssim = Convert.ToDouble(mrow("LSPC Flow"))
                    ' The error is simulated minus observed, so a positive error means
                    ' over-prediction.
                    bserr = bssim - bsobs
                    lObs.Add(bsobs)
                    lSim.Add(bssim)
                    lErr.Add(bserr)
                    nused += 1
                End If
            End If
        Next
        ' rho is the Pearson correlation of simulated with observed. alpha is the correlation of
        ' observed with the error series.
        rho = GoodnessOfFit.R(lSim, lObs)
        alpha = GoodnessOfFit.R(lObs, lErr)
        mu_obs = Statistics.Mean(lObs)
        mu_sim = Statistics.Mean(lSim)
        mu_err = Statistics.RootMeanSquare(lErr)
        sd_obs = Statistics.StandardDeviation(lObs)
        sd_sim = Statistics.StandardDeviation(lSim)
        ' beta is the ratio of simulated to observed means. gamma divides the standard-deviation
        ' ratio by beta, which makes it the ratio of the coefficients of variation. A zero
        ' observed mean gives Infinity or NaN here, and that value carries into the KGE.
        beta = mu_sim / mu_obs
        gamma = (sd_sim / sd_obs) * (1 / beta)
        ' KGE is 1 minus the distance from the ideal point (1,1,1). For example, with rho=0.9,
        ' means 12 and 10 (beta=1.2) and deviations 6 and 5 (ratio 1.2, so gamma=1.0), the result
        ' is 1 - sqrt(0.01+0.04+0) = 0.776. A perfect fit gives 1.
        epsilon = 1.0 - Math.Sqrt(((rho - 1.0) ^ 2) + ((beta - 1.0) ^ 2) + ((gamma - 1.0) ^ 2))
        Debug.WriteLine("Variable = Flow, ncount=" & lObs.Count.ToString)
        Debug.WriteLine("muobs=" & mu_obs.ToString("0.000") & ", musim=" & mu_sim.ToString("0.000") & ", sdobs=" & sd_obs.ToString("0.000") & ", sdsim=" & sd_sim.ToString("0.000"))
        Debug.WriteLine("rho=" & rho.ToString("0.000") & ", beta=" & beta.ToString("0.000") & ", gamma=" & gamma.ToString("0.000") & ", KGE=" & epsilon.ToString("0.000"))
        lObs = Nothing
        lSim = Nothing
        ' The leading spaces right-align the labels when printed; AppendStats trims them for the
        ' table.
        dictFlowKGE.Add("Kling-Gupta Efficiency", epsilon)
        dictFlowKGE.Add("           Correlation", rho)
        dictFlowKGE.Add("            Bias Ratio", beta)
        dictFlowKGE.Add("     Variability Ratio", gamma)
        dictFlowKGE.Add(" Error-Observed Correlation", alpha)

    End Sub

    Private Sub CalculateSuroKGE()
        Dim lObs As New List(Of Double)
        Dim lSim As New List(Of Double)
        Dim lErr As New List(Of Double)
        Dim bsobs As Double
        Dim bssim As Double
        Dim bserr As Double
        Dim bsdate As Date
        Dim mu_obs As Double
        Dim mu_sim As Double
        Dim mu_err As Double
        Dim sd_obs As Double
        Dim sd_sim As Double
        Dim sd_err As Double
        Dim rho As Double = 0.0
        Dim alpha As Double = 0.0
        Dim beta As Double = 0.0
        Dim epsilon As Double = 0.0
        Dim gamma As Double = 0.0
        Dim nused As Integer = 0
        For Each mrow As DataRow In ObsSimTable.Rows
            bsdate = mrow("Date")
            If bsdate >= BegDate And bsdate <= EndDate Then
                ' Same KGE procedure as for flow, applied to the observed and simulated runoff
                ' columns.
                If Not String.IsNullOrEmpty(mrow("USGS Runoff").ToString) Then
                    bsobs = Convert.ToDouble(mrow("USGS Runoff"))
                    bssim = Convert.ToDouble(mrow("LSPC Runoff"))
                    bserr = bssim - bsobs
                    lObs.Add(bsobs)
                    lSim.Add(bssim)
                    lErr.Add(bserr)
                    nused += 1
                End If
            End If
        Next
        rho = GoodnessOfFit.R(lSim, lObs)
        alpha = GoodnessOfFit.R(lObs, lErr)
        mu_obs = Statistics.Mean(lObs)
        mu_sim = Statistics.Mean(lSim)
        mu_err = Statistics.RootMeanSquare(lErr)
        sd_obs = Statistics.StandardDeviation(lObs)
        sd_sim = Statistics.StandardDeviation(lSim)
        beta = mu_sim / mu_obs
        gamma = (sd_sim / sd_obs) * (1 / beta)
        epsilon = 1.0 - Math.Sqrt(((rho - 1.0) ^ 2) + ((beta - 1.0) ^ 2) + ((gamma - 1.0) ^ 2))
        Debug.WriteLine("Variable = Runoff, ncount=" & lObs.Count.ToString)
        Debug.WriteLine("muobs=" & mu_obs.ToString("0.000") & ", musim=" & mu_sim.ToString("0.000") & ", sdobs=" & sd_obs.ToString("0.000") & ", sdsim=" & sd_sim.ToString("0.000"))
        Debug.WriteLine("rho=" & rho.ToString("0.000") & ", beta=" & beta.ToString("0.000") & ", gamma=" & gamma.ToString("0.000") & ", KGE=" & epsilon.ToString("0.000"))
        lObs = Nothing
        lSim = Nothing
        dictSuroKGE.Add("Kling-Gupta Efficiency", epsilon)
        dictSuroKGE.Add("           Correlation", rho)
        dictSuroKGE.Add("            Bias Ratio", beta)
        dictSuroKGE.Add("     Variability Ratio", gamma)
        dictSuroKGE.Add(" Error-Observed Correlation", alpha)
    End Sub

    Private Sub CalculateBaseKGE()
        Dim lObs As New List(Of Double)
        Dim lSim As New List(Of Double)
        Dim lErr As New List(Of Double)
        Dim bsobs As Double
        Dim bssim As Double
        Dim bserr As Double
        Dim bsdate As Date
        Dim mu_obs As Double
        Dim mu_sim As Double
        Dim mu_err As Double
        Dim sd_obs As Double
        Dim sd_sim As Double
        Dim sd_err As Double
        Dim rho As Double = 0.0
        Dim alpha As Double = 0.0
        Dim beta As Double = 0.0
        Dim epsilon As Double = 0.0
        Dim gamma As Double = 0.0
        Dim nused As Integer = 0
        For Each mrow As DataRow In ObsSimTable.Rows
            bsdate = mrow("Date")
            If bsdate >= BegDate And bsdate <= EndDate Then
                ' Base flow needs all four values, so a day missing any of them is skipped for
                ' this series.
                If Not String.IsNullOrEmpty(mrow("USGS Flow").ToString) AndAlso _
                   Not String.IsNullOrEmpty(mrow("LSPC Flow").ToString) AndAlso _
                   Not String.IsNullOrEmpty(mrow("USGS Runoff").ToString) AndAlso _
                   Not String.IsNullOrEmpty(mrow("LSPC Runoff").ToString) Then
                    ' Base flow is total flow minus surface runoff, floored at zero below. For
                    ' example, an observed flow of 8 with runoff of 10 gives -2, which is stored
                    ' as 0.
                    bsobs = (Convert.ToDouble(mrow("USGS Flow")) - Convert.ToDouble(mrow("USGS Runoff")))
                    bssim = (Convert.ToDouble(mrow("LSPC Flow")) - Convert.ToDouble(mrow("LSPC Runoff")))
                    If bsobs < 0.0 Then
                        bsobs = 0.0
                    End If
                    If bssim < 0.0 Then
                        bssim = 0.0
                    End If
                    ' The error uses the floored values, so the clipped days count as exact zeros
                    ' in every statistic.
                    bserr = bssim - bsobs
                    lObs.Add(bsobs)
                    lSim.Add(bssim)
                    lErr.Add(bserr)
                    nused += 1
                End If
            End If
        Next
        rho = GoodnessOfFit.R(lSim, lObs)
        alpha = GoodnessOfFit.R(lObs, lErr)
        mu_obs = Statistics.Mean(lObs)
        mu_sim = Statistics.Mean(lSim)
        mu_err = Statistics.RootMeanSquare(lErr)
        sd_obs = Statistics.StandardDeviation(lObs)
        sd_sim = Statistics.StandardDeviation(lSim)
        ' The same ratio and KGE formulas as for flow are applied to the derived base-flow series.
        beta = mu_sim / mu_obs
        gamma = (sd_sim / sd_obs) * (1 / beta)
        epsilon = 1.0 - Math.Sqrt(((rho - 1.0) ^ 2) + ((beta - 1.0) ^ 2) + ((gamma - 1.0) ^ 2))
        Debug.WriteLine("Variable = BaseFlow, ncount=" & lObs.Count.ToString)
        Debug.WriteLine("muobs=" & mu_obs.ToString("0.000") & ", musim=" & mu_sim.ToString("0.000") & ", sdobs=" & sd_obs.ToString("0.000") & ", sdsim=" & sd_sim.ToString("0.000"))
        Debug.WriteLine("rho=" & rho.ToString("0.000") & ", beta=" & beta.ToString("0.000") & ", gamma=" & gamma.ToString("0.000") & ", KGE=" & epsilon.ToString("0.000"))
        lObs = Nothing
        lSim = Nothing
        dictBaseKGE.Add("Kling-Gupta Efficiency", epsilon)
        dictBaseKGE.Add("           Correlation", rho)
        dictBaseKGE.Add("            Bias Ratio", beta)
        dictBaseKGE.Add("     Variability Ratio", gamma)
        dictBaseKGE.Add(" Error-Observed Correlation", alpha)

    End Sub


    ''' <summary>
    ''' Returns the live dictionary rather than a copy, so changes made by a caller are visible to
    ''' later readers.
    ''' </summary>
    Public ReadOnly Property KGEDischarge As Dictionary(Of String, Double)

        Get
            Return dictFlowKGE
        End Get
    End Property

    Public ReadOnly Property KGERunoff As Dictionary(Of String, Double)

        Get
            Return dictSuroKGE
        End Get
    End Property

    Public ReadOnly Property KGEBaseFlow As Dictionary(Of String, Double)

        Get
            Return dictBaseKGE
        End Get
    End Property


End Class
