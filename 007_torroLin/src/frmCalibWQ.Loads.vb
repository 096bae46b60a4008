Imports System.Data.OleDb
Imports System.IO
Imports atcUtility
Imports atcData
Imports atcWDM
Imports atcMwGisUtility
Imports MapWinUtility
Imports MathNet.Numerics.Statistics
Imports OfficeOpenXml

Partial Public Class frmCalibWQ
    Inherits System.Windows.Forms.Form

    'Compare Post-processing
    'Generate Loads and statistics
    Private Sub GenerateLoadStats()
        'Generate load tables first
        UpdateLabel("Generating load comparisons ...")
        Dim modelO, obsO, modelL, obsL As String
        Dim modelV, modelL1 As Double
        modelO = ""
        obsO = ""
        modelL = ""
        obsL = ""
        modelV = 0.0
        modelL1 = 0.0
        For Each tRow As DataRow In tblCompare.Rows
            Dim drow As DataRow = tblCompareLoad.NewRow
            Dim fdt As Date = CDate(tRow.Item("Date"))
            drow.Item("Date") = fdt
            drow.Item("USGSFlow") = tRow.Item("USGSFlow")
            drow.Item("LSPCFlow") = tRow.Item("LSPCFlow")
            For Each pWQ As KeyValuePair(Of String, String) In dictWQMap
                modelO = pWQ.Key
                obsO = pWQ.Value
                ' Loads are computed for this constituent where it was observed on a day with gage
                ' flow. A blank observed value or gage flow leaves both cells blank.
                If Not String.IsNullOrEmpty(tRow.Item(obsO).ToString.Trim()) AndAlso Not String.IsNullOrEmpty(tRow.Item("USGSFlow").ToString) Then
                    modelL = tRow.Item(obsO)              'WQ observed, variable name
                    obsL = tRow.Item(modelO)             'WQ lspc output, variable name
                    ' Simulated load is simulated concentration times LSPCFlow times 5.3866. For
                    ' example, 2.0 * 10 * 5.3866 = 107.732, stored as "107.7".
                    modelV = obsL * CDbl(tRow.Item("LSPCFlow")) * 5.3866      'units changed from mg/l to lb/af
                    ' Observed load uses the observed concentration with USGSFlow, so each load is
                    ' paired with its own flow source.
                    modelL1 = modelL * CDbl(tRow.Item("USGSFlow")) * 5.3866   'units changed from mg/l to lb/af
                    drow.Item(obsO) = modelL1.ToString("0.0")                    'WQ observed, variable name
                    drow.Item(modelO) = modelV.ToString("0.0")                   'WQ lspc output, variable name
                Else
                    drow.Item(obsO) = ""                    'WQ observed, variable name
                    drow.Item(modelO) = ""                   'WQ lspc output, variable name
                End If
            Next
            ' This counts mappings whose observed load is blank. A day is kept only if at least
            ' one observed load was computed.
            Dim iCount = 0
            For Each pWQ As KeyValuePair(Of String, String) In dictWQMap
                obsO = pWQ.Value
                If String.IsNullOrEmpty(drow.Item(obsO).ToString.Trim()) Then iCount += 1
            Next
            If Not (iCount = dictWQMap.Count) Then
                tblCompareLoad.Rows.Add(drow)
            End If
            drow = Nothing
            fdt = Nothing
        Next
        obsL = Nothing
        modelL = Nothing

        'generate stats 1: for loading from observed and simulated WQ
        dgvLoad.DataSource = tblCompareLoad
        Dim iPercent As Boolean = True
        Dim aStr As String
        For j As Integer = 1 To 10
            ' Choose is 1-based, so j = 1 is NObs. The order here fixes the row order of
            ' tblStatsLoad and is what lets iPercent single out the NObs row.
            aStr = Choose(j, "NObs", "Mean", "GeoMean", "Minimum", "Maximum", "10%", "25%", "50%", "75%", "90%")
            Dim drow As DataRow = tblStatsLoad.NewRow
            drow.Item(0) = aStr
            Dim str As String
            ' Columns 0 to 2 are Date, USGSFlow and LSPCFlow. Stats column i-2 follows because
            ' tblStatsLoad has one leading "Statistics" column, so load column 3 goes to stats
            ' column 1.
            For i As Integer = 3 To tblCompareLoad.Columns.Count - 1
                str = tblCompareLoad.Columns(i).ColumnName
                Dim lst As New List(Of Double)
                For Each tblrow As DataRow In tblCompareLoad.Rows
                    ' Blank cells are skipped, so each statistic and NObs covers only days that
                    ' have a value in that column.
                    If Not String.IsNullOrEmpty(tblrow.Item(i).ToString) Then        'need this for each table
                        lst.Add(tblrow.Item(i))
                    End If
                Next
                Select Case aStr
                    Case "NObs"
                        drow.Item(i - 2) = lst.Count.ToString
                    Case "Mean"
                        drow.Item(i - 2) = Statistics.Mean(lst).ToString("0.000")
                    Case "GeoMean"
                        drow.Item(i - 2) = Statistics.GeometricMean(lst).ToString("0.000")
                    Case "Minimum"
                        drow.Item(i - 2) = Statistics.Minimum(lst).ToString("0.000")
                    Case "Maximum"
                        drow.Item(i - 2) = Statistics.Maximum(lst).ToString("0.000")
                    Case "10%"
                        drow.Item(i - 2) = Statistics.EmpiricalInvCDF(lst, 0.1).ToString("0.000")
                    Case "25%"
                        drow.Item(i - 2) = Statistics.EmpiricalInvCDF(lst, 0.25).ToString("0.000")
                    Case "50%"
                        drow.Item(i - 2) = Statistics.EmpiricalInvCDF(lst, 0.5).ToString("0.000")
                    Case "75%"
                        drow.Item(i - 2) = Statistics.EmpiricalInvCDF(lst, 0.75).ToString("0.000")
                    Case "90%"
                        drow.Item(i - 2) = Statistics.EmpiricalInvCDF(lst, 0.9).ToString("0.000")
                End Select
                lst = Nothing
            Next
            'add percent difference to final stats tbl
            If iPercent = False Then
                Dim aIndex As Integer = 1
                ' Percent-difference columns sit after the two value columns per mapping, so with
                ' n mappings load columns 3+2n to 3+3n-1 land in stats columns 1+2n onward. For
                ' example, with n = 2, i runs 7 to 8 and writes stats columns 5 and 6.
                For i As Integer = tblCompareLoad.Columns.Count To tblCompareLoad.Columns.Count + dictWQMap.Count - 1
                    Dim idx As Integer = aIndex + 1
                    ' aIndex walks 1, 3, 5 (observed statistic) and idx is the simulated one
                    ' beside it, so the value is 100*(sim-obs)/obs. For example, obs 50.000 and
                    ' sim 60.000 give "20.00". Both inputs are the "0.000" strings written above,
                    ' so the percent uses values already rounded to three decimals.
                    drow.Item(i - 2) = (100 * ((CDbl(drow.Item(idx)) - CDbl(drow.Item(aIndex))) / CDbl(drow.Item(aIndex)))).ToString("0.00")
                    aIndex += 2
                Next
            End If
            ' This turns off after the first row, so only the NObs row skips the percent step.
            If iPercent Then iPercent = False
            tblStatsLoad.Rows.Add(drow)
            drow = Nothing
        Next
        dgvWQLoadStats.DataSource = tblStatsLoad
        chkDiffLoad.Checked = False
    End Sub

    Private Function GetAverageDailyObs(ByVal obs As String)
        'calculate daily average value if more than one obs record on the same day
        Dim sum As Single = 0.0
        ' Values are semicolon-separated. Each part must parse as a number, and an empty part, as
        ' from a trailing semicolon, makes CSng throw.
        Dim strObs() As String = obs.Split(";")  'value1;value2;...

        For i = 0 To strObs.Count - 1
            sum = sum + CSng(strObs(i))
        Next
        ' Take "1;2;2" as an example: 5 / 3 = 1.6667, rounded to "1.667".
        sum = sum / strObs.Count
        Dim fstr As String = sum.ToString("0.000")
        ' Rounding to three places is kept, but converting back to Single drops trailing zeros, so
        ' "1.2;1.8" returns "1.5", not "1.500".
        sum = fstr

        Return CStr(sum)
    End Function

    Private Function CreateWQMapping() As Boolean
        '********************************************************
        Debug.WriteLine("Entering Generating water quality mapping ...")
        UpdateLabel("Generating water quality mapping ...")
        Try
            Dim listSimWQP As New List(Of String)
            dictWQMap.Clear()
            dictObsSim.Clear()
            For i As Integer = 0 To dgvView.Rows.Count - 1
                Dim modelWQP As String  'LSPC: "POQUAL1" or "CONC1"
                Dim obsWQP As String        'OBS: "TUR1" or "TSS1"
                modelWQP = dgvView.Rows.Item(i).Cells(0).Value
                obsWQP = dgvView.Rows.Item(i).Cells(1).Value     'combobox item selected
                ' Rows set to "Ignore" stay out of every table and mapping. A cell left unset is
                ' Nothing, so Contains throws into the Catch.
                If Not (obsWQP.Contains("Ignore")) Then
                    Debug.WriteLine("in create mapping: model=" & modelWQP & ", obs=" & obsWQP)
                    ' Dictionary.Add throws on a duplicate key, and the reverse map is also keyed,
                    ' so each model and each observed name may appear once. A repeat ends in the
                    ' Catch and returns False.
                    dictWQMap.Add(modelWQP, obsWQP)     'Dictionary <String lspc, String obs>
                    dictObsSim.Add(obsWQP, modelWQP)    'Dictionary <String obs, String lspc>
                    listSimWQP.Add(obsWQP)
                End If
                modelWQP = Nothing
                obsWQP = Nothing
            Next
            ' The same list instance backs both combo boxes.
            cboWQP.DataSource = listSimWQP 'populate sim wq parameter combobox on Compare tab page
            cboLoadVar.DataSource = listSimWQP

            'create final compare table with 2 columns for each wq parameter
            tblCompare.Clear()      'may need if this is a second time being here during this session
            tblCompare.Columns.Clear()
            tblCompare.Columns.Add("Date", GetType(DateTime))
            tblCompare.Columns.Add("USGSFlow", GetType(String))
            tblCompare.Columns.Add("LSPCFlow", GetType(String))

            tblCompLoadest.Clear()
            tblCompLoadest.Columns.Clear()
            tblCompLoadest.Columns.Add("Date", GetType(DateTime))
            tblCompLoadestStats.Clear()
            tblCompLoadestStats.Columns.Clear()
            tblCompLoadestStats.Columns.Add("Statistics", GetType(String))
            tblCompareLoad.Clear()
            tblCompareLoad.Columns.Clear()
            tblCompareLoad.Columns.Add("Date", GetType(DateTime))
            tblCompareLoad.Columns.Add("USGSFlow", GetType(String))
            tblCompareLoad.Columns.Add("LSPCFlow", GetType(String))

            tblStats.Clear()
            tblStats.Columns.Clear()
            tblStats.Columns.Add("Statistics", GetType(String))
            tblStatsConcDiff.Clear()
            tblStatsConcDiff.Columns.Clear()
            tblStatsConcDiff.Columns.Add("Statistics", GetType(String))
            tblStatsLoad.Clear()
            tblStatsLoad.Columns.Clear()
            tblStatsLoad.Columns.Add("Statistics", GetType(String))
            tblStatsLoadDiff.Clear()
            tblStatsLoadDiff.Columns.Clear()
            tblStatsLoadDiff.Columns.Add("Statistics", GetType(String))

            For Each pWQ As KeyValuePair(Of String, String) In dictWQMap
                Dim modelWQP As String = pWQ.Key        'LSPC: "POQUAL1"  "CONC1" ...
                Dim obsWQP As String = pWQ.Value        'OBS: "TUR1" "TSS1" ...
                ' The observed column must be added before the simulated one for every mapping.
                ' GenerateLoadStats assumes this pairing, reading the observed value at odd stats
                ' indexes and the simulated value right after it.
                tblCompare.Columns.Add(obsWQP, GetType(String))
                tblCompare.Columns.Add(modelWQP, GetType(String))
                tblCompareLoad.Columns.Add(obsWQP, GetType(String))
                tblCompareLoad.Columns.Add(modelWQP, GetType(String))

                'loadest table
                If modelWQP.Contains("CONC") Then
                    ' This takes the character at index 4, so "CONC1" gives "POQUAL1". Names are
                    ' only correct for "CONC" at the start followed by one digit, and a name
                    ' shorter than five characters throws. GenerateLoadestTable and
                    ' UpdateLoadestTable build the same names and must stay in step with this.
                    Dim vartemp As String = modelWQP.Substring(4, 1)
                    Dim vartemp2 As String = "POQUAL" & vartemp
                    tblCompLoadest.Columns.Add(vartemp2, GetType(String))   'add column
                    tblCompLoadest.Columns.Add(vartemp2 & "_LE", GetType(String))   'add column
                    tblCompLoadestStats.Columns.Add(vartemp2, GetType(String))   'add column
                    tblCompLoadestStats.Columns.Add(vartemp2 & "_LE", GetType(String))   'add column
                End If

                tblStats.Columns.Add(obsWQP, GetType(String))
                tblStats.Columns.Add(modelWQP, GetType(String))
                tblStatsLoad.Columns.Add(obsWQP, GetType(String))
                tblStatsLoad.Columns.Add(modelWQP, GetType(String))
                modelWQP = Nothing
                obsWQP = Nothing
            Next
            ' The %diff columns are added only after every value pair, giving one per mapping at
            ' the end of the stats tables, in dictWQMap order.
            For Each pWQ As KeyValuePair(Of String, String) In dictWQMap
                Dim modelWQP As String = pWQ.Key        'LSPC: "POQUAL1"  "CONC1" ...
                tblStats.Columns.Add("%diff:" & modelWQP, GetType(String))
                tblStatsLoad.Columns.Add("%diff:" & modelWQP, GetType(String))
            Next
            For Each pWQ As KeyValuePair(Of String, String) In dictWQMap
                Debug.WriteLine("in create mapping dictWQmap : model=" & pWQ.Key & ", obs=" & pWQ.Value)
            Next

            'Table tblStats for stat values needs all these columns
            Return True
        Catch ex As Exception
            MessageBox.Show("Error in mapping simulated WQ with observed WQ!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            UpdateLabel("Ready...")
            Return False
        End Try
    End Function

    Private Sub UpdateLabel(lblmsg)
        lblStatus.Text = lblmsg
        ' Refresh repaints the strip at once, so the message shows while the long synchronous
        ' steps that follow are running.
        statusStrip.Refresh()
    End Sub

    'Calibrate tab page
    'Read Observed and LSPC water quality data
    Public Function ReadObservedWaterQuality() As Boolean
        UpdateLabel("Reading Observed Water Quality file  " & WQObsFile & "...")
        ' tblObsWQ is recreated with the selected variable columns before it is handed to
        ' clsObsWQ, so this call must stay ahead of it.
        CreateObservedTable()
        Dim clsO As New clsObsWQ(Me, WQObsFile, LSPCBegDate, LSPCEndDate, tblObsWQ) 'modifies global variables tblObsWQ
        clsO = Nothing

        dgvObsWQ.DataSource = tblObsWQ

        'Populate gage station list used to select gage station in the Read Observed Hydrology panel
        'NOTE: this should be done when reading the HBN file, and not each time this is being looked at and activated!
        If lstStations.Count > 0 Then
            lstStations.Clear()
        End If
        'CREATE LINQ query to get distinct stations for the observed WQ table
        Dim distinctvals = From dr As DataRow In Me.tblObsWQ.Rows Select dr("Station") Distinct
        For Each srow As Object In distinctvals
            lstStations.Add(srow)
        Next
        distinctvals = Nothing
        cboStation.DataSource = lstStations

        UpdateLabel("Ready")
        Return True
    End Function

    Public Function ReadLSPCOutFile() As Boolean
        'Read LSPC output file for selected gage
        Dim outFile As String = LSPCOutFile
        tblLSPCOut.Rows.Clear()
        Dim clsB As New clsLSPCOutput(outFile, Me, tblLSPCOut, tblMonLSPCOut, tblAnnLSPCOut)      'reading from LSPC output file
        LSPCdlyQ = clsB.DailyQ
        ' These dates replace any set from the date pickers, since the same variables are written
        ' there.
        LSPCBegDate = clsB.LSPCBegDate              'beginning date of LSPC lumped stream (RCHRES) output file
        LSPCEndDate = clsB.LSPCEndDate              'ending date in output file

        clsB = Nothing

        '******************************************
        dgvOutPut.DataSource = tblLSPCOut
        dgvLoadest.DataSource = tblCompLoadest

        UpdateLabel("Ready")
        Return True
    End Function

    Private Sub GenerateLoadestTable()
        'create data rows in Loadest input table
        tblCompLoadest.Rows.Clear()
        Dim modelO, modelV As String
        Dim varnum As String
        Dim modelL, modelQ, modelL1 As Double       'load and flow
        modelL = 0.0
        modelL1 = 0.0
        modelQ = 0.0
        'fill in data values based on selected variables
        For Each tRow As DataRow In tblLSPCOut.Rows()
            Dim drow As DataRow = tblCompLoadest.NewRow
            drow.Item("Date") = tRow.Item("Date")
            For Each c As KeyValuePair(Of String, String) In dictWQMap     '(String lspc, String obs)
                modelO = c.Key                  'LSPC: "POQUAL1" "CONC1" ...
                ' Only CONC mappings give a column here. POQUAL and other mappings are skipped for
                ' this table.
                If modelO.Contains("CONC") Then
                    varnum = modelO.Substring(4, 1)
                    modelV = "POQUAL" & varnum
                    modelQ = tRow("RO")                                  'RO from LSPC output file (.hbn)
                    modelL = CDbl(tRow(modelO))                 'POQUALn and CONCn from LSPC output file
                    ' Load is RO times CONCn times 5.3866. For example, RO 10 with CONC 2.0 gives
                    ' "107.7", the same factor used in GenerateLoadStats.
                    modelL1 = modelQ * modelL * 5.3866              'units changed from mg/l to lb/af
                    drow.Item(modelV) = modelL1.ToString("0.0")            'convert to string before adding to data table
                End If
            Next

            tblCompLoadest.Rows.Add(drow)
        Next
        modelO = Nothing
        modelV = Nothing
        varnum = Nothing
        modelL = 0.0
        modelL1 = 0.0
        modelQ = 0.0
    End Sub

    Private Sub UpdateLoadestTable(ByVal modelVar As String, ByVal dlyLoadest As SortedDictionary(Of DateTime, Double))
        Dim modelV, varnum As String

        For Each drow As DataRow In tblCompLoadest.Rows      'loop thru all rows
            Dim fdt As DateTime = CDate(drow.Item("Date"))
            Dim sVal As Double = 0.0
            ' modelVar is expected in "CONCn" form, the same as in CreateWQMapping, so it targets
            ' the POQUALn_LE column added there.
            varnum = modelVar.Substring(4, 1)
            modelV = "POQUAL" & varnum & "_LE"
            If dlyLoadest.TryGetValue(fdt, sVal) Then drow.Item(modelV) = sVal.ToString("0.0")
            fdt = Nothing
            sVal = Nothing
        Next

        modelV = Nothing        'index corresponds to new row as well as old row because no rows were delete from original data table.
        varnum = Nothing
    End Sub

    Private Sub CreateObservedTable()
        tblObsWQ = New DataTable()                      'create obs table based on user selected variables for each station
        tblObsWQ.Columns.Add("Station", GetType(String))
        tblObsWQ.Columns.Add("Date", GetType(String))
        ' The loop starts at 1, so element 0 of lstObsWQVar is not added as a column.
        For i As Integer = 1 To lstObsWQVar.Count - 1
            tblObsWQ.Columns.Add(lstObsWQVar(i), GetType(String))
        Next
        tblObsWQFlow = New DataTable()                  'creat obs table + flow based on obs table
        tblObsWQFlow.Columns.Add("Station", GetType(String))
        tblObsWQFlow.Columns.Add("Date", GetType(String))
        tblObsWQFlow.Columns.Add("USGSFlow", GetType(String))   'add obs flow using "Read Hydrology" button
        tblObsWQFlow.Columns.Add("USGSQProb", GetType(String))  'add flow probability
        For i As Integer = 1 To lstObsWQVar.Count - 1
            tblObsWQFlow.Columns.Add(lstObsWQVar(i), GetType(String))
        Next
    End Sub

    Private Sub InitializeVarsAndControls()
        'Global variables and controls
        USGSdlyQ = New SortedDictionary(Of DateTime, String)
        LSPCdlyQ = New SortedDictionary(Of DateTime, String)
        tblLSPCOut = New DataTable()                      'create lspc output table
        tblLSPCOut.Columns.Add("Date", GetType(DateTime))
        tblLSPCOut.Columns.Add("RO", GetType(String))
        tblLSPCOut.Columns.Add("SSEDOUT", GetType(String))
        tblLSPCOut.Columns.Add("POQUAL1", GetType(String))
        tblLSPCOut.Columns.Add("POQUAL2", GetType(String))
        tblLSPCOut.Columns.Add("POQUAL3", GetType(String))
        tblLSPCOut.Columns.Add("CONC1", GetType(String))
        tblLSPCOut.Columns.Add("CONC2", GetType(String))
        tblLSPCOut.Columns.Add("CONC3", GetType(String))
        tblLSPCOut.Columns.Add("DOX", GetType(String))
        tblLSPCOut.Columns.Add("TEMP", GetType(String))

        tblAnnLSPCOut = New DataTable()
        tblAnnLSPCOut.Columns.Add("RO", GetType(String))
        tblAnnLSPCOut.Columns.Add("SSEDOUT", GetType(String))
        tblAnnLSPCOut.Columns.Add("POQUAL1", GetType(String))
        tblAnnLSPCOut.Columns.Add("POQUAL2", GetType(String))
        tblAnnLSPCOut.Columns.Add("POQUAL3", GetType(String))
        tblAnnLSPCOut.Columns.Add("CONC1", GetType(String))
        tblAnnLSPCOut.Columns.Add("CONC2", GetType(String))
        tblAnnLSPCOut.Columns.Add("CONC3", GetType(String))
        tblAnnLSPCOut.Columns.Add("DOX", GetType(String))
        tblAnnLSPCOut.Columns.Add("TEMP", GetType(String))

        tblMonLSPCOut = New DataTable()
        tblMonLSPCOut.Columns.Add("YEAR", GetType(Integer))
        tblMonLSPCOut.Columns.Add("MONTH", GetType(Integer))
        tblMonLSPCOut.Columns.Add("RO", GetType(String))
        tblMonLSPCOut.Columns.Add("SSEDOUT", GetType(String))
        tblMonLSPCOut.Columns.Add("POQUAL1", GetType(String))
        tblMonLSPCOut.Columns.Add("POQUAL2", GetType(String))
        tblMonLSPCOut.Columns.Add("POQUAL3", GetType(String))
        tblMonLSPCOut.Columns.Add("CONC1", GetType(String))
        tblMonLSPCOut.Columns.Add("CONC2", GetType(String))
        tblMonLSPCOut.Columns.Add("CONC3", GetType(String))
        tblMonLSPCOut.Columns.Add("DOX", GetType(String))
        tblMonLSPCOut.Columns.Add("TEMP", GetType(String))

        tblCompare = New DataTable()            'comparison table for each individual wq parameter based on obs table and LSPC output
        tblCompareLoad = New DataTable()
        tblStats = New DataTable()
        tblStatsLoad = New DataTable()          'stat tbl for each individual wq parameter based on compare tbl
        tblStatsConcDiff = New DataTable()
        tblStatsLoadDiff = New DataTable()
        Dim ThisDateTime As DateTime = DateTime.Now
        endDateLSPC.Value = ThisDateTime
        mnuAnalysis.Enabled = False             'disable both solubility and watershed analysis
        mnuLoad.Enabled = False                 'disable generate loading statistics and plots
        txtRatio.Text = (1.0).ToString("0.0")
        ' The area ratio starts at 1.0, matching the text box.
        AreaRatio = Convert.ToDouble(txtRatio.Text)

        'remove obs wq selection group box if it exist on tab
        If tabWQ.Contains(tabPageObsWQ) Then
            tabWQ.TabPages.Remove(tabPageObsWQ)
        End If
        'remove sim wq selection group box if it exist on tab
        If tabWQ.Contains(tabPageSimWQ) Then
            tabWQ.TabPages.Remove(tabPageSimWQ)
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
        If tabWQ.Contains(tabPageRCHsum) Then
            tabWQ.TabPages.Remove(tabPageRCHsum)
        End If

        CheckControlValues()
    End Sub
    'Calibrate tab page
    Private Sub cboStation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboStation.SelectedIndexChanged
        WQStation = cboStation.SelectedValue.ToString       'stores as a string of current selected station from combobox
    End Sub
    Private Sub begDateLSPC_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles begDateLSPC.ValueChanged
        LSPCBegDate = begDateLSPC.Value

        CheckControlValues()
    End Sub

    Private Sub endDateLSPC_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles endDateLSPC.ValueChanged
        LSPCEndDate = endDateLSPC.Value

        CheckControlValues()
    End Sub
    Private Sub txtOutFile_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lblOutFile.TextChanged
        CheckControlValues()
    End Sub

    Private Function CheckControlValues() As Boolean
        'enables result variables (in the next tab group), data readings
        'verify that all intended data and file has been assigned
        Dim aReturn As Boolean = False
        mnuAnalysis.Enabled = False
        If Not String.IsNullOrEmpty(txtGage.Text) AndAlso
            Not String.IsNullOrEmpty(lblOutFile.Text) AndAlso
            Not String.IsNullOrEmpty(txtObsWQFile.Text) AndAlso
            Not String.IsNullOrEmpty(txtRatio.Text) AndAlso
            Not String.IsNullOrEmpty(begDateLSPC.ToString) AndAlso                          'LSPC begin date
            Not String.IsNullOrEmpty(endDateLSPC.ToString) Then                             'LSPC end date

            aReturn = True
            mnuAnalysis.Enabled = True
        End If
        Return aReturn
    End Function

    Private Function WQParametersSet() As Boolean
        'make sure at least one water quality parameter is selected.

        Dim aReturn As Boolean = True
        Dim ighc As Integer = 0
        Dim rowcnt As Integer = dgvView.Rows.Count
        For i As Integer = 0 To rowcnt - 1
            Dim sWQ As String       'water quality constituent
            sWQ = CStr(dgvView.Rows.Item(i).Cells(1).Value)

            ' Counts rows whose observed selection is not "Ignore". One such row is enough to
            ' pass.
            If Not sWQ.Contains("Ignore") Then
                ighc = ighc + 1
            End If
        Next
        If ighc = 0 Then
            aReturn = False
        End If
        If ighc > 0 Then
            Return True
        Else
            MessageBox.Show("Please select at least one WQ variable!")
            Return False
        End If
    End Function

    Private Sub txtRatio_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRatio.TextChanged
        If IsNumeric(txtRatio.Text) Then AreaRatio = Convert.ToDouble(txtRatio.Text)
        CheckControlValues()
    End Sub

    Private Sub txtGage_MaskInputRejected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs) Handles txtGage.MaskInputRejected
        CheckControlValues()
    End Sub

    Private Sub txtGage_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtGage.TextChanged
        CheckControlValues()
    End Sub

    Private Sub btnLSPCInp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLSPCInp.Click
        Dim btn As Button = sender 'obtained which button was clicked
        Dim txt As TextBox = txtInput 'grabbed the corresponding textbox assigned to the button/label

        'the dialog needs two things: filter and a textbox to update
        Dim theDialog As OpenFileDialog 'create as openfileDialog
        ' FilterIndex is 1-based, so 2 preselects "All files". The start folder is the LSPC folder
        ' beside the GIS project file.
        theDialog = New OpenFileDialog With {.Filter = "LSPC Input File (*.inp)|*.inp|All files (*.*)|*.*", .FilterIndex = 2,
            .InitialDirectory = System.IO.Path.GetDirectoryName(atcMwGisUtility.GisUtil.ProjectFileName) & "\LSPC",
            .RestoreDirectory = True, .ValidateNames = True, .CheckFileExists = True}

        If theDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txt.Text = theDialog.FileName
            LSPCInpFile = txt.Text
        Else
            ' A cancelled dialog returns before ReadLSPCInpFile and CheckControlValues, leaving
            ' LSPCInpFile unchanged.
            theDialog.Dispose()
            Exit Sub
        End If
        theDialog.Dispose()
        theDialog = Nothing

        Call ReadLSPCInpFile()

        CheckControlValues()
    End Sub

End Class
