' Declares the child controls of a Windows Forms window as fields of a partial form class. These
' include tab pages, table-layout panels and split containers that arrange the screen, plus
' DataGridView tables, ZedGraph chart controls, combo boxes, buttons, text boxes, radio buttons, a
' menu strip with its items and a status strip. Every field is declared WithEvents, so handlers in
' the class can bind to them with Handles clauses. Assigning a new control to a field moves those
' bindings to the new control. The Label alias import makes plain Label mean the Windows Forms
' label rather than ZedGraph's own Label type, which would otherwise be ambiguous because both
' namespaces are imported.
Imports System.Data.OleDb
Imports ZedGraph
Imports Label = System.Windows.Forms.Label
Imports atcData
Imports atcUtility
Imports atcWdmVb
Imports MapWinUtility
Imports MapWinGIS
Imports MapWinGeoProc
Imports System.Math
Imports MathNet.Numerics.Statistics
Imports atcMwGisUtility
Imports atcWDM

Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each control field is Friend, reachable from anywhere in the same assembly, except lblStatus
    ''' further down.
    ''' </summary>
    Friend WithEvents tabCtl As TabControl
    Friend WithEvents tabPageData As TabPage
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents tabPageSeries As TabPage
    Friend WithEvents tabPageGraph As TabPage
    Friend WithEvents tabPageAnal As TabPage
    Friend WithEvents statusStrip As StatusStrip
    Friend WithEvents layoutMain As TableLayoutPanel
    Friend WithEvents splitSeries As SplitContainer
    Friend WithEvents dgvSeries As DataGridView
    Friend WithEvents splitMetrics As SplitContainer
    Friend WithEvents dgvIHC As DataGridView
    Friend WithEvents layoutStats As TableLayoutPanel
    ''' <summary>
    ''' Label resolves through the alias import to System.Windows.Forms.Label, so every Label field
    ''' here is a Windows Forms label and not ZedGraph.Label.
    ''' </summary>
    Friend WithEvents Label8 As Label
    Friend WithEvents dgvStats As DataGridView
    Friend WithEvents zGraphSeries As ZedGraph.ZedGraphControl
    Friend WithEvents zGraphCDF As ZedGraph.ZedGraphControl
    Friend WithEvents layoutPlotMetrics As TableLayoutPanel
    Friend WithEvents cboMetric As ComboBox
    Friend WithEvents zgcFlw As ZedGraph.ZedGraphControl
    Friend WithEvents zgcSRO As ZedGraph.ZedGraphControl
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Label11 As Label
    Friend WithEvents layoutLegend As TableLayoutPanel
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents mainMenu As MenuStrip
    Friend WithEvents mnuGenerate As ToolStripMenuItem
    Friend WithEvents mnuReport As ToolStripMenuItem
    Friend WithEvents mnuHelp As ToolStripMenuItem
    Friend WithEvents splitAnalysis As SplitContainer
    Friend WithEvents layoutAnnual As TableLayoutPanel
    Friend WithEvents grpAnnual As GroupBox
    Friend WithEvents dgvAnnual As DataGridView
    Friend WithEvents grpAnnualCorr As GroupBox
    Friend WithEvents zgvAnnQ As ZedGraph.ZedGraphControl
    Friend WithEvents mnuSpatial As ToolStripMenuItem
    Friend WithEvents tabPageSpatial As TabPage
    Friend WithEvents tblLayoutSpatial As TableLayoutPanel
    Friend WithEvents dgvSpatial As DataGridView
    Friend WithEvents btnMap As Button
    Friend WithEvents cboMap As ComboBox
    ''' <summary>
    ''' Declared Public rather than Friend like the other controls, so code in another assembly that
    ''' holds a reference to this form can reach the status label and set its text directly.
    ''' </summary>
    Public WithEvents lblStatus As ToolStripStatusLabel
    Friend WithEvents tabPageAFDC As TabPage
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents dgvAFDC As DataGridView
    Friend WithEvents splAFDC As SplitContainer
    Friend WithEvents zedAFDC As ZedGraph.ZedGraphControl
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents Label18 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents cboAlpha As ComboBox
    Friend WithEvents Label22 As Label
    Friend WithEvents tabPageLUsum As TabPage
    Friend WithEvents TableLayoutPanel7 As TableLayoutPanel
    Friend WithEvents dgvLUsum As DataGridView
    Friend WithEvents tabPageRCHsum As TabPage
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents dgvRCHsum As DataGridView
    Friend WithEvents btnBasin As Button
    Friend WithEvents cboSeriesType As ComboBox
    Friend WithEvents splitPlotSeries As SplitContainer
    Friend WithEvents zGraphSeries2 As ZedGraph.ZedGraphControl
    Friend WithEvents txtSubbasin As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents grpCalibGages As GroupBox
    Friend WithEvents TableLayoutPanel8 As TableLayoutPanel
    Friend WithEvents Label24 As Label
    Friend WithEvents optText As RadioButton
    Friend WithEvents Label10 As Label
    Friend WithEvents txtRatio As TextBox
End Class
