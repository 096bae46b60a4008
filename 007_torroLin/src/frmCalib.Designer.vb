Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtRun As System.Windows.Forms.TextBox
    Friend WithEvents cboBasins As System.Windows.Forms.ComboBox
    Friend WithEvents lblOutFile As System.Windows.Forms.Label
    Friend WithEvents lblAirFile As System.Windows.Forms.Label
    Friend WithEvents btnInput As System.Windows.Forms.Button
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem

    Private IDCalib As String
    Private DictAirFiles As New Dictionary(Of String, String)
    Private DictSubbasinAirFile As New Dictionary(Of String, String)
    Private LSPCLanduseOutFile As String
    Private LSPCStreamOutFile As String
    Private obsavgflw, obsminflw, obsmaxflw, simavgflw, simminflw, simmaxflw As New List(Of Double)
    Private obsavgsro, obsminsro, obsmaxsro, simavgsro, simminsro, simmaxsro As New List(Of Double)
    Private obswinflow, obssprflow, obssumflow, obsfallflow As New List(Of Double)
    Private simwinflow, simsprflow, simsumflow, simfallflow As New List(Of Double)

    ''' <summary>
    ''' The form's layout: a menu, a status line, and the tabs. The Data tab holds the model input,
    ''' the subbasin and its files, the period, the run id, the ratios and the observed-flow source;
    ''' the result tabs (tables, graphs, annual, annual flow durations, subbasins, land use and
    ''' stream summaries) are taken out by InitializeControls and put back by the analysis.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.mainMenu = New MenuStrip()
        Me.mnuOpen = New ToolStripMenuItem()
        Me.mnuGenerate = New ToolStripMenuItem()
        Me.mnuReport = New ToolStripMenuItem()
        Me.mnuSpatial = New ToolStripMenuItem()
        Me.mnuHelp = New ToolStripMenuItem()
        Me.statusStrip = New StatusStrip()
        Me.lblStatus = New ToolStripStatusLabel()
        Me.layoutMain = New TableLayoutPanel()
        Me.tabCtl = New TabControl()
        Me.tabPageData = New TabPage()
        Me.tabPageSeries = New TabPage()
        Me.tabPageGraph = New TabPage()
        Me.tabPageAnal = New TabPage()
        Me.tabPageAFDC = New TabPage()
        Me.tabPageSpatial = New TabPage()
        Me.tabPageLUsum = New TabPage()
        Me.tabPageRCHsum = New TabPage()
        ' Data tab
        Me.TableLayoutPanel1 = New TableLayoutPanel()
        Me.txtInput = New TextBox()
        Me.btnInput = New Button()
        Me.cboBasins = New ComboBox()
        Me.lblOutFile = New Label()
        Me.lblAirFile = New Label()
        Me.begDateLSPC = New DateTimePicker()
        Me.endDateLSPC = New DateTimePicker()
        Me.txtRun = New TextBox()
        Me.Label10 = New Label()
        Me.txtRatio = New TextBox()
        Me.txtAlpha = New TextBox()
        Me.grpCalibGages = New GroupBox()
        Me.TableLayoutPanel8 = New TableLayoutPanel()
        Me.optNWIS = New RadioButton()
        Me.txtGage = New TextBox()
        Me.optWDM = New RadioButton()
        Me.lblWDMGage = New Label()
        Me.btnWDM = New Button()
        Me.cboGage = New ComboBox()
        Me.optWRDB = New RadioButton()
        Me.cboDBGage = New ComboBox()
        Me.btnSDB = New Button()
        Me.optText = New RadioButton()
        Me.lblTextGage = New Label()
        Me.btnImportNWIS = New Button()
        Me.optNWM = New RadioButton()
        Me.txtComid = New TextBox()
        Me.Label24 = New Label()
        Me.cboTZ = New ComboBox()
        Me.chkLanduse = New CheckBox()
        Me.chkStream = New CheckBox()
        Me.chkMap = New CheckBox()
        Me.Label6 = New Label()
        Me.txtSubbasin = New TextBox()
        Me.btnBasin = New Button()
        ' Tables tab
        Me.splitSeries = New SplitContainer()
        Me.dgvSeries = New DataGridView()
        Me.splitMetrics = New SplitContainer()
        Me.dgvIHC = New DataGridView()
        Me.layoutStats = New TableLayoutPanel()
        Me.Label8 = New Label()
        Me.dgvStats = New DataGridView()
        ' Graphs tab
        Me.TableLayoutPanel2 = New TableLayoutPanel()
        Me.cboSeriesType = New ComboBox()
        Me.lblObsSer = New Label()
        Me.lblSimSer = New Label()
        Me.splitPlotSeries = New SplitContainer()
        Me.zGraphSeries = New ZedGraph.ZedGraphControl()
        Me.zGraphSeries2 = New ZedGraph.ZedGraphControl()
        Me.cboProbType = New ComboBox()
        Me.lblObsPrb = New Label()
        Me.lblSimPrb = New Label()
        Me.splitProb = New SplitContainer()
        Me.zGraphCDF = New ZedGraph.ZedGraphControl()
        Me.zGraphQQ = New ZedGraph.ZedGraphControl()
        Me.layoutLegend = New TableLayoutPanel()
        Me.Label11 = New Label()
        Me.cboMetric = New ComboBox()
        Me.Label12 = New Label()
        Me.Label13 = New Label()
        Me.layoutPlotMetrics = New TableLayoutPanel()
        Me.zgcFlw = New ZedGraph.ZedGraphControl()
        Me.zgcSRO = New ZedGraph.ZedGraphControl()
        ' Annual tab
        Me.layoutAnnual = New TableLayoutPanel()
        Me.splitAnalysis = New SplitContainer()
        Me.grpAnnual = New GroupBox()
        Me.dgvAnnual = New DataGridView()
        Me.grpAnnualCorr = New GroupBox()
        Me.zgvAnnQ = New ZedGraph.ZedGraphControl()
        ' Annual flow duration tab
        Me.TableLayoutPanel4 = New TableLayoutPanel()
        Me.TableLayoutPanel5 = New TableLayoutPanel()
        Me.Label18 = New Label()
        Me.cboAlpha = New ComboBox()
        Me.Label19 = New Label()
        Me.Label20 = New Label()
        Me.Label21 = New Label()
        Me.Label22 = New Label()
        Me.splAFDC = New SplitContainer()
        Me.dgvAFDC = New DataGridView()
        Me.zedAFDC = New ZedGraph.ZedGraphControl()
        ' Subbasin, land use and stream tabs
        Me.tblLayoutSpatial = New TableLayoutPanel()
        Me.btnMap = New Button()
        Me.cboMap = New ComboBox()
        Me.dgvSpatial = New DataGridView()
        Me.TableLayoutPanel7 = New TableLayoutPanel()
        Me.dgvLUsum = New DataGridView()
        Me.TableLayoutPanel6 = New TableLayoutPanel()
        Me.dgvRCHsum = New DataGridView()

        Me.SuspendLayout()

        ' Menu and status line
        Me.mnuOpen.Text = "&Open..."
        Me.mnuGenerate.Text = "&Generate"
        Me.mnuReport.Text = "&Report"
        Me.mnuSpatial.Text = "&Spatial"
        Me.mnuSpatial.Visible = False
        Me.mnuHelp.Text = "&Help"
        Me.mainMenu.Items.AddRange(New ToolStripItem() {Me.mnuOpen, Me.mnuGenerate, Me.mnuReport, Me.mnuSpatial, Me.mnuHelp})
        Me.lblStatus.Text = "Ready ..."
        Me.statusStrip.Items.Add(Me.lblStatus)

        Me.layoutMain.Dock = DockStyle.Fill
        Me.layoutMain.ColumnCount = 1
        Me.layoutMain.RowCount = 1
        Me.layoutMain.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Me.layoutMain.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Me.layoutMain.Controls.Add(Me.tabCtl, 0, 0)
        Me.tabCtl.Dock = DockStyle.Fill
        Me.tabPageData.Text = "Model and Gage"
        Me.tabPageSeries.Text = "Tables"
        Me.tabPageGraph.Text = "Graphs"
        Me.tabPageAnal.Text = "Annual"
        Me.tabPageAFDC.Text = "Annual Flow Duration"
        Me.tabPageSpatial.Text = "Subbasins"
        Me.tabPageLUsum.Text = "Land Use Summary"
        Me.tabPageRCHsum.Text = "Stream Summary"
        Me.tabCtl.TabPages.AddRange(New TabPage() {Me.tabPageData, Me.tabPageSeries, Me.tabPageGraph, Me.tabPageAnal,
                                                   Me.tabPageAFDC, Me.tabPageSpatial, Me.tabPageLUsum, Me.tabPageRCHsum})

        ' Data tab: label | value | button
        Dim lay As TableLayoutPanel = Me.TableLayoutPanel1
        LayGrid(lay, 3, 13)
        lay.AutoScroll = True
        lay.Controls.Add(LayCaption("LSPC input file (*.inp):"), 0, 0)
        Me.txtInput.Dock = DockStyle.Fill
        lay.Controls.Add(Me.txtInput, 1, 0)
        Me.btnInput.Text = "Browse..."
        lay.Controls.Add(Me.btnInput, 2, 0)
        lay.Controls.Add(LayCaption("Subbasin:"), 0, 1)
        Me.cboBasins.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboBasins.Width = 200
        lay.Controls.Add(Me.cboBasins, 1, 1)
        lay.Controls.Add(LayCaption("Output file:"), 0, 2)
        Me.lblOutFile.AutoSize = True
        Me.lblOutFile.Anchor = AnchorStyles.Left
        lay.Controls.Add(Me.lblOutFile, 1, 2)
        lay.SetColumnSpan(Me.lblOutFile, 2)
        lay.Controls.Add(LayCaption("Air file:"), 0, 3)
        Me.lblAirFile.AutoSize = True
        Me.lblAirFile.Anchor = AnchorStyles.Left
        lay.Controls.Add(Me.lblAirFile, 1, 3)
        lay.SetColumnSpan(Me.lblAirFile, 2)
        lay.Controls.Add(LayCaption("Begin date:"), 0, 4)
        Me.begDateLSPC.Format = DateTimePickerFormat.Short
        lay.Controls.Add(Me.begDateLSPC, 1, 4)
        lay.Controls.Add(LayCaption("End date:"), 0, 5)
        Me.endDateLSPC.Format = DateTimePickerFormat.Short
        lay.Controls.Add(Me.endDateLSPC, 1, 5)
        lay.Controls.Add(LayCaption("Run ID:"), 0, 6)
        Me.txtRun.Width = 200
        Me.txtRun.Text = "BaseRun"
        lay.Controls.Add(Me.txtRun, 1, 6)
        Me.Label10.Text = "Gage:Basin area ratio:"
        Me.Label10.AutoSize = True
        Me.Label10.Anchor = AnchorStyles.Left
        lay.Controls.Add(Me.Label10, 0, 7)
        Me.txtRatio.Width = 100
        lay.Controls.Add(Me.txtRatio, 1, 7)
        lay.Controls.Add(LayCaption("Confidence level:"), 0, 8)
        Me.txtAlpha.Width = 100
        lay.Controls.Add(Me.txtAlpha, 1, 8)
        Me.grpCalibGages.Text = "Observed Flow"
        Me.grpCalibGages.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        Me.grpCalibGages.AutoSize = True
        Me.grpCalibGages.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.grpCalibGages.Controls.Add(Me.TableLayoutPanel8)
        lay.Controls.Add(Me.grpCalibGages, 0, 9)
        lay.SetColumnSpan(Me.grpCalibGages, 3)
        Me.chkLanduse.Text = "Land use summary"
        Me.chkLanduse.AutoSize = True
        lay.Controls.Add(Me.chkLanduse, 0, 10)
        Me.chkStream.Text = "Stream summary"
        Me.chkStream.AutoSize = True
        lay.Controls.Add(Me.chkStream, 1, 10)
        Me.chkMap.Text = "Map"
        Me.chkMap.AutoSize = True
        lay.Controls.Add(Me.chkMap, 2, 10)
        Me.Label6.Text = "Subbasin layer (*.shp):"
        Me.Label6.AutoSize = True
        Me.Label6.Anchor = AnchorStyles.Left
        lay.Controls.Add(Me.Label6, 0, 11)
        Me.txtSubbasin.Dock = DockStyle.Fill
        Me.txtSubbasin.Enabled = False
        lay.Controls.Add(Me.txtSubbasin, 1, 11)
        Me.btnBasin.Text = "Browse..."
        Me.btnBasin.Enabled = False
        lay.Controls.Add(Me.btnBasin, 2, 11)
        Me.tabPageData.Controls.Add(lay)

        ' Observed flow sources: the five options share one container, so one is checked at a time.
        ' Columns: option | button | gage (text or list) | file
        lay = Me.TableLayoutPanel8
        LayGrid(lay, 4, 6)
        lay.ColumnStyles(1) = New ColumnStyle(SizeType.AutoSize)
        lay.ColumnStyles(3) = New ColumnStyle(SizeType.Percent, 100)
        lay.Dock = DockStyle.Top
        lay.AutoSize = True
        Me.optNWIS.Text = "USGS NWIS gage:"
        Me.txtGage.Text = "02329600"
        Me.optWDM.Text = "WDM file:"
        Me.btnWDM.Text = "Open..."
        Me.optWRDB.Text = "WRDB database:"
        Me.btnSDB.Text = "Open..."
        Me.optText.Text = "Gage text file:"
        Me.btnImportNWIS.Text = "Open..."
        Me.optNWM.Text = "NWM reach COMID:"
        Me.Label24.Text = "Time zone:"
        Me.cboTZ.Items.AddRange(New Object() {"UTC-4 (EDT)", "UTC-5 (EST, CDT)", "UTC-6 (CST, MDT)", "UTC-7 (MST, PDT)", "UTC"})
        Dim cells As Control()() = {
            New Control() {Me.optNWIS, Nothing, Me.txtGage, Nothing},
            New Control() {Me.optWDM, Me.btnWDM, Me.cboGage, Me.lblWDMGage},
            New Control() {Me.optWRDB, Me.btnSDB, Me.cboDBGage, Nothing},
            New Control() {Me.optText, Me.btnImportNWIS, Nothing, Me.lblTextGage},
            New Control() {Me.optNWM, Nothing, Me.txtComid, Nothing},
            New Control() {Nothing, Me.Label24, Me.cboTZ, Nothing}}
        For r As Integer = 0 To cells.Length - 1
            For c As Integer = 0 To 3
                Dim ctl As Control = cells(r)(c)
                If ctl Is Nothing Then Continue For
                If TypeOf ctl Is RadioButton OrElse TypeOf ctl Is Label Then
                    ctl.AutoSize = True
                    ctl.Anchor = AnchorStyles.Left
                ElseIf TypeOf ctl Is TextBox OrElse TypeOf ctl Is ComboBox Then
                    ctl.Width = 180
                End If
                lay.Controls.Add(ctl, c, r)
            Next
        Next
        Me.cboGage.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboDBGage.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboTZ.DropDownStyle = ComboBoxStyle.DropDownList

        ' Tables tab: daily series above; flow metrics and goodness of fit below
        Me.splitSeries.Dock = DockStyle.Fill
        Me.splitSeries.Orientation = Orientation.Horizontal
        Me.splitSeries.Panel1.Controls.Add(LayTable(Me.dgvSeries))
        Me.splitSeries.Panel2.Controls.Add(Me.splitMetrics)
        Me.splitMetrics.Dock = DockStyle.Fill
        Me.splitMetrics.Panel1.Controls.Add(LayTable(Me.dgvIHC))
        Me.splitMetrics.Panel2.Controls.Add(Me.layoutStats)
        LayGrid(Me.layoutStats, 1, 2)
        Me.Label8.Text = "Goodness of Fit Statistics"
        Me.Label8.AutoSize = True
        Me.layoutStats.Controls.Add(Me.Label8, 0, 0)
        Me.layoutStats.Controls.Add(LayTable(Me.dgvStats), 0, 1)
        Me.layoutStats.RowStyles(1) = New RowStyle(SizeType.Percent, 100)
        Me.tabPageSeries.Controls.Add(Me.splitSeries)

        ' Graphs tab: daily series | probability above, monthly flows and runoff below
        lay = Me.TableLayoutPanel2
        lay.Dock = DockStyle.Fill
        lay.ColumnCount = 2
        lay.RowCount = 4
        lay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        lay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        lay.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        lay.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        lay.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        lay.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        Me.cboSeriesType.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboSeriesType.Width = 160
        Me.cboSeriesType.Items.AddRange(New Object() {"Daily flows", "Error of daily flows"})
        lay.Controls.Add(LayLegend(Me.cboSeriesType, Me.lblObsSer, Me.lblSimSer), 0, 0)
        Me.splitPlotSeries.Dock = DockStyle.Fill
        Me.splitPlotSeries.Panel1.Controls.Add(LayChart(Me.zGraphSeries))
        Me.splitPlotSeries.Panel2.Controls.Add(LayChart(Me.zGraphSeries2))
        lay.Controls.Add(Me.splitPlotSeries, 0, 1)
        Me.cboProbType.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboProbType.Width = 160
        Me.cboProbType.Items.AddRange(New Object() {"Cumulative distribution", "Quantile-quantile"})
        lay.Controls.Add(LayLegend(Me.cboProbType, Me.lblObsPrb, Me.lblSimPrb), 1, 0)
        Me.splitProb.Dock = DockStyle.Fill
        Me.splitProb.Panel1.Controls.Add(LayChart(Me.zGraphCDF))
        Me.splitProb.Panel2.Controls.Add(LayChart(Me.zGraphQQ))
        lay.Controls.Add(Me.splitProb, 1, 1)
        LayGrid(Me.layoutLegend, 4, 1)
        Me.layoutLegend.ColumnStyles(1).SizeType = SizeType.AutoSize
        Me.layoutLegend.AutoSize = True
        Me.Label11.Text = "Monthly flows:"
        Me.Label11.AutoSize = True
        Me.Label11.Anchor = AnchorStyles.Left
        Me.layoutLegend.Controls.Add(Me.Label11, 0, 0)
        Me.cboMetric.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboMetric.Items.AddRange(New Object() {"Mean", "Minimum", "Maximum"})
        Me.layoutLegend.Controls.Add(Me.cboMetric, 1, 0)
        Me.Label12.Text = "Observed"
        Me.Label12.ForeColor = Color.Blue
        Me.Label12.AutoSize = True
        Me.Label12.Anchor = AnchorStyles.Left
        Me.layoutLegend.Controls.Add(Me.Label12, 2, 0)
        Me.Label13.Text = "Simulated"
        Me.Label13.ForeColor = Color.Red
        Me.Label13.AutoSize = True
        Me.Label13.Anchor = AnchorStyles.Left
        Me.layoutLegend.Controls.Add(Me.Label13, 3, 0)
        lay.Controls.Add(Me.layoutLegend, 0, 2)
        lay.SetColumnSpan(Me.layoutLegend, 2)
        LayGrid(Me.layoutPlotMetrics, 2, 1)
        Me.layoutPlotMetrics.ColumnStyles(0).SizeType = SizeType.Percent
        Me.layoutPlotMetrics.ColumnStyles(0).Width = 50
        Me.layoutPlotMetrics.ColumnStyles(1).Width = 50
        Me.layoutPlotMetrics.RowStyles(0) = New RowStyle(SizeType.Percent, 100)
        Me.layoutPlotMetrics.Controls.Add(LayChart(Me.zgcFlw), 0, 0)
        Me.layoutPlotMetrics.Controls.Add(LayChart(Me.zgcSRO), 1, 0)
        lay.Controls.Add(Me.layoutPlotMetrics, 0, 3)
        lay.SetColumnSpan(Me.layoutPlotMetrics, 2)
        Me.tabPageGraph.Controls.Add(lay)

        ' Annual tab: annual water balance | observed against simulated annual flows
        LayGrid(Me.layoutAnnual, 1, 1)
        Me.layoutAnnual.RowStyles(0) = New RowStyle(SizeType.Percent, 100)
        Me.splitAnalysis.Dock = DockStyle.Fill
        Me.grpAnnual.Text = "Annual Water Balance"
        Me.grpAnnual.Dock = DockStyle.Fill
        Me.grpAnnual.Controls.Add(LayTable(Me.dgvAnnual))
        Me.grpAnnualCorr.Text = "Annual Flows"
        Me.grpAnnualCorr.Dock = DockStyle.Fill
        Me.grpAnnualCorr.Controls.Add(LayChart(Me.zgvAnnQ))
        Me.splitAnalysis.Panel1.Controls.Add(Me.grpAnnual)
        Me.splitAnalysis.Panel2.Controls.Add(Me.grpAnnualCorr)
        Me.layoutAnnual.Controls.Add(Me.splitAnalysis, 0, 0)
        Me.tabPageAnal.Controls.Add(Me.layoutAnnual)

        ' Annual flow duration tab: confidence level and legend above the table and the chart
        LayGrid(Me.TableLayoutPanel4, 1, 2)
        Me.TableLayoutPanel4.RowStyles(1) = New RowStyle(SizeType.Percent, 100)
        LayGrid(Me.TableLayoutPanel5, 6, 1)
        Me.TableLayoutPanel5.ColumnStyles(1).SizeType = SizeType.AutoSize
        Me.TableLayoutPanel5.AutoSize = True
        Me.Label18.Text = "Confidence level:"
        Me.cboAlpha.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboAlpha.Width = 80
        Me.cboAlpha.Items.AddRange(New Object() {"0.95", "0.90", "0.85", "0.80"})
        Me.Label19.Text = "USGS mean"
        Me.Label19.ForeColor = Color.Blue
        Me.Label20.Text = "LSPC mean"
        Me.Label20.ForeColor = Color.Red
        Me.Label21.Text = "Confidence limits of the USGS mean"
        Me.Label22.Text = "(x: exceedance probability)"
        Dim col As Integer = 0
        For Each c As Control In New Control() {Me.Label18, Me.cboAlpha, Me.Label19, Me.Label20, Me.Label21, Me.Label22}
            If TypeOf c Is Label Then
                c.AutoSize = True
                c.Anchor = AnchorStyles.Left
            End If
            Me.TableLayoutPanel5.Controls.Add(c, col, 0)
            col += 1
        Next
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel5, 0, 0)
        Me.splAFDC.Dock = DockStyle.Fill
        Me.splAFDC.Panel1.Controls.Add(LayTable(Me.dgvAFDC))
        Me.splAFDC.Panel2.Controls.Add(LayChart(Me.zedAFDC))
        Me.TableLayoutPanel4.Controls.Add(Me.splAFDC, 0, 1)
        Me.tabPageAFDC.Controls.Add(Me.TableLayoutPanel4)

        ' Subbasins tab (the map controls stay hidden)
        LayGrid(Me.tblLayoutSpatial, 2, 2)
        Me.tblLayoutSpatial.RowStyles(1) = New RowStyle(SizeType.Percent, 100)
        Me.btnMap.Text = "Map"
        Me.btnMap.Visible = False
        Me.cboMap.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboMap.Visible = False
        Me.tblLayoutSpatial.Controls.Add(Me.btnMap, 0, 0)
        Me.tblLayoutSpatial.Controls.Add(Me.cboMap, 1, 0)
        Me.tblLayoutSpatial.Controls.Add(LayTable(Me.dgvSpatial), 0, 1)
        Me.tblLayoutSpatial.SetColumnSpan(Me.dgvSpatial, 2)
        Me.tabPageSpatial.Controls.Add(Me.tblLayoutSpatial)

        ' Land use and stream summary tabs
        LayGrid(Me.TableLayoutPanel7, 1, 1)
        Me.TableLayoutPanel7.RowStyles(0) = New RowStyle(SizeType.Percent, 100)
        Me.TableLayoutPanel7.Controls.Add(LayTable(Me.dgvLUsum), 0, 0)
        Me.tabPageLUsum.Controls.Add(Me.TableLayoutPanel7)
        LayGrid(Me.TableLayoutPanel6, 1, 1)
        Me.TableLayoutPanel6.RowStyles(0) = New RowStyle(SizeType.Percent, 100)
        Me.TableLayoutPanel6.Controls.Add(LayTable(Me.dgvRCHsum), 0, 0)
        Me.tabPageRCHsum.Controls.Add(Me.TableLayoutPanel6)

        ' Form
        Me.Controls.Add(Me.layoutMain)
        Me.Controls.Add(Me.statusStrip)
        Me.Controls.Add(Me.mainMenu)
        Me.MainMenuStrip = Me.mainMenu
        Me.ClientSize = New Size(1100, 720)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "LSPC Hydrology Calibration"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>Fills a table layout: the first column sized to its labels, the second taking the
    ''' rest, any others sized to their buttons; every row sized to its content.</summary>
    Private Shared Sub LayGrid(ByVal lay As TableLayoutPanel, ByVal cols As Integer, ByVal rows As Integer)
        lay.Dock = DockStyle.Fill
        lay.ColumnCount = cols
        lay.RowCount = rows
        For c As Integer = 0 To cols - 1
            If c = 1 OrElse cols = 1 Then
                lay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            Else
                lay.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            End If
        Next
        For r As Integer = 0 To rows - 1
            lay.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
    End Sub

    Private Shared Function LayCaption(ByVal text As String) As Label
        Return New Label With {.Text = text, .AutoSize = True, .Anchor = AnchorStyles.Left}
    End Function

    Private Shared Function LayTable(ByVal dgv As DataGridView) As DataGridView
        dgv.Dock = DockStyle.Fill
        dgv.ReadOnly = True
        dgv.AllowUserToAddRows = False
        dgv.AllowUserToDeleteRows = False
        Return dgv
    End Function

    Private Shared Function LayChart(ByVal zgc As ZedGraph.ZedGraphControl) As ZedGraph.ZedGraphControl
        zgc.Dock = DockStyle.Fill
        Return zgc
    End Function

    ''' <summary>A chart's header row: its view switch and the observed (blue) and simulated (red) keys.</summary>
    Private Shared Function LayLegend(ByVal cbo As ComboBox, ByVal obs As Label, ByVal sim As Label) As FlowLayoutPanel
        obs.Text = "Observed"
        obs.ForeColor = Color.Blue
        sim.Text = "Simulated"
        sim.ForeColor = Color.Red
        For Each lbl As Label In New Label() {obs, sim}
            lbl.AutoSize = True
            lbl.Margin = New Padding(6, 6, 3, 0)
        Next
        Dim flow As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill}
        flow.Controls.AddRange(New Control() {cbo, obs, sim})
        Return flow
    End Function

End Class
