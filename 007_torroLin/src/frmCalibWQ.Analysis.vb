' Runs the water-quality calibration analysis: it reads observed daily flow from one of three
' sources, pairs each observed sample with the simulated output for the same date, and builds
' statistics tables and grids from those pairs. The analysis menu handler sets the order of calls:
' it clears old result pages, builds the variable mapping, calls WQAnalysis, and only when that
' succeeds does it add the statistics pages, draw plots and write the report. WQAnalysis fills
' USGSdlyQ, then the flow percentiles for the observed samples, then the concentration and load
' statistics. These steps share dictWQMap (simulated column key, observed column value), tblObsWQ
' and tblCompare. LoadAnalysis runs LOADEST on tblCompare and USGSdlyQ, so it needs an earlier
' successful WQAnalysis, which is also what enables the load menu.
Option Explicit On

Imports atcUtility
Imports MapWinUtility
Imports atcData
Imports atcWDM
Imports LSPCRun
Imports MathNet.Numerics.Statistics
Imports System.IO
Imports System.Reflection

Partial Public Class frmCalibWQ
    Inherits System.Windows.Forms.Form

    Private Sub mnuAnalysis_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAnalysis.Click
        ' The observed and simulated pages are always shown, while result pages from an earlier
        ' run are removed so that stale tables never stay visible after a failed run.
        If Not tabWQ.Contains(tabPageObsWQ) Then
            tabWQ.TabPages.Add(tabPageObsWQ)
        End If

        If Not tabWQ.Contains(tabPageSimWQ) Then
            tabWQ.TabPages.Add(tabPageSimWQ)
        End If

        If tabWQ.Contains(tabPageConcStat) Then
            tabWQ.TabPages.Remove(tabPageConcStat)
        End If
        If tabWQ.Contains(tabPageLoadStat) Then
            tabWQ.TabPages.Remove(tabPageLoadStat)
        End If
        If tabWQ.Contains(tabPageLoadest) Then
            tabWQ.TabPages.Remove(tabPageLoadest)
        End If
        If tabWQ.Contains(tabPageLUsum) Then
            tabWQ.TabPages.Remove(tabPageLUsum)
        End If

        ' WQParametersSet gates the whole run, and the mapping is built before WQAnalysis because
        ' the statistics and the column toggles iterate dictWQMap.
        If WQParametersSet() Then
            CreateWQMapping()

            If WQAnalysis() Then
                ' Enabling the load menu only here means the LOADEST step can only start after
                ' tblCompare and USGSdlyQ have been filled.
                mnuLoad.Enabled = True

                If Not tabWQ.Contains(tabPageConcStat) Then
                    tabWQ.TabPages.Add(tabPageConcStat)
                End If
                If Not tabWQ.Contains(tabPageLoadStat) Then
                    tabWQ.TabPages.Add(tabPageLoadStat)
                End If
                ' Both plot sets are built before their pages first show: under Mono a chart
                ' that is hidden when its page first shows stays off the page when shown later.
                GenerateWQConcentrationPlots()
                GenerateWQLoadPlots()
                ' The concentration tab is selected again last so that it is the page left
                ' showing.
                tabWQ.SelectedTab = tabPageConcStat
                cboWQP.SelectedIndex = 0

                ' The load page is made current before its combo index is set, as was done for the
                ' concentration page just above.
                tabWQ.SelectedTab = tabPageLoadStat
                cboLoadVar.SelectedIndex = 0

                tabWQ.SelectedTab = tabPageConcStat
                cboWQP.SelectedIndex = 0

                'Generate Calibration Report
                UpdateLabel("Generating Calibration Report ... ")
                ' The report is created only after both plot sets and the statistics tables exist.
                CreateReport()
                UpdateLabel("Ready ... ")
            End If
        Else
            MessageBox.Show("Please select at least one WQ variable!")
        End If
    End Sub

    Private Sub LoadAnalysis()
        Dim bIsSuccess As Boolean = False
        Dim strRunNo As String = ""
        Dim strLoadParam As String = ""

        Try
            USGSGage = txtGage.Text
            LSPCBegDate = begDateLSPC.Value
            LSPCEndDate = endDateLSPC.Value
            ' The observed start date defaults to the model start date.
            USGSBegDate = LSPCBegDate

            UpdateLabel("Load Estimation using LOADEST ...")

            For Each kvp As KeyValuePair(Of String, String) In dictWQMap
                strRunNo = kvp.Key
                strLoadParam = kvp.Value
                ' LOADEST runs only for mapping entries whose simulated key contains "CONC". The
                ' other entries are skipped.
                If Not strRunNo.Contains("CONC") Then
                    Continue For
                End If

                ' The success flag is reset for each variable and given to the LOADEST
                ' constructor. The table is updated only when the flag is True on return, so one
                ' variable's result never carries over to the next.
                bIsSuccess = False
                Cursor.Current = Cursors.WaitCursor

                ' The inner Try shows the error for one variable and lets the loop go on to the
                ' remaining variables.
                Try
                    UpdateLabel("Running LOADEST " & strLoadParam & " ...")
                    ' Reads tblCompare and USGSdlyQ as WQAnalysis last left them, using the
                    ' current model date range from the form.
                    LoadEst = New clsLOADEST(OutputDir, strRunNo, tblCompare, USGSdlyQ, LSPCBegDate, LSPCEndDate, Me, bIsSuccess)

                    If bIsSuccess Then
                        dlyLoadest = LoadEst.DlyLoadest
                        UpdateLoadestTable(strRunNo, dlyLoadest)

                        LoadEst = Nothing
                    End If
                    UpdateLabel("Ready ...")
                Catch ex As Exception
                    MessageBox.Show("Error running loadest for " & strRunNo & "!" & vbCrLf & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                End Try
                Cursor.Current = Cursors.Default
            Next

            Cursor.Current = Cursors.Default
            UpdateLabel("Ready ...")
        Catch ex As Exception
            MessageBox.Show("Error executing Loadest for " & strRunNo & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try


    End Sub

    Private Function WQAnalysis() As Boolean
        USGSGage = txtGage.Text
        LSPCBegDate = begDateLSPC.Value
        LSPCEndDate = endDateLSPC.Value
        ' Each data-source branch below overwrites this default with the dates of the series it
        ' reads.
        USGSBegDate = LSPCBegDate

        Cursor.Current = Cursors.WaitCursor

        'Read observed flow data
        UpdateLabel("Reading flow data for USGS gage " & USGSGage & "...")
        ' Source 0 reads by gage number under RPath, source 1 reads a user data file, and source 2
        ' reads a WDM dataset. Each branch scales flow by AreaRatio and sets USGSdlyQ and the
        ' observed date range.
        Select Case USGSDataSource
            Case 0
                UpdateLabel("Reading flow data for USGS gage " & USGSGage & "...")
                Dim strAppDir As String = Path.GetDirectoryName(Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
                Dim USGS As New clsUSGSSeries(RPath, USGSGage, AreaRatio, Me)
                USGSdlyQ = USGS.DailyQ
                Dim dbAreaGage As Double = USGS.AreaGage
                USGSBegDate = USGS.USGSBegDate
                USGSEndDate = USGS.USGSEndDate

            Case 1
                Dim USGS As New clsUSGSSeries(USGSDataFile, AreaRatio, Me)
                USGSdlyQ = USGS.DailyQ
                Dim dbAreaGage As Double = USGS.AreaGage
                USGSBegDate = USGS.USGSBegDate
                USGSEndDate = USGS.USGSEndDate

            Case 2
                ' For the WDM source the gage comes from the combo box, not from the text box read
                ' above.
                USGSGage = cboGage.Items(cboGage.SelectedIndex)
                UpdateLabel("Reading flow data for USGS gage " & USGSGage & "...")
                Dim tsFlow As atcTimeseries = Nothing
                Dim sFlowStaInfo As String = String.Empty
                dictFlowGages.TryGetValue(USGSGage, sFlowStaInfo)
                Debug.WriteLine("USGSGage =" & USGSGage & ", Sta=" & sFlowStaInfo)
                ' The station info is split on underscores, and its first field is parsed as the
                ' integer id passed to ReadGageData.
                Dim lAry() As String = sFlowStaInfo.Split("_")
                Dim lID As Integer = CInt(lAry(0))
                tsFlow = FlowWDMData.ReadGageData(lID)
                lAry = Nothing
                sFlowStaInfo = Nothing
                Dim USGS As New clsUSGSSeries(tsFlow, AreaRatio)
                USGSdlyQ = USGS.DailyQ
                Dim dbAreaGage As Double = USGS.AreaGage
                USGSBegDate = USGS.USGSBegDate
                USGSEndDate = USGS.USGSEndDate
                USGS = Nothing
        End Select


        'Read LSPC simulated daily ouput
        UpdateLabel("Reading LSPC outputfile " & LSPCOutFile & "...")
        ' Must come before the statistics, which read the simulated series LSPCdlyQ and
        ' tblLSPCOut.
        ReadLSPCOutFile()

        'Generate flow percentile for observed WQ data at gage
        GenerateObservedFlowPercentiles()
        ' Setting the grid source to Nothing first makes the grid rebind to the refilled table,
        ' which is the same object as before.
        dgvObsWQ.DataSource = Nothing
        dgvObsWQ.DataSource = tblObsWQFlow

        'Generate statistics
        Try
            UpdateLabel("Generating simulated and observed daily concentrations ...")
            ' A False result means no paired rows or no statistic rows, so the caller leaves the
            ' statistics pages off. Any other exception here is caught and ignored.
            If Not GenerateConcentrationStats() Then
                MessageBox.Show("No observed water quality data available for comparison!")
                Return False
            End If
        Catch ex As Exception
        End Try

        Try
            UpdateLabel("Generating simulated and observed daily loads ...")
            ' Load statistics errors are swallowed, and the function still returns True.
            GenerateLoadStats()
        Catch ex1 As Exception
        End Try

        UpdateLabel("Ready ...")
        Cursor.Current = Cursors.Default

        Return True
    End Function

    Private Sub GenerateLanduseStreamSummary()
        Debug.WriteLine("Entering GenerateLanduseStreamSummary ...")
        Cursor.Current = Cursors.WaitCursor

        'Landuse summary
        If LanduseOutput > 0 And LanduseOutput < 3 Then
            UpdateLabel("Generating Hydrology summary by landuse ... ")
            Dim LandOut As New clsLanduseOut(1, OutputDir, LanduseOutput, DOBODModule, LSPCBasins, LSPCLanduseMap, LSPCBasinAreas)
            tblLULCSum = LandOut.LanduseSum
            ' Grid binding, label text and column visibility are set only when the page is added.
            ' If the page is already present, only tblLULCSum is replaced.
            If Not tabWQ.Contains(tabPageLUsum) Then
                tabWQ.TabPages.Add(tabPageLUsum)
                dgvLUsum.DataSource = Nothing
                dgvLUsum.DataSource = tblLULCSum
                lblLUsum.Text = LandOut.Gridlabel
                ShowHydLUColumns(True)
            End If

            LandOut = Nothing
        End If

        'Reach summary
        If StreamOutput > 0 And StreamOutput < 3 Then
            UpdateLabel("Generating Stream summary ... ")
            Const ppost As Integer = 1

            Dim StrOut As New clsStreamOut(WithPS, ppost, OutputDir, StreamOutput, DOBODModule)
            tblReachSum = StrOut.StreamSum
            If Not tabWQ.Contains(tabPageRCHsum) Then
                tabWQ.TabPages.Add(tabPageRCHsum)
                dgvRCHsum.DataSource = Nothing
                dgvRCHsum.DataSource = tblReachSum
                lblRCHsum.Text = StrOut.Gridlabel
                ShowHydColumns(isShowHydColumns)
            End If

            StrOut = Nothing
        End If

        Cursor.Current = Cursors.Default
        UpdateLabel("Ready ...")
    End Sub

    Private Sub GenerateObservedFlowPercentiles()
        ' The table is rebuilt from scratch on each run, with one row per observed sample at
        ' WQStation.
        tblObsWQFlow.Rows.Clear()

        Dim rwArr = tblObsWQ.Select("Station= '" & WQStation & "'")
        For Each ObsRow As DataRow In rwArr
            ' Column 1 of the observed table is taken as the sample date, which is the key into
            ' USGSdlyQ.
            Dim dat As Date = CDate(ObsRow(1))
            Dim newRow As DataRow = tblObsWQFlow.NewRow()
            For Each col As DataColumn In tblObsWQ.Columns
                newRow(col.ColumnName) = ObsRow.Item(col.ColumnName)
            Next

            Dim outval As String = ""
            ' A sample day without gage flow keeps its row with flow and percentile blank.
            If USGSdlyQ.TryGetValue(dat, outval) Then
                Dim dbFlow As Double = Convert.ToDouble(outval)
                newRow("USGSFlow") = dbFlow.ToString("0.000")
                ' The percentile is the share of all observed daily flows at or below the sample
                ' day's flow.
                Dim dbProb As Double = GetUSGSFlowProb(USGSdlyQ, dbFlow)
                newRow("USGSQProb") = dbProb.ToString("0.000")
            End If
            tblObsWQFlow.Rows.Add(newRow)
            newRow = Nothing
        Next
    End Sub

    Private Function GenerateConcentrationStats() As Boolean
        Debug.WriteLine("Entering GenerateConcentrationStats ...")
        Try
            Dim isOK As Boolean = True
            Dim strModel As String = ""
            Dim strMeasured As String = ""
            Dim strWQ As String = ""
            Dim strObs As String = ""

            ' Builds tblCompare with one row per sample date at WQStation. Columns 0 to 2 hold the
            ' date and the two flows, and the mapped observed and simulated columns follow.
            Dim rwArr = tblObsWQ.Select("Station = '" & WQStation & "'")
            Dim isAssign As Boolean
            For Each ObsWQ As DataRow In rwArr
                Dim newRow As DataRow = tblCompare.NewRow()
                Dim dt As Date = CDate(ObsWQ(1))
                newRow("Date") = dt
                Dim outval As String = ""
                ' When a date is missing, TryGetValue leaves outval at the String default, and the
                ' same variable is then reused for the simulated flow lookup.
                USGSdlyQ.TryGetValue(dt, outval)
                newRow("USGSFlow") = outval
                LSPCdlyQ.TryGetValue(dt, outval)
                newRow("LSPCFlow") = outval
                outval = Nothing

                'Assign simulated and observed concentration values
                For Each kvp As KeyValuePair(Of String, String) In dictWQMap
                    strModel = kvp.Key
                    strMeasured = kvp.Value
                    ' The simulated row is matched by the date's string form. If no LSPC row
                    ' matches, neither mapped column is set on this row.
                    Dim rwLSPCOut() As DataRow = tblLSPCOut.Select("Date = '" & dt & "'")
                    For Each LSPCOut As DataRow In rwLSPCOut
                        strObs = ObsWQ(strMeasured)
                        strWQ = LSPCOut(strModel)

                        If Not String.IsNullOrEmpty(strObs) Then
                            ' A cell holding several samples separated by semicolons is reduced to
                            ' its daily average and formatted to three decimals.
                            If strObs.Contains(";") Then
                                Dim dbObs As String = GetAverageDailyObs(strObs)
                                strObs = CDbl(dbObs).ToString("0.000")
                                dbObs = Nothing
                            End If
                        Else
                            strObs = ""
                            strWQ = ""
                        End If
                        newRow(strMeasured) = strObs
                        newRow(strModel) = strWQ
                        strWQ = Nothing
                        strObs = Nothing

                    Next
                Next

                'Add rows with either simulated or observed data
                Dim nullcount As Integer = 0
                ' Only the observed columns are counted. For example, with two mapped variables
                ' where one sample date has both observed cells blank or never set, nullcount is 2
                ' and the row is dropped.
                For Each kvp As KeyValuePair(Of String, String) In dictWQMap
                    strMeasured = kvp.Value
                    If String.IsNullOrEmpty(newRow(strMeasured).ToString.Trim) Then
                        nullcount += 1
                    End If
                Next

                If nullcount <> dictWQMap.Count Then
                    tblCompare.Rows.Add(newRow)
                End If
                newRow = Nothing
                dt = Nothing
            Next

            If tblCompare.Rows.Count > 0 Then
                dgvConc.DataSource = tblCompare
            Else
                isOK = False
                Return isOK
            End If

            'Generate statistics
            isAssign = True
            ' Ten statistic rows, each computed over the non-blank cells of every tblCompare
            ' column from index 3 on.
            For i As Integer = 1 To 10
                Dim strStat As String = Choose(i, "NObs", "Mean", "GeoMean", "Minimum", "Maximum", "10%", "25%", "50%", "75%", "90%")
                Dim newRow As DataRow = tblStats.NewRow()
                newRow(0) = strStat
                For k As Integer = 3 To tblCompare.Columns.Count - 1
                    Dim strCol As String = tblCompare.Columns(k).ColumnName
                    Dim dbValues As List(Of Double) = New List(Of Double)
                    For Each rwComp As DataRow In tblCompare.Rows
                        If Not String.IsNullOrEmpty(rwComp(k).ToString()) Then
                            dbValues.Add(CDbl(rwComp(k)))
                        End If
                    Next

                    Select Case strStat
                        Case "NObs"
                            ' Column k of tblCompare goes to column k-2 of tblStats, since
                            ' tblStats has one name column in place of the three leading compare
                            ' columns. For example, compare column 3 goes to stats column 1.
                            newRow(k - 2) = dbValues.Count.ToString
                        Case "Mean"
                            newRow(k - 2) = Statistics.Mean(dbValues).ToString("0.000")
                        Case "GeoMean"
                            newRow(k - 2) = Statistics.GeometricMean(dbValues).ToString("0.000")
                        Case "Minimum"
                            newRow(k - 2) = Statistics.Minimum(dbValues).ToString("0.000")
                        Case "Maximum"
                            newRow(k - 2) = Statistics.Maximum(dbValues).ToString("0.000")
                        Case "10%"
                            ' EmpiricalInvCDF gives the empirical quantile at the given
                            ' probability from the column's non-blank values.
                            newRow(k - 2) = Statistics.EmpiricalInvCDF(dbValues, 0.1).ToString("0.000")
                        Case "25%"
                            newRow(k - 2) = Statistics.EmpiricalInvCDF(dbValues, 0.25).ToString("0.000")
                        Case "50%"
                            newRow(k - 2) = Statistics.EmpiricalInvCDF(dbValues, 0.5).ToString("0.000")
                        Case "75%"
                            newRow(k - 2) = Statistics.EmpiricalInvCDF(dbValues, 0.75).ToString("0.000")
                        Case "90%"
                            newRow(k - 2) = Statistics.EmpiricalInvCDF(dbValues, 0.9).ToString("0.000")
                    End Select
                    dbValues = Nothing
                Next

                'Calculate percent diff
                If Not isAssign Then
                    Dim idCol As Integer = 1
                    ' The difference columns start at index Count-2 of tblStats, right after the
                    ' paired value columns. idCol steps by 2 to move to the next pair.
                    For j As Integer = tblCompare.Columns.Count To tblCompare.Columns.Count + dictWQMap.Count - 1
                        Dim idxLSPC As Integer = idCol + 1
                        ' Because this is Double division, a zero in the first column gives
                        ' infinity or NaN rather than an exception.
                        newRow.Item(j - 2) = (100 * ((CDbl(newRow.Item(idxLSPC)) - CDbl(newRow.Item(idCol))) / CDbl(newRow.Item(idCol)))).ToString("0.00")
                        idCol += 2
                    Next
                End If

                If isAssign Then
                    isAssign = False
                End If
                tblStats.Rows.Add(newRow)
                newRow = Nothing
            Next

            If tblStats.Rows.Count > 0 Then
                dgvWQstats.DataSource = tblStats
                ' The checkbox is set to False after binding so the grid starts in its default
                ' column view.
                chkDiffConc.Checked = False
            Else
                isOK = False
                Return isOK
            End If

            Return isOK
        Catch ex As Exception
            Dim msg As String = "Error in generating concentration statistics!" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the fraction of all daily flows in the dictionary that are at or below dFlow. For
    ''' flows 1, 2, 3 and 4 with dFlow 3, the result is 0.75. The list is rebuilt from the whole
    ''' series on each call.
    ''' </summary>
    Private Function GetUSGSFlowProb(ByVal USGSDQ As SortedDictionary(Of Date, String), ByVal dFlow As Double) As Double
        Dim arrDailyQ As List(Of Double) = New List(Of Double)
        For Each kvp As KeyValuePair(Of Date, String) In USGSDQ
            ' Each stored string is converted implicitly to Double.
            Dim discharge As Double = kvp.Value
            arrDailyQ.Add(discharge)
            discharge = Nothing
        Next

        Dim FlowEmpirical As Double = Statistics.EmpiricalCDF(arrDailyQ, dFlow)
        Return FlowEmpirical
    End Function

    Private Sub HideConcDiffColumns(ByVal isHideDiff As Boolean)
        'Hide diff columns for WQ Conc. stat table
        For Each kvp As KeyValuePair(Of String, String) In dictWQMap
            Dim strModel As String = kvp.Key
            Dim strMeasured As String = kvp.Value
            ' True shows the observed and simulated value columns and hides the difference column.
            ' False shows only the "%diff:" column for each mapped variable.
            If isHideDiff Then
                dgvWQstats.Columns(strModel).Visible = True
                dgvWQstats.Columns(strMeasured).Visible = True
                dgvWQstats.Columns("%diff:" & strModel).Visible = False
            Else
                dgvWQstats.Columns(strModel).Visible = False
                dgvWQstats.Columns(strMeasured).Visible = False
                dgvWQstats.Columns("%diff:" & strModel).Visible = True
            End If
            strModel = Nothing
            strMeasured = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Does the same visibility switch as HideConcDiffColumns for the load statistics grid. A
    ''' missing column only writes a debug message, while the concentration version lets it throw.
    ''' </summary>
    Private Sub HideLoadDiffColumns(ByVal isHideDiff As Boolean)
        Debug.WriteLine("Entering HideLoadDiff...")
        Try
            If isHideDiff Then
                For Each kvp As KeyValuePair(Of String, String) In dictWQMap
                    Dim strModel As String = kvp.Key
                    Dim strMeasured As String = kvp.Value
                    Debug.WriteLine("isHideDiff true model=" & kvp.Key & ", meas = " & kvp.Value)
                    dgvWQLoadStats.Columns(strModel).Visible = True
                    dgvWQLoadStats.Columns(strMeasured).Visible = True
                    dgvWQLoadStats.Columns("%diff:" & strModel).Visible = False
                Next
            Else
                For Each kvp As KeyValuePair(Of String, String) In dictWQMap
                    Dim strModel As String = kvp.Key
                    Dim strMeasured As String = kvp.Value
                    Debug.WriteLine("isHideDiff false model=" & kvp.Key & ", meas = " & kvp.Value)
                    dgvWQLoadStats.Columns(strModel).Visible = False
                    dgvWQLoadStats.Columns(strMeasured).Visible = False
                    dgvWQLoadStats.Columns("%diff:" & strModel).Visible = True
                Next
            End If
        Catch ex As Exception
            Debug.WriteLine("Error: " & ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

End Class
