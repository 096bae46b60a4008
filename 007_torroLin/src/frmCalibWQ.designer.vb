Partial Class frmCalibWQ
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalibWQ))
        Me.mainMenu = New System.Windows.Forms.MenuStrip()
        Me.mnuAnalysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoad = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSpatial = New System.Windows.Forms.ToolStripMenuItem()
        Me.statusStrip = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tabWQ = New System.Windows.Forms.TabControl()
        Me.tabPageData = New System.Windows.Forms.TabPage()
        Me.layoutData = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtGage = New System.Windows.Forms.MaskedTextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lblTextGage = New System.Windows.Forms.Label()
        Me.optNWIS = New System.Windows.Forms.RadioButton()
        Me.optText = New System.Windows.Forms.RadioButton()
        Me.txtRatio = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.optWDM = New System.Windows.Forms.RadioButton()
        Me.cboGage = New System.Windows.Forms.ComboBox()
        Me.btnImportNWIS = New System.Windows.Forms.Button()
        Me.btnWDM = New System.Windows.Forms.Button()
        Me.lblWDMGage = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cboStation = New System.Windows.Forms.ComboBox()
        Me.txtObsWQFile = New System.Windows.Forms.TextBox()
        Me.btnObsFile = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dgvView = New System.Windows.Forms.DataGridView()
        Me.btnMap = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel()
        Me.endDateLSPC = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.begDateLSPC = New System.Windows.Forms.DateTimePicker()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblOutFile = New System.Windows.Forms.Label()
        Me.cboBasins = New System.Windows.Forms.ComboBox()
        Me.txtCalibID = New System.Windows.Forms.TextBox()
        Me.txtInput = New System.Windows.Forms.TextBox()
        Me.btnLSPCInp = New System.Windows.Forms.Button()
        Me.tabPageObsWQ = New System.Windows.Forms.TabPage()
        Me.layoutObs = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvObsWQ = New System.Windows.Forms.DataGridView()
        Me.tabPageSimWQ = New System.Windows.Forms.TabPage()
        Me.dgvOutPut = New System.Windows.Forms.DataGridView()
        Me.tabPageConcStat = New System.Windows.Forms.TabPage()
        Me.splitCompare = New System.Windows.Forms.SplitContainer()
        Me.splitConc = New System.Windows.Forms.SplitContainer()
        Me.layOutConc = New System.Windows.Forms.TableLayoutPanel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.dgvConc = New System.Windows.Forms.DataGridView()
        Me.layoutWQstats = New System.Windows.Forms.TableLayoutPanel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.dgvWQstats = New System.Windows.Forms.DataGridView()
        Me.chkDiffConc = New System.Windows.Forms.CheckBox()
        Me.layoutWQplot = New System.Windows.Forms.TableLayoutPanel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cboWQP = New System.Windows.Forms.ComboBox()
        Me.zgvWQP = New ZedGraph.ZedGraphControl()
        Me.zgvWQP1 = New ZedGraph.ZedGraphControl()
        Me.zgvWQP2 = New ZedGraph.ZedGraphControl()
        Me.tabPageLoadStat = New System.Windows.Forms.TabPage()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.splitLoad = New System.Windows.Forms.SplitContainer()
        Me.layoutLoadCompare = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvLoad = New System.Windows.Forms.DataGridView()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.layoutLoadStat = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvWQLoadStats = New System.Windows.Forms.DataGridView()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.chkDiffLoad = New System.Windows.Forms.CheckBox()
        Me.layoutLoadPlot = New System.Windows.Forms.TableLayoutPanel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cboLoadVar = New System.Windows.Forms.ComboBox()
        Me.zgvWQPLoad = New ZedGraph.ZedGraphControl()
        Me.zgvWQPLoad1 = New ZedGraph.ZedGraphControl()
        Me.zgvWQPLoad2 = New ZedGraph.ZedGraphControl()
        Me.tabPageLoadest = New System.Windows.Forms.TabPage()
        Me.splitLoadest = New System.Windows.Forms.SplitContainer()
        Me.splitLoadestLeft = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvLoadest = New System.Windows.Forms.DataGridView()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvLoadestStats = New System.Windows.Forms.DataGridView()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.layoutLoadestPlot = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.cboLoadestVar = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.zgvScat = New ZedGraph.ZedGraphControl()
        Me.zgvLDC = New ZedGraph.ZedGraphControl()
        Me.tabPageLUsum = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvLUsum = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.chkShowHydLU = New System.Windows.Forms.CheckBox()
        Me.lblLUsum = New System.Windows.Forms.Label()
        Me.tabPageRCHsum = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvRCHsum = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.chkShowHyd = New System.Windows.Forms.CheckBox()
        Me.lblRCHsum = New System.Windows.Forms.Label()
        Me.dgvTest = New System.Windows.Forms.DataGridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.grpConc = New System.Windows.Forms.GroupBox()
        Me.FrmLSPCBasinsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.mainMenu.SuspendLayout()
        Me.statusStrip.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tabWQ.SuspendLayout()
        Me.tabPageData.SuspendLayout()
        Me.layoutData.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TableLayoutPanel10.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.TableLayoutPanel11.SuspendLayout()
        Me.tabPageObsWQ.SuspendLayout()
        Me.layoutObs.SuspendLayout()
        CType(Me.dgvObsWQ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPageSimWQ.SuspendLayout()
        CType(Me.dgvOutPut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPageConcStat.SuspendLayout()
        Me.splitCompare.Panel1.SuspendLayout()
        Me.splitCompare.Panel2.SuspendLayout()
        Me.splitCompare.SuspendLayout()
        Me.splitConc.Panel1.SuspendLayout()
        Me.splitConc.Panel2.SuspendLayout()
        Me.splitConc.SuspendLayout()
        Me.layOutConc.SuspendLayout()
        CType(Me.dgvConc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutWQstats.SuspendLayout()
        CType(Me.dgvWQstats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutWQplot.SuspendLayout()
        Me.tabPageLoadStat.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.splitLoad.Panel1.SuspendLayout()
        Me.splitLoad.Panel2.SuspendLayout()
        Me.splitLoad.SuspendLayout()
        Me.layoutLoadCompare.SuspendLayout()
        CType(Me.dgvLoad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutLoadStat.SuspendLayout()
        CType(Me.dgvWQLoadStats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutLoadPlot.SuspendLayout()
        Me.tabPageLoadest.SuspendLayout()
        Me.splitLoadest.Panel1.SuspendLayout()
        Me.splitLoadest.Panel2.SuspendLayout()
        Me.splitLoadest.SuspendLayout()
        Me.splitLoadestLeft.Panel1.SuspendLayout()
        Me.splitLoadestLeft.Panel2.SuspendLayout()
        Me.splitLoadestLeft.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.dgvLoadest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.dgvLoadestStats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutLoadestPlot.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.tabPageLUsum.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.dgvLUsum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.tabPageRCHsum.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.dgvRCHsum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel7.SuspendLayout()
        CType(Me.dgvTest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.FrmLSPCBasinsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mainMenu
        '
        Me.mainMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.mainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAnalysis, Me.mnuLoad, Me.mnuHelp, Me.mnuSpatial})
        Me.mainMenu.Location = New System.Drawing.Point(0, 0)
        Me.mainMenu.Name = "mainMenu"
        Me.mainMenu.Size = New System.Drawing.Size(1729, 28)
        Me.mainMenu.TabIndex = 0
        Me.mainMenu.Text = "MenuStrip1"
        '
        'mnuAnalysis
        '
        Me.mnuAnalysis.Enabled = False
        Me.mnuAnalysis.Name = "mnuAnalysis"
        Me.mnuAnalysis.Size = New System.Drawing.Size(140, 24)
        Me.mnuAnalysis.Text = "Generate Analysis"
        '
        'mnuLoad
        '
        Me.mnuLoad.Enabled = False
        Me.mnuLoad.Name = "mnuLoad"
        Me.mnuLoad.Size = New System.Drawing.Size(150, 24)
        Me.mnuLoad.Text = "Compare LOADEST"
        '
        'mnuHelp
        '
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(55, 24)
        Me.mnuHelp.Text = "Help"
        '
        'mnuSpatial
        '
        Me.mnuSpatial.Enabled = False
        Me.mnuSpatial.Name = "mnuSpatial"
        Me.mnuSpatial.Size = New System.Drawing.Size(116, 24)
        Me.mnuSpatial.Text = "Spatial Trends"
        Me.mnuSpatial.Visible = False
        '
        'statusStrip
        '
        Me.statusStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.statusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus})
        Me.statusStrip.Location = New System.Drawing.Point(0, 955)
        Me.statusStrip.Name = "statusStrip"
        Me.statusStrip.Padding = New System.Windows.Forms.Padding(1, 0, 19, 0)
        Me.statusStrip.Size = New System.Drawing.Size(1729, 26)
        Me.statusStrip.TabIndex = 1
        Me.statusStrip.Text = "StatusStrip1"
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(63, 20)
        Me.lblStatus.Text = "Ready ..."
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.tabWQ, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 28)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 924.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1729, 927)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'tabWQ
        '
        Me.tabWQ.Controls.Add(Me.tabPageData)
        Me.tabWQ.Controls.Add(Me.tabPageObsWQ)
        Me.tabWQ.Controls.Add(Me.tabPageSimWQ)
        Me.tabWQ.Controls.Add(Me.tabPageConcStat)
        Me.tabWQ.Controls.Add(Me.tabPageLoadStat)
        Me.tabWQ.Controls.Add(Me.tabPageLoadest)
        Me.tabWQ.Controls.Add(Me.tabPageLUsum)
        Me.tabWQ.Controls.Add(Me.tabPageRCHsum)
        Me.tabWQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabWQ.Location = New System.Drawing.Point(4, 4)
        Me.tabWQ.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabWQ.Name = "tabWQ"
        Me.tabWQ.SelectedIndex = 0
        Me.tabWQ.Size = New System.Drawing.Size(1721, 919)
        Me.tabWQ.TabIndex = 0
        '
        'tabPageData
        '
        Me.tabPageData.Controls.Add(Me.layoutData)
        Me.tabPageData.Location = New System.Drawing.Point(4, 25)
        Me.tabPageData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageData.Name = "tabPageData"
        Me.tabPageData.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageData.Size = New System.Drawing.Size(1713, 890)
        Me.tabPageData.TabIndex = 0
        Me.tabPageData.Text = "Control"
        Me.tabPageData.UseVisualStyleBackColor = True
        '
        'layoutData
        '
        Me.layoutData.ColumnCount = 4
        Me.layoutData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 11.0!))
        Me.layoutData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 1231.0!))
        Me.layoutData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 11.0!))
        Me.layoutData.Controls.Add(Me.Label1, 1, 1)
        Me.layoutData.Controls.Add(Me.Label22, 0, 0)
        Me.layoutData.Controls.Add(Me.GroupBox3, 1, 4)
        Me.layoutData.Controls.Add(Me.GroupBox4, 1, 5)
        Me.layoutData.Controls.Add(Me.GroupBox5, 1, 3)
        Me.layoutData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutData.Location = New System.Drawing.Point(4, 4)
        Me.layoutData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutData.Name = "layoutData"
        Me.layoutData.RowCount = 8
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 175.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 188.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 422.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 12.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.layoutData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.layoutData.Size = New System.Drawing.Size(1705, 882)
        Me.layoutData.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.LightSkyBlue
        Me.layoutData.SetColumnSpan(Me.Label1, 2)
        Me.Label1.Location = New System.Drawing.Point(15, 6)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1675, 50)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = vbCrLf & "Select LSPC model input file, subbasin, period of analysis and observed data." & vbCrLf & vbCrLf & vbCrLf & vbCrLf
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(4, 0)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(3, 6)
        Me.Label22.TabIndex = 40
        Me.Label22.Text = "Label22"
        '
        'GroupBox3
        '
        Me.layoutData.SetColumnSpan(Me.GroupBox3, 2)
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel9)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(15, 245)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Size = New System.Drawing.Size(1675, 180)
        Me.GroupBox3.TabIndex = 43
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Calibration Gages"
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.ColumnCount = 5
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 145.0!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 136.0!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 136.0!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 127.0!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.Controls.Add(Me.txtGage, 2, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.Label20, 0, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.lblTextGage, 3, 2)
        Me.TableLayoutPanel9.Controls.Add(Me.optNWIS, 1, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.optText, 1, 2)
        Me.TableLayoutPanel9.Controls.Add(Me.txtRatio, 1, 3)
        Me.TableLayoutPanel9.Controls.Add(Me.Label6, 0, 3)
        Me.TableLayoutPanel9.Controls.Add(Me.optWDM, 1, 1)
        Me.TableLayoutPanel9.Controls.Add(Me.cboGage, 2, 1)
        Me.TableLayoutPanel9.Controls.Add(Me.btnImportNWIS, 2, 2)
        Me.TableLayoutPanel9.Controls.Add(Me.btnWDM, 3, 1)
        Me.TableLayoutPanel9.Controls.Add(Me.lblWDMGage, 4, 1)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(4, 19)
        Me.TableLayoutPanel9.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 4
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 49.0!))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(1667, 157)
        Me.TableLayoutPanel9.TabIndex = 0
        '
        'txtGage
        '
        Me.txtGage.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtGage.Location = New System.Drawing.Point(285, 8)
        Me.txtGage.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtGage.Mask = "00000000"
        Me.txtGage.Name = "txtGage"
        Me.txtGage.Size = New System.Drawing.Size(127, 22)
        Me.txtGage.TabIndex = 18
        Me.txtGage.Text = "00000000"
        Me.txtGage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label20
        '
        Me.Label20.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(4, 11)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(91, 17)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "Data Source:"
        '
        'lblTextGage
        '
        Me.lblTextGage.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTextGage.AutoSize = True
        Me.TableLayoutPanel9.SetColumnSpan(Me.lblTextGage, 2)
        Me.lblTextGage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTextGage.Location = New System.Drawing.Point(421, 83)
        Me.lblTextGage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTextGage.Name = "lblTextGage"
        Me.lblTextGage.Size = New System.Drawing.Size(1242, 17)
        Me.lblTextGage.TabIndex = 41
        Me.lblTextGage.Visible = False
        '
        'optNWIS
        '
        Me.optNWIS.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.optNWIS.AutoSize = True
        Me.optNWIS.Checked = True
        Me.optNWIS.Location = New System.Drawing.Point(149, 9)
        Me.optNWIS.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.optNWIS.Name = "optNWIS"
        Me.optNWIS.Size = New System.Drawing.Size(107, 21)
        Me.optNWIS.TabIndex = 32
        Me.optNWIS.TabStop = True
        Me.optNWIS.Text = "Query NWIS"
        Me.optNWIS.UseVisualStyleBackColor = True
        '
        'optText
        '
        Me.optText.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.optText.AutoSize = True
        Me.optText.Location = New System.Drawing.Point(149, 81)
        Me.optText.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.optText.Name = "optText"
        Me.optText.Size = New System.Drawing.Size(112, 21)
        Me.optText.TabIndex = 33
        Me.optText.Text = "Import Series"
        Me.optText.UseVisualStyleBackColor = True
        '
        'txtRatio
        '
        Me.txtRatio.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRatio.Location = New System.Drawing.Point(149, 124)
        Me.txtRatio.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtRatio.Name = "txtRatio"
        Me.txtRatio.Size = New System.Drawing.Size(128, 22)
        Me.txtRatio.TabIndex = 21
        Me.txtRatio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(4, 127)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(137, 17)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "Gage : Basin Ratio"
        '
        'optWDM
        '
        Me.optWDM.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.optWDM.AutoSize = True
        Me.optWDM.Location = New System.Drawing.Point(149, 45)
        Me.optWDM.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.optWDM.Name = "optWDM"
        Me.optWDM.Size = New System.Drawing.Size(63, 21)
        Me.optWDM.TabIndex = 34
        Me.optWDM.Text = "WDM"
        Me.optWDM.UseVisualStyleBackColor = True
        '
        'cboGage
        '
        Me.cboGage.FormattingEnabled = True
        Me.cboGage.Location = New System.Drawing.Point(285, 43)
        Me.cboGage.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboGage.Name = "cboGage"
        Me.cboGage.Size = New System.Drawing.Size(127, 24)
        Me.cboGage.TabIndex = 35
        '
        'btnImportNWIS
        '
        Me.btnImportNWIS.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportNWIS.Location = New System.Drawing.Point(285, 77)
        Me.btnImportNWIS.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnImportNWIS.Name = "btnImportNWIS"
        Me.btnImportNWIS.Size = New System.Drawing.Size(128, 28)
        Me.btnImportNWIS.TabIndex = 19
        Me.btnImportNWIS.Text = "Import File"
        Me.btnImportNWIS.UseVisualStyleBackColor = True
        '
        'btnWDM
        '
        Me.btnWDM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnWDM.Location = New System.Drawing.Point(421, 43)
        Me.btnWDM.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnWDM.Name = "btnWDM"
        Me.btnWDM.Size = New System.Drawing.Size(119, 25)
        Me.btnWDM.TabIndex = 36
        Me.btnWDM.Text = "Read WDM"
        Me.btnWDM.UseVisualStyleBackColor = True
        '
        'lblWDMGage
        '
        Me.lblWDMGage.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWDMGage.AutoSize = True
        Me.lblWDMGage.Location = New System.Drawing.Point(548, 47)
        Me.lblWDMGage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWDMGage.Name = "lblWDMGage"
        Me.lblWDMGage.Size = New System.Drawing.Size(1115, 17)
        Me.lblWDMGage.TabIndex = 42
        '
        'GroupBox4
        '
        Me.layoutData.SetColumnSpan(Me.GroupBox4, 2)
        Me.GroupBox4.Controls.Add(Me.TableLayoutPanel10)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(15, 433)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox4.Size = New System.Drawing.Size(1675, 414)
        Me.GroupBox4.TabIndex = 44
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Calibration Stations"
        '
        'TableLayoutPanel10
        '
        Me.TableLayoutPanel10.ColumnCount = 5
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 185.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 531.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 387.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.TableLayoutPanel10.Controls.Add(Me.Label7, 0, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.Label8, 0, 1)
        Me.TableLayoutPanel10.Controls.Add(Me.cboStation, 1, 1)
        Me.TableLayoutPanel10.Controls.Add(Me.txtObsWQFile, 1, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.btnObsFile, 4, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.GroupBox1, 1, 2)
        Me.TableLayoutPanel10.Controls.Add(Me.btnMap, 3, 1)
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Location = New System.Drawing.Point(4, 19)
        Me.TableLayoutPanel10.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.TableLayoutPanel10.RowCount = 4
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 273.0!))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel10.Size = New System.Drawing.Size(1667, 391)
        Me.TableLayoutPanel10.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(4, 8)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(168, 17)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "WQ Observed File (*.csv)"
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(4, 41)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(87, 17)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "WQ Stations"
        '
        'cboStation
        '
        Me.cboStation.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel10.SetColumnSpan(Me.cboStation, 2)
        Me.cboStation.FormattingEnabled = True
        Me.cboStation.Location = New System.Drawing.Point(189, 38)
        Me.cboStation.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboStation.Name = "cboStation"
        Me.cboStation.Size = New System.Drawing.Size(910, 24)
        Me.cboStation.TabIndex = 27
        '
        'txtObsWQFile
        '
        Me.txtObsWQFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel10.SetColumnSpan(Me.txtObsWQFile, 3)
        Me.txtObsWQFile.Location = New System.Drawing.Point(189, 6)
        Me.txtObsWQFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtObsWQFile.Name = "txtObsWQFile"
        Me.txtObsWQFile.Size = New System.Drawing.Size(1410, 22)
        Me.txtObsWQFile.TabIndex = 23
        '
        'btnObsFile
        '
        Me.btnObsFile.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnObsFile.BackColor = System.Drawing.Color.White
        Me.btnObsFile.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnObsFile.Image = Global.torroLin.My.Resources.Resources.openfolderhs
        Me.btnObsFile.Location = New System.Drawing.Point(1607, 4)
        Me.btnObsFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnObsFile.Name = "btnObsFile"
        Me.btnObsFile.Size = New System.Drawing.Size(56, 25)
        Me.btnObsFile.TabIndex = 24
        Me.btnObsFile.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.TableLayoutPanel10.SetColumnSpan(Me.GroupBox1, 2)
        Me.GroupBox1.Controls.Add(Me.dgvView)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(189, 70)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(910, 265)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "WQ Parameter Mapping"
        '
        'dgvView
        '
        Me.dgvView.AllowUserToAddRows = False
        Me.dgvView.AllowUserToDeleteRows = False
        Me.dgvView.AllowUserToResizeRows = False
        Me.dgvView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvView.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvView.Location = New System.Drawing.Point(4, 19)
        Me.dgvView.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvView.MultiSelect = False
        Me.dgvView.Name = "dgvView"
        Me.dgvView.RowHeadersWidth = 5
        Me.dgvView.Size = New System.Drawing.Size(902, 242)
        Me.dgvView.TabIndex = 44
        Me.dgvView.Visible = False
        '
        'btnMap
        '
        Me.btnMap.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnMap.Enabled = False
        Me.btnMap.Location = New System.Drawing.Point(1107, 38)
        Me.btnMap.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnMap.Name = "btnMap"
        Me.btnMap.Size = New System.Drawing.Size(139, 24)
        Me.btnMap.TabIndex = 28
        Me.btnMap.Text = "Map Stations"
        Me.btnMap.UseVisualStyleBackColor = True
        Me.btnMap.Visible = False
        '
        'GroupBox5
        '
        Me.layoutData.SetColumnSpan(Me.GroupBox5, 2)
        Me.GroupBox5.Controls.Add(Me.TableLayoutPanel11)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(15, 70)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox5.Size = New System.Drawing.Size(1675, 167)
        Me.GroupBox5.TabIndex = 29
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "LSPC Model"
        '
        'TableLayoutPanel11
        '
        Me.TableLayoutPanel11.ColumnCount = 6
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 152.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 111.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 141.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.TableLayoutPanel11.Controls.Add(Me.endDateLSPC, 3, 3)
        Me.TableLayoutPanel11.Controls.Add(Me.Label2, 2, 3)
        Me.TableLayoutPanel11.Controls.Add(Me.Label15, 0, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.begDateLSPC, 1, 3)
        Me.TableLayoutPanel11.Controls.Add(Me.Label12, 0, 1)
        Me.TableLayoutPanel11.Controls.Add(Me.Label5, 0, 3)
        Me.TableLayoutPanel11.Controls.Add(Me.Label4, 0, 2)
        Me.TableLayoutPanel11.Controls.Add(Me.lblOutFile, 2, 2)
        Me.TableLayoutPanel11.Controls.Add(Me.cboBasins, 1, 2)
        Me.TableLayoutPanel11.Controls.Add(Me.txtCalibID, 1, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.txtInput, 1, 1)
        Me.TableLayoutPanel11.Controls.Add(Me.btnLSPCInp, 5, 1)
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel11.Location = New System.Drawing.Point(4, 20)
        Me.TableLayoutPanel11.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.TableLayoutPanel11.RowCount = 5
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TableLayoutPanel11.Size = New System.Drawing.Size(1667, 143)
        Me.TableLayoutPanel11.TabIndex = 0
        '
        'endDateLSPC
        '
        Me.endDateLSPC.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.endDateLSPC.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.endDateLSPC.Location = New System.Drawing.Point(407, 115)
        Me.endDateLSPC.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.endDateLSPC.MaxDate = New Date(3000, 12, 31, 0, 0, 0, 0)
        Me.endDateLSPC.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.endDateLSPC.Name = "endDateLSPC"
        Me.endDateLSPC.Size = New System.Drawing.Size(133, 23)
        Me.endDateLSPC.TabIndex = 14
        Me.endDateLSPC.Value = New Date(2015, 12, 31, 0, 0, 0, 0)
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(305, 118)
        Me.Label2.Margin = New System.Windows.Forms.Padding(13, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 17)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "End Date"
        '
        'Label15
        '
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(4, 9)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(122, 17)
        Me.Label15.TabIndex = 38
        Me.Label15.Text = "Calibration Report"
        '
        'begDateLSPC
        '
        Me.begDateLSPC.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.begDateLSPC.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.begDateLSPC.Location = New System.Drawing.Point(156, 115)
        Me.begDateLSPC.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.begDateLSPC.MaxDate = New Date(3000, 12, 31, 0, 0, 0, 0)
        Me.begDateLSPC.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.begDateLSPC.Name = "begDateLSPC"
        Me.begDateLSPC.Size = New System.Drawing.Size(132, 23)
        Me.begDateLSPC.TabIndex = 16
        Me.begDateLSPC.Value = New Date(2000, 1, 1, 0, 0, 0, 0)
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(4, 44)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(65, 17)
        Me.Label12.TabIndex = 29
        Me.Label12.Text = "Input File"
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 118)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 17)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Start Date"
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(4, 80)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 17)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Subbasin"
        '
        'lblOutFile
        '
        Me.lblOutFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOutFile.AutoSize = True
        Me.TableLayoutPanel11.SetColumnSpan(Me.lblOutFile, 3)
        Me.lblOutFile.Location = New System.Drawing.Point(296, 80)
        Me.lblOutFile.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOutFile.Name = "lblOutFile"
        Me.lblOutFile.Size = New System.Drawing.Size(1303, 17)
        Me.lblOutFile.TabIndex = 35
        '
        'cboBasins
        '
        Me.cboBasins.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cboBasins.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBasins.FormattingEnabled = True
        Me.cboBasins.Location = New System.Drawing.Point(156, 76)
        Me.cboBasins.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboBasins.Name = "cboBasins"
        Me.cboBasins.Size = New System.Drawing.Size(131, 25)
        Me.cboBasins.TabIndex = 34
        '
        'txtCalibID
        '
        Me.txtCalibID.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel11.SetColumnSpan(Me.txtCalibID, 3)
        Me.txtCalibID.Location = New System.Drawing.Point(156, 6)
        Me.txtCalibID.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtCalibID.Name = "txtCalibID"
        Me.txtCalibID.Size = New System.Drawing.Size(384, 23)
        Me.txtCalibID.TabIndex = 39
        Me.txtCalibID.Text = "BaseRun"
        Me.txtCalibID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtInput
        '
        Me.txtInput.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel11.SetColumnSpan(Me.txtInput, 4)
        Me.txtInput.Location = New System.Drawing.Point(156, 41)
        Me.txtInput.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(1443, 23)
        Me.txtInput.TabIndex = 30
        '
        'btnLSPCInp
        '
        Me.btnLSPCInp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnLSPCInp.BackColor = System.Drawing.Color.White
        Me.btnLSPCInp.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnLSPCInp.Image = Global.torroLin.My.Resources.Resources.openfolderhs
        Me.btnLSPCInp.Location = New System.Drawing.Point(1607, 40)
        Me.btnLSPCInp.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnLSPCInp.Name = "btnLSPCInp"
        Me.btnLSPCInp.Size = New System.Drawing.Size(56, 25)
        Me.btnLSPCInp.TabIndex = 31
        Me.btnLSPCInp.UseVisualStyleBackColor = False
        '
        'tabPageObsWQ
        '
        Me.tabPageObsWQ.Controls.Add(Me.layoutObs)
        Me.tabPageObsWQ.Location = New System.Drawing.Point(4, 25)
        Me.tabPageObsWQ.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageObsWQ.Name = "tabPageObsWQ"
        Me.tabPageObsWQ.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageObsWQ.Size = New System.Drawing.Size(1713, 888)
        Me.tabPageObsWQ.TabIndex = 1
        Me.tabPageObsWQ.Text = "WQ Observed Data"
        Me.tabPageObsWQ.UseVisualStyleBackColor = True
        '
        'layoutObs
        '
        Me.layoutObs.ColumnCount = 2
        Me.layoutObs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 87.56039!))
        Me.layoutObs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.43961!))
        Me.layoutObs.Controls.Add(Me.dgvObsWQ, 0, 0)
        Me.layoutObs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutObs.Location = New System.Drawing.Point(4, 4)
        Me.layoutObs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutObs.Name = "layoutObs"
        Me.layoutObs.RowCount = 2
        Me.layoutObs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 79.53668!))
        Me.layoutObs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.46332!))
        Me.layoutObs.Size = New System.Drawing.Size(1705, 880)
        Me.layoutObs.TabIndex = 0
        '
        'dgvObsWQ
        '
        Me.dgvObsWQ.AllowUserToAddRows = False
        Me.dgvObsWQ.AllowUserToDeleteRows = False
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvObsWQ.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvObsWQ.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.layoutObs.SetColumnSpan(Me.dgvObsWQ, 2)
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvObsWQ.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgvObsWQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvObsWQ.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvObsWQ.Location = New System.Drawing.Point(4, 4)
        Me.dgvObsWQ.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvObsWQ.Name = "dgvObsWQ"
        Me.dgvObsWQ.ReadOnly = True
        Me.dgvObsWQ.RowHeadersWidth = 5
        Me.layoutObs.SetRowSpan(Me.dgvObsWQ, 2)
        Me.dgvObsWQ.Size = New System.Drawing.Size(1697, 872)
        Me.dgvObsWQ.TabIndex = 0
        '
        'tabPageSimWQ
        '
        Me.tabPageSimWQ.Controls.Add(Me.dgvOutPut)
        Me.tabPageSimWQ.Location = New System.Drawing.Point(4, 25)
        Me.tabPageSimWQ.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageSimWQ.Name = "tabPageSimWQ"
        Me.tabPageSimWQ.Size = New System.Drawing.Size(1713, 888)
        Me.tabPageSimWQ.TabIndex = 4
        Me.tabPageSimWQ.Text = "WQ Simulated Data"
        Me.tabPageSimWQ.UseVisualStyleBackColor = True
        '
        'dgvOutPut
        '
        Me.dgvOutPut.AllowUserToAddRows = False
        Me.dgvOutPut.AllowUserToDeleteRows = False
        Me.dgvOutPut.AllowUserToResizeRows = False
        Me.dgvOutPut.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOutPut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOutPut.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvOutPut.Location = New System.Drawing.Point(0, 0)
        Me.dgvOutPut.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvOutPut.Name = "dgvOutPut"
        Me.dgvOutPut.ReadOnly = True
        Me.dgvOutPut.RowHeadersWidth = 5
        Me.dgvOutPut.Size = New System.Drawing.Size(1713, 888)
        Me.dgvOutPut.TabIndex = 0
        '
        'tabPageConcStat
        '
        Me.tabPageConcStat.Controls.Add(Me.splitCompare)
        Me.tabPageConcStat.Location = New System.Drawing.Point(4, 25)
        Me.tabPageConcStat.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageConcStat.Name = "tabPageConcStat"
        Me.tabPageConcStat.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageConcStat.Size = New System.Drawing.Size(1713, 890)
        Me.tabPageConcStat.TabIndex = 2
        Me.tabPageConcStat.Text = "Concentration Statistics"
        Me.tabPageConcStat.UseVisualStyleBackColor = True
        '
        'splitCompare
        '
        Me.splitCompare.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.splitCompare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitCompare.Location = New System.Drawing.Point(4, 4)
        Me.splitCompare.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.splitCompare.Name = "splitCompare"
        '
        'splitCompare.Panel1
        '
        Me.splitCompare.Panel1.Controls.Add(Me.splitConc)
        '
        'splitCompare.Panel2
        '
        Me.splitCompare.Panel2.Controls.Add(Me.layoutWQplot)
        Me.splitCompare.Size = New System.Drawing.Size(1705, 882)
        Me.splitCompare.SplitterDistance = 823
        Me.splitCompare.SplitterWidth = 5
        Me.splitCompare.TabIndex = 0
        '
        'splitConc
        '
        Me.splitConc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.splitConc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitConc.Location = New System.Drawing.Point(0, 0)
        Me.splitConc.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.splitConc.Name = "splitConc"
        Me.splitConc.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitConc.Panel1
        '
        Me.splitConc.Panel1.Controls.Add(Me.layOutConc)
        '
        'splitConc.Panel2
        '
        Me.splitConc.Panel2.Controls.Add(Me.layoutWQstats)
        Me.splitConc.Size = New System.Drawing.Size(823, 882)
        Me.splitConc.SplitterDistance = 453
        Me.splitConc.SplitterWidth = 5
        Me.splitConc.TabIndex = 0
        '
        'layOutConc
        '
        Me.layOutConc.ColumnCount = 1
        Me.layOutConc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layOutConc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.layOutConc.Controls.Add(Me.Label9, 0, 0)
        Me.layOutConc.Controls.Add(Me.dgvConc, 0, 1)
        Me.layOutConc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layOutConc.Location = New System.Drawing.Point(0, 0)
        Me.layOutConc.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layOutConc.Name = "layOutConc"
        Me.layOutConc.RowCount = 2
        Me.layOutConc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.layOutConc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layOutConc.Size = New System.Drawing.Size(821, 451)
        Me.layOutConc.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.LightYellow
        Me.Label9.Location = New System.Drawing.Point(4, 0)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(813, 37)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Observed and Simulated Concentrations (mg/l)"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvConc
        '
        Me.dgvConc.AllowUserToAddRows = False
        Me.dgvConc.AllowUserToDeleteRows = False
        Me.dgvConc.AllowUserToResizeRows = False
        Me.dgvConc.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvConc.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvConc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvConc.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgvConc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvConc.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvConc.Location = New System.Drawing.Point(4, 41)
        Me.dgvConc.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvConc.MultiSelect = False
        Me.dgvConc.Name = "dgvConc"
        Me.dgvConc.ReadOnly = True
        Me.dgvConc.RowHeadersWidth = 5
        Me.dgvConc.Size = New System.Drawing.Size(813, 406)
        Me.dgvConc.TabIndex = 1
        '
        'layoutWQstats
        '
        Me.layoutWQstats.ColumnCount = 1
        Me.layoutWQstats.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutWQstats.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.layoutWQstats.Controls.Add(Me.Label11, 0, 0)
        Me.layoutWQstats.Controls.Add(Me.dgvWQstats, 0, 1)
        Me.layoutWQstats.Controls.Add(Me.chkDiffConc, 0, 2)
        Me.layoutWQstats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWQstats.Location = New System.Drawing.Point(0, 0)
        Me.layoutWQstats.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutWQstats.Name = "layoutWQstats"
        Me.layoutWQstats.RowCount = 3
        Me.layoutWQstats.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.layoutWQstats.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutWQstats.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.layoutWQstats.Size = New System.Drawing.Size(821, 422)
        Me.layoutWQstats.TabIndex = 0
        '
        'Label11
        '
        Me.Label11.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.LightYellow
        Me.Label11.Location = New System.Drawing.Point(4, 0)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(813, 37)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Summary Statistics"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvWQstats
        '
        Me.dgvWQstats.AllowUserToAddRows = False
        Me.dgvWQstats.AllowUserToDeleteRows = False
        Me.dgvWQstats.AllowUserToResizeRows = False
        Me.dgvWQstats.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvWQstats.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvWQstats.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvWQstats.DefaultCellStyle = DataGridViewCellStyle8
        Me.dgvWQstats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWQstats.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvWQstats.Location = New System.Drawing.Point(4, 41)
        Me.dgvWQstats.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvWQstats.Name = "dgvWQstats"
        Me.dgvWQstats.ReadOnly = True
        Me.dgvWQstats.RowHeadersWidth = 5
        Me.dgvWQstats.Size = New System.Drawing.Size(813, 346)
        Me.dgvWQstats.TabIndex = 2
        '
        'chkDiffConc
        '
        Me.chkDiffConc.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkDiffConc.AutoSize = True
        Me.chkDiffConc.Location = New System.Drawing.Point(13, 396)
        Me.chkDiffConc.Margin = New System.Windows.Forms.Padding(13, 4, 4, 4)
        Me.chkDiffConc.Name = "chkDiffConc"
        Me.chkDiffConc.Size = New System.Drawing.Size(149, 21)
        Me.chkDiffConc.TabIndex = 4
        Me.chkDiffConc.Text = "Show % Difference"
        Me.chkDiffConc.UseVisualStyleBackColor = True
        '
        'layoutWQplot
        '
        Me.layoutWQplot.ColumnCount = 2
        Me.layoutWQplot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 123.0!))
        Me.layoutWQplot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutWQplot.Controls.Add(Me.Label10, 0, 0)
        Me.layoutWQplot.Controls.Add(Me.cboWQP, 1, 0)
        Me.layoutWQplot.Controls.Add(Me.zgvWQP, 0, 1)
        Me.layoutWQplot.Controls.Add(Me.zgvWQP1, 0, 2)
        Me.layoutWQplot.Controls.Add(Me.zgvWQP2, 0, 3)
        Me.layoutWQplot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWQplot.Location = New System.Drawing.Point(0, 0)
        Me.layoutWQplot.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutWQplot.Name = "layoutWQplot"
        Me.layoutWQplot.RowCount = 5
        Me.layoutWQplot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.layoutWQplot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.layoutWQplot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.layoutWQplot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.layoutWQplot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.layoutWQplot.Size = New System.Drawing.Size(875, 880)
        Me.layoutWQplot.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(4, 7)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(102, 17)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "WQ Parameter"
        '
        'cboWQP
        '
        Me.cboWQP.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cboWQP.FormattingEnabled = True
        Me.cboWQP.Location = New System.Drawing.Point(127, 4)
        Me.cboWQP.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboWQP.Name = "cboWQP"
        Me.cboWQP.Size = New System.Drawing.Size(227, 24)
        Me.cboWQP.TabIndex = 1
        '
        'zgvWQP
        '
        Me.layoutWQplot.SetColumnSpan(Me.zgvWQP, 2)
        Me.zgvWQP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvWQP.Location = New System.Drawing.Point(5, 37)
        Me.zgvWQP.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvWQP.Name = "zgvWQP"
        Me.zgvWQP.ScrollGrace = 0R
        Me.zgvWQP.ScrollMaxX = 0R
        Me.zgvWQP.ScrollMaxY = 0R
        Me.zgvWQP.ScrollMaxY2 = 0R
        Me.zgvWQP.ScrollMinX = 0R
        Me.zgvWQP.ScrollMinY = 0R
        Me.zgvWQP.ScrollMinY2 = 0R
        Me.zgvWQP.Size = New System.Drawing.Size(865, 269)
        Me.zgvWQP.TabIndex = 2
        Me.zgvWQP.UseExtendedPrintDialog = True
        '
        'zgvWQP1
        '
        Me.layoutWQplot.SetColumnSpan(Me.zgvWQP1, 2)
        Me.zgvWQP1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvWQP1.Location = New System.Drawing.Point(5, 316)
        Me.zgvWQP1.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvWQP1.Name = "zgvWQP1"
        Me.zgvWQP1.ScrollGrace = 0R
        Me.zgvWQP1.ScrollMaxX = 0R
        Me.zgvWQP1.ScrollMaxY = 0R
        Me.zgvWQP1.ScrollMaxY2 = 0R
        Me.zgvWQP1.ScrollMinX = 0R
        Me.zgvWQP1.ScrollMinY = 0R
        Me.zgvWQP1.ScrollMinY2 = 0R
        Me.zgvWQP1.Size = New System.Drawing.Size(865, 269)
        Me.zgvWQP1.TabIndex = 3
        Me.zgvWQP1.UseExtendedPrintDialog = True
        '
        'zgvWQP2
        '
        Me.layoutWQplot.SetColumnSpan(Me.zgvWQP2, 2)
        Me.zgvWQP2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvWQP2.Location = New System.Drawing.Point(5, 595)
        Me.zgvWQP2.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvWQP2.Name = "zgvWQP2"
        Me.zgvWQP2.ScrollGrace = 0R
        Me.zgvWQP2.ScrollMaxX = 0R
        Me.zgvWQP2.ScrollMaxY = 0R
        Me.zgvWQP2.ScrollMaxY2 = 0R
        Me.zgvWQP2.ScrollMinX = 0R
        Me.zgvWQP2.ScrollMinY = 0R
        Me.zgvWQP2.ScrollMinY2 = 0R
        Me.zgvWQP2.Size = New System.Drawing.Size(865, 269)
        Me.zgvWQP2.TabIndex = 4
        Me.zgvWQP2.UseExtendedPrintDialog = True
        '
        'tabPageLoadStat
        '
        Me.tabPageLoadStat.Controls.Add(Me.SplitContainer2)
        Me.tabPageLoadStat.Location = New System.Drawing.Point(4, 25)
        Me.tabPageLoadStat.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageLoadStat.Name = "tabPageLoadStat"
        Me.tabPageLoadStat.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageLoadStat.Size = New System.Drawing.Size(1713, 890)
        Me.tabPageLoadStat.TabIndex = 3
        Me.tabPageLoadStat.Text = "Load Statistics"
        Me.tabPageLoadStat.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(4, 4)
        Me.SplitContainer2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.splitLoad)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.layoutLoadPlot)
        Me.SplitContainer2.Size = New System.Drawing.Size(1705, 882)
        Me.SplitContainer2.SplitterDistance = 815
        Me.SplitContainer2.SplitterWidth = 5
        Me.SplitContainer2.TabIndex = 0
        '
        'splitLoad
        '
        Me.splitLoad.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.splitLoad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitLoad.Location = New System.Drawing.Point(0, 0)
        Me.splitLoad.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.splitLoad.Name = "splitLoad"
        Me.splitLoad.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitLoad.Panel1
        '
        Me.splitLoad.Panel1.Controls.Add(Me.layoutLoadCompare)
        '
        'splitLoad.Panel2
        '
        Me.splitLoad.Panel2.Controls.Add(Me.layoutLoadStat)
        Me.splitLoad.Size = New System.Drawing.Size(815, 882)
        Me.splitLoad.SplitterDistance = 446
        Me.splitLoad.SplitterWidth = 5
        Me.splitLoad.TabIndex = 0
        '
        'layoutLoadCompare
        '
        Me.layoutLoadCompare.ColumnCount = 1
        Me.layoutLoadCompare.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutLoadCompare.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.layoutLoadCompare.Controls.Add(Me.dgvLoad, 0, 1)
        Me.layoutLoadCompare.Controls.Add(Me.Label13, 0, 0)
        Me.layoutLoadCompare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutLoadCompare.Location = New System.Drawing.Point(0, 0)
        Me.layoutLoadCompare.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutLoadCompare.Name = "layoutLoadCompare"
        Me.layoutLoadCompare.RowCount = 2
        Me.layoutLoadCompare.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.layoutLoadCompare.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutLoadCompare.Size = New System.Drawing.Size(813, 444)
        Me.layoutLoadCompare.TabIndex = 0
        '
        'dgvLoad
        '
        Me.dgvLoad.AllowUserToAddRows = False
        Me.dgvLoad.AllowUserToDeleteRows = False
        Me.dgvLoad.AllowUserToResizeRows = False
        Me.dgvLoad.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvLoad.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLoad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLoad.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvLoad.Location = New System.Drawing.Point(4, 41)
        Me.dgvLoad.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvLoad.Name = "dgvLoad"
        Me.dgvLoad.ReadOnly = True
        Me.dgvLoad.RowHeadersWidth = 5
        Me.dgvLoad.Size = New System.Drawing.Size(805, 399)
        Me.dgvLoad.TabIndex = 0
        '
        'Label13
        '
        Me.Label13.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.LightYellow
        Me.Label13.Location = New System.Drawing.Point(4, 0)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(805, 37)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Observed and Simulated Loads (lbs/day)"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'layoutLoadStat
        '
        Me.layoutLoadStat.ColumnCount = 1
        Me.layoutLoadStat.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutLoadStat.Controls.Add(Me.dgvWQLoadStats, 0, 1)
        Me.layoutLoadStat.Controls.Add(Me.Label16, 0, 0)
        Me.layoutLoadStat.Controls.Add(Me.chkDiffLoad, 0, 2)
        Me.layoutLoadStat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutLoadStat.Location = New System.Drawing.Point(0, 0)
        Me.layoutLoadStat.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutLoadStat.Name = "layoutLoadStat"
        Me.layoutLoadStat.RowCount = 3
        Me.layoutLoadStat.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.layoutLoadStat.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutLoadStat.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.layoutLoadStat.Size = New System.Drawing.Size(813, 429)
        Me.layoutLoadStat.TabIndex = 0
        '
        'dgvWQLoadStats
        '
        Me.dgvWQLoadStats.AllowUserToAddRows = False
        Me.dgvWQLoadStats.AllowUserToDeleteRows = False
        Me.dgvWQLoadStats.AllowUserToResizeRows = False
        Me.dgvWQLoadStats.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvWQLoadStats.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWQLoadStats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWQLoadStats.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvWQLoadStats.Location = New System.Drawing.Point(4, 41)
        Me.dgvWQLoadStats.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvWQLoadStats.Name = "dgvWQLoadStats"
        Me.dgvWQLoadStats.ReadOnly = True
        Me.dgvWQLoadStats.RowHeadersWidth = 5
        Me.dgvWQLoadStats.Size = New System.Drawing.Size(805, 353)
        Me.dgvWQLoadStats.TabIndex = 0
        '
        'Label16
        '
        Me.Label16.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.LightYellow
        Me.Label16.Location = New System.Drawing.Point(4, 0)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(805, 37)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "Summary Statistics"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkDiffLoad
        '
        Me.chkDiffLoad.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkDiffLoad.AutoSize = True
        Me.chkDiffLoad.Location = New System.Drawing.Point(13, 403)
        Me.chkDiffLoad.Margin = New System.Windows.Forms.Padding(13, 4, 4, 4)
        Me.chkDiffLoad.Name = "chkDiffLoad"
        Me.chkDiffLoad.Size = New System.Drawing.Size(149, 21)
        Me.chkDiffLoad.TabIndex = 2
        Me.chkDiffLoad.Text = "Show % Difference"
        Me.chkDiffLoad.UseVisualStyleBackColor = True
        '
        'layoutLoadPlot
        '
        Me.layoutLoadPlot.ColumnCount = 2
        Me.layoutLoadPlot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.layoutLoadPlot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutLoadPlot.Controls.Add(Me.Label14, 0, 0)
        Me.layoutLoadPlot.Controls.Add(Me.cboLoadVar, 1, 0)
        Me.layoutLoadPlot.Controls.Add(Me.zgvWQPLoad, 0, 1)
        Me.layoutLoadPlot.Controls.Add(Me.zgvWQPLoad1, 0, 2)
        Me.layoutLoadPlot.Controls.Add(Me.zgvWQPLoad2, 0, 3)
        Me.layoutLoadPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutLoadPlot.Location = New System.Drawing.Point(0, 0)
        Me.layoutLoadPlot.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutLoadPlot.Name = "layoutLoadPlot"
        Me.layoutLoadPlot.RowCount = 5
        Me.layoutLoadPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.layoutLoadPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 32.34501!))
        Me.layoutLoadPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 36.1186!))
        Me.layoutLoadPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 31.53639!))
        Me.layoutLoadPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.layoutLoadPlot.Size = New System.Drawing.Size(885, 882)
        Me.layoutLoadPlot.TabIndex = 0
        '
        'Label14
        '
        Me.Label14.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(4, 7)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(102, 17)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "WQ Parameter"
        '
        'cboLoadVar
        '
        Me.cboLoadVar.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cboLoadVar.FormattingEnabled = True
        Me.cboLoadVar.Location = New System.Drawing.Point(124, 4)
        Me.cboLoadVar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboLoadVar.Name = "cboLoadVar"
        Me.cboLoadVar.Size = New System.Drawing.Size(227, 24)
        Me.cboLoadVar.TabIndex = 2
        '
        'zgvWQPLoad
        '
        Me.layoutLoadPlot.SetColumnSpan(Me.zgvWQPLoad, 2)
        Me.zgvWQPLoad.Cursor = System.Windows.Forms.Cursors.Default
        Me.zgvWQPLoad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvWQPLoad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.zgvWQPLoad.Location = New System.Drawing.Point(5, 37)
        Me.zgvWQPLoad.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvWQPLoad.Name = "zgvWQPLoad"
        Me.zgvWQPLoad.ScrollGrace = 0R
        Me.zgvWQPLoad.ScrollMaxX = 0R
        Me.zgvWQPLoad.ScrollMaxY = 0R
        Me.zgvWQPLoad.ScrollMaxY2 = 0R
        Me.zgvWQPLoad.ScrollMinX = 0R
        Me.zgvWQPLoad.ScrollMinY = 0R
        Me.zgvWQPLoad.ScrollMinY2 = 0R
        Me.zgvWQPLoad.Size = New System.Drawing.Size(875, 261)
        Me.zgvWQPLoad.TabIndex = 3
        Me.zgvWQPLoad.UseExtendedPrintDialog = True
        '
        'zgvWQPLoad1
        '
        Me.layoutLoadPlot.SetColumnSpan(Me.zgvWQPLoad1, 2)
        Me.zgvWQPLoad1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvWQPLoad1.Location = New System.Drawing.Point(5, 308)
        Me.zgvWQPLoad1.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvWQPLoad1.Name = "zgvWQPLoad1"
        Me.zgvWQPLoad1.ScrollGrace = 0R
        Me.zgvWQPLoad1.ScrollMaxX = 0R
        Me.zgvWQPLoad1.ScrollMaxY = 0R
        Me.zgvWQPLoad1.ScrollMaxY2 = 0R
        Me.zgvWQPLoad1.ScrollMinX = 0R
        Me.zgvWQPLoad1.ScrollMinY = 0R
        Me.zgvWQPLoad1.ScrollMinY2 = 0R
        Me.zgvWQPLoad1.Size = New System.Drawing.Size(875, 293)
        Me.zgvWQPLoad1.TabIndex = 4
        Me.zgvWQPLoad1.UseExtendedPrintDialog = True
        '
        'zgvWQPLoad2
        '
        Me.layoutLoadPlot.SetColumnSpan(Me.zgvWQPLoad2, 2)
        Me.zgvWQPLoad2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvWQPLoad2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.zgvWQPLoad2.Location = New System.Drawing.Point(5, 611)
        Me.zgvWQPLoad2.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvWQPLoad2.Name = "zgvWQPLoad2"
        Me.zgvWQPLoad2.ScrollGrace = 0R
        Me.zgvWQPLoad2.ScrollMaxX = 0R
        Me.zgvWQPLoad2.ScrollMaxY = 0R
        Me.zgvWQPLoad2.ScrollMaxY2 = 0R
        Me.zgvWQPLoad2.ScrollMinX = 0R
        Me.zgvWQPLoad2.ScrollMinY = 0R
        Me.zgvWQPLoad2.ScrollMinY2 = 0R
        Me.zgvWQPLoad2.Size = New System.Drawing.Size(875, 254)
        Me.zgvWQPLoad2.TabIndex = 5
        Me.zgvWQPLoad2.UseExtendedPrintDialog = True
        '
        'tabPageLoadest
        '
        Me.tabPageLoadest.Controls.Add(Me.splitLoadest)
        Me.tabPageLoadest.Location = New System.Drawing.Point(4, 25)
        Me.tabPageLoadest.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageLoadest.Name = "tabPageLoadest"
        Me.tabPageLoadest.Size = New System.Drawing.Size(1713, 888)
        Me.tabPageLoadest.TabIndex = 5
        Me.tabPageLoadest.Text = "Loadest Comparison"
        Me.tabPageLoadest.UseVisualStyleBackColor = True
        '
        'splitLoadest
        '
        Me.splitLoadest.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.splitLoadest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitLoadest.Location = New System.Drawing.Point(0, 0)
        Me.splitLoadest.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.splitLoadest.Name = "splitLoadest"
        '
        'splitLoadest.Panel1
        '
        Me.splitLoadest.Panel1.Controls.Add(Me.splitLoadestLeft)
        '
        'splitLoadest.Panel2
        '
        Me.splitLoadest.Panel2.Controls.Add(Me.layoutLoadestPlot)
        Me.splitLoadest.Size = New System.Drawing.Size(1713, 888)
        Me.splitLoadest.SplitterDistance = 831
        Me.splitLoadest.SplitterWidth = 5
        Me.splitLoadest.TabIndex = 1
        '
        'splitLoadestLeft
        '
        Me.splitLoadestLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitLoadestLeft.Location = New System.Drawing.Point(0, 0)
        Me.splitLoadestLeft.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.splitLoadestLeft.Name = "splitLoadestLeft"
        Me.splitLoadestLeft.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitLoadestLeft.Panel1
        '
        Me.splitLoadestLeft.Panel1.Controls.Add(Me.TableLayoutPanel2)
        '
        'splitLoadestLeft.Panel2
        '
        Me.splitLoadestLeft.Panel2.Controls.Add(Me.TableLayoutPanel3)
        Me.splitLoadestLeft.Size = New System.Drawing.Size(829, 886)
        Me.splitLoadestLeft.SplitterDistance = 447
        Me.splitLoadestLeft.SplitterWidth = 5
        Me.splitLoadestLeft.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.dgvLoadest, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label17, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(829, 447)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'dgvLoadest
        '
        Me.dgvLoadest.AllowUserToAddRows = False
        Me.dgvLoadest.AllowUserToDeleteRows = False
        Me.dgvLoadest.AllowUserToResizeRows = False
        Me.dgvLoadest.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvLoadest.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLoadest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLoadest.Location = New System.Drawing.Point(4, 47)
        Me.dgvLoadest.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvLoadest.Name = "dgvLoadest"
        Me.dgvLoadest.RowHeadersWidth = 5
        Me.dgvLoadest.Size = New System.Drawing.Size(821, 396)
        Me.dgvLoadest.TabIndex = 0
        '
        'Label17
        '
        Me.Label17.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(4, 13)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(821, 17)
        Me.Label17.TabIndex = 1
        Me.Label17.Text = "Daily USGS Loadest and LSPC Simulated Loads"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.dgvLoadestStats, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label18, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(829, 434)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'dgvLoadestStats
        '
        Me.dgvLoadestStats.AllowUserToAddRows = False
        Me.dgvLoadestStats.AllowUserToDeleteRows = False
        Me.dgvLoadestStats.AllowUserToResizeRows = False
        Me.dgvLoadestStats.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvLoadestStats.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLoadestStats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLoadestStats.Location = New System.Drawing.Point(4, 47)
        Me.dgvLoadestStats.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvLoadestStats.Name = "dgvLoadestStats"
        Me.dgvLoadestStats.RowHeadersWidth = 5
        Me.dgvLoadestStats.Size = New System.Drawing.Size(821, 383)
        Me.dgvLoadestStats.TabIndex = 0
        '
        'Label18
        '
        Me.Label18.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(4, 13)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(821, 17)
        Me.Label18.TabIndex = 1
        Me.Label18.Text = "USGS Loadest and LSPC Simulated Load Statistics"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'layoutLoadestPlot
        '
        Me.layoutLoadestPlot.ColumnCount = 1
        Me.layoutLoadestPlot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutLoadestPlot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.layoutLoadestPlot.Controls.Add(Me.TableLayoutPanel4, 0, 0)
        Me.layoutLoadestPlot.Controls.Add(Me.zgvScat, 0, 1)
        Me.layoutLoadestPlot.Controls.Add(Me.zgvLDC, 0, 2)
        Me.layoutLoadestPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutLoadestPlot.Location = New System.Drawing.Point(0, 0)
        Me.layoutLoadestPlot.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.layoutLoadestPlot.Name = "layoutLoadestPlot"
        Me.layoutLoadestPlot.RowCount = 3
        Me.layoutLoadestPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 49.0!))
        Me.layoutLoadestPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 48.03922!))
        Me.layoutLoadestPlot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 51.96078!))
        Me.layoutLoadestPlot.Size = New System.Drawing.Size(875, 886)
        Me.layoutLoadestPlot.TabIndex = 0
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.cboLoadestVar, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Label19, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(4, 4)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(867, 41)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'cboLoadestVar
        '
        Me.cboLoadestVar.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cboLoadestVar.FormattingEnabled = True
        Me.cboLoadestVar.Location = New System.Drawing.Point(124, 9)
        Me.cboLoadestVar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboLoadestVar.Name = "cboLoadestVar"
        Me.cboLoadestVar.Size = New System.Drawing.Size(237, 24)
        Me.cboLoadestVar.TabIndex = 0
        '
        'Label19
        '
        Me.Label19.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(4, 13)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(102, 17)
        Me.Label19.TabIndex = 1
        Me.Label19.Text = "WQ Parameter"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'zgvScat
        '
        Me.zgvScat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvScat.Location = New System.Drawing.Point(5, 54)
        Me.zgvScat.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvScat.Name = "zgvScat"
        Me.zgvScat.ScrollGrace = 0R
        Me.zgvScat.ScrollMaxX = 0R
        Me.zgvScat.ScrollMaxY = 0R
        Me.zgvScat.ScrollMaxY2 = 0R
        Me.zgvScat.ScrollMinX = 0R
        Me.zgvScat.ScrollMinY = 0R
        Me.zgvScat.ScrollMinY2 = 0R
        Me.zgvScat.Size = New System.Drawing.Size(865, 392)
        Me.zgvScat.TabIndex = 1
        Me.zgvScat.UseExtendedPrintDialog = True
        '
        'zgvLDC
        '
        Me.zgvLDC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgvLDC.Location = New System.Drawing.Point(5, 456)
        Me.zgvLDC.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.zgvLDC.Name = "zgvLDC"
        Me.zgvLDC.ScrollGrace = 0R
        Me.zgvLDC.ScrollMaxX = 0R
        Me.zgvLDC.ScrollMaxY = 0R
        Me.zgvLDC.ScrollMaxY2 = 0R
        Me.zgvLDC.ScrollMinX = 0R
        Me.zgvLDC.ScrollMinY = 0R
        Me.zgvLDC.ScrollMinY2 = 0R
        Me.zgvLDC.Size = New System.Drawing.Size(865, 425)
        Me.zgvLDC.TabIndex = 2
        Me.zgvLDC.UseExtendedPrintDialog = True
        '
        'tabPageLUsum
        '
        Me.tabPageLUsum.Controls.Add(Me.TableLayoutPanel5)
        Me.tabPageLUsum.Location = New System.Drawing.Point(4, 25)
        Me.tabPageLUsum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageLUsum.Name = "tabPageLUsum"
        Me.tabPageLUsum.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageLUsum.Size = New System.Drawing.Size(1713, 888)
        Me.tabPageLUsum.TabIndex = 6
        Me.tabPageLUsum.Text = "Landuse Summary"
        Me.tabPageLUsum.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.dgvLUsum, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.TableLayoutPanel8, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(4, 4)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 49.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(1705, 880)
        Me.TableLayoutPanel5.TabIndex = 0
        '
        'dgvLUsum
        '
        Me.dgvLUsum.AllowUserToAddRows = False
        Me.dgvLUsum.AllowUserToDeleteRows = False
        Me.dgvLUsum.AllowUserToResizeRows = False
        Me.dgvLUsum.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvLUsum.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLUsum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLUsum.Location = New System.Drawing.Point(4, 53)
        Me.dgvLUsum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvLUsum.Name = "dgvLUsum"
        Me.dgvLUsum.RowHeadersWidth = 5
        Me.dgvLUsum.Size = New System.Drawing.Size(1697, 823)
        Me.dgvLUsum.TabIndex = 0
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 2
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 173.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.chkShowHydLU, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.lblLUsum, 1, 0)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(4, 4)
        Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 1
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(1697, 41)
        Me.TableLayoutPanel8.TabIndex = 1
        '
        'chkShowHydLU
        '
        Me.chkShowHydLU.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkShowHydLU.AutoSize = True
        Me.chkShowHydLU.Checked = True
        Me.chkShowHydLU.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowHydLU.Location = New System.Drawing.Point(4, 10)
        Me.chkShowHydLU.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkShowHydLU.Name = "chkShowHydLU"
        Me.chkShowHydLU.Size = New System.Drawing.Size(132, 21)
        Me.chkShowHydLU.TabIndex = 0
        Me.chkShowHydLU.Text = "Show Hydrology"
        Me.chkShowHydLU.UseVisualStyleBackColor = True
        '
        'lblLUsum
        '
        Me.lblLUsum.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLUsum.AutoSize = True
        Me.lblLUsum.Location = New System.Drawing.Point(177, 12)
        Me.lblLUsum.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLUsum.Name = "lblLUsum"
        Me.lblLUsum.Size = New System.Drawing.Size(1516, 17)
        Me.lblLUsum.TabIndex = 1
        Me.lblLUsum.Text = "Landuse Load Summary"
        Me.lblLUsum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabPageRCHsum
        '
        Me.tabPageRCHsum.Controls.Add(Me.TableLayoutPanel6)
        Me.tabPageRCHsum.Location = New System.Drawing.Point(4, 25)
        Me.tabPageRCHsum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageRCHsum.Name = "tabPageRCHsum"
        Me.tabPageRCHsum.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tabPageRCHsum.Size = New System.Drawing.Size(1713, 888)
        Me.tabPageRCHsum.TabIndex = 7
        Me.tabPageRCHsum.Text = "Stream Summary"
        Me.tabPageRCHsum.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.dgvRCHsum, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TableLayoutPanel7, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(4, 4)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 49.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(1705, 880)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'dgvRCHsum
        '
        Me.dgvRCHsum.AllowUserToAddRows = False
        Me.dgvRCHsum.AllowUserToDeleteRows = False
        Me.dgvRCHsum.AllowUserToResizeRows = False
        Me.dgvRCHsum.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvRCHsum.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRCHsum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRCHsum.Location = New System.Drawing.Point(4, 53)
        Me.dgvRCHsum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgvRCHsum.Name = "dgvRCHsum"
        Me.dgvRCHsum.ReadOnly = True
        Me.dgvRCHsum.RowHeadersWidth = 5
        Me.dgvRCHsum.Size = New System.Drawing.Size(1697, 823)
        Me.dgvRCHsum.TabIndex = 0
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 164.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.chkShowHyd, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.lblRCHsum, 1, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(4, 4)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(1697, 41)
        Me.TableLayoutPanel7.TabIndex = 1
        '
        'chkShowHyd
        '
        Me.chkShowHyd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkShowHyd.AutoSize = True
        Me.chkShowHyd.Checked = True
        Me.chkShowHyd.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowHyd.Location = New System.Drawing.Point(4, 10)
        Me.chkShowHyd.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkShowHyd.Name = "chkShowHyd"
        Me.chkShowHyd.Size = New System.Drawing.Size(132, 21)
        Me.chkShowHyd.TabIndex = 0
        Me.chkShowHyd.Text = "Show Hydrology"
        Me.chkShowHyd.UseVisualStyleBackColor = True
        '
        'lblRCHsum
        '
        Me.lblRCHsum.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRCHsum.AutoSize = True
        Me.lblRCHsum.Location = New System.Drawing.Point(168, 12)
        Me.lblRCHsum.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRCHsum.Name = "lblRCHsum"
        Me.lblRCHsum.Size = New System.Drawing.Size(1525, 17)
        Me.lblRCHsum.TabIndex = 1
        Me.lblRCHsum.Text = "Summary of Stream Loads"
        Me.lblRCHsum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvTest
        '
        Me.dgvTest.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTest.Location = New System.Drawing.Point(73, 51)
        Me.dgvTest.Name = "dgvTest"
        Me.dgvTest.RowHeadersWidth = 51
        Me.dgvTest.Size = New System.Drawing.Size(51, 38)
        Me.dgvTest.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Size = New System.Drawing.Size(150, 100)
        Me.SplitContainer1.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 100)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'grpConc
        '
        Me.grpConc.Location = New System.Drawing.Point(0, 0)
        Me.grpConc.Name = "grpConc"
        Me.grpConc.Size = New System.Drawing.Size(200, 100)
        Me.grpConc.TabIndex = 0
        Me.grpConc.TabStop = False
        '
        'frmCalibWQ
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1729, 981)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.statusStrip)
        Me.Controls.Add(Me.mainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mainMenu
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "frmCalibWQ"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LSPC Water Quality Calibration"
        Me.mainMenu.ResumeLayout(False)
        Me.mainMenu.PerformLayout()
        Me.statusStrip.ResumeLayout(False)
        Me.statusStrip.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tabWQ.ResumeLayout(False)
        Me.tabPageData.ResumeLayout(False)
        Me.layoutData.ResumeLayout(False)
        Me.layoutData.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.TableLayoutPanel9.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.TableLayoutPanel10.ResumeLayout(False)
        Me.TableLayoutPanel10.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dgvView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.TableLayoutPanel11.ResumeLayout(False)
        Me.TableLayoutPanel11.PerformLayout()
        Me.tabPageObsWQ.ResumeLayout(False)
        Me.layoutObs.ResumeLayout(False)
        CType(Me.dgvObsWQ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPageSimWQ.ResumeLayout(False)
        CType(Me.dgvOutPut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPageConcStat.ResumeLayout(False)
        Me.splitCompare.Panel1.ResumeLayout(False)
        Me.splitCompare.Panel2.ResumeLayout(False)
        Me.splitCompare.ResumeLayout(False)
        Me.splitConc.Panel1.ResumeLayout(False)
        Me.splitConc.Panel2.ResumeLayout(False)
        Me.splitConc.ResumeLayout(False)
        Me.layOutConc.ResumeLayout(False)
        Me.layOutConc.PerformLayout()
        CType(Me.dgvConc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutWQstats.ResumeLayout(False)
        Me.layoutWQstats.PerformLayout()
        CType(Me.dgvWQstats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutWQplot.ResumeLayout(False)
        Me.layoutWQplot.PerformLayout()
        Me.tabPageLoadStat.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.splitLoad.Panel1.ResumeLayout(False)
        Me.splitLoad.Panel2.ResumeLayout(False)
        Me.splitLoad.ResumeLayout(False)
        Me.layoutLoadCompare.ResumeLayout(False)
        Me.layoutLoadCompare.PerformLayout()
        CType(Me.dgvLoad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutLoadStat.ResumeLayout(False)
        Me.layoutLoadStat.PerformLayout()
        CType(Me.dgvWQLoadStats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutLoadPlot.ResumeLayout(False)
        Me.layoutLoadPlot.PerformLayout()
        Me.tabPageLoadest.ResumeLayout(False)
        Me.splitLoadest.Panel1.ResumeLayout(False)
        Me.splitLoadest.Panel2.ResumeLayout(False)
        Me.splitLoadest.ResumeLayout(False)
        Me.splitLoadestLeft.Panel1.ResumeLayout(False)
        Me.splitLoadestLeft.Panel2.ResumeLayout(False)
        Me.splitLoadestLeft.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.dgvLoadest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.dgvLoadestStats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutLoadestPlot.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.tabPageLUsum.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        CType(Me.dgvLUsum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.tabPageRCHsum.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        CType(Me.dgvRCHsum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        CType(Me.dgvTest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.FrmLSPCBasinsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
