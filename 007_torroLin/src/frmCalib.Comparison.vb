' Compares simulated watershed-model flow against observed gage flow for the calibration form and
' fills its grids and charts. ModelComparison reads rainfall and PET, loads observed daily flow
' from one of five sources, and reads simulated daily flow from the model output file. If the
' analysis dates validate, it computes per-series metrics, goodness-of-fit and annual tables, flow
' durations, and optional summaries. USGSdlyQ and LSPCdlyQ hold total flow at index 0 and surface
' runoff at index 1. USGSihc and LSPCihc hold discharge and runoff metrics, which FillMetricsTable
' reads and then releases. FillMetricsTable and GenerateAFDC therefore depend on ModelComparison
' having filled these first.
Option Explicit On
Imports ZedGraph
Imports atcUtility
Imports atcData
Imports atcWDM
Imports System.IO
Imports System.Security
Imports System.Math

Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Analysis window handed to clsStats, every clsTSPROC, clsGOF and clsAFDC; these methods read
    ''' it but never assign it.
    ''' </summary>
    Private BegDate As Date
    Private EndDate As Date
    ''' <summary>
    ''' Passed unchanged as the first argument of clsAFDC; the Alpha value read from txtAlpha before
    ''' GenerateAFDC is a separate variable.
    ''' </summary>
    Private AlphaCI As Double
    ''' <summary>
    ''' Time zone handed to clsNWM when observed flow comes from the NWM source.
    ''' </summary>
    Private tzone As String
    ''' <summary>
    ''' Daily rainfall as text keyed by date, looked up for each simulated day when tblSeries is
    ''' built.
    ''' </summary>
    Private dictRain As SortedDictionary(Of Date, String)
    ''' <summary>
    ''' Metric key to description; its keys, trimmed, decide which rows tblIHC gets and are looked
    ''' up in all four metric dictionaries.
    ''' </summary>
    Private dictIHA As Dictionary(Of String, String)
    ''' <summary>
    ''' Statistic name to value text; dictStats sets the row order of tblStats, and the runoff and
    ''' base-flow dictionaries are read by the same key.
    ''' </summary>
    Private dictStats As Dictionary(Of String, String)
    Private dictStatsSRO As Dictionary(Of String, String)
    Private dictStatsBFLW As Dictionary(Of String, String)
    ''' <summary>
    ''' Reused for three separate clsTSPROC runs and released after each, so no run sees a previous
    ''' one's instance.
    ''' </summary>
    Private TSProc As clsTSPROC
    Private cAFDC As clsAFDC
    Private cGOF As clsGOF
    Private LSPCOutFile As String
    Private LSPCAirFile As String
    ''' <summary>
    ''' Reader for the WDM source; ReadGageData takes the integer dataset id parsed from the gage
    ''' file name.
    ''' </summary>
    Private FlowWDMData As clsFlowWDM
    Private afdcPane As GraphPane

    Friend WithEvents cboGage As System.Windows.Forms.ComboBox
    Friend WithEvents cboDBGage As System.Windows.Forms.ComboBox
    Friend WithEvents splitProb As System.Windows.Forms.SplitContainer
    Friend WithEvents txtComid As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Returns True after the full analysis, or False when ValidAnalysisDates fails; in that case
    ''' only dictRain and the index-0 daily series have been refreshed.
    ''' </summary>
    Private Function ModelComparison() As Boolean

        Dim pDictAnnRainfall As New SortedDictionary(Of Integer, String)
        Dim pDictAnnPET As New SortedDictionary(Of Integer, String)
        Dim pDictAnnObsFlow As New SortedDictionary(Of Integer, String)
        Dim pDictAnnSimFlow As New SortedDictionary(Of Integer, String)

        USGSGage = txtGage.Text
        LSPCBegDate = begDateLSPC.Value
        LSPCEndDate = endDateLSPC.Value
        ' Default observed start; every source except NWM overwrites it with the series' own start
        ' date.
        USGSBegDate = LSPCBegDate
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        UpdateLabel("Reading airfile " & LSPCAirFile & "...")
        Dim pClsRain As New clsRainfall(LSPCAirFile)
        dictRain = pClsRain.Rainfall
        pDictAnnRainfall = pClsRain.AnnualRainfall
        pDictAnnPET = pClsRain.AnnualPET
        pClsRain = Nothing

        UpdateLabel("Reading flow data for USGS gage " & USGSGage & "...")
        Debug.WriteLine("Datasource .......... =" & USGSDataSource.ToString)

        ' Directory handed to every clsTSPROC: the entry assembly's folder with \Plugins\LSPC
        ' appended.
        Dim pathname As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"

        ' Sources 0 to 3 all set GageArea and AreaCalibBasin as GageArea / AreaRatio, for example
        ' 100 / 2 = 50. Source 4 sets neither, so both keep their previous values.
        Select Case USGSDataSource
            Case 0  'input from NWIS
                USGSGage = txtGage.Text
                UpdateLabel("Reading flow data for USGS gage " & USGSGage & "...")
                Debug.WriteLine("USGSGage = " & USGSGage.ToString)
                Debug.WriteLine("RPath = " & RPath.ToString)
                Dim UsgsData As New clsUSGSSeries(RPath, USGSGage, AreaRatio, Me)
                USGSdlyQ(0) = UsgsData.DailyQ
                GageArea = UsgsData.AreaGage
                USGSBegDate = UsgsData.USGSBegDate
                USGSEndDate = UsgsData.USGSEndDate
                AreaCalibBasin = GageArea / AreaRatio
                UsgsData = Nothing
            Case 3
                USGSGage = Path.GetFileNameWithoutExtension(USGSDataFile)
                Dim UsgsData As New clsUSGSSeries(USGSDataFile, AreaRatio, Me)
                USGSdlyQ(0) = UsgsData.DailyQ
                GageArea = UsgsData.AreaGage
                USGSBegDate = UsgsData.USGSBegDate
                USGSEndDate = UsgsData.USGSEndDate
                AreaCalibBasin = GageArea / AreaRatio
                UsgsData = Nothing
            Case 1  'input from WDM
                ' The selected gage must be a key of dictFlowGages. The text before the first
                ' underscore of its file name is parsed as the dataset id, so "105_Creek" gives
                ' 105.
                USGSGage = cboGage.Items.Item(cboGage.SelectedIndex)
                UpdateLabel("Reading flow data for USGS gage " & USGSGage & "...")
                Dim USGSts1 As atcTimeseries = Nothing
                Dim pGageFile As String = String.Empty
                dictFlowGages.TryGetValue(USGSGage, pGageFile)
                Dim idststr() As String = pGageFile.Split("_"c)
                Dim idstr As Integer = CInt(idststr(0))
                USGSts1 = FlowWDMData.ReadGageData(idstr)
                idststr = Nothing
                pGageFile = Nothing
                Dim UsgsData As New clsUSGSSeries(USGSts1, AreaRatio)
                USGSdlyQ(0) = UsgsData.DailyQ
                GageArea = UsgsData.AreaGage
                USGSBegDate = UsgsData.USGSBegDate
                USGSEndDate = UsgsData.USGSEndDate
                AreaCalibBasin = GageArea / AreaRatio
                USGSts1 = Nothing
                UsgsData = Nothing
            Case 2  'input from SDB
                USGSGage = cboDBGage.Items.Item(cboDBGage.SelectedIndex)
                UpdateLabel("Reading flow data for USGS gage " & USGSGage & "...")
                Dim UsgsData As New clsUSGSSeries(sdbFile, selTable, selPCODE, USGSGage, AreaRatio)
                USGSdlyQ(0) = UsgsData.DailyQ
                GageArea = UsgsData.AreaGage
                USGSBegDate = UsgsData.USGSBegDate
                USGSEndDate = UsgsData.USGSEndDate
                AreaCalibBasin = GageArea / AreaRatio
                UsgsData = Nothing
            Case 4 'input from NWM API
                USGSGage = txtComid.Text
                UpdateLabel("Reading NWM flow data for Reach COMID " & USGSGage & "...")
                ' NWM flow is requested for the model's picker dates, so the observed period is
                ' set to exactly those dates.
                Dim nwmData As New clsNWM(USGSGage, LSPCBegDate, LSPCEndDate, "hourly", tzone)
                USGSdlyQ(0) = nwmData.QFlow
                USGSBegDate = LSPCBegDate
                USGSEndDate = LSPCEndDate
        End Select

        Debug.WriteLine("USGS Period Start: " & USGSBegDate.ToString)
        Debug.WriteLine("USGS Period End  : " & USGSEndDate.ToString)

        UpdateLabel("Reading LSPC outputfile  " & LSPCOutFile & "...")
        ' Reading the output file replaces LSPCBegDate and LSPCEndDate with the file's own period,
        ' overriding the picker values taken above.
        Dim clsLSPC As New clsLSPCOutput(LSPCOutFile, Me)
        LSPCdlyQ(0) = clsLSPC.DailyQ
        Dim fileName As String = Path.GetFileNameWithoutExtension(LSPCOutFile)
        ' Identifier for the simulated series in clsTSPROC, formed from the output file name; for
        ' example 12.out gives B12.
        Dim MONLNDID As String = "B" & fileName.ToString
        LSPCBegDate = clsLSPC.LSPCBegDate
        LSPCEndDate = clsLSPC.LSPCEndDate
        Debug.WriteLine("LSPC Period Start: " & LSPCBegDate.ToString)
        Debug.WriteLine("LSPC Period End  : " & LSPCEndDate.ToString)

        clsLSPC = Nothing

        ' Everything below needs both series and a validated BegDate and EndDate; otherwise the
        ' method returns without touching any tables.
        If ValidAnalysisDates() Then
            UpdateLabel("Calculating annual statistics ...")
            ' Yields annual observed and simulated flow keyed by year, which later drive
            ' tblAnnStatsQ.
            Dim pClsStats As New clsStats(USGSdlyQ(0), LSPCdlyQ(0), BegDate, EndDate, GageArea)
            pDictAnnObsFlow = pClsStats.AnnualObsFlow
            pDictAnnSimFlow = pClsStats.AnnualSimFlow
            pClsStats = Nothing

            'calculate obs metrics
            UpdateLabel("Calculating USGS gage metrics ...")
            ' Each series run fills index 1 of its dlyQ array with daily surface runoff, which the
            ' series table below reads. Both runs must finish before that loop.
            TSProc = New clsTSPROC("USGS", USGSdlyQ(0), USGSGage, pathname, BegDate, EndDate, Me)
            USGSihc(0) = TSProc.DischargeMetrics
            USGSihc(1) = TSProc.SurfaceRunoffMetrics
            USGSdlyQ(1) = TSProc.SurfaceRunoff
            TSProc = Nothing

            'calculate sim metrics
            UpdateLabel("Calculating LSPC metrics ...")
            TSProc = New clsTSPROC("LSPC", LSPCdlyQ(0), MONLNDID, pathname, BegDate, EndDate, Me)
            LSPCihc(0) = TSProc.DischargeMetrics
            LSPCihc(1) = TSProc.SurfaceRunoffMetrics
            LSPCdlyQ(1) = TSProc.SurfaceRunoff
            TSProc = Nothing

            'Time series
            ' Fill in dly Q into dataGrid control
            tblSeries.Clear()
            ' Rows follow the simulated dates only, so an observed day outside the model period
            ' never reaches tblSeries.
            For Each item As KeyValuePair(Of Date, String) In LSPCdlyQ(0)
                Dim rTimeSeries As DataRow = tblSeries.NewRow
                rTimeSeries.Item("Date") = item.Key
                rTimeSeries.Item("LSPC Flow") = item.Value
                Dim pFlowMetrics As String = ""
                ' TryGetValue sets pFlowMetrics to Nothing when the date is absent, so the reset
                ' to "" before each lookup does not survive a miss.
                USGSdlyQ(0).TryGetValue(item.Key, pFlowMetrics)
                rTimeSeries.Item("USGS Flow") = pFlowMetrics
                pFlowMetrics = ""
                USGSdlyQ(1).TryGetValue(item.Key, pFlowMetrics)
                rTimeSeries.Item("USGS Runoff") = pFlowMetrics
                pFlowMetrics = ""
                LSPCdlyQ(1).TryGetValue(item.Key, pFlowMetrics)
                rTimeSeries.Item("LSPC Runoff") = pFlowMetrics
                pFlowMetrics = ""
                dictRain.TryGetValue(item.Key, pFlowMetrics)
                rTimeSeries.Item("Rainfall") = pFlowMetrics
                pFlowMetrics = Nothing
                tblSeries.Rows.Add(rTimeSeries)
                rTimeSeries = Nothing
            Next

            dgvSeries.DataSource = Nothing
            dgvSeries.DataSource = tblSeries

            ObsDly.Clear()
            SimDly.Clear()
            TimeDly.Clear()

            Try
                Dim pListObs As New List(Of Double)
                Dim pListSim As New List(Of Double)
                Dim pListTime As New List(Of Double)
                For Each row As DataRow In tblSeries.Rows
                    ' A day with no observed flow is left out of all three lists, so ObsDly stays
                    ' index-aligned with SimDly and TimeDly.
                    If String.IsNullOrEmpty(row.Item("USGS Flow").ToString) Then Continue For
                    pListSim.Add(Convert.ToDouble(row.Item("LSPC Flow")))
                    SimDly.Add(Convert.ToDouble(row.Item("LSPC Flow")))
                    pListObs.Add(Convert.ToDouble(row.Item("USGS Flow")))
                    ObsDly.Add(Convert.ToDouble(row.Item("USGS Flow")))
                    Dim pDate As Date = CDate(row.Item("Date"))
                    ' Dates are stored as OLE Automation numbers, days since 1899-12-30, which is
                    ' the form the plot routines receive as x values.
                    pListTime.Add(Convert.ToDouble(pDate.ToOADate))
                    TimeDly.Add(Convert.ToDouble(pDate.ToOADate))
                Next
                CreateTimeSeriesPlot(pListObs, pListSim, pListTime)
                CreateErrorSeriesPlot(pListObs, pListSim, pListTime)
                ' Shows the first plot panel and collapses the second; the probability split is
                ' treated the same way below.
                splitPlotSeries.Panel1Collapsed = False
                splitPlotSeries.Panel2Collapsed = True
                CreateProbabilityPlot(pListObs, pListSim)
                CreateQuantilePlot(pListObs, pListSim)
                splitProb.Panel1Collapsed = False
                splitProb.Panel2Collapsed = True
                pListObs = Nothing
                pListSim = Nothing
                pListTime = Nothing
            Catch exTS As Exception
                Windows.Forms.MessageBox.Show("Error in generating time series plot!" & vbCrLf & exTS.Message & vbCrLf & exTS.StackTrace)
            End Try

            ' Must run after both metric runs above, because it reads and then releases USGSihc
            ' and LSPCihc.
            FillMetricsTable()

            'fill in goodness of fit table
            UpdateLabel("Calculating goodness of fit statistics ...")
            ' This constructor takes the gage id and MONLNDID rather than series, and returns
            ' flow, runoff and base-flow statistics sharing one set of keys.
            TSProc = New clsTSPROC(USGSGage, MONLNDID, pathname, BegDate, EndDate)
            dictStats = TSProc.FlowStatistics
            dictStatsSRO = TSProc.RunoffStatistics
            dictStatsBFLW = TSProc.BaseFlowStatistics
            TSProc = Nothing

            tblStats.Clear()
            For Each item As KeyValuePair(Of String, String) In dictStats
                Dim pRow As DataRow = tblStats.NewRow
                Dim InputValue As Single = Convert.ToSingle(item.Value)
                Dim strValue As String = ""
                pRow.Item("Statistics") = item.Key.Trim
                pRow.Item("Streamflow") = InputValue.ToString("0.000")
                ' Relative bias and relative standard error are shown as percentages. 0.1234
                ' becomes "12.34%", and because of the # format 0.0042 becomes ".42%" with no
                ' leading zero.
                If item.Key.Contains("Relative bias") Then
                    pRow.Item("Streamflow") = (InputValue * 100).ToString("#.00") & "%"
                End If
                If item.Key.Contains("Relative standard error") Then
                    pRow.Item("Streamflow") = (InputValue * 100).ToString("#.00") & "%"
                End If

                ' A statistic missing from dictStatsSRO leaves strValue Nothing, which
                ' Convert.ToSingle turns into 0, so the cell reads "0.000". Base flow behaves the
                ' same.
                dictStatsSRO.TryGetValue(item.Key, strValue)
                Dim SROValue As Single = Convert.ToSingle(strValue)
                pRow.Item("Surface Runoff") = SROValue.ToString("0.000")
                If item.Key.Contains("Relative bias") Then
                    pRow.Item("Surface Runoff") = (SROValue * 100).ToString("#.00") & "%"
                End If
                If item.Key.Contains("Relative standard error") Then
                    pRow.Item("Surface Runoff") = (SROValue * 100).ToString("#.00") & "%"
                End If

                Dim strBFValue As String = ""
                dictStatsBFLW.TryGetValue(item.Key, strBFValue)
                Dim BFValue As Single = Convert.ToSingle(strBFValue)
                pRow.Item("Base Flow") = BFValue.ToString("0.000")
                If item.Key.Contains("Relative bias") Then
                    pRow.Item("Base Flow") = (BFValue * 100).ToString("#.00") & "%"
                End If
                If item.Key.Contains("Relative standard error") Then
                    pRow.Item("Base Flow") = (BFValue * 100).ToString("#.00") & "%"
                End If

                tblStats.Rows.Add(pRow)
                pRow = Nothing
            Next

            'Compute GOF statistics
            cGOF = New clsGOF(tblSeries, tblStats, BegDate, EndDate)
            cGOF = Nothing

            dgvStats.DataSource = Nothing
            dgvStats.DataSource = tblStats

            tblAnnStatsQ.Clear()

            Dim InStr As String = String.Empty
            Dim InStrRain As String = String.Empty
            Dim InStrPET As String = String.Empty
            Dim InStrObs As Double = 0.0
            Dim InstrSim As Double = 0.0
            Dim InstrArea As Double = 13.5743802

            Debug.WriteLine("gage area=" & GageArea.ToString)
            Debug.WriteLine("basin area=" & AreaCalibBasin.ToString)

            ' Rows follow the simulated years. A year without observed flow leaves InStr Nothing,
            ' which converts to 0 and shows as ".000" under the # format.
            For Each item As KeyValuePair(Of Integer, String) In pDictAnnSimFlow
                Dim pRow As DataRow = tblAnnStatsQ.NewRow
                pDictAnnObsFlow.TryGetValue(item.Key, InStr)
                pRow.Item("Year") = item.Key
                InStrObs = Convert.ToSingle(InStr)
                InstrSim = Convert.ToSingle(item.Value)
                pRow.Item("USGS, cfs") = Convert.ToSingle(InStrObs).ToString("#.000")
                pRow.Item("LSPC, cfs") = Convert.ToSingle(InstrSim).ToString("#.000")
                pDictAnnRainfall.TryGetValue(item.Key, InStrRain)
                ' Missing rainfall or PET for a year likewise converts to 0 and shows as ".00".
                pRow.Item("Rainfall, in") = Convert.ToSingle(InStrRain).ToString("#.00")
                pDictAnnPET.TryGetValue(item.Key, InStrPET)
                pRow.Item("PET, in") = Convert.ToSingle(InStrPET).ToString("#.00")
                tblAnnStatsQ.Rows.Add(pRow)
                pRow = Nothing
            Next
            pDictAnnRainfall = Nothing
            pDictAnnPET = Nothing
            pDictAnnObsFlow = Nothing
            pDictAnnSimFlow = Nothing

            dgvAnnual.DataSource = Nothing
            dgvAnnual.DataSource = tblAnnStatsQ

            Try
                Dim pListObs As New List(Of Double)
                Dim pListSim As New List(Of Double)
                For Each row As DataRow In tblAnnStatsQ.Rows
                    pListSim.Add(Convert.ToDouble(row.Item("LSPC, cfs")))
                    pListObs.Add(Convert.ToDouble(row.Item("USGS, cfs")))
                Next
                CreateAnnualFlowPlot(pListObs, pListSim)
                pListObs = Nothing
                pListSim = Nothing
            Catch exTS As Exception
                Windows.Forms.MessageBox.Show("Error in generating annual flow correlation time plot!" & vbCrLf & exTS.Message & vbCrLf & exTS.StackTrace)
            End Try

            ' The combo is reset before Alpha is read. txtAlpha must hold a number, because this
            ' conversion is outside every Try.
            cboAlpha.SelectedIndex = 0
            Alpha = Convert.ToDouble(txtAlpha.Text)
            GenerateAFDC()

            ' The subbasin summary runs only when LanduseSum is set, while the landuse stream
            ' summary always runs. Each has its own Try, so a failure shows a message and the
            ' method still returns True.
            If LanduseSum = True Then
                Try
                    GenerateSubbasinSummary()
                Catch ex As Exception
                    Windows.Forms.MessageBox.Show("Error in generating subbasin summary ..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
                End Try
            End If
            Try
                Debug.WriteLine("Executig GenerateLanduseStreamSummary...")
                GenerateLanduseStreamSummary()
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Error in generating landuse summary ..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            End Try
            tabCtl.SelectedTab = tabPageSeries
            Windows.Forms.Cursor.Current = Cursors.Default
            UpdateLabel("Ready ...")
            Return True
        Else
            Windows.Forms.Cursor.Current = Cursors.Default
            UpdateLabel("Ready ...")
            Return False
        End If
    End Function

    Private Sub ProcessNWMseries()
    End Sub

    ''' <summary>
    ''' Builds the flow-duration table from both index-0 daily series and plots it. The four columns
    ''' and the Probability list are read in row order, so they stay aligned by position.
    ''' </summary>
    Private Sub GenerateAFDC()

        dgvAFDC.DataSource = Nothing
        ' The returned Probability list becomes the x positions for all four curves in
        ' CreateAFDCPlot.
        cAFDC = New clsAFDC(AlphaCI, USGSGage, USGSdlyQ(0), LSPCdlyQ(0), BegDate, EndDate, Me)
        tblAFDC = cAFDC.TableAFDC
        AFDCProb = cAFDC.Probability
        cAFDC = Nothing
        dgvAFDC.DataSource = Nothing
        dgvAFDC.DataSource = tblAFDC

        Try
            Dim pListObs As New List(Of Double)
            Dim pListLCL As New List(Of Double)
            Dim pListUCL As New List(Of Double)
            Dim pListSim As New List(Of Double)
            For Each row As DataRow In tblAFDC.Rows
                pListSim.Add(Convert.ToDouble(row.Item("LSPC Mean")))
                pListObs.Add(Convert.ToDouble(row.Item("USGS Mean")))
                pListLCL.Add(Convert.ToDouble(row.Item("95% LC Mean")))
                pListUCL.Add(Convert.ToDouble(row.Item("95% UC Mean")))
            Next
            Debug.WriteLine("num series item = " & pListSim.Count.ToString)
            CreateAFDCPlot(pListObs, pListLCL, pListUCL, pListSim, AFDCProb)
            pListObs = Nothing
            pListLCL = Nothing
            pListUCL = Nothing
            pListSim = Nothing
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Error in generating annual flow durations!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Plots each flow against one minus its probability, so a probability of 0.1 lands at x = 0.9.
    ''' Every curve takes its x from pList by index, so none of the four lists may be longer than
    ''' prob.
    ''' </summary>
    Private Sub CreateAFDCPlot(ByVal yobs As List(Of Double), ByVal ylcl As List(Of Double), ByVal yucl As List(Of Double), ByVal ysim As List(Of Double), ByVal prob As List(Of Double))

        Dim pList As New List(Of Double)
        For Each pval As Double In prob
            pList.Add(1.0 - pval)
        Next

        Dim pCountObs As Integer = ysim.Count + 1

        zedAFDC.Invalidate()
        zedAFDC.Refresh()
        afdcPane = zedAFDC.GraphPane
        afdcPane.Title.Text = "Annual Flow Durations"
        afdcPane.YAxis.Title.Text = "Discharge, cfs"
        afdcPane.XAxis.Title.Text = "Probability"

        ' Discharge uses a log scale, while probability is linear and fixed to 0 to 1 by the
        ' explicit Min and Max.
        afdcPane.YAxis.Type = AxisType.Log
        afdcPane.XAxis.Type = AxisType.Linear

        afdcPane.XAxis.Scale.Min = 0.0
        afdcPane.XAxis.Scale.Max = 1.0
        afdcPane.XAxis.Scale.FontSpec.Size = 12
        afdcPane.YAxis.Scale.FontSpec.Size = 12

        ' The shared point lists are emptied first so a repeated call does not mix old points with
        ' the new ones.
        AFDCsim.Clear()
        USGSobs.Clear()
        LCLobs.Clear()
        UCLobs.Clear()

        'populate AFDC with values
        For i As Integer = 0 To ysim.Count - 1
            AFDCsim.Add(pList(i), ysim(i))
        Next
        For j As Integer = 0 To yobs.Count - 1
            USGSobs.Add(pList(j), yobs(j))
        Next
        For k As Integer = 0 To ylcl.Count - 1
            LCLobs.Add(pList(k), ylcl(k))
        Next

        For m As Integer = 0 To yucl.Count - 1
            UCLobs.Add(pList(m), yucl(m))
        Next

        Dim obsCurve As LineItem = afdcPane.AddCurve("", USGSobs, Color.Blue, SymbolType.Circle)
        obsCurve.Symbol.Fill = New Fill(Color.Blue)
        obsCurve.Line.IsVisible = True
        obsCurve.Symbol.IsVisible = False
        obsCurve.Symbol.Size = 2.5
        obsCurve.Line.Width = 2

        Dim lclCurve As LineItem = afdcPane.AddCurve("", LCLobs, Color.Black, SymbolType.Circle)
        lclCurve.Symbol.Fill = New Fill(Color.Black)
        lclCurve.Line.IsVisible = True
        lclCurve.Symbol.IsVisible = False
        lclCurve.Symbol.Size = 2.5
        lclCurve.Line.Width = 2

        Dim uclCurve As LineItem = afdcPane.AddCurve("", UCLobs, Color.Black, SymbolType.Circle)
        uclCurve.Symbol.Fill = New Fill(Color.Black)
        uclCurve.Line.IsVisible = True
        uclCurve.Symbol.IsVisible = False
        uclCurve.Symbol.Size = 2.5
        uclCurve.Line.Width = 2

        Dim simCurve As LineItem = afdcPane.AddCurve("", AFDCsim, Color.Red, SymbolType.Circle)
        simCurve.Symbol.Fill = New Fill(Color.Red)
        simCurve.Line.IsVisible = True
        simCurve.Symbol.IsVisible = False
        simCurve.Symbol.Size = 2.5
        simCurve.Line.Width = 2

        afdcPane.Legend.IsVisible = True
        afdcPane.Legend.Position = LegendPos.TopCenter

        ' AxisChange recomputes the automatic y range from the new points; the x range keeps the
        ' fixed 0 to 1 set above.
        zedAFDC.AxisChange()
        zedAFDC.Refresh()
    End Sub

    ''' <summary>
    ''' Fills one tblIHC row per dictIHA key with observed and simulated discharge and runoff
    ''' metrics plus their percent differences. It then runs the monthly metrics and releases the
    ''' four metric dictionaries.
    ''' </summary>
    Private Sub FillMetricsTable()
        tblIHC.Clear()

        For Each item As KeyValuePair(Of String, String) In dictIHA
            ' -9999999.0 marks a value that is missing or NaN; a percent difference is computed
            ' only when both values were parsed past this mark.
            Dim pVarSim As Double = -9999999.0
            Dim pVarObs As Double = -9999999.0
            Dim pMetrics As String = New String("")
            Dim pRow As DataRow = tblIHC.NewRow
            pRow.Item("Metric") = item.Key.Trim
            pRow.Item("Description") = item.Value.Trim

            ' Every trimmed dictIHA key must exist in this dictionary and the three below. A miss
            ' sets pMetrics to Nothing, and the following Contains call then fails.
            USGSihc(0).TryGetValue(item.Key.Trim, pMetrics)
            If Not pMetrics.Contains("NaN") Then pVarObs = Convert.ToDouble(pMetrics)
            pRow.Item("USGS Flow") = pMetrics

            LSPCihc(0).TryGetValue(item.Key.Trim, pMetrics)
            If Not pMetrics.Contains("NaN") Then pVarSim = Convert.ToDouble(pMetrics)
            pRow.Item("LSPC Flow") = pMetrics

            If pVarSim > -9999999.0 And pVarObs > -9999999.0 Then
                ' Percent difference relative to observed. For example, observed 200 and simulated
                ' 230 gives 100 * 30 / 200 = 15, shown as "15.0".
                Dim pPDiff As Double = 100 * (pVarSim - pVarObs) / pVarObs
                pRow.Item("%Diff Flow") = pPDiff.ToString("#.0")
            Else
                pRow.Item("%Diff Flow") = "NaN"
            End If

            ' The marks are reset so a parsed discharge value cannot leak into the runoff
            ' comparison.
            pVarSim = -9999999.0
            pVarObs = -9999999.0

            USGSihc(1).TryGetValue(item.Key.Trim, pMetrics)
            If Not pMetrics.Contains("NaN") Then pVarObs = Convert.ToDouble(pMetrics)
            pRow.Item("USGS Runoff") = pMetrics

            LSPCihc(1).TryGetValue(item.Key.Trim, pMetrics)
            If Not pMetrics.Contains("NaN") Then pVarSim = Convert.ToDouble(pMetrics)
            pRow.Item("LSPC Runoff") = pMetrics

            If pVarSim > -9999999.0 And pVarObs > -9999999.0 Then
                Dim pPDiff As Double = 100 * (pVarSim - pVarObs) / pVarObs
                pRow.Item("%Diff Runoff") = pPDiff.ToString("#.0")
            Else
                pRow.Item("%Diff Runoff") = "NaN"
            End If

            tblIHC.Rows.Add(pRow)
            pRow = Nothing
            pVarSim = 0.0
            pVarObs = 0.0
            pMetrics = Nothing
        Next

        dgvIHC.DataSource = Nothing
        dgvIHC.DataSource = tblIHC
        ' The key column stays in the table for lookups but is hidden, leaving the description
        ' visible.
        dgvIHC.Columns.Item("Metric").Visible = False

        Call GetMonthlyMetrics()

        cboMetric.SelectedIndex = 0
        ' Released after GetMonthlyMetrics returns. A second FillMetricsTable before another
        ' ModelComparison would find these dictionaries Nothing.
        USGSihc(0) = Nothing
        USGSihc(1) = Nothing
        LSPCihc(0) = Nothing
        LSPCihc(1) = Nothing
    End Sub

End Class
