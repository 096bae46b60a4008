Imports System.IO
Imports System.Globalization
Imports System.Reflection
Imports ZedGraph
Imports atcUtility
Imports MathNet.Numerics.Statistics
Imports HTMLBuilder

Partial Public Class frmModelCompare
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Per-model arrays (index 0 = model 1, the reference; 1 = model 2), the tsproc folder and its
    ''' two csv files for the R tests, the flow index descriptions and the water quality outputs.
    ''' Runs before InitializeComponent, because the controls' events reach these fields as soon as
    ''' the controls exist.
    ''' </summary>
    Private Sub InitializeModels()
        ' ReDim (1) gives two slots per array, so every per-model field is indexed 0 for model 1
        ' and 1 for model 2. Each slot stays empty until BrowseModel and the comparison fill it.
        ReDim LSPCInpFile(1), LSPCBasins(1), SimBegDate(1), SimEndDate(1), LSPCOutDir(1), SelBasin(1)
        ReDim LSPCdlyQ(1), LSPCdlySRO(1), LSPCdlyGW(1), LSPCihc(1), LSPCihcSRO(1)
        ReDim lstWQStats(1), lstWQMetrics(1), HydOutTable(1), WQOutTable(1)

        ' The plugin folder is located beside the running executable, so the flow index file and
        ' the tsproc folder follow the installation rather than the working directory.
        Dim appFolder As String = Path.GetDirectoryName(Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        tsFolder = appFolder & "\tsproc"
        ' The folder is created here because RTests writes its two csv files into it before every
        ' R run.
        If Not Directory.Exists(tsFolder) Then Directory.CreateDirectory(tsFolder)
        csvFile1 = tsFolder & "\compare1.csv"
        csvFile2 = tsFolder & "\compare2.csv"

        ' Flow index codes and descriptions, as the hydrology calibration reads them
        Dim ihaFile As String = appFolder & "\iha.txt"
        ' The resource copy is written only when the file is missing, so an iha.txt already on
        ' disk is the one read below.
        If Not File.Exists(ihaFile) Then File.WriteAllText(ihaFile, My.Resources.iha)
        dictIHA = New Dictionary(Of String, String)
        For Each line As String In File.ReadAllLines(ihaFile)
            Dim strs() As String = line.Split(ControlChars.Tab)
            ' Each line is a code, a tab, then a description; a line with no tab is skipped, and a
            ' repeated code keeps its first description, so Add never meets an existing key.
            If strs.Length > 1 AndAlso Not dictIHA.ContainsKey(strs(0).Trim) Then dictIHA.Add(strs(0).Trim, strs(1))
        Next

        ' The water quality outputs of a subbasin's .out file (clsLSPCOutput's comparison reader)
        dictWQVars = New Dictionary(Of String, String) From {
            {"SSEDOUT", "Suspended solids, mg/l"}, {"CONC1", "Concentration 1, mg/l"}, {"CONC2", "Concentration 2, mg/l"},
            {"CONC3", "Concentration 3, mg/l"}, {"POQUAL1", "Load 1, lb/d"}, {"POQUAL2", "Load 2, lb/d"}, {"POQUAL3", "Load 3, lb/d"},
            {"DOX", "Dissolved oxygen, mg/l"}, {"TEMP", "Water temperature, deg C"}}
        ' This list fixes the constituent order for the output table columns, the per-model
        ' statistics lists and both water quality combo boxes; index v in one is the same
        ' constituent in the others.
        lstWQVars = dictWQVars.Keys.ToList
        lstWQWilcox = New List(Of String)
        lstWQKruskal = New List(Of String)
        PValues = New List(Of String)

        ' These four lists are created once and passed to PlotCDF on every plot, which clears and
        ' refills them.
        mod1Prob = New PointPairList
        mod2Prob = New PointPairList
        wq1Prob = New PointPairList
        wq2Prob = New PointPairList
    End Sub

#Region "Models"

    Private Sub brwsModel1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles brwsModel1.Click
        ' Slot 0 and the first row of controls belong to model 1, the reference in every
        ' comparison.
        BrowseModel(0, txtModName1, cboBasin1, BegYr1, EndYr1)
    End Sub

    Private Sub brwsModel2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles brwsModel2.Click
        BrowseModel(1, txtModName2, cboBasin2, BegYr2, EndYr2)
    End Sub

    ''' <summary>
    ''' Reads a model input file: its subbasins, its output folder and its period, whose years
    ''' bound the year pickers.
    ''' </summary>
    Private Sub BrowseModel(ByVal i As Integer, ByVal txt As TextBox, ByVal cbo As ComboBox, ByVal begYr As NumericUpDown, ByVal endYr As NumericUpDown)
        Dim ofd As New OpenFileDialog With {
            .Title = "Open the LSPC Input File of Model " & (i + 1).ToString,
            .Filter = "LSPC Input File (*.inp)|*.inp|All files (*.*)|*.*",
            .FilterIndex = 1,
            .RestoreDirectory = True,
            .CheckFileExists = True
        }
        ' A cancelled dialog returns before anything is touched, so the model keeps its earlier
        ' file, subbasins and years.
        If ofd.ShowDialog(Me) <> DialogResult.OK Then ofd.Dispose() : Exit Sub
        Dim inpFile As String = ofd.FileName
        ofd.Dispose()

        UpdateStatus("Reading LSPC input file " & inpFile & " ...")
        Dim isValid As Boolean = False
        Dim readLSPC As New clsLSPCInput(inpFile, Me, isValid)
        ' A file that reads without error but yields no subbasins is rejected too, since the
        ' subbasin combo box and the output file name need one.
        If Not isValid OrElse readLSPC.LSPCBasins.Count = 0 Then
            MessageBox.Show("Error reading LSPC input file " & inpFile)
            UpdateStatus("Ready ...")
            Exit Sub
        End If

        ' The year pickers change while the file is being taken in; their events wait for it.
        LSPCInpFile(i) = Nothing
        LSPCBasins(i) = readLSPC.LSPCBasins
        LSPCOutDir(i) = readLSPC.LSPCOutFolder
        If i = 0 Then Model0 = Path.GetFileNameWithoutExtension(inpFile) Else Model1 = Path.GetFileNameWithoutExtension(inpFile)
        ' The limits are first opened to 1..9999 because a NumericUpDown refuses a Value outside
        ' Minimum..Maximum; with the designer's 1900..2100 limits, a run starting in 1850 could
        ' not be shown.
        For Each yr As NumericUpDown In New NumericUpDown() {begYr, endYr}
            yr.Minimum = 1
            yr.Maximum = 9999
        Next
        begYr.Value = readLSPC.LSPCFromDate.Year
        endYr.Value = readLSPC.LSPCToDate.Year
        ' The limits then shrink to the file's own years, e.g. 1995..2005, so the user can only
        ' pick a sub-range of the simulated period.
        For Each yr As NumericUpDown In New NumericUpDown() {begYr, endYr}
            yr.Minimum = readLSPC.LSPCFromDate.Year
            yr.Maximum = readLSPC.LSPCToDate.Year
        Next
        txt.Text = inpFile
        ' The file name is restored only after the pickers have settled, so the SetModelPeriod
        ' call below is the one that sets the dates.
        LSPCInpFile(i) = inpFile
        ' Binding the subbasin list selects its first item, which raises SelectedIndexChanged and
        ' so fills SelBasin(i).
        cbo.DataSource = LSPCBasins(i)
        SetModelPeriod(i)
        UpdateStatus("Ready ...")
    End Sub

    Private Sub cboBasin1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboBasin1.SelectedIndexChanged
        SelBasin(0) = CStr(cboBasin1.SelectedItem)
    End Sub

    Private Sub cboBasin2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboBasin2.SelectedIndexChanged
        SelBasin(1) = CStr(cboBasin2.SelectedItem)
    End Sub

    Private Sub BegYr1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BegYr1.ValueChanged, BegYr1.Click
        ' Raising the end year fires EndYr1's own handler, which finds the pair in order and only
        ' recomputes the period; e.g. a begin of 2003 with an end of 2001 moves the end to 2003.
        If BegYr1.Value > EndYr1.Value Then EndYr1.Value = BegYr1.Value
        SetModelPeriod(0)
    End Sub

    Private Sub EndYr1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EndYr1.ValueChanged, EndYr1.Click
        If EndYr1.Value < BegYr1.Value Then BegYr1.Value = EndYr1.Value
        SetModelPeriod(0)
    End Sub

    Private Sub BegYr2_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BegYr2.ValueChanged, BegYr2.Click
        If BegYr2.Value > EndYr2.Value Then EndYr2.Value = BegYr2.Value
        SetModelPeriod(1)
    End Sub

    Private Sub EndYr2_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EndYr2.ValueChanged, EndYr2.Click
        If EndYr2.Value < BegYr2.Value Then BegYr2.Value = EndYr2.Value
        SetModelPeriod(1)
    End Sub

    ''' <summary>A model's period runs from January 1 of its first year to December 31 of its last.</summary>
    Private Sub SetModelPeriod(ByVal i As Integer)
        ' Returns until the model's file is fully taken in; this is what keeps the picker events
        ' raised inside BrowseModel from setting dates mid-load.
        If String.IsNullOrEmpty(LSPCInpFile(i)) Then Exit Sub
        Dim begYr As NumericUpDown = If(i = 0, BegYr1, BegYr2)
        Dim endYr As NumericUpDown = If(i = 0, EndYr1, EndYr2)
        ' Whole calendar years: pickers at 2001 and 2003 give 1/1/2001 through 12/31/2003.
        SimBegDate(i) = New Date(CInt(begYr.Value), 1, 1)
        SimEndDate(i) = New Date(CInt(endYr.Value), 12, 31)
        ' The flag is True only when both begin and both end dates match. While one model is still
        ' unread, its dates hold the Date default, so the flag stays False. It decides whether the
        ' day-by-day statistics and the R tests run.
        isSameModelDates = SimBegDate(0) = SimBegDate(1) AndAlso SimEndDate(0) = SimEndDate(1)
    End Sub

#End Region

#Region "What to compare"

    Private Sub chkHydro_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkHydro.CheckedChanged
        cboFlow.Enabled = chkHydro.Checked
        ' Index 0 keeps Hydrology as the first tab.
        ShowPage(tabPageHydro, chkHydro.Checked, 0)
    End Sub

    Private Sub chkWQ_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkWQ.CheckedChanged
        cboWQ.Enabled = chkWQ.Checked
        cboWQPlot.Enabled = chkWQ.Checked
        ' Water Quality goes right after Hydrology when that tab is shown, otherwise it goes
        ' first.
        ShowPage(tabPageWQ, chkWQ.Checked, If(tabModel.TabPages.Contains(tabPageHydro), 1, 0))
    End Sub

    Private Sub chkOutput_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOutput.CheckedChanged
        optHyd.Enabled = chkOutput.Checked
        optWQ.Enabled = chkOutput.Checked
        ' Passing Count appends the page at the end; the tables are bound at once so outputs from
        ' an earlier comparison appear straight away.
        ShowPage(tabPageOut, chkOutput.Checked, tabModel.TabPages.Count)
        If chkOutput.Checked Then ShowModelOutputs()
    End Sub

    Private Sub ShowPage(ByVal page As TabPage, ByVal isShown As Boolean, ByVal index As Integer)
        If isShown Then
            ' Math.Min keeps the insert index in range when earlier pages are hidden; e.g. index 1
            ' with no page shown inserts at 0.
            If Not tabModel.TabPages.Contains(page) Then tabModel.TabPages.Insert(Math.Min(index, tabModel.TabPages.Count), page)
        ElseIf tabModel.TabPages.Contains(page) Then
            tabModel.TabPages.Remove(page)
        End If
    End Sub

    Private Sub optHyd_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optHyd.CheckedChanged
        ' Switching radio buttons raises CheckedChanged on both; acting only on the newly checked
        ' one binds the grids once.
        If optHyd.Checked Then ShowModelOutputs()
    End Sub

    Private Sub optWQ_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optWQ.CheckedChanged
        If optWQ.Checked Then ShowModelOutputs()
    End Sub

    ''' <summary>The daily hydrology or water quality outputs of each model.</summary>
    Private Sub ShowModelOutputs()
        ' Before the first comparison the tables are Nothing, which leaves both grids empty.
        If optWQ.Checked Then
            dgvModel1.DataSource = WQOutTable(0)
            dgvModel2.DataSource = WQOutTable(1)
        Else
            dgvModel1.DataSource = HydOutTable(0)
            dgvModel2.DataSource = HydOutTable(1)
        End If
    End Sub

    Private Sub cboFlow_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFlow.SelectedIndexChanged
        ' Before CompareHydrology fills the series there is nothing to plot, including the
        ' selection made in the constructor.
        If isHydroDone Then PlotFlowCDF()
    End Sub

    Private Sub cboWQ_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboWQ.SelectedIndexChanged
        If isWQDone Then FillWQStatsTable()
    End Sub

    Private Sub cboWQPlot_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboWQPlot.SelectedIndexChanged
        If isWQDone Then PlotWQCDF()
    End Sub

#End Region

#Region "Comparison"

    ''' <summary>
    ''' Reads both runs' outputs of their subbasins over their periods, then compares what is
    ''' checked (hydrology, water quality), shows the outputs and writes the report.
    ''' </summary>
    Private Sub mnuCompHyd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCompHyd.Click
        ' Both files are required because every step below reads both models' slots.
        If String.IsNullOrEmpty(LSPCInpFile(0)) OrElse String.IsNullOrEmpty(LSPCInpFile(1)) Then
            MessageBox.Show("Please select the LSPC input files of both models!")
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        Try
            ' The flags are cleared first so that combo box events raised during the run do not
            ' use the previous run's data. They also make the report hold only sections finished
            ' in this run; an exception midway leaves them False.
            isHydroDone = False
            isWQDone = False
            For IModel = 0 To 1
                ' Outputs are read before any comparison, since both compare steps and the output
                ' tab work from these tables.
                ReadModelOutput(IModel)
            Next
            isOutputRead = True
            lblMod1.Text = "Model 1: " & Model0 & ", subbasin " & SelBasin(0)
            lblMod2.Text = "Model 2: " & Model1 & ", subbasin " & SelBasin(1)

            ' Order matters: CreateReport reads the flags and tables that these calls set.
            If chkHydro.Checked Then CompareHydrology()
            If chkWQ.Checked Then CompareWaterQuality()
            ShowModelOutputs()
            CreateReport()
        Catch ex As Exception
            ' Any failure while reading, comparing or writing the report ends up here, and the
            ' parts already filled stay on screen.
            MessageBox.Show("Error comparing the models ..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Cursor.Current = Cursors.Default
        UpdateStatus("Ready ...")
    End Sub

    Private Sub ReadModelOutput(ByVal i As Integer)
        ' clsLSPCOutput reads the days between this form's LSPCBegDate and LSPCEndDate.
        LSPCBegDate = SimBegDate(i)
        LSPCEndDate = SimEndDate(i)
        ' The output folder and subbasin name are joined as they stand; e.g. folder "C:\run\" and
        ' subbasin "12" give "C:\run\12.out".
        Dim outFile As String = LSPCOutDir(i) & SelBasin(i) & ".out"
        UpdateStatus("Reading LSPC output file " & outFile & " ...")
        ' The first reader returns the daily streamflow by date, which feeds the hydrology table,
        ' tsproc and the R tests.
        Dim hydOut As New clsLSPCOutput(outFile, Me)
        LSPCdlyQ(i) = hydOut.DailyQ

        ' The columns (Date, RO, then one per lstWQVars entry) are laid out before the second
        ' reader is handed this table to fill.
        WQOutTable(i) = New DataTable
        WQOutTable(i).Columns.Add("Date", GetType(DateTime))
        WQOutTable(i).Columns.Add("RO", GetType(String))
        For Each wqVar As String In lstWQVars
            WQOutTable(i).Columns.Add(wqVar, GetType(String))
        Next
        Dim wqOut As New clsLSPCOutput(outFile, WQOutTable(i), Me)

        ' Here each row gets only its date and streamflow. CompareHydrology fills the surface
        ' runoff and base flow columns later, so they stay empty when hydrology is not checked.
        HydOutTable(i) = New DataTable
        HydOutTable(i).Columns.Add("Date", GetType(Date))
        HydOutTable(i).Columns.Add("Streamflow, cfs", GetType(String))
        HydOutTable(i).Columns.Add("Surface Runoff, cfs", GetType(String))
        HydOutTable(i).Columns.Add("Base Flow, cfs", GetType(String))
        For Each kvp As KeyValuePair(Of Date, String) In LSPCdlyQ(i)
            HydOutTable(i).Rows.Add(kvp.Key, kvp.Value)
        Next
    End Sub

    ''' <summary>
    ''' Flow indices of each run (tsproc), their differences with model 1 as the reference, the
    ''' comparison statistics of model 2 against model 1 and the R tests when both cover the same
    ''' years, and the CDFs.
    ''' </summary>
    Private Sub CompareHydrology()
        Dim pathname As String = Path.GetDirectoryName(Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        Dim site(1) As String
        For i As Integer = 0 To 1
            ' Site names such as "M1B12" keep the two runs apart even when both use the same
            ' subbasin, and the statistics call below refers to the runs by these names.
            site(i) = "M" & (i + 1).ToString & "B" & SelBasin(i)
            UpdateStatus("Calculating flow metrics of model " & (i + 1).ToString & " ...")
            ' Each tsproc run yields flow index values for discharge and for surface runoff, plus
            ' the daily split of flow into surface runoff and base flow.
            Dim ts As New clsTSPROC("LSPC", LSPCdlyQ(i), site(i), pathname, SimBegDate(i), SimEndDate(i), Me)
            LSPCihc(i) = ts.DischargeMetrics
            LSPCihcSRO(i) = ts.SurfaceRunoffMetrics
            LSPCdlySRO(i) = ts.SurfaceRunoff
            LSPCdlyGW(i) = ts.BaseFlow
            ' The split is copied into columns 2 and 3 by date; a day missing from the split
            ' leaves its cell empty.
            For Each row As DataRow In HydOutTable(i).Rows
                Dim val As String = Nothing
                LSPCdlySRO(i).TryGetValue(CDate(row.Item(0)), val)
                row.Item(2) = val
                val = Nothing
                LSPCdlyGW(i).TryGetValue(CDate(row.Item(0)), val)
                row.Item(3) = val
            Next
        Next

        tblCompIHC = New DataTable
        tblCompIHC.Columns.Add("Metric", GetType(String))
        tblCompIHC.Columns.Add("Description", GetType(String))
        tblCompIHC.Columns.Add("Model 1 Flow", GetType(String))
        tblCompIHC.Columns.Add("Model 2 Flow", GetType(String))
        tblCompIHC.Columns.Add("%Diff Flow", GetType(String))
        tblCompIHC.Columns.Add("Model 1 Runoff", GetType(String))
        tblCompIHC.Columns.Add("Model 2 Runoff", GetType(String))
        tblCompIHC.Columns.Add("%Diff Runoff", GetType(String))
        ' One row per flow index, in iha.txt order. An index missing from either run leaves its
        ' cell empty and its %Diff "NaN".
        For Each item As KeyValuePair(Of String, String) In dictIHA
            Dim m1 As String = Nothing, m2 As String = Nothing, r1 As String = Nothing, r2 As String = Nothing
            LSPCihc(0).TryGetValue(item.Key, m1)
            LSPCihc(1).TryGetValue(item.Key, m2)
            LSPCihcSRO(0).TryGetValue(item.Key, r1)
            LSPCihcSRO(1).TryGetValue(item.Key, r2)
            tblCompIHC.Rows.Add(item.Key, item.Value.Trim, m1, m2, PercentDiff(m1, m2), r1, r2, PercentDiff(r1, r2))
        Next
        dgvCompIHC.DataSource = tblCompIHC
        ' The code column stays in the table but is hidden; the report drops it too by passing
        ' firstColumn 1.
        dgvCompIHC.Columns.Item("Metric").Visible = False

        tblStats = New DataTable
        tblStats.Columns.Add("Statistics", GetType(String))
        tblStats.Columns.Add("Streamflow", GetType(String))
        tblStats.Columns.Add("Surface Runoff", GetType(String))
        tblStats.Columns.Add("Base Flow", GetType(String))
        ' Day-by-day statistics are computed only when both periods match exactly; otherwise a
        ' single explanatory row is shown.
        If isSameModelDates Then
            ModeBegDate = SimBegDate(0)
            ModeEndDate = SimEndDate(0)
            UpdateStatus("Calculating comparison statistics ...")
            ' Model 1 takes the place of the observed series.
            Dim ts As New clsTSPROC(site(0), site(1), pathname, ModeBegDate, ModeEndDate)
            ' Rows follow the keys of the streamflow statistics; runoff and base flow take the
            ' value under the same key, or an empty cell.
            dictStats = ts.FlowStatistics
            dictStatsSRO = ts.RunoffStatistics
            dictStatsBFLW = ts.BaseFlowStatistics
            For Each item As KeyValuePair(Of String, String) In dictStats
                Dim sro As String = Nothing, bflw As String = Nothing
                dictStatsSRO.TryGetValue(item.Key, sro)
                dictStatsBFLW.TryGetValue(item.Key, bflw)
                tblStats.Rows.Add(item.Key.Trim, item.Value.Trim, If(sro, "").Trim, If(bflw, "").Trim)
            Next

            UpdateStatus("Testing the differences in R ...")
            ' Index 0 is the Wilcoxon p-value and index 1 the Kruskal-Wallis p-value; each RTests
            ' call rewrites the csv files and runs R again.
            PValues = RTests(LSPCdlyQ(0), LSPCdlyQ(1))
            Dim pSRO As List(Of String) = RTests(LSPCdlySRO(0), LSPCdlySRO(1))
            Dim pBFLW As List(Of String) = RTests(LSPCdlyGW(0), LSPCdlyGW(1))
            tblStats.Rows.Add("Wilcoxon signed-rank test, p-value", PValues(0), pSRO(0), pBFLW(0))
            tblStats.Rows.Add("Kruskal-Wallis test, p-value", PValues(1), pSRO(1), pBFLW(1))
        Else
            tblStats.Rows.Add("The models cover different years: no day-by-day comparison", "", "", "")
        End If
        dgvCompStats.DataSource = tblStats

        ' The flag is set before the index is chosen so the SelectedIndexChanged raised by setting
        ' 0 can plot. When an index is already selected there is no event, so the plot is drawn
        ' directly.
        isHydroDone = True
        If cboFlow.SelectedIndex < 0 Then cboFlow.SelectedIndex = 0 Else PlotFlowCDF()
    End Sub

    ''' <summary>100 (model 2 - model 1) / model 1, or "NaN" when either is not a number.</summary>
    Private Shared Function PercentDiff(ByVal m1 As String, ByVal m2 As String) As String
        Dim v1, v2 As Double
        ' Zero or non-numeric input gives "NaN": m1 "10" and m2 "12" give 100 × 2 / 10 = "20.0",
        ' while m1 "0" or "" gives "NaN".
        If Double.TryParse(m1, v1) AndAlso Double.TryParse(m2, v2) AndAlso v1 <> 0 Then
            Return (100 * (v2 - v1) / v1).ToString("0.0")
        End If
        Return "NaN"
    End Function

    ''' <summary>
    ''' Wilcoxon signed-rank test of the day-by-day differences (model 2 - model 1) and
    ''' Kruskal-Wallis test of the two samples, through R. Returns the two p-values ("NA" when R
    ''' gives none).
    ''' </summary>
    Private Function RTests(ByVal series1 As IDictionary(Of Date, String), ByVal series2 As IDictionary(Of Date, String)) As List(Of String)
        ' Both p-values start as "NA", which is what the caller gets when R is absent, fails or
        ' returns fewer values.
        Dim result As New List(Of String) From {"NA", "NA"}
        ' R is asked for once: a cancelled search leaves RPath empty, and the tests are then left out.
        If RPath Is Nothing Then
            RPath = FindFile("Please specify path to R", "RScript.exe", "", "", False, False, 1)
            isRExist = Not String.IsNullOrEmpty(RPath)
        End If
        If Not isRExist Then Return result

        ' The invariant culture writes a point as the decimal mark whatever the Windows locale, so
        ' commas in the csv only separate fields.
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Using sw1 As New StreamWriter(csvFile1), sw2 As New StreamWriter(csvFile2)
            sw1.WriteLine("Diff")
            sw2.WriteLine("Flow,Model")
            ' csvFile1 gets one difference for each date that is numeric in both runs. csvFile2
            ' gets every numeric value tagged M1 or M2, so the two samples may differ in length;
            ' e.g. 3.5 and 4.0 on one day give Diff 0.5 and rows "3.5,M1" and "4,M2".
            For Each kvp As KeyValuePair(Of Date, String) In series1
                Dim v1, v2 As Double
                If Not Double.TryParse(kvp.Value, v1) Then Continue For
                sw2.WriteLine(v1.ToString(inv) & ",M1")
                Dim s2 As String = Nothing
                If series2.TryGetValue(kvp.Key, s2) AndAlso Double.TryParse(s2, v2) Then sw1.WriteLine((v2 - v1).ToString(inv))
            Next
            ' This second pass adds model 2's values, including days that model 1 lacks.
            For Each kvp As KeyValuePair(Of Date, String) In series2
                Dim v2 As Double
                If Double.TryParse(kvp.Value, v2) Then sw2.WriteLine(v2.ToString(inv) & ",M2")
            Next
        End Using

        ' A result left by an earlier run must not be read again.
        Dim rOut As String = tsFolder & "\rstatstest.txt"
        If File.Exists(rOut) Then File.Delete(rOut)
        Try
            Dim rTest As New clsRStatsTest(RPath, csvFile1, csvFile2)
            ' At most two p-values are copied; any slot not reached keeps "NA".
            For k As Integer = 0 To Math.Min(1, rTest.PValues.Count - 1)
                result(k) = rTest.PValues(k)
            Next
        Catch ex As Exception
            ' An R failure is reported, and the function still returns the "NA" defaults.
            MessageBox.Show("Error testing the differences in R!" & vbCrLf & ex.Message)
        End Try
        Return result
    End Function

    Private Sub PlotFlowCDF()
        ' Indices 0, 1 and 2 follow the cboFlow items (Streamflow, Surface runoff, Base flow);
        ' each array holds both models' series.
        Dim series() As SortedDictionary(Of Date, String) = LSPCdlyQ
        If cboFlow.SelectedIndex = 1 Then series = LSPCdlySRO
        If cboFlow.SelectedIndex = 2 Then series = LSPCdlyGW
        cdfPane = zGraph.GraphPane
        PlotCDF(zGraph, cdfPane, CStr(cboFlow.SelectedItem) & ", cfs", ToValues(series(0).Values), ToValues(series(1).Values), mod1Prob, mod2Prob)
    End Sub

    Private Shared Function ToValues(ByVal texts As IEnumerable(Of String)) As List(Of Double)
        Dim values As New List(Of Double)
        For Each s As String In texts
            Dim v As Double
            ' Parsing uses the current culture; empty or non-numeric text is skipped, so the list
            ' can be shorter than the series.
            If Double.TryParse(s, v) Then values.Add(v)
        Next
        Return values
    End Function

    ''' <summary>
    ''' Both models' values against their exceedance probability (Weibull plotting position,
    ''' 1 - rank/(n+1)), on a logarithmic value axis.
    ''' </summary>
    Private Shared Sub PlotCDF(ByVal zgc As ZedGraphControl, ByVal pane As GraphPane, ByVal yTitle As String,
                               ByVal y1 As List(Of Double), ByVal y2 As List(Of Double),
                               ByVal prob1 As PointPairList, ByVal prob2 As PointPairList)
        ' The earlier curves are cleared so each call replaces the plot instead of adding to it.
        pane.CurveList.Clear()
        pane.Title.Text = "Cumulative Distribution"
        pane.YAxis.Title.Text = yTitle
        pane.XAxis.Title.Text = "Exceedance Probability"
        pane.YAxis.Type = AxisType.Log
        pane.XAxis.Type = AxisType.Linear
        pane.XAxis.Scale.Min = 0.0
        pane.XAxis.Scale.Max = 1.0
        pane.Legend.IsVisible = False
        Dim k As Integer = 0
        For Each pair As Tuple(Of List(Of Double), PointPairList, Color) In {
                Tuple.Create(y1, prob1, Color.Blue), Tuple.Create(y2, prob2, Color.Red)}
            pair.Item2.Clear()
            ' Ranks run upward from 1. With values 5, 1, 3 (n = 3), the ranks 3, 1, 2 give
            ' exceedance probabilities 0.25, 0.75 and 0.5, so the largest value sits nearest 0 and
            ' no point reaches 0 or 1.
            Dim ranks() As Double = Statistics.Ranks(pair.Item1, RankDefinition.Default)
            For ip As Integer = 0 To pair.Item1.Count - 1
                pair.Item2.Add(1 - ranks(ip) / (pair.Item1.Count + 1), pair.Item1(ip))
            Next
            ' Points are sorted by probability, the X value.
            pair.Item2.Sort()
            Dim curve As LineItem = pane.AddCurve("Model " & (k + 1).ToString, pair.Item2, pair.Item3, SymbolType.Circle)
            curve.Symbol.Fill = New Fill(pair.Item3)
            curve.Symbol.Size = 2.5
            curve.Line.IsVisible = False
            k += 1
        Next
        ' AxisChange rescales the axes to the new points; Invalidate and Refresh repaint at once.
        zgc.AxisChange()
        zgc.Invalidate()
        zgc.Refresh()
    End Sub

    ''' <summary>
    ''' Statistics of each water quality output of both runs, the R tests of their differences
    ''' (same years only), and the CDFs.
    ''' </summary>
    Private Sub CompareWaterQuality()
        UpdateStatus("Comparing water quality ...")
        For i As Integer = 0 To 1
            ' The lists are rebuilt on every comparison, one dictionary per constituent in
            ' lstWQVars order.
            lstWQStats(i) = New List(Of Dictionary(Of String, String))
            lstWQMetrics(i) = New List(Of Dictionary(Of String, String))
            For Each wqVar As String In lstWQVars
                ' Only numeric days count, and NObs reports how many there were.
                Dim vals As List(Of Double) = ToValues(WQSeries(i, wqVar).Values)
                Dim stats As New Dictionary(Of String, String)
                stats.Add("NObs", vals.Count.ToString)
                stats.Add("Mean", Statistics.Mean(vals).ToString("0.000"))
                stats.Add("StDev", Statistics.StandardDeviation(vals).ToString("0.000"))
                stats.Add("Min", Statistics.Minimum(vals).ToString("0.000"))
                stats.Add("Max", Statistics.Maximum(vals).ToString("0.000"))
                lstWQStats(i).Add(stats)
                Dim metrics As New Dictionary(Of String, String)
                For Each pct As Integer In {10, 25, 50, 75, 90}
                    ' The percent becomes a fraction, e.g. 25 gives 0.25, stored under "25th
                    ' Percentile".
                    metrics.Add(pct.ToString & "th Percentile", Statistics.Quantile(vals, pct / 100.0).ToString("0.000"))
                Next
                lstWQMetrics(i).Add(metrics)
            Next
        Next

        ' Both p-value lists are refilled in lstWQVars order, one entry per constituent.
        lstWQWilcox.Clear()
        lstWQKruskal.Clear()
        tblWQCompIHC = New DataTable
        tblWQCompIHC.Columns.Add("Constituent", GetType(String))
        tblWQCompIHC.Columns.Add("Description", GetType(String))
        tblWQCompIHC.Columns.Add("Model 1 Mean", GetType(String))
        tblWQCompIHC.Columns.Add("Model 2 Mean", GetType(String))
        tblWQCompIHC.Columns.Add("%Diff Mean", GetType(String))
        tblWQCompIHC.Columns.Add("Wilcoxon p-value", GetType(String))
        tblWQCompIHC.Columns.Add("Kruskal-Wallis p-value", GetType(String))
        For v As Integer = 0 To lstWQVars.Count - 1
            Dim wqVar As String = lstWQVars(v)
            Dim pv As New List(Of String) From {"", ""}
            ' An empty string marks tests skipped for different years; "NA" from RTests means R
            ' was unavailable or gave no value.
            If isSameModelDates Then pv = RTests(WQSeries(0, wqVar), WQSeries(1, wqVar))
            lstWQWilcox.Add(pv(0))
            lstWQKruskal.Add(pv(1))
            ' The means are compared as their "0.000" strings, which PercentDiff parses back.
            Dim m1 As String = lstWQStats(0)(v)("Mean"), m2 As String = lstWQStats(1)(v)("Mean")
            tblWQCompIHC.Rows.Add(wqVar, dictWQVars(wqVar), m1, m2, PercentDiff(m1, m2), pv(0), pv(1))
        Next
        dgvWQCompStats.DataSource = tblWQCompIHC

        ' The flag is set before the combo boxes are rebound, so the SelectedIndexChanged events
        ' from binding can already refresh the table and the plot.
        isWQDone = True
        ' ToList gives each combo box its own list; two boxes bound to one list object would share
        ' a single selection through the form's BindingContext.
        cboWQ.DataSource = lstWQVars.ToList
        cboWQPlot.DataSource = lstWQVars.ToList
        FillWQStatsTable()
        PlotWQCDF()
    End Sub

    ''' <summary>A model's daily values of one water quality output, by date.</summary>
    Private Function WQSeries(ByVal i As Integer, ByVal wqVar As String) As SortedDictionary(Of Date, String)
        Dim series As New SortedDictionary(Of Date, String)
        For Each row As DataRow In WQOutTable(i).Rows
            Dim d As Date = CDate(row.Item("Date"))
            ' The first row for a date wins and later duplicates are ignored; an empty cell
            ' becomes "", which ToValues drops.
            If Not series.ContainsKey(d) Then series.Add(d, row.Item(wqVar).ToString)
        Next
        Return series
    End Function

    ''' <summary>The statistics of the constituent picked in cboWQ, for both models.</summary>
    Private Sub FillWQStatsTable()
        ' An index of -1 (no selection) falls back to the first constituent.
        Dim v As Integer = Math.Max(0, cboWQ.SelectedIndex)
        ' Both containers are rebuilt on every call, so repeated calls never meet existing keys;
        ' dictWQStats keeps model 2's value for each statistic.
        dictWQStats = New Dictionary(Of String, String)
        tblWQStats = New DataTable
        tblWQStats.Columns.Add("Statistics", GetType(String))
        tblWQStats.Columns.Add("Model 1", GetType(String))
        tblWQStats.Columns.Add("Model 2", GetType(String))
        tblWQStats.Columns.Add("%Diff", GetType(String))
        ' Summary statistics come first, then percentiles; model 2's value is looked up by the
        ' same key, since both models' dictionaries were built with identical keys.
        For Each lst() As List(Of Dictionary(Of String, String)) In {lstWQStats, lstWQMetrics}
            For Each kvp As KeyValuePair(Of String, String) In lst(0)(v)
                Dim m2 As String = lst(1)(v)(kvp.Key)
                dictWQStats.Add(kvp.Key, m2)
                ' A count gets no %Diff.
                tblWQStats.Rows.Add(kvp.Key, kvp.Value, m2, If(kvp.Key = "NObs", "", PercentDiff(kvp.Value, m2)))
            Next
        Next
        dgvWQstats.DataSource = tblWQStats
    End Sub

    Private Sub PlotWQCDF()
        ' An index of -1 falls back to the first constituent.
        Dim wqVar As String = lstWQVars(Math.Max(0, cboWQPlot.SelectedIndex))
        cdfPaneWQ = zGraphWQ.GraphPane
        PlotCDF(zGraphWQ, cdfPaneWQ, dictWQVars(wqVar), ToValues(WQSeries(0, wqVar).Values), ToValues(WQSeries(1, wqVar).Values), wq1Prob, wq2Prob)
    End Sub

    ''' <summary>
    ''' The comparison as an HTML page in a CalibReports folder beside model 1's outputs:
    ''' the two runs, the flow comparison statistics and indices, and the water quality tests.
    ''' </summary>
    Private Sub CreateReport()
        hb = New clsHTMLBuilder
        hb.AppendHeading(clsHTMLBuilder.enumHeading.Heading2, clsHTMLBuilder.enumAlign.aCenter, "LSPC Model Comparison")
        AppendTable("Models", New String() {"", "Model 1", "Model 2"}, New List(Of String()) From {
            New String() {"Input file", LSPCInpFile(0), LSPCInpFile(1)},
            New String() {"Subbasin", SelBasin(0), SelBasin(1)},
            New String() {"Period", SimBegDate(0).ToShortDateString & " - " & SimEndDate(0).ToShortDateString,
                                    SimBegDate(1).ToShortDateString & " - " & SimEndDate(1).ToShortDateString}})
        ' Sections are included only for comparisons finished in this run, because mnuCompHyd
        ' clears both flags first.
        If isHydroDone Then
            AppendTable("Hydrology: Model 2 against Model 1", tblStats)
            AppendTable("Flow Metrics", tblCompIHC, 1)
        End If
        If isWQDone Then AppendTable("Water Quality", tblWQCompIHC)

        ' The folder name is joined directly to model 1's output folder, so the report sits beside
        ' the reference run's outputs.
        Dim reportDir As String = LSPCOutDir(0) & "CalibReports"
        If Not Directory.Exists(reportDir) Then Directory.CreateDirectory(reportDir)
        ' For example, runs "base" and "alt", both on subbasin 12, give
        ' "Compare-base-12-alt-12.htm".
        Dim reportFile As String = reportDir & "\Compare-" & Model0 & "-" & SelBasin(0) & "-" & Model1 & "-" & SelBasin(1) & ".htm"
        hb.Save(reportFile)
        UpdateStatus("Report written to " & reportFile)
    End Sub

    Private Sub AppendTable(ByVal title As String, ByVal tbl As DataTable, Optional ByVal firstColumn As Integer = 0)
        Dim rows As New List(Of String())
        For Each row As DataRow In tbl.Rows
            ' Each cell is turned to text; firstColumn drops leading columns such as the hidden
            ' Metric code.
            rows.Add(row.ItemArray.Skip(firstColumn).Select(Function(o) o.ToString).ToArray)
        Next
        AppendTable(title, tbl.Columns.Cast(Of DataColumn).Skip(firstColumn).Select(Function(c) c.ColumnName).ToArray, rows)
    End Sub

    Private Sub AppendTable(ByVal title As String, ByVal captions() As String, ByVal rows As List(Of String()))
        hb.AppendHeading(clsHTMLBuilder.enumHeading.Heading4, clsHTMLBuilder.enumAlign.aCenter, title)
        ' Each table spans 70% of the page with a double border.
        hb.AppendTable(70, clsHTMLBuilder.enumWidthUnits.Percentage, clsHTMLBuilder.enumBorderStyle.Double, 1, clsHTMLBuilder.enumDividerStyle.Single)
        For Each caption As String In captions
            hb.AppendTableColumn(caption, , , , , clsHTMLBuilder.enumColors.Transparent, clsHTMLBuilder.enumColors.Black)
        Next
        For Each cells As String() In rows
            hb.AppendTableRow(cells)
        Next
        hb.AppendTableEnd()
    End Sub

    Private Sub UpdateStatus(ByVal msg As String)
        lblStatus.Text = msg
        ' The status strip is repainted at once because the long work runs on the UI thread
        ' without returning to the message loop.
        StatusStrip.Refresh()
    End Sub

#End Region

End Class
