' The form layout of frmLSPCBasins (its designer file holds only the control declarations).
Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cboReach = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tabWCS = New System.Windows.Forms.TabControl()
        Me.TabSubbasin = New System.Windows.Forms.TabPage()
        Me.TabSoilLULC = New System.Windows.Forms.TabPage()
        Me.TableLayoutSoilLULC = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutBasin = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.lblOutput = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TabLSPCTable = New System.Windows.Forms.TabPage()
        Me.dgvSoils = New System.Windows.Forms.DataGridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlSoils = New System.Windows.Forms.Panel()
        Me.pnlReach = New System.Windows.Forms.Panel()
        Me.dgvReach = New System.Windows.Forms.DataGridView()
        Me.pnlBasins = New System.Windows.Forms.Panel()
        Me.dgvBasins = New System.Windows.Forms.DataGridView()
        Me.DataGridView3 = New System.Windows.Forms.DataGridView()
        Me.pnlLULC = New System.Windows.Forms.Panel()
        Me.dgvLULC = New System.Windows.Forms.DataGridView()
        Me.pnlWatershed = New System.Windows.Forms.Panel()
        Me.dgvWatershed = New System.Windows.Forms.DataGridView()
        Me.pnlLanduseCode = New System.Windows.Forms.Panel()
        Me.dgvLanduseCode = New System.Windows.Forms.DataGridView()
        Me.loutMain = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlPCS = New System.Windows.Forms.Panel()
        Me.dgvPCS = New System.Windows.Forms.DataGridView()
        Me.pnlDMR = New System.Windows.Forms.Panel()
        Me.dgvDMR = New System.Windows.Forms.DataGridView()
        Me.pnlFtable = New System.Windows.Forms.Panel()
        Me.dgvFTable = New System.Windows.Forms.DataGridView()
        Me.TabPCS = New System.Windows.Forms.TabPage()
        Me.TabWeather = New System.Windows.Forms.TabPage()
        Me.lOutBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.layoutPCS = New System.Windows.Forms.TableLayoutPanel()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.cboPCSLayer = New System.Windows.Forms.ComboBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.cboNPDESField = New System.Windows.Forms.ComboBox()
        Me.cboFacNameField = New System.Windows.Forms.ComboBox()
        Me.chkActiveOnly = New System.Windows.Forms.CheckBox()
        Me.cboActiveField = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.layoutWeather = New System.Windows.Forms.TableLayoutPanel()
        Me.fraMetStations = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboMetStations = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.optNCDC = New System.Windows.Forms.RadioButton()
        Me.optNLDAS = New System.Windows.Forms.RadioButton()
        Me.cmdAssign = New System.Windows.Forms.Button()
        Me.cboNLDASgage = New System.Windows.Forms.ComboBox()
        Me.dgvMet = New System.Windows.Forms.DataGridView()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtWidB = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtWidA = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtDepB = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtDepA = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlWeaTable = New System.Windows.Forms.Panel()
        Me.loutWeaTable = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvWeaStruct = New System.Windows.Forms.DataGridView()
        Me.dgvWeaCombo = New System.Windows.Forms.DataGridView()
        Me.dgvWeaFile = New System.Windows.Forms.DataGridView()
        Me.pnlWeaMap = New System.Windows.Forms.Panel()
        Me.dgvWeaMap = New System.Windows.Forms.DataGridView()
        Me.pnlWQ = New System.Windows.Forms.Panel()
        Me.dgvWQParm = New System.Windows.Forms.DataGridView()
        Me.pnlEMC = New System.Windows.Forms.Panel()
        Me.dgvEMC = New System.Windows.Forms.DataGridView()
        Me.TabWQ = New System.Windows.Forms.TabPage()
        Me.loutEMC = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvDefEMC = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnWriteAirfiles = New System.Windows.Forms.Button()
        Me.TabProject = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewGISReports = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWriteAirFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUploadDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.grpProject = New System.Windows.Forms.GroupBox()
        Me.chkDB = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.btnDB = New System.Windows.Forms.Button()
        Me.txtLSPCdb = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lblWeather = New System.Windows.Forms.Label()
        Me.txtWeaDB = New System.Windows.Forms.TextBox()
        Me.btnWeaDB = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblCalc = New System.Windows.Forms.Label()
        Me.cboLayer = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboUnits = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboDEM = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.mnuHydrology = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWQParam = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.optWDM = New System.Windows.Forms.RadioButton()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.dgvDMRData = New System.Windows.Forms.DataGridView()
        Me.mnuWriteInp = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel13 = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitContainerPCS = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.numYearFrom = New System.Windows.Forms.NumericUpDown()
        Me.numYearTo = New System.Windows.Forms.NumericUpDown()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.chkPS = New System.Windows.Forms.CheckBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtDMRFile = New System.Windows.Forms.TextBox()
        Me.btnPSDMR = New System.Windows.Forms.Button()
        Me.tabCtrlWQ = New System.Windows.Forms.TabControl()
        Me.TabWQParam = New System.Windows.Forms.TabPage()
        Me.layoutWQParam = New System.Windows.Forms.TableLayoutPanel()
        Me.grpModelParam = New System.Windows.Forms.GroupBox()
        Me.grpOtherParam = New System.Windows.Forms.GroupBox()
        Me.TabEMCS = New System.Windows.Forms.TabPage()
        Me.TabWashOff = New System.Windows.Forms.TabPage()
        Me.dgvWQParam = New System.Windows.Forms.DataGridView()
        Me.dgvOtherParam = New System.Windows.Forms.DataGridView()
        Me.grpSelParm = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvDefWashOff = New System.Windows.Forms.DataGridView()
        Me.grpDefPARMS = New System.Windows.Forms.GroupBox()
        Me.dgvWQDefParms = New System.Windows.Forms.DataGridView()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.grpSelected = New System.Windows.Forms.GroupBox()
        Me.dgvSelParm = New System.Windows.Forms.DataGridView()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHowTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtMetDB = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.treeLSPC = New System.Windows.Forms.TreeView()
        Me.btnImportGIS = New System.Windows.Forms.Button()
        Me.chkImportGIS = New System.Windows.Forms.CheckBox()
        Me.mnuCalculate = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtImportGIS = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel12 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.cboRain = New System.Windows.Forms.ComboBox()
        Me.cboWea = New System.Windows.Forms.ComboBox()
        Me.chkSink = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel15 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblLanduseType = New System.Windows.Forms.Label()
        Me.cboLanduse = New System.Windows.Forms.ComboBox()
        Me.lblDefine = New System.Windows.Forms.Label()
        Me.dgvLandMap = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.lblLanduse = New System.Windows.Forms.Label()
        Me.chkLUMAP = New System.Windows.Forms.CheckBox()
        Me.btnLUMAP = New System.Windows.Forms.Button()
        Me.txtLULCMAP = New System.Windows.Forms.TextBox()
        Me.lblProject = New System.Windows.Forms.Label()
        Me.cbo = New System.Windows.Forms.ComboBox()
        Me.dtStartDate = New System.Windows.Forms.DateTimePicker()
        Me.dtEndDate = New System.Windows.Forms.DateTimePicker()
        Me.SuspendLayout()
        Me.GroupBox2.Name = "GroupBox2"
        Me.cboReach.Name = "cboReach"
        Me.Label3.Name = "Label3"
        Me.tabWCS.Name = "tabWCS"
        Me.TabSubbasin.Name = "TabSubbasin"
        Me.TabSoilLULC.Name = "TabSoilLULC"
        Me.TableLayoutSoilLULC.Name = "TableLayoutSoilLULC"
        Me.TableLayoutBasin.Name = "TableLayoutBasin"
        Me.GroupBox4.Name = "GroupBox4"
        Me.lblOutput.Name = "lblOutput"
        Me.TextBox1.Name = "TextBox1"
        Me.GroupBox5.Name = "GroupBox5"
        Me.btnCancel.Name = "btnCancel"
        Me.TabLSPCTable.Name = "TabLSPCTable"
        Me.dgvSoils.Name = "dgvSoils"
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.pnlSoils.Name = "pnlSoils"
        Me.pnlReach.Name = "pnlReach"
        Me.dgvReach.Name = "dgvReach"
        Me.pnlBasins.Name = "pnlBasins"
        Me.dgvBasins.Name = "dgvBasins"
        Me.DataGridView3.Name = "DataGridView3"
        Me.pnlLULC.Name = "pnlLULC"
        Me.dgvLULC.Name = "dgvLULC"
        Me.pnlWatershed.Name = "pnlWatershed"
        Me.dgvWatershed.Name = "dgvWatershed"
        Me.pnlLanduseCode.Name = "pnlLanduseCode"
        Me.dgvLanduseCode.Name = "dgvLanduseCode"
        Me.loutMain.Name = "loutMain"
        Me.pnlPCS.Name = "pnlPCS"
        Me.dgvPCS.Name = "dgvPCS"
        Me.pnlDMR.Name = "pnlDMR"
        Me.dgvDMR.Name = "dgvDMR"
        Me.pnlFtable.Name = "pnlFtable"
        Me.dgvFTable.Name = "dgvFTable"
        Me.TabPCS.Name = "TabPCS"
        Me.TabWeather.Name = "TabWeather"
        Me.lOutBottom.Name = "lOutBottom"
        Me.layoutPCS.Name = "layoutPCS"
        Me.Label30.Name = "Label30"
        Me.Label27.Name = "Label27"
        Me.cboPCSLayer.Name = "cboPCSLayer"
        Me.Label29.Name = "Label29"
        Me.Label28.Name = "Label28"
        Me.cboNPDESField.Name = "cboNPDESField"
        Me.cboFacNameField.Name = "cboFacNameField"
        Me.chkActiveOnly.Name = "chkActiveOnly"
        Me.cboActiveField.Name = "cboActiveField"
        Me.Label36.Name = "Label36"
        Me.layoutWeather.Name = "layoutWeather"
        Me.fraMetStations.Name = "fraMetStations"
        Me.Label6.Name = "Label6"
        Me.cboMetStations.Name = "cboMetStations"
        Me.Label5.Name = "Label5"
        Me.optNCDC.Name = "optNCDC"
        Me.optNLDAS.Name = "optNLDAS"
        Me.cmdAssign.Name = "cmdAssign"
        Me.cboNLDASgage.Name = "cboNLDASgage"
        Me.dgvMet.Name = "dgvMet"
        Me.GroupBox3.Name = "GroupBox3"
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.txtWidB.Name = "txtWidB"
        Me.Label8.Name = "Label8"
        Me.txtWidA.Name = "txtWidA"
        Me.Label10.Name = "Label10"
        Me.Label9.Name = "Label9"
        Me.txtDepB.Name = "txtDepB"
        Me.Label7.Name = "Label7"
        Me.txtDepA.Name = "txtDepA"
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.pnlWeaTable.Name = "pnlWeaTable"
        Me.loutWeaTable.Name = "loutWeaTable"
        Me.dgvWeaStruct.Name = "dgvWeaStruct"
        Me.dgvWeaCombo.Name = "dgvWeaCombo"
        Me.dgvWeaFile.Name = "dgvWeaFile"
        Me.pnlWeaMap.Name = "pnlWeaMap"
        Me.dgvWeaMap.Name = "dgvWeaMap"
        Me.pnlWQ.Name = "pnlWQ"
        Me.dgvWQParm.Name = "dgvWQParm"
        Me.pnlEMC.Name = "pnlEMC"
        Me.dgvEMC.Name = "dgvEMC"
        Me.TabWQ.Name = "TabWQ"
        Me.loutEMC.Name = "loutEMC"
        Me.dgvDefEMC.Name = "dgvDefEMC"
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.btnWriteAirfiles.Name = "btnWriteAirfiles"
        Me.TabProject.Name = "TabProject"
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.mnuMain.Name = "mnuMain"
        Me.mnuProject.Name = "mnuProject"
        Me.mnuViewGISReports.Name = "mnuViewGISReports"
        Me.mnuWriteAirFile.Name = "mnuWriteAirFile"
        Me.mnuUploadDB.Name = "mnuUploadDB"
        Me.grpProject.Name = "grpProject"
        Me.chkDB.Name = "chkDB"
        Me.Label14.Name = "Label14"
        Me.btnDB.Name = "btnDB"
        Me.txtLSPCdb.Name = "txtLSPCdb"
        Me.Label15.Name = "Label15"
        Me.lblWeather.Name = "lblWeather"
        Me.txtWeaDB.Name = "txtWeaDB"
        Me.btnWeaDB.Name = "btnWeaDB"
        Me.Label11.Name = "Label11"
        Me.Label24.Name = "Label24"
        Me.Label25.Name = "Label25"
        Me.GroupBox1.Name = "GroupBox1"
        Me.lblCalc.Name = "lblCalc"
        Me.cboLayer.Name = "cboLayer"
        Me.Label1.Name = "Label1"
        Me.cboUnits.Name = "cboUnits"
        Me.Label4.Name = "Label4"
        Me.cboDEM.Name = "cboDEM"
        Me.Label2.Name = "Label2"
        Me.mnuHydrology.Name = "mnuHydrology"
        Me.mnuWQParam.Name = "mnuWQParam"
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.Label26.Name = "Label26"
        Me.optWDM.Name = "optWDM"
        Me.GroupBox6.Name = "GroupBox6"
        Me.dgvDMRData.Name = "dgvDMRData"
        Me.mnuWriteInp.Name = "mnuWriteInp"
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.TableLayoutPanel13.Name = "TableLayoutPanel13"
        Me.SplitContainerPCS.Name = "SplitContainerPCS"
        Me.TableLayoutPanel14.Name = "TableLayoutPanel14"
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox9.Name = "GroupBox9"
        Me.Label20.Name = "Label20"
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.Label22.Name = "Label22"
        Me.numYearFrom.Name = "numYearFrom"
        Me.numYearTo.Name = "numYearTo"
        Me.Label23.Name = "Label23"
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.chkPS.Name = "chkPS"
        Me.Label32.Name = "Label32"
        Me.txtDMRFile.Name = "txtDMRFile"
        Me.btnPSDMR.Name = "btnPSDMR"
        Me.tabCtrlWQ.Name = "tabCtrlWQ"
        Me.TabWQParam.Name = "TabWQParam"
        Me.layoutWQParam.Name = "layoutWQParam"
        Me.grpModelParam.Name = "grpModelParam"
        Me.grpOtherParam.Name = "grpOtherParam"
        Me.TabEMCS.Name = "TabEMCS"
        Me.TabWashOff.Name = "TabWashOff"
        Me.dgvWQParam.Name = "dgvWQParam"
        Me.dgvOtherParam.Name = "dgvOtherParam"
        Me.grpSelParm.Name = "grpSelParm"
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.dgvDefWashOff.Name = "dgvDefWashOff"
        Me.grpDefPARMS.Name = "grpDefPARMS"
        Me.dgvWQDefParms.Name = "dgvWQDefParms"
        Me.btnAdd.Name = "btnAdd"
        Me.grpSelected.Name = "grpSelected"
        Me.dgvSelParm.Name = "dgvSelParm"
        Me.btnDelete.Name = "btnDelete"
        Me.Label33.Name = "Label33"
        Me.Label34.Name = "Label34"
        Me.Label35.Name = "Label35"
        Me.Label37.Name = "Label37"
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuManual.Name = "mnuManual"
        Me.mnuHowTo.Name = "mnuHowTo"
        Me.Label13.Name = "Label13"
        Me.txtMetDB.Name = "txtMetDB"
        Me.Label19.Name = "Label19"
        Me.treeLSPC.Name = "treeLSPC"
        Me.btnImportGIS.Name = "btnImportGIS"
        Me.chkImportGIS.Name = "chkImportGIS"
        Me.mnuCalculate.Name = "mnuCalculate"
        Me.txtImportGIS.Name = "txtImportGIS"
        Me.Label21.Name = "Label21"
        Me.TableLayoutPanel12.Name = "TableLayoutPanel12"
        Me.Label31.Name = "Label31"
        Me.Label38.Name = "Label38"
        Me.cboRain.Name = "cboRain"
        Me.cboWea.Name = "cboWea"
        Me.chkSink.Name = "chkSink"
        Me.TableLayoutPanel15.Name = "TableLayoutPanel15"
        Me.lblLanduseType.Name = "lblLanduseType"
        Me.cboLanduse.Name = "cboLanduse"
        Me.lblDefine.Name = "lblDefine"
        Me.dgvLandMap.Name = "dgvLandMap"
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.Label12.Name = "Label12"
        Me.ComboBox1.Name = "ComboBox1"
        Me.lblLanduse.Name = "lblLanduse"
        Me.chkLUMAP.Name = "chkLUMAP"
        Me.btnLUMAP.Name = "btnLUMAP"
        Me.txtLULCMAP.Name = "txtLULCMAP"
        Me.lblProject.Name = "lblProject"
        Me.cbo.Name = "cbo"
        Me.dtStartDate.Name = "dtStartDate"
        Me.dtEndDate.Name = "dtEndDate"
        'mnuMain
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProject, Me.mnuHydrology, Me.mnuWQParam, Me.mnuCalculate, Me.mnuWriteAirFile, Me.mnuUploadDB, Me.mnuWriteInp, Me.mnuViewGISReports, Me.mnuAbout})
        Me.mnuAbout.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuManual, Me.mnuHowTo})
        'loutMain
        Me.loutMain.ColumnCount = 1
        Me.loutMain.RowCount = 2
        Me.loutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.loutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.loutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.loutMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabWCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.loutMain.Controls.Add(Me.tabWCS, 0, 0)
        Me.lOutBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.loutMain.Controls.Add(Me.lOutBottom, 0, 1)
        Me.lOutBottom.AutoSize = True
        Me.lOutBottom.ColumnCount = 1
        Me.lOutBottom.RowCount = 1
        Me.lOutBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.lOutBottom.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.lOutBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDefine.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDefine.AutoSize = True
        Me.lOutBottom.Controls.Add(Me.lblDefine, 0, 0)
        Me.tabWCS.TabPages.Add(Me.TabProject)
        Me.tabWCS.TabPages.Add(Me.TabSubbasin)
        Me.tabWCS.TabPages.Add(Me.TabSoilLULC)
        Me.tabWCS.TabPages.Add(Me.TabPCS)
        Me.tabWCS.TabPages.Add(Me.TabWeather)
        Me.tabWCS.TabPages.Add(Me.TabWQ)
        Me.tabWCS.TabPages.Add(Me.TabLSPCTable)
        'TabProject
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabProject.Controls.Add(Me.TableLayoutPanel3)
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.RowCount = 8
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.grpProject, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel1, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel2, 0, 2)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel4, 0, 3)
        Me.TableLayoutPanel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel15, 0, 4)
        Me.TableLayoutPanel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel12, 0, 5)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.GroupBox9, 0, 6)
        Me.grpProject.AutoSize = True
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel15.AutoSize = True
        Me.TableLayoutPanel12.AutoSize = True
        Me.grpProject.Text = "LSPC Project"
        Me.grpProject.Size = New System.Drawing.Size(770, 112)
        Me.Label11.Location = New System.Drawing.Point(10, 23)
        Me.Label11.AutoSize = True
        Me.grpProject.Controls.Add(Me.Label11)
        Me.lblProject.Location = New System.Drawing.Point(200, 20)
        Me.lblProject.Size = New System.Drawing.Size(580, 23)
        Me.grpProject.Controls.Add(Me.lblProject)
        Me.Label14.Location = New System.Drawing.Point(10, 51)
        Me.Label14.AutoSize = True
        Me.grpProject.Controls.Add(Me.Label14)
        Me.chkDB.Location = New System.Drawing.Point(200, 48)
        Me.chkDB.Size = New System.Drawing.Size(580, 23)
        Me.grpProject.Controls.Add(Me.chkDB)
        Me.Label15.Location = New System.Drawing.Point(10, 79)
        Me.Label15.AutoSize = True
        Me.grpProject.Controls.Add(Me.Label15)
        Me.txtLSPCdb.Location = New System.Drawing.Point(200, 76)
        Me.txtLSPCdb.Size = New System.Drawing.Size(540, 23)
        Me.grpProject.Controls.Add(Me.txtLSPCdb)
        Me.btnDB.Location = New System.Drawing.Point(750, 75)
        Me.btnDB.Size = New System.Drawing.Size(30, 23)
        Me.grpProject.Controls.Add(Me.btnDB)
        Me.grpProject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpProject.AutoSize = False
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label26.AutoSize = True
        Me.TableLayoutPanel1.Controls.Add(Me.Label26, 0, 0)
        Me.optWDM.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.optWDM.AutoSize = True
        Me.TableLayoutPanel1.Controls.Add(Me.optWDM, 1, 0)
        Me.lblWeather.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblWeather.AutoSize = True
        Me.TableLayoutPanel1.Controls.Add(Me.lblWeather, 0, 1)
        Me.txtWeaDB.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel1.Controls.Add(Me.txtWeaDB, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnWeaDB, 3, 1)
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblWeather, 2)
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkPS.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkPS.AutoSize = True
        Me.TableLayoutPanel2.Controls.Add(Me.chkPS, 0, 0)
        Me.Label32.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label32.AutoSize = True
        Me.TableLayoutPanel2.Controls.Add(Me.Label32, 1, 0)
        Me.txtDMRFile.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel2.Controls.Add(Me.txtDMRFile, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnPSDMR, 3, 0)
        Me.TableLayoutPanel4.ColumnCount = 4
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkImportGIS.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkImportGIS.AutoSize = True
        Me.TableLayoutPanel4.Controls.Add(Me.chkImportGIS, 0, 0)
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label21.AutoSize = True
        Me.TableLayoutPanel4.Controls.Add(Me.Label21, 1, 0)
        Me.txtImportGIS.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel4.Controls.Add(Me.txtImportGIS, 2, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnImportGIS, 3, 0)
        Me.chkLUMAP.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkLUMAP.AutoSize = True
        Me.TableLayoutPanel4.Controls.Add(Me.chkLUMAP, 0, 1)
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label12.AutoSize = True
        Me.TableLayoutPanel4.Controls.Add(Me.Label12, 1, 1)
        Me.txtLULCMAP.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel4.Controls.Add(Me.txtLULCMAP, 2, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.btnLUMAP, 3, 1)
        Me.ComboBox1.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel4.Controls.Add(Me.ComboBox1, 0, 2)
        Me.ComboBox1.Visible = False
        Me.TableLayoutPanel15.ColumnCount = 5
        Me.TableLayoutPanel15.RowCount = 1
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label24.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label24.AutoSize = True
        Me.TableLayoutPanel15.Controls.Add(Me.Label24, 0, 0)
        Me.cboLanduse.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel15.Controls.Add(Me.cboLanduse, 1, 0)
        Me.lblLanduseType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLanduseType.AutoSize = True
        Me.TableLayoutPanel15.Controls.Add(Me.lblLanduseType, 2, 0)
        Me.lblLanduse.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblLanduse.AutoSize = True
        Me.TableLayoutPanel15.Controls.Add(Me.lblLanduse, 3, 0)
        Me.cbo.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel15.Controls.Add(Me.cbo, 4, 0)
        Me.cbo.Visible = False
        Me.cboLanduse.Items.AddRange(New Object() {"NLCD", "FLUCCS", "GLUT", "USER"})
        Me.TableLayoutPanel12.ColumnCount = 5
        Me.TableLayoutPanel12.RowCount = 1
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label31.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label31.AutoSize = True
        Me.TableLayoutPanel12.Controls.Add(Me.Label31, 0, 0)
        Me.cboRain.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel12.Controls.Add(Me.cboRain, 1, 0)
        Me.Label38.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label38.AutoSize = True
        Me.TableLayoutPanel12.Controls.Add(Me.Label38, 2, 0)
        Me.cboWea.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel12.Controls.Add(Me.cboWea, 3, 0)
        Me.chkSink.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkSink.AutoSize = True
        Me.TableLayoutPanel12.Controls.Add(Me.chkSink, 4, 0)
        Me.cboRain.Items.AddRange(New Object() {"NLDAS", "NCDC"})
        Me.cboWea.Items.AddRange(New Object() {"NCDC", "NLDAS"})
        Me.cboLanduse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRain.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDEM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboReach.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPCSLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNPDESField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFacNameField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboActiveField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMetStations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNLDASgage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupBox9.Text = "Simulation Period"
        Me.GroupBox9.Height = 90
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox9.Controls.Add(Me.TableLayoutPanel11)
        Me.TableLayoutPanel11.ColumnCount = 6
        Me.TableLayoutPanel11.RowCount = 2
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label20.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label20.AutoSize = True
        Me.TableLayoutPanel11.Controls.Add(Me.Label20, 0, 0)
        Me.Label22.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label22.AutoSize = True
        Me.TableLayoutPanel11.Controls.Add(Me.Label22, 1, 0)
        Me.numYearFrom.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel11.Controls.Add(Me.numYearFrom, 2, 0)
        Me.Label23.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label23.AutoSize = True
        Me.TableLayoutPanel11.Controls.Add(Me.Label23, 3, 0)
        Me.numYearTo.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel11.Controls.Add(Me.numYearTo, 4, 0)
        Me.Label25.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label25.AutoSize = True
        Me.TableLayoutPanel11.Controls.Add(Me.Label25, 0, 1)
        Me.dtStartDate.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel11.Controls.Add(Me.dtStartDate, 1, 1)
        Me.TableLayoutPanel11.SetColumnSpan(Me.dtStartDate, 2)
        Me.dtEndDate.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel11.Controls.Add(Me.dtEndDate, 3, 1)
        Me.TableLayoutPanel11.SetColumnSpan(Me.dtEndDate, 2)
        Me.dtStartDate.Width = 220
        Me.dtEndDate.Width = 220
        Me.numYearFrom.Minimum = New Decimal(1900)
        Me.numYearFrom.Maximum = New Decimal(2100)
        Me.numYearTo.Minimum = New Decimal(1900)
        Me.numYearTo.Maximum = New Decimal(2100)
        Me.numYearFrom.Value = New Decimal(1900)
        Me.numYearTo.Value = New Decimal(2100)
        Me.dtStartDate.Value = New Date(2000, 1, 1)
        Me.dtEndDate.Value = New Date(2010, 12, 31)
        Me.chkDB.Checked = True
        Me.optWDM.Checked = True
        Me.chkImportGIS.Checked = True
        Me.txtDMRFile.Enabled = False
        Me.btnPSDMR.Enabled = False
        'TabSubbasin
        Me.TableLayoutBasin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabSubbasin.Controls.Add(Me.TableLayoutBasin)
        Me.TableLayoutBasin.ColumnCount = 1
        Me.TableLayoutBasin.RowCount = 5
        Me.TableLayoutBasin.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutBasin.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBasin.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBasin.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBasin.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutBasin.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutBasin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBasin.Controls.Add(Me.GroupBox1, 0, 0)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBasin.Controls.Add(Me.GroupBox2, 0, 1)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBasin.Controls.Add(Me.GroupBox3, 0, 2)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBasin.Controls.Add(Me.GroupBox4, 0, 3)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutBasin.Controls.Add(Me.GroupBox5, 0, 4)
        Me.GroupBox1.Text = "Subbasin Layer"
        Me.GroupBox1.Size = New System.Drawing.Size(760, 148)
        Me.Label1.Location = New System.Drawing.Point(10, 23)
        Me.Label1.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.cboLayer.Location = New System.Drawing.Point(190, 20)
        Me.cboLayer.Width = 300
        Me.GroupBox1.Controls.Add(Me.cboLayer)
        Me.Label2.Location = New System.Drawing.Point(10, 53)
        Me.Label2.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.cboDEM.Location = New System.Drawing.Point(190, 50)
        Me.cboDEM.Width = 300
        Me.GroupBox1.Controls.Add(Me.cboDEM)
        Me.Label4.Location = New System.Drawing.Point(10, 83)
        Me.Label4.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.cboUnits.Location = New System.Drawing.Point(190, 80)
        Me.cboUnits.Width = 300
        Me.GroupBox1.Controls.Add(Me.cboUnits)
        Me.lblCalc.Location = New System.Drawing.Point(10, 113)
        Me.lblCalc.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.lblCalc)
        Me.GroupBox2.Text = "Reach Layer"
        Me.GroupBox2.Size = New System.Drawing.Size(760, 58)
        Me.Label3.Location = New System.Drawing.Point(10, 23)
        Me.Label3.AutoSize = True
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.cboReach.Location = New System.Drawing.Point(190, 20)
        Me.cboReach.Width = 300
        Me.GroupBox2.Controls.Add(Me.cboReach)
        Me.GroupBox3.Text = "Reach Hydraulics (depth = a * area ^ b, width = a * area ^ b)"
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel6)
        Me.GroupBox3.Height = 90
        Me.TableLayoutPanel6.ColumnCount = 4
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label7.AutoSize = True
        Me.TableLayoutPanel6.Controls.Add(Me.Label7, 0, 0)
        Me.txtDepA.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel6.Controls.Add(Me.txtDepA, 1, 0)
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label9.AutoSize = True
        Me.TableLayoutPanel6.Controls.Add(Me.Label9, 2, 0)
        Me.txtDepB.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel6.Controls.Add(Me.txtDepB, 3, 0)
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label8.AutoSize = True
        Me.TableLayoutPanel6.Controls.Add(Me.Label8, 0, 1)
        Me.txtWidA.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel6.Controls.Add(Me.txtWidA, 1, 1)
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label10.AutoSize = True
        Me.TableLayoutPanel6.Controls.Add(Me.Label10, 2, 1)
        Me.txtWidB.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel6.Controls.Add(Me.txtWidB, 3, 1)
        Me.txtDepA.Text = "0.13"
        Me.txtDepB.Text = "0.6"
        Me.txtWidA.Text = "1.29"
        Me.txtWidB.Text = "0.4"
        Me.GroupBox4.Text = "Output"
        Me.GroupBox4.Size = New System.Drawing.Size(760, 150)
        Me.lblOutput.Location = New System.Drawing.Point(10, 18)
        Me.lblOutput.AutoSize = True
        Me.GroupBox4.Controls.Add(Me.lblOutput)
        Me.TextBox1.Multiline = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Location = New System.Drawing.Point(10, 40)
        Me.TextBox1.Size = New System.Drawing.Size(720, 100)
        Me.TextBox1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.GroupBox4.Controls.Add(Me.TextBox1)
        Me.GroupBox5.Text = ""
        Me.GroupBox5.Size = New System.Drawing.Size(760, 58)
        Me.btnCancel.Location = New System.Drawing.Point(10, 20)
        Me.btnCancel.Size = New System.Drawing.Size(120, 25)
        Me.GroupBox5.Controls.Add(Me.btnCancel)
        'TabSoilLULC
        Me.TableLayoutSoilLULC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabSoilLULC.Controls.Add(Me.TableLayoutSoilLULC)
        Me.TableLayoutSoilLULC.ColumnCount = 1
        Me.TableLayoutSoilLULC.RowCount = 1
        Me.TableLayoutSoilLULC.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutSoilLULC.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutSoilLULC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLandMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutSoilLULC.Controls.Add(Me.dgvLandMap, 0, 0)
        Me.dgvLandMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLandMap.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        'TabPCS
        Me.layoutPCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPCS.Controls.Add(Me.layoutPCS)
        Me.layoutPCS.ColumnCount = 1
        Me.layoutPCS.RowCount = 1
        Me.layoutPCS.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.layoutPCS.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.layoutPCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerPCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutPCS.Controls.Add(Me.SplitContainerPCS, 0, 0)
        Me.SplitContainerPCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerPCS.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainerPCS.Panel1.Controls.Add(Me.GroupBox6)
        Me.SplitContainerPCS.Panel2.Controls.Add(Me.GroupBox7)
        Me.SplitContainerPCS.SplitterDistance = 150
        Me.GroupBox6.Text = "Point Source Layer"
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox6.Controls.Add(Me.TableLayoutPanel13)
        Me.TableLayoutPanel13.ColumnCount = 4
        Me.TableLayoutPanel13.RowCount = 3
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel13.AutoSize = True
        Me.Label27.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label27.AutoSize = True
        Me.TableLayoutPanel13.Controls.Add(Me.Label27, 0, 0)
        Me.cboPCSLayer.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel13.Controls.Add(Me.cboPCSLayer, 1, 0)
        Me.Label36.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label36.AutoSize = True
        Me.TableLayoutPanel13.Controls.Add(Me.Label36, 2, 0)
        Me.chkActiveOnly.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkActiveOnly.AutoSize = True
        Me.TableLayoutPanel13.Controls.Add(Me.chkActiveOnly, 3, 0)
        Me.Label28.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label28.AutoSize = True
        Me.TableLayoutPanel13.Controls.Add(Me.Label28, 0, 1)
        Me.cboNPDESField.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel13.Controls.Add(Me.cboNPDESField, 1, 1)
        Me.Label30.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label30.AutoSize = True
        Me.TableLayoutPanel13.Controls.Add(Me.Label30, 2, 1)
        Me.cboActiveField.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel13.Controls.Add(Me.cboActiveField, 3, 1)
        Me.Label29.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label29.AutoSize = True
        Me.TableLayoutPanel13.Controls.Add(Me.Label29, 0, 2)
        Me.cboFacNameField.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel13.Controls.Add(Me.cboFacNameField, 1, 2)
        Me.GroupBox7.Text = "DMR Data"
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox7.Controls.Add(Me.TableLayoutPanel14)
        Me.TableLayoutPanel14.ColumnCount = 1
        Me.TableLayoutPanel14.RowCount = 1
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDMRData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel14.Controls.Add(Me.dgvDMRData, 0, 0)
        Me.dgvDMRData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDMRData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        'TabWeather
        Me.layoutWeather.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabWeather.Controls.Add(Me.layoutWeather)
        Me.layoutWeather.ColumnCount = 1
        Me.layoutWeather.RowCount = 2
        Me.layoutWeather.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.layoutWeather.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.layoutWeather.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.layoutWeather.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWeather.Controls.Add(Me.SplitContainer2, 0, 0)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWeather.Controls.Add(Me.TableLayoutPanel9, 0, 1)
        Me.TableLayoutPanel9.AutoSize = True
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer2.Panel1.Controls.Add(Me.fraMetStations)
        Me.SplitContainer2.Panel2.Controls.Add(Me.TableLayoutPanel7)
        Me.fraMetStations.Text = "Weather Stations"
        Me.fraMetStations.Size = New System.Drawing.Size(760, 118)
        Me.Label5.Location = New System.Drawing.Point(10, 23)
        Me.Label5.AutoSize = True
        Me.fraMetStations.Controls.Add(Me.Label5)
        Me.cboMetStations.Location = New System.Drawing.Point(190, 20)
        Me.cboMetStations.Width = 300
        Me.fraMetStations.Controls.Add(Me.cboMetStations)
        Me.Label6.Location = New System.Drawing.Point(10, 53)
        Me.Label6.AutoSize = True
        Me.fraMetStations.Controls.Add(Me.Label6)
        Me.cboNLDASgage.Location = New System.Drawing.Point(190, 50)
        Me.cboNLDASgage.Width = 300
        Me.fraMetStations.Controls.Add(Me.cboNLDASgage)
        Me.optNCDC.Location = New System.Drawing.Point(10, 80)
        Me.optNCDC.AutoSize = True
        Me.fraMetStations.Controls.Add(Me.optNCDC)
        Me.optNLDAS.Location = New System.Drawing.Point(190, 80)
        Me.optNLDAS.AutoSize = True
        Me.fraMetStations.Controls.Add(Me.optNLDAS)
        Me.cmdAssign.Location = New System.Drawing.Point(370, 80)
        Me.cmdAssign.Size = New System.Drawing.Size(120, 25)
        Me.fraMetStations.Controls.Add(Me.cmdAssign)
        Me.fraMetStations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.ColumnCount = 1
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Controls.Add(Me.dgvMet, 0, 0)
        Me.dgvMet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMet.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableLayoutPanel9.ColumnCount = 4
        Me.TableLayoutPanel9.RowCount = 1
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label13.AutoSize = True
        Me.TableLayoutPanel9.Controls.Add(Me.Label13, 0, 0)
        Me.txtMetDB.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel9.Controls.Add(Me.txtMetDB, 1, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.btnWriteAirfiles, 2, 0)
        Me.Label19.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label19.AutoSize = True
        Me.TableLayoutPanel9.Controls.Add(Me.Label19, 3, 0)
        Me.btnWriteAirfiles.AutoSize = True
        Me.btnWriteAirfiles.Enabled = False
        Me.mnuViewGISReports.Enabled = False
        'TabWQ
        Me.tabCtrlWQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabWQ.Controls.Add(Me.tabCtrlWQ)
        Me.tabCtrlWQ.TabPages.Add(Me.TabWQParam)
        Me.tabCtrlWQ.TabPages.Add(Me.TabEMCS)
        Me.tabCtrlWQ.TabPages.Add(Me.TabWashOff)
        Me.layoutWQParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabWQParam.Controls.Add(Me.layoutWQParam)
        Me.layoutWQParam.ColumnCount = 1
        Me.layoutWQParam.RowCount = 3
        Me.layoutWQParam.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.layoutWQParam.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30F))
        Me.layoutWQParam.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30F))
        Me.layoutWQParam.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40F))
        Me.layoutWQParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpModelParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWQParam.Controls.Add(Me.grpModelParam, 0, 0)
        Me.grpOtherParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWQParam.Controls.Add(Me.grpOtherParam, 0, 1)
        Me.grpSelParm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutWQParam.Controls.Add(Me.grpSelParm, 0, 2)
        Me.grpModelParam.Text = "Model Parameters"
        Me.dgvWQParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpModelParam.Controls.Add(Me.dgvWQParam)
        Me.dgvWQParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWQParam.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grpOtherParam.Text = "Other Parameters"
        Me.dgvOtherParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOtherParam.Controls.Add(Me.dgvOtherParam)
        Me.dgvOtherParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOtherParam.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grpSelParm.Text = "Selected Parameters"
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSelParm.Controls.Add(Me.TableLayoutPanel8)
        Me.TableLayoutPanel8.ColumnCount = 3
        Me.TableLayoutPanel8.RowCount = 2
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label33.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label33.AutoSize = True
        Me.TableLayoutPanel8.Controls.Add(Me.Label33, 0, 0)
        Me.Label34.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label34.AutoSize = True
        Me.TableLayoutPanel8.Controls.Add(Me.Label34, 1, 0)
        Me.Label35.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label35.AutoSize = True
        Me.TableLayoutPanel8.Controls.Add(Me.Label35, 2, 0)
        Me.grpDefPARMS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Controls.Add(Me.grpDefPARMS, 0, 1)
        Me.Label37.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label37.AutoSize = True
        Me.TableLayoutPanel8.Controls.Add(Me.Label37, 1, 1)
        Me.grpSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Controls.Add(Me.grpSelected, 2, 1)
        Me.grpDefPARMS.Text = "Default Parameters"
        Me.dgvWQDefParms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDefPARMS.Controls.Add(Me.dgvWQDefParms)
        Me.dgvWQDefParms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWQDefParms.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grpSelected.Text = "Selected"
        Me.dgvSelParm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSelected.Controls.Add(Me.dgvSelParm)
        Me.dgvSelParm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvSelParm.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.btnAdd.Text = ">>"
        Me.btnDelete.Text = "<<"
        Me.btnAdd.Size = New System.Drawing.Size(40, 25)
        Me.btnDelete.Size = New System.Drawing.Size(40, 25)
        Me.TableLayoutPanel8.RowCount = 4
        Me.TableLayoutPanel8.Controls.Add(Me.btnAdd, 1, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.btnDelete, 1, 3)
        Me.TableLayoutPanel8.SetRowSpan(Me.grpDefPARMS, 3)
        Me.TableLayoutPanel8.SetRowSpan(Me.grpSelected, 3)
        Me.btnAdd.Enabled = False
        Me.btnDelete.Enabled = False
        Me.loutEMC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabEMCS.Controls.Add(Me.loutEMC)
        Me.loutEMC.ColumnCount = 1
        Me.loutEMC.RowCount = 1
        Me.loutEMC.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.loutEMC.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.loutEMC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDefEMC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.loutEMC.Controls.Add(Me.dgvDefEMC, 0, 0)
        Me.dgvDefEMC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDefEMC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabWashOff.Controls.Add(Me.TableLayoutPanel10)
        Me.TableLayoutPanel10.ColumnCount = 1
        Me.TableLayoutPanel10.RowCount = 1
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDefWashOff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Controls.Add(Me.dgvDefWashOff, 0, 0)
        Me.dgvDefWashOff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDefWashOff.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        'TabLSPCTable
        Me.TabLSPCTable.Controls.Add(Me.SplitContainer1)
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.SplitContainer1.Panel1.Controls.Add(Me.treeLSPC)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlBasins)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlReach)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlSoils)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlLULC)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlLanduseCode)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlWatershed)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlFtable)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlDMR)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlPCS)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlWeaMap)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlWeaTable)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlWQ)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlEMC)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DataGridView3)
        Me.SplitContainer1.SplitterDistance = 220
        Me.treeLSPC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView3.Visible = False
        Me.pnlBasins.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvBasins.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBasins.Controls.Add(Me.dgvBasins)
        Me.dgvBasins.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvBasins.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlReach.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvReach.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlReach.Controls.Add(Me.dgvReach)
        Me.dgvReach.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvReach.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlSoils.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvSoils.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSoils.Controls.Add(Me.dgvSoils)
        Me.dgvSoils.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvSoils.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlLULC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLULC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLULC.Controls.Add(Me.dgvLULC)
        Me.dgvLULC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLULC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlLanduseCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLanduseCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLanduseCode.Controls.Add(Me.dgvLanduseCode)
        Me.dgvLanduseCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLanduseCode.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlWatershed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWatershed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWatershed.Controls.Add(Me.dgvWatershed)
        Me.dgvWatershed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWatershed.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlFtable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFtable.Controls.Add(Me.dgvFTable)
        Me.dgvFTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlDMR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDMR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDMR.Controls.Add(Me.dgvDMR)
        Me.dgvDMR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDMR.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlPCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPCS.Controls.Add(Me.dgvPCS)
        Me.dgvPCS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPCS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlWeaMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWeaMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWeaMap.Controls.Add(Me.dgvWeaMap)
        Me.dgvWeaMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWeaMap.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlWeaTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWQParm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWQ.Controls.Add(Me.dgvWQParm)
        Me.dgvWQParm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWQParm.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.pnlEMC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvEMC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEMC.Controls.Add(Me.dgvEMC)
        Me.dgvEMC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvEMC.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.loutWeaTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWeaTable.Controls.Add(Me.loutWeaTable)
        Me.loutWeaTable.ColumnCount = 1
        Me.loutWeaTable.RowCount = 3
        Me.loutWeaTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F))
        Me.loutWeaTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33F))
        Me.loutWeaTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33F))
        Me.loutWeaTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 34F))
        Me.loutWeaTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWeaFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.loutWeaTable.Controls.Add(Me.dgvWeaFile, 0, 0)
        Me.dgvWeaStruct.Dock = System.Windows.Forms.DockStyle.Fill
        Me.loutWeaTable.Controls.Add(Me.dgvWeaStruct, 0, 1)
        Me.dgvWeaCombo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.loutWeaTable.Controls.Add(Me.dgvWeaCombo, 0, 2)
        Me.dgvWeaFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWeaFile.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWeaStruct.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWeaStruct.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWeaCombo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWeaCombo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        With Me.treeLSPC.Nodes.Add("WATERSHED", "Watershed")
            .Nodes.Add("SUBBASINS", "Subbasins")
            .Nodes.Add("REACHES", "Reaches")
            .Nodes.Add("SOILMAPPING", "Soil Mapping")
            .Nodes.Add("LANDUSE", "Land Use")
            .Nodes.Add("LANDUSECODEMD", "Land Use Codes")
            .Nodes.Add("WATERSHEDPHYSICAL", "Watershed Physical")
        End With
        With Me.treeLSPC.Nodes.Add("POINTSOURCES", "Point Sources")
            .Nodes.Add("DISCHARGETABLE", "Discharge Table")
            .Nodes.Add("DMR", "DMR")
            .Nodes.Add("PCSOUTFALL", "PCS Outfalls")
        End With
        With Me.treeLSPC.Nodes.Add("WEATHER", "Weather")
            .Nodes.Add("WEATHERMAPPING", "Weather Mapping")
            .Nodes.Add("WEATHERTABLES", "Weather Tables")
        End With
        With Me.treeLSPC.Nodes.Add("WATERQUALITY", "Water Quality")
            .Nodes.Add("MODELPARAM", "Model Parameters")
            .Nodes.Add("MODELEMC", "Model EMC")
        End With
        Me.mnuProject.Text = "&Create Project"
        Me.mnuHydrology.Text = "&Hydrology"
        Me.mnuWQParam.Text = "&WQ Parameters"
        Me.mnuCalculate.Text = "C&alculate"
        Me.mnuWriteAirFile.Text = "Write &Air Files"
        Me.mnuUploadDB.Text = "&Upload to Database"
        Me.mnuWriteInp.Text = "Write &Input File"
        Me.mnuViewGISReports.Text = "View &GIS Reports"
        Me.mnuAbout.Text = "&Help"
        Me.mnuManual.Text = "LSPC &User Manual"
        Me.mnuHowTo.Text = "&How To"
        Me.lblDefine.Text = ""
        Me.TabProject.Text = "Project"
        Me.TabSubbasin.Text = "Subbasins"
        Me.TabSoilLULC.Text = "Soil/Land Use"
        Me.TabPCS.Text = "Point Sources"
        Me.TabWeather.Text = "Weather"
        Me.TabWQ.Text = "Water Quality"
        Me.TabLSPCTable.Text = "LSPC Tables"
        Me.Label11.Text = "Project file:"
        Me.lblProject.Text = ""
        Me.Label14.Text = "LSPC database:"
        Me.chkDB.Text = "Copy the default database (LSPCDefault.mdb)"
        Me.Label15.Text = "User database (*.mdb):"
        Me.btnDB.Text = "..."
        Me.Label26.Text = "Weather data:"
        Me.optWDM.Text = "WDM file"
        Me.lblWeather.Text = "Weather Database(*.wdm)"
        Me.btnWeaDB.Text = "..."
        Me.chkPS.Text = "Point sources"
        Me.Label32.Text = "DMR data file (*.csv):"
        Me.btnPSDMR.Text = "..."
        Me.chkImportGIS.Text = "Import GIS"
        Me.Label21.Text = "Pre-processed GIS file (*.txt):"
        Me.btnImportGIS.Text = "..."
        Me.chkLUMAP.Text = "Default land use map"
        Me.Label12.Text = "Land use map file (*.txt):"
        Me.btnLUMAP.Text = "..."
        Me.Label24.Text = "Land use classification:"
        Me.lblLanduseType.Text = "Land use type of the GIS file:"
        Me.lblLanduse.Text = ""
        Me.Label31.Text = "Precipitation data:"
        Me.Label38.Text = "Other weather data:"
        Me.chkSink.Text = "Process sinkholes"
        Me.Label20.Text = "Years:"
        Me.Label22.Text = "From"
        Me.Label23.Text = "To"
        Me.Label25.Text = "Dates:"
        Me.Label1.Text = "Subbasin layer:"
        Me.Label2.Text = "Elevation (DEM) layer:"
        Me.Label4.Text = "Elevation units:"
        Me.lblCalc.Text = ""
        Me.Label3.Text = "Reach layer:"
        Me.Label7.Text = "Depth a:"
        Me.Label9.Text = "Depth b:"
        Me.Label8.Text = "Width a:"
        Me.Label10.Text = "Width b:"
        Me.lblOutput.Text = ""
        Me.btnCancel.Text = "Cancel"
        Me.Label27.Text = "Point source layer:"
        Me.Label28.Text = "NPDES ID field:"
        Me.Label29.Text = "Facility name field:"
        Me.Label36.Text = "Active facilities:"
        Me.chkActiveOnly.Text = "Active only"
        Me.Label30.Text = "Active field:"
        Me.Label5.Text = "Weather station layer:"
        Me.Label6.Text = "NLDAS grid layer:"
        Me.optNCDC.Text = "NCDC"
        Me.optNLDAS.Text = "NLDAS"
        Me.cmdAssign.Text = "Assign Stations"
        Me.Label13.Text = "Weather database:"
        Me.btnWriteAirfiles.Text = "Write Air Files"
        Me.Label19.Text = ""
        Me.TabWQParam.Text = "WQ Parameters"
        Me.TabEMCS.Text = "EMCs"
        Me.TabWashOff.Text = "Wash-off"
        Me.Label33.Text = "Available parameters"
        Me.Label34.Text = ""
        Me.Label35.Text = "Parameters of the model"
        Me.Label37.Text = ""
        'frmLSPCBasins
        Me.ClientSize = New System.Drawing.Size(1000, 680)
        Me.Controls.Add(Me.loutMain)
        Me.Controls.Add(Me.mnuMain)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmLSPCBasins"
        Me.Text = "LSPC Project Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
