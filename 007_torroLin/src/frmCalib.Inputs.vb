' Handlers in this part of the calibration form turn input-control changes into shared form state.
' The source option buttons enable their own controls and set USGSDataSource to 0 for NWIS, 1 for
' WDM, 2 for WRDB, 3 for text and 4 for NWM. Combo boxes and text boxes fill USGSGage, tzone and
' the file paths. Other routines load the flow-indicator descriptions from iha.txt and build
' subbasin, landuse and stream summary tables from output files, then bind those tables to grids.
' The plot routines clear and refill the shared point lists from index-aligned observed and
' simulated lists before adding curves.
Imports System.IO
Imports MapWinUtility
Imports MathNet.Numerics.Statistics
Imports ZedGraph
Imports atcData
Imports atcUtility
Imports atcWDM
Imports atcMwGisUtility
Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnImportNWIS As System.Windows.Forms.Button
    Friend WithEvents lblTextGage As System.Windows.Forms.Label
    Friend WithEvents btnWDM As System.Windows.Forms.Button
    Friend WithEvents lblWDMGage As System.Windows.Forms.Label
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents chkMap As System.Windows.Forms.CheckBox
    Friend WithEvents optWRDB As System.Windows.Forms.RadioButton
    Friend WithEvents btnSDB As System.Windows.Forms.Button
    Friend WithEvents lblObsSer As System.Windows.Forms.Label
    Friend WithEvents lblSimSer As System.Windows.Forms.Label
    Friend WithEvents lblObsPrb As System.Windows.Forms.Label
    Friend WithEvents lblSimPrb As System.Windows.Forms.Label
    Friend WithEvents chkLanduse As System.Windows.Forms.CheckBox
    Friend WithEvents chkStream As System.Windows.Forms.CheckBox
    Friend WithEvents optNWM As System.Windows.Forms.RadioButton
    Friend WithEvents cboTZ As System.Windows.Forms.ComboBox

#Region " Loading Tab Initialization "

    ''' <summary>
    ''' Load_IHAIndicators sets this to the entry assembly's folder plus Plugins\LSPC, so it holds
    ''' no value until that function has run.
    ''' </summary>
    Dim AppFolder As String

    ''' <summary>
    ''' Filled in mnuOpen_Click from the chosen calibration file, and replaced there only when
    ''' ReadIniFile returns True.
    ''' </summary>
    Dim dictCalib As Dictionary(Of String, String)
    Dim calInput As clsIniCalib

    ''' <summary>
    ''' InitLanduseSumTable and InitStreamSumTable create these with fixed columns, but
    ''' GenerateLanduseStreamSummary replaces them with the tables built by the summary classes.
    ''' </summary>
    Dim tblLULCSum As DataTable
    Dim tblReachSum As DataTable

    ''' <summary>
    ''' txtInput_TextChanged sets this only when the typed path exists as a file.
    ''' </summary>
    Dim LSPCInpFile As String

    ''' <summary>
    ''' GenerateSubbasinSummary builds one output path per entry, as OutputDir &amp; name &amp;
    ''' ".out". The landuse map goes, together with this list, to clsLanduseOut.
    ''' </summary>
    Dim LSPCBasins As List(Of String)
    Dim LSPCLanduseMap As Dictionary(Of Integer, String)

    'Declare variables for ZedGraph plots
    Dim seriesPane As GraphPane
    ''' <summary>
    ''' Each plot routine reassigns its pane from the graph control's GraphPane, so these fields
    ''' point to the last pane drawn.
    ''' </summary>
    Dim cdfPane As GraphPane
    Dim errorPane As GraphPane

    'Read the list of ihadata indicators code/description
    Private Function Load_IHAIndicators() As Boolean

        ' If iha.txt is missing, the embedded resource text is written to it first, so the read
        ' below always has a file to open.
        AppFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        Dim flowFile As String = AppFolder & "\iha.txt"
        If Not My.Computer.FileSystem.FileExists(flowFile) Then
            WarningMsg("Unable To find required file:    {0}; replacing with default values.", flowFile)
            File.WriteAllText(flowFile, My.Resources.iha)
        End If

        ' Each line must hold a code and a description separated by a tab. The first field,
        ' trimmed, becomes the key. A line with no tab fails on strs(1), and a repeated code fails
        ' on Add. Either failure goes to the Catch, which returns False and leaves dictIHA holding
        ' only the lines read before the failure.
        Dim sr As StreamReader = New StreamReader(flowFile)
        Try
            dictIHA = New Dictionary(Of String, String)
            Do
                Dim line = sr.ReadLine
                Dim strs = line.Split(ControlChars.Tab)
                dictIHA.Add(strs(0).Trim, strs(1))
            Loop Until sr.EndOfStream
        Catch ex As Exception
            ErrorMsg("Error in reading flow indicator metrics descriptions " & flowFile _
                     & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, Nothing)
            Return False
        Finally
            ' The Finally block closes the reader on both the success and the error path before
            ' the function returns.
            sr.Close()
            sr.Dispose()
        End Try
        Return True
    End Function

    Private Sub cboAlpha_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAlpha.SelectedIndexChanged

        ' The text must parse as a number under the current culture. AlphaCI is stored before
        ' GenerateAFDC runs, so the curves are redrawn with the new value.
        AlphaCI = Convert.ToDouble(cboAlpha.Text)
        GenerateAFDC()

    End Sub

    Private Sub txtInput_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInput.TextChanged

        ' An empty box is ignored. A path that does not exist clears the box, which raises this
        ' event again with empty text, and that second call stops at the empty check.
        If Not String.IsNullOrEmpty(txtInput.Text) Then
            If File.Exists(txtInput.Text) Then
                LSPCInpFile = txtInput.Text
                ReadLSPCInpFile()
            Else
                txtInput.Text = ""
            End If
        End If

    End Sub

    Private Sub chkImportNWIS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub mnuHowHyd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnBasin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBasin.Click

        Dim btnClicked As System.Windows.Forms.Button = CType(sender, System.Windows.Forms.Button)
        Dim txtClicked As System.Windows.Forms.TextBox = txtSubbasin

        Dim openLayer As New OpenFileDialog()

        openLayer.Filter = "Subbasin Layer (*.shp)|*.shp|All files (*.*)|*.*"
        ' FilterIndex 2 makes "All files" the default filter, so layers are not limited to .shp.
        openLayer.FilterIndex = 2
        openLayer.InitialDirectory = Path.GetDirectoryName(txtInput.Text)
        openLayer.RestoreDirectory = True
        openLayer.ValidateNames = True
        openLayer.CheckFileExists = True

        ' On Cancel the dialog is disposed and LSPCSubbasinLayer keeps its previous value.
        If (openLayer.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then

            txtClicked.Text = openLayer.FileName
            LSPCSubbasinLayer = txtClicked.Text

        Else
            openLayer.Dispose()
            Exit Sub
        End If
        openLayer.Dispose()
        openLayer = Nothing


    End Sub

    Private Sub cboType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSeriesType.SelectedIndexChanged

        ' Index 0 shows the first panel and the observed/simulated labels, and index 1 shows the
        ' second panel without them. Any other index leaves the layout as it was.
        Select Case cboSeriesType.SelectedIndex
            Case 0
                splitPlotSeries.Panel1Collapsed = False
                splitPlotSeries.Panel2Collapsed = True
                lblObsSer.Visible = True
                lblSimSer.Visible = True
            Case 1
                splitPlotSeries.Panel1Collapsed = True
                splitPlotSeries.Panel2Collapsed = False
                lblObsSer.Visible = False
                lblSimSer.Visible = False
        End Select

    End Sub

    Private Sub cboProbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProbType.SelectedIndexChanged

        ' Same panel and label switching as the series type selector, applied to the probability
        ' split.
        Select Case cboProbType.SelectedIndex
            Case 0
                splitProb.Panel1Collapsed = False
                splitProb.Panel2Collapsed = True
                lblObsPrb.Visible = True
                lblSimPrb.Visible = True
            Case 1
                splitProb.Panel1Collapsed = True
                splitProb.Panel2Collapsed = False
                lblObsPrb.Visible = False
                lblSimPrb.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Radio buttons in one group uncheck each other, so the Else branch of the option being left
    ''' runs along with the Then branch of the new one. Between them they leave only the chosen
    ''' source's controls enabled.
    ''' </summary>
    Private Sub optWDM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optWDM.CheckedChanged

        If optWDM.Checked Then
            cboGage.Enabled = True
            btnWDM.Enabled = True
            lblWDMGage.Enabled = True
            txtGage.Enabled = False
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False
            ' Code 1 marks WDM as the observed-flow source for the rest of the form.
            USGSDataSource = 1
            cboDBGage.Enabled = False
            btnSDB.Enabled = False
        Else
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False
        End If

    End Sub

    Private Sub optNWIS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNWIS.CheckedChanged

        ' NWIS uses only the typed gage number in txtGage, and sets code 0.
        If optNWIS.Checked = True Then
            txtGage.Enabled = True
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False
            cboDBGage.Enabled = False
            btnSDB.Enabled = False
            USGSDataSource = 0
        Else
            txtGage.Enabled = False
        End If

    End Sub

    Private Sub optText_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optText.CheckedChanged

        If optText.Checked Then
            btnImportNWIS.Enabled = True
            lblTextGage.Enabled = True
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False
            txtGage.Enabled = False
            cboDBGage.Enabled = False
            btnSDB.Enabled = False
            ' Code 3 marks the text-file import as the source.
            USGSDataSource = 3
        Else
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False
        End If

    End Sub


    Private Sub optNWM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNWM.CheckedChanged

        If optNWM.Checked Then
            txtComid.Enabled = True
            cboTZ.Enabled = True
            ' Setting index 0 raises cboTZ_SelectedIndexChanged, which gives tzone its first
            ' value, "-4", as soon as this option is picked.
            cboTZ.SelectedIndex = 0
            txtGage.Enabled = False
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False
            cboDBGage.Enabled = False
            btnSDB.Enabled = False
            USGSDataSource = 4
        Else
            txtComid.Enabled = False
            cboTZ.Enabled = False
        End If

    End Sub

    Private Sub optWRDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optWRDB.CheckedChanged

        If optWRDB.Checked Then
            cboDBGage.Enabled = True
            btnSDB.Enabled = True
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False
            txtGage.Enabled = False
            ' Code 2 marks the database source. cboDBGage is filled by btnSDB_Click.
            USGSDataSource = 2
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False
        Else
            cboDBGage.Enabled = False
            btnSDB.Enabled = False
        End If

    End Sub

    Private Sub btnWDM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWDM.Click

        Dim btnClicked As System.Windows.Forms.Button = CType(sender, System.Windows.Forms.Button)
        Dim lblClicked As System.Windows.Forms.Label = lblWDMGage

        Dim openFlowWDM As New OpenFileDialog()

        openFlowWDM.Filter = "WDM Flow File (*.wdm)|*.wdm|All files (*.*)|*.*"
        openFlowWDM.Title = "Open Flow WDM File ..."
        openFlowWDM.FilterIndex = 1
        ' The dialog opens in the LSPC folder next to the GIS project file.
        openFlowWDM.InitialDirectory = Path.GetDirectoryName(GisUtil.ProjectFileName) & "\LSPC"
        openFlowWDM.RestoreDirectory = True
        openFlowWDM.ValidateNames = True
        openFlowWDM.CheckFileExists = True

        If (openFlowWDM.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then

            lblClicked.Text = openFlowWDM.FileName
            NWISwdmFile = lblClicked.Text

        Else
            openFlowWDM.Dispose()
            Exit Sub
        End If

        openFlowWDM.Dispose()
        Debug.WriteLine("Flow WDM: " & NWISwdmFile)
        openFlowWDM = Nothing

        cboGage.Enabled = True
        ' The list is cleared before it is refilled, so gages from an earlier WDM file do not
        ' remain. Selecting index 0 afterward raises cboGage_SelectedIndexChanged and sets
        ' USGSGage.
        cboGage.Items.Clear()
        If File.Exists(NWISwdmFile) Then
            GetWDMFlowAttributes(NWISwdmFile)
        End If
        If cboGage.Items.Count > 0 Then cboGage.SelectedIndex = 0

    End Sub


    Private Sub btnSDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSDB.Click

        Dim btnClicked As System.Windows.Forms.Button = CType(sender, System.Windows.Forms.Button)

        Dim frmDB As New frmDB

        ' On OK the gage list, sdb file, table and parameter code are copied from the dialog.
        ' DataSource is set to Nothing first so the combo rebinds even when the same list object
        ' comes back.
        If (frmDB.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
            lstStation = frmDB.ListOfGages
            sdbFile = frmDB.WRDBsdbFile
            selTable = frmDB.Table
            selPCODE = frmDB.PCODE
            cboDBGage.DataSource = Nothing
            cboDBGage.DataSource = lstStation
        Else
            Exit Sub
        End If
        frmDB = Nothing

    End Sub

    Private Sub cboTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Each dictionary value is split on underscores into three parts: an item, a start date and an
    ''' end date. Only the end date decides whether a gage is listed. A gage is added when its end
    ''' falls on a later day than LSPCBegDate. For example, an end four days after LSPCBegDate gives
    ''' tdiff 4 and the gage is kept, while an end on the same day gives 0 and it is dropped. The
    ''' start date is used only in the debug output.
    ''' </summary>
    Private Sub GetWDMFlowAttributes(ByVal aWDMFile As String)

        Cursor.Current = Cursors.WaitCursor

        Dim strGageTimePeriod() As String
        Dim StartDate As Date
        Dim EndDate As Date
        Dim tdiff As Integer = 0

        FlowWDMData = New clsFlowWDM()
        FlowWDMData.Initialize(aWDMFile)
        FlowWDMData.GetFlowSeriesAttributes()

        'reduce listbox options to only those times in the selected date range
        dictFlowGages = FlowWDMData.GetNWISGagesAttribute
        For Each deleteGageKVP As KeyValuePair(Of String, String) In dictFlowGages
            strGageTimePeriod = deleteGageKVP.Value.Split("_"c)
            StartDate = CDate("#" & strGageTimePeriod(1) & "#")
            EndDate = CDate("#" & strGageTimePeriod(2) & "#")
            tdiff = CInt(DateDiff(DateInterval.Day, LSPCBegDate, EndDate))
            Debug.WriteLine(deleteGageKVP.Key & ", " & strGageTimePeriod(0) & ", " & StartDate.ToShortDateString & ", " & EndDate.ToShortDateString & ", tdiff=" & tdiff.ToString)
            If tdiff > 0 Then
                cboGage.Items.Add(deleteGageKVP.Key)
            End If
        Next

        ' The reader is disposed once the attributes have been copied into dictFlowGages and the
        ' combo items.
        FlowWDMData.Dispose()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub cboGage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGage.SelectedIndexChanged

        ' Items.Clear resets SelectedIndex to -1 and raises this event. The guard stops the Items
        ' lookup in that case.
        If cboGage.SelectedIndex < 0 Then Exit Sub
        USGSGage = CStr(cboGage.Items(cboGage.SelectedIndex))
        Debug.WriteLine("Selected Gage: USGSGage = " & USGSGage)

    End Sub

    Private Sub cboDBGage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDBGage.SelectedIndexChanged

        If cboDBGage.SelectedIndex < 0 Then Exit Sub
        ' Writes the same USGSGage field as the WDM combo and the COMID box, so whichever control
        ' changed last decides the gage.
        USGSGage = CStr(cboDBGage.Items(cboDBGage.SelectedIndex))
        Debug.WriteLine("Selected Gage: WRDB USGSGage = " & USGSGage)

    End Sub

    Private Sub btnQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub chkMap_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMap.CheckedChanged

        Dim t As Boolean
        If chkMap.Checked = True Then
            t = True
        Else
            t = False
        End If

        ' Subbasin layer selection and isMap follow the checkbox state together.
        btnBasin.Enabled = t
        txtSubbasin.Enabled = t
        isMap = t

    End Sub

    Private Sub GenerateSubbasinSummary()

        Debug.WriteLine("Entering GenerateSubbasinSummary ...")
        Cursor.Current = Cursors.WaitCursor

        ' Clearing first means rerunning the summary replaces the rows instead of adding to them.
        tblHydSpatial.Clear()
        Dim varnam As New List(Of String)

        For Each scenbasin As String In LSPCBasins

            Dim LSPCOutFile As String = OutputDir & scenbasin & ".out"
            UpdateLabel("Reading LSPC Outputfile ... " & LSPCOutFile)
            varnam.Clear()
            ' varnam is passed into the reader and then replaced by its ListOfHydroVars. The row
            ' below reads indices 0 to 4 and 8, so that list needs at least nine entries.
            Dim LSPCOut As New clsLSPCOutput(LSPCOutFile, varnam, Me)
            varnam = LSPCOut.ListOfHydroVars

            Dim ysumrw As DataRow = tblHydSpatial.NewRow()
            ysumrw.Item(0) = scenbasin.ToString
            ysumrw.Item(1) = varnam(0)
            ysumrw.Item(2) = varnam(1)
            ysumrw.Item(3) = varnam(2)
            ysumrw.Item(4) = varnam(3)
            ysumrw.Item(5) = varnam(4)
            ysumrw.Item(6) = varnam(8)
            tblHydSpatial.Rows.Add(ysumrw)
            ysumrw = Nothing
        Next

        'Change the dataGridview data source
        If Not tabCtl.Contains(tabPageSpatial) Then
            tabCtl.TabPages.Add(tabPageSpatial)
            If String.IsNullOrEmpty(GisUtil.ProjectFileName) Then
                btnMap.Visible = False
                btnMap.Enabled = False
                cboMap.Visible = False
            Else
                btnMap.Visible = False
                btnMap.Enabled = False
                cboMap.Visible = False
            End If
        End If

        ' DataSource is set to Nothing first because the same table object is bound again, and
        ' this forces the grid to refresh.
        dgvSpatial.DataSource = Nothing
        dgvSpatial.DataSource = tblHydSpatial

        Cursor.Current = Cursors.Default
        UpdateLabel("Ready ...")

    End Sub

    Private Sub GenerateLanduseStreamSummary()

        Debug.WriteLine("Entering GenerateLanduseStreamSummary ...")
        Cursor.Current = Cursors.WaitCursor

        If LanduseSum Then
            ' Only output settings 1 and 2 build a summary. Any other value skips it without a
            ' message.
            If LanduseOutput > 0 And LanduseOutput < 3 Then
                lblStatus.Text = "Generating Hydrology summary by landuse ... "
                ' Refresh repaints the status text at once, because the summary work blocks the UI
                ' thread until it finishes.
                statusStrip.Refresh()
                Dim clsLusum As New clsLanduseOut(0, OutputDir, LanduseOutput, DOBODModule, LSPCBasins, LSPCLanduseMap, LSPCBasinAreas)
                tblLULCSum = clsLusum.LanduseSum
                clsLusum = Nothing

                'Change the dataGridview data source
                If Not tabCtl.Contains(tabPageLUsum) Then tabCtl.TabPages.Add(tabPageLUsum)
                dgvLUsum.DataSource = Nothing
                dgvLUsum.DataSource = tblLULCSum
            End If
        End If

        If StreamSum Then
            If StreamOutput > 0 And StreamOutput < 3 Then
                lblStatus.Text = "Generating Stream summary ... "
                statusStrip.Refresh()
                Debug.WriteLine("WithPS from frmCalib " & WithPS.ToString)
                ' WithPS, the reach output setting and DOBODModule choose what clsStreamOut reads.
                ' Its StreamSum table replaces the initialized reach table.
                Dim streamOut As New clsStreamOut(WithPS, 0, OutputDir, StreamOutput, DOBODModule)
                tblReachSum = streamOut.StreamSum
                streamOut = Nothing

                'Change the dataGridview data source
                If Not tabCtl.Contains(tabPageRCHsum) Then tabCtl.TabPages.Add(tabPageRCHsum)
                dgvRCHsum.DataSource = Nothing
                dgvRCHsum.DataSource = tblReachSum
            End If
        End If

        Cursor.Current = Cursors.Default
        lblStatus.Text = "Ready ..."
        statusStrip.Refresh()

    End Sub

#End Region

#Region " Calibration menu strip options "

    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        tabCtl.Visible = True

    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click

        Dim openCal As New OpenFileDialog()

        openCal.Filter = "LSPC Calibration File (*.cal)|*.cal|All files (*.*)|*.*"
        openCal.FilterIndex = 1
        openCal.InitialDirectory = Path.GetDirectoryName(GisUtil.ProjectFileName) & "\LSPC"
        openCal.RestoreDirectory = True
        openCal.ValidateNames = True
        openCal.CheckFileExists = True

        If (openCal.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
            LSPCCalibFile = openCal.FileName
        Else
            openCal.Dispose()
            Exit Sub
        End If
        openCal.Dispose()
        openCal = Nothing

        ' The reader object is dropped after use. dictCalib changes only when ReadIniFile reports
        ' success, so a failed read keeps the earlier calibration data.
        If Not String.IsNullOrEmpty(LSPCCalibFile) Then
            calInput = New clsIniCalib(LSPCCalibFile)
            If calInput.ReadIniFile(LSPCCalibFile) Then
                dictCalib = calInput.CalibData
            End If
            calInput = Nothing

        End If

    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

#End Region

#Region " Hydrology Default "

    Private Sub chkLanduse_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLanduse.CheckedChanged

        ' These flags are read by GenerateLanduseStreamSummary to decide which summaries to build.
        LanduseSum = chkLanduse.Checked

    End Sub

    Private Sub chkStream_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStream.CheckedChanged

        StreamSum = chkStream.Checked

    End Sub
#End Region

#Region " Catchment Detail "

    Private Sub txtComid_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtComid.TextChanged

        ' For the NWM source the COMID is stored in USGSGage, the same field the gage combos use.
        USGSGage = txtComid.Text

    End Sub

    Private Sub cboTZ_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTZ.SelectedIndexChanged
        ' Maps the list position to an offset string: 0 gives "-4", 1 gives "-5", 2 gives "-6", 3
        ' gives "-7" and 4 gives "0". Any other index leaves tzone unchanged.
        Select Case cboTZ.SelectedIndex
            Case 0
                tzone = "-4"
            Case 1
                tzone = "-5"
            Case 2
                tzone = "-6"
            Case 3
                tzone = "-7"
            Case 4
                tzone = "0"
        End Select
    End Sub

#End Region

#Region " Calibration Methods "

    'Initialize landuse summary table
    Private Sub InitLanduseSumTable()

        ' All columns are typed as String, so the values are stored as preformatted text.
        tblLULCSum = New DataTable

        tblLULCSum.Columns.Add("Subbasin", GetType(String))
        tblLULCSum.Columns.Add("Landuse", GetType(String))
        tblLULCSum.Columns.Add("Period", GetType(String))
        tblLULCSum.Columns.Add("Rainfall", GetType(String))
        tblLULCSum.Columns.Add("Runoff", GetType(String))
        tblLULCSum.Columns.Add("Interflow", GetType(String))
        tblLULCSum.Columns.Add("Total Flow", GetType(String))
        tblLULCSum.Columns.Add("Actual ET", GetType(String))

    End Sub

    'Initialize stream summary table
    Private Sub InitStreamSumTable()

        ' Declare table variables.
        tblReachSum = New DataTable

        tblReachSum.Columns.Add("Reach", GetType(String))
        tblReachSum.Columns.Add("Period", GetType(String))
        tblReachSum.Columns.Add("U/S Inflow, cfs", GetType(String))
        tblReachSum.Columns.Add("Basin Inflow, cfs", GetType(String))
        tblReachSum.Columns.Add("PS Inflow, cfs", GetType(String))
        tblReachSum.Columns.Add("Withdrawal, cfs", GetType(String))
        tblReachSum.Columns.Add("Total Inflow, cfs", GetType(String))
        tblReachSum.Columns.Add("Outflow, cfs", GetType(String))

    End Sub

    'Create time series plot
    Private Sub CreateTimeSeriesPlot(ByVal yobs As List(Of Double), ByVal ysim As List(Of Double), ByVal xser As List(Of Double))

        ' The X axis holds OLE Automation dates. Its limits come from BegDate and EndDate, so xser
        ' must use the same units.
        zGraphSeries.Invalidate()
        seriesPane = zGraphSeries.GraphPane

        seriesPane.Title.Text = "Observed and Simulated Daily Flows"
        seriesPane.YAxis.Title.Text = "Discharge, cfs"

        seriesPane.XAxis.Type = AxisType.Date
        seriesPane.XAxis.Title.Text = ""
        seriesPane.XAxis.Scale.Min = Convert.ToDouble(BegDate.ToOADate())
        seriesPane.XAxis.Scale.Max = Convert.ToDouble(EndDate.ToOADate())

        seriesPane.XAxis.Scale.FontSpec.Size = 15
        seriesPane.YAxis.Scale.FontSpec.Size = 15

        'Generate PointPairList for observed and simulated time series
        obsSeries.Clear()
        simSeries.Clear()

        Dim hydData As LineItem
        Dim hydData2 As LineItem

        ' yobs and ysim are indexed by position in xser, so each needs at least xser.Count values.
        For ip As Integer = 0 To xser.Count - 1
            obsSeries.Add(xser(ip), yobs(ip))
            simSeries.Add(xser(ip), ysim(ip))
        Next

        hydData = seriesPane.AddCurve("", obsSeries, Color.Blue, SymbolType.Circle)
        hydData.Symbol.Fill = New Fill(Color.Blue)
        hydData.Line.IsVisible = True
        hydData.Symbol.IsVisible = False
        hydData.Line.Width = 1.5

        hydData2 = seriesPane.AddCurve("", simSeries, Color.Red, SymbolType.Circle)
        hydData2.Symbol.Fill = New Fill(Color.Red)
        hydData2.Line.IsVisible = True
        hydData2.Symbol.IsVisible = False
        hydData2.Line.Width = 1.5

        seriesPane.Legend.IsVisible = False

        ' AxisChange recalculates the scales for the new data, and Refresh repaints the control.
        zGraphSeries.AxisChange()
        zGraphSeries.Refresh()

    End Sub

    'Create error series plot
    Private Sub CreateErrorSeriesPlot(ByVal yobs As List(Of Double), ByVal ysim As List(Of Double), ByVal xser As List(Of Double))

        zGraphSeries2.Invalidate()
        errorPane = zGraphSeries2.GraphPane

        errorPane.Title.Text = "Error as Function of Daily Flows"
        errorPane.YAxis.Title.Text = "Error, cfs"
        errorPane.XAxis.Title.Text = "Observed Flow, cfs"

        errorPane.XAxis.Scale.FontSpec.Size = 15
        errorPane.YAxis.Scale.FontSpec.Size = 15

        errSeries.Clear()
        Dim hydData3 As LineItem

        For ip As Integer = 0 To xser.Count - 1
            ' Each point plots the error sim − obs against the observed flow. For example, obs 10
            ' and sim 12 give the point (10, 2).
            errSeries.Add(yobs(ip), ysim(ip) - yobs(ip))
        Next

        hydData3 = errorPane.AddCurve("", errSeries, Color.Blue, SymbolType.Circle)
        hydData3.Symbol.Fill = New Fill(Color.Blue)
        hydData3.Line.IsVisible = False
        hydData3.Symbol.IsVisible = True
        hydData3.Line.Width = 1.5

        errorPane.Legend.IsVisible = False

        zGraphSeries2.AxisChange()
        zGraphSeries2.Refresh()

    End Sub

    'Create probability distribution plot
    Private Sub CreateProbabilityPlot(ByVal yobs As List(Of Double), ByVal ysim As List(Of Double))

        Dim ysimp As New List(Of Double)
        Dim yobsp As New List(Of Double)

        ' The plotting position is 1 − rank/(count+1), using MathNet ranks that run from 1 for the
        ' smallest value up, with ties averaged. For flows [5, 1, 9] the ranks are [2, 1, 3] and
        ' the divisor is 4, giving 0.5, 0.75 and 0.25. The largest flow gets the smallest value,
        ' and every result lies strictly between 0 and 1.
        Dim nSim As Integer = ysim.Count() + 1
        Dim simRanks() As Double = Statistics.Ranks(ysim, RankDefinition.Default)
        Dim simpp As Double

        For ip As Integer = 0 To ysim.Count - 1
            simpp = 1 - simRanks(ip) / Convert.ToDouble(nSim)
            ysimp.Add(simpp)
            simpp = 0.0
        Next

        ' Observed and simulated flows are ranked separately, so the two lists may differ in
        ' length.
        Dim nObs As Integer = yobs.Count() + 1
        Dim obsRanks() As Double = Statistics.Ranks(yobs, RankDefinition.Default)
        Dim obspp As Double

        For ip As Integer = 0 To yobs.Count - 1
            obspp = 1 - obsRanks(ip) / Convert.ToDouble(nObs)
            yobsp.Add(obspp)
            obspp = 0.0
        Next

        zGraphCDF.Invalidate()
        zGraphCDF.Refresh()

        cdfPane = zGraphCDF.GraphPane
        Dim simData As LineItem, simData2 As LineItem

        cdfPane.Title.Text = "Cumulative Distribution of Daily Flows"
        cdfPane.YAxis.Title.Text = "Discharge, cfs"
        cdfPane.XAxis.Title.Text = "Probability"

        ' Flows use a log scale, on which zero flows have no position. Probability runs linearly
        ' from 0 to 1.
        cdfPane.YAxis.Type = AxisType.Log
        cdfPane.XAxis.Type = AxisType.Linear
        cdfPane.XAxis.Scale.Min = 0.0
        cdfPane.XAxis.Scale.Max = 1.0
        cdfPane.XAxis.Scale.FontSpec.Size = 15
        cdfPane.YAxis.Scale.FontSpec.Size = 15

        simProb.Clear()
        obsProb.Clear()

        For ip As Integer = 0 To ysim.Count - 1
            simProb.Add(ysimp(ip), ysim(ip))
        Next
        For ip As Integer = 0 To yobs.Count - 1
            obsProb.Add(yobsp(ip), yobs(ip))
        Next

        ' Observed flows are drawn in blue and simulated flows in red, the same colours as the
        ' time-series plot. The curves are drawn as points only.
        simData = cdfPane.AddCurve("", obsProb, Color.Blue, SymbolType.Circle)
        simData.Symbol.Fill = New Fill(Color.Blue)
        simData.Line.IsVisible = False
        simData.Symbol.IsVisible = True
        simData.Symbol.Size = 2.5

        simData2 = cdfPane.AddCurve("", simProb, Color.Red, SymbolType.Circle)
        simData2.Symbol.Fill = New Fill(Color.Red)
        simData2.Line.IsVisible = False
        simData2.Symbol.IsVisible = True
        simData2.Symbol.Size = 2.5

        cdfPane.Legend.IsVisible = False
        cdfPane.Legend.Position = LegendPos.TopCenter

        zGraphCDF.AxisChange()
        zGraphCDF.Refresh()

    End Sub

#End Region

End Class
