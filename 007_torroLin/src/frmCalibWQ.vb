' Declares the designer-held controls and the per-instance working state of a Windows Forms form
' that is split across partial class files. The state is mostly date-keyed sorted dictionaries,
' DataTables, ZedGraph point lists, curves and panes, and lookup dictionaries. Only the lists, the
' context menu, the two comparison tables and the two string maps are created at construction.
' Every other reference field stays Nothing until code in another part of the class assigns it.
' pMapWin is Shared, so one value serves every open instance of the form.
Imports MapWinUtility
Imports atcUtility
Imports atcData
Imports atcWDM
Imports ZedGraph
Imports MapWinGeoProc

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCalibWQ
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these control fields are WithEvents, assigning a new control to one moves any
    ''' Handles-clause event handlers from the old object to the new one.
    ''' </summary>
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents tabPageLoadest As System.Windows.Forms.TabPage
    Friend WithEvents dgvLoadest As System.Windows.Forms.DataGridView
    Friend WithEvents splitLoadest As System.Windows.Forms.SplitContainer
    Friend WithEvents layoutLoadestPlot As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents splitLoadestLeft As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents dgvLoadestStats As System.Windows.Forms.DataGridView
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cboLoadestVar As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents zgvScat As ZedGraph.ZedGraphControl
    Friend WithEvents zgvLDC As ZedGraph.ZedGraphControl
    Friend WithEvents dgvWQstats As System.Windows.Forms.DataGridView
    Friend WithEvents chkDiffConc As System.Windows.Forms.CheckBox
    Friend WithEvents chkDiffLoad As System.Windows.Forms.CheckBox
    Friend WithEvents tabPageLUsum As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents dgvLUsum As System.Windows.Forms.DataGridView
    Friend WithEvents tabPageRCHsum As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents dgvRCHsum As System.Windows.Forms.DataGridView
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkShowHyd As System.Windows.Forms.CheckBox
    Friend WithEvents lblRCHsum As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkShowHydLU As System.Windows.Forms.CheckBox
    Friend WithEvents lblLUsum As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblTextGage As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel9 As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' As a MaskedTextBox, this control limits typed input to its Mask, so its Text may contain
    ''' literal mask characters as well as what was entered.
    ''' </summary>
    Friend WithEvents txtGage As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents optNWIS As System.Windows.Forms.RadioButton
    Friend WithEvents optText As System.Windows.Forms.RadioButton
    Friend WithEvents txtRatio As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents optWDM As System.Windows.Forms.RadioButton
    Friend WithEvents cboGage As System.Windows.Forms.ComboBox
    Friend WithEvents btnImportNWIS As System.Windows.Forms.Button
    Friend WithEvents btnWDM As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel10 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel11 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblWDMGage As System.Windows.Forms.Label

#Region "Declarations"
    'Data
    Private Shared pMapWin As MapWindow.Interfaces.IMapWin
    ''' <summary>
    ''' These year and date fields are Public, so code outside the form can read and overwrite them
    ''' directly, with no validation.
    ''' </summary>
    Public FromYear As Integer
    Public ToYear As Integer
    ''' <summary>
    ''' Until assigned, these Date fields hold the default Date value and these Doubles hold zero.
    ''' </summary>
    Private BegDate As Date
    Private EndDate As Date
    Private AreaRatio As Double
    Private AreaGage As Double
    'USGS
    Private isGageDataDownloaded As Boolean
    Public USGSBegDate As Date
    Public USGSEndDate As Date
    Private USGSGage As String
    'R
    Private RScript As String
    Private ROutFile As String
    Private AppFolder As String
    'Data
    Private LSPCdlyQ As SortedDictionary(Of Date, String)
    Private USGSdlyQ As SortedDictionary(Of Date, String)
    Private dictStats As Dictionary(Of String, String)
    Private USGSDataFile As String
    Private TSProc As clsTSPROC
    Private IDCalib As String
    Private Hydro As frmCalib
    Private LoadEst As clsLOADEST
    Private DOBODModule As Integer
    Private USGSDataSource As Integer

    'WQ
    Private lstObsWQVar As New List(Of String)
    Private lstStations As New List(Of String)
    Private WQObsFile As String
    ''' <summary>
    ''' This flag is False until code in another part of the class sets it.
    ''' </summary>
    Private isValidWQObsFile As Boolean
    Private tblObsWQ As DataTable
    Private tblObsWQFlow As DataTable
    Private WQStation As String
    ''' <summary>
    ''' Keys in these string maps are unique. Add throws on a repeated key, whereas indexer
    ''' assignment silently replaces the existing value.
    ''' </summary>
    Private dictWQMap As New Dictionary(Of String, String)
    Private dictObsSim As New Dictionary(Of String, String)
    ''' <summary>
    ''' Both series are date-ordered. One holds an object per day and the other a Double per day.
    ''' </summary>
    Private LSPCdlyWQ As SortedDictionary(Of Date, clsLSPCWQ)
    Private dlyLoadest As SortedDictionary(Of Date, Double)

    ''' <summary>
    ''' These DataTables are Nothing until assigned, so reading their rows or columns before that
    ''' raises a null reference error.
    ''' </summary>
    Private tblLSPCOut As DataTable
    Private tblMonLSPCOut As DataTable
    Private tblAnnLSPCOut As DataTable
    Private tblCompare As DataTable
    ''' <summary>
    ''' Unlike the neighbouring tables, these two start as empty DataTables with no columns, so they
    ''' can be filled without being created first.
    ''' </summary>
    Private tblCompLoadest As New DataTable
    Private tblCompLoadestStats As New DataTable
    Private tblStats As DataTable
    Private tblStatsConcDiff As DataTable
    Private tblCompareLoad As DataTable
    Private tblStatsLoad As DataTable
    Private tblStatsLoadDiff As DataTable
    Private VarToPlot As String
    Private LoadVarToPlot As String
    ''' <summary>
    ''' This integer starts at zero, which is also a valid first row index, so its default cannot be
    ''' told apart from a real selection.
    ''' </summary>
    Private dgvRow As Integer

    Private cmbSelectWQ As DataGridViewComboBoxColumn
    ''' <summary>
    ''' A separate menu is built for each form instance, and it is created whether or not it is ever
    ''' shown.
    ''' </summary>
    Private cMenu As New ContextMenu
    ''' <summary>
    ''' The point lists the curves are built from, created here.
    ''' </summary>
    Private simSeries As New PointPairList
    Private obsSeries As New PointPairList
    Private psimSeries As New PointPairList
    Private pobsSeries As New PointPairList
    Private scatSeries As New PointPairList
    Private loadestScat As New PointPairList
    Private loadestSeries As New PointPairList

    Private lspcsimSeries As New PointPairList
    Private ldsimSeries As New PointPairList
    Private ldobsSeries As New PointPairList
    Private ldpsimSeries As New PointPairList
    Private ldpobsSeries As New PointPairList
    Private ldscatSeries As New PointPairList

    ''' <summary>
    ''' These curve references stay Nothing until a curve is created and assigned to them, so any
    ''' use before then fails.
    ''' </summary>
    Private simcurve As ZedGraph.LineItem
    Private obscurve As ZedGraph.LineItem
    Private psimcurve As ZedGraph.LineItem
    Private pobscurve As ZedGraph.LineItem

    Private ldsimcurve As ZedGraph.LineItem
    Private ldobscurve As ZedGraph.LineItem
    Private ldpsimcurve As ZedGraph.LineItem
    Private ldpobscurve As ZedGraph.LineItem

    ''' <summary>
    ''' The pane fields hold no GraphPane until assigned, so pane operations need them set first.
    ''' </summary>
    Private sPane As GraphPane
    Private sPane1 As GraphPane
    Private sPane2 As GraphPane

    Private ldsPane As GraphPane
    Private ldsPane1 As GraphPane
    Private ldsPane2 As GraphPane

    Private OutputDir As String
    Private BegOutDate As Date
    Private EndOutDate As Date
    Private lstOutVars As List(Of String)
    Private LSPCBasins As List(Of String)
    Private OutputType As String
    Private LSPCInpFile As String
    Private SelectedBasin As String
    Private LSPCAirFile As String
    Public LSPCBegDate As Date
    Public LSPCEndDate As Date
    Private LanduseOutput As Integer
    Private StreamOutput As Integer
    Private DictAirFiles As Dictionary(Of String, String)
    Private DictSubbasinAirFile As Dictionary(Of String, String)
    Private LSPCLanduseMap As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Each list entry is a separate dictionary from integer keys to Single values, reached by its
    ''' position in the list.
    ''' </summary>
    Private LSPCBasinAreas As List(Of Dictionary(Of Integer, Single))
    Private tblLULCSum As DataTable
    Private tblReachSum As DataTable
    ''' <summary>
    ''' This display flag starts False, so the related option is off for a new form until set.
    ''' </summary>
    Private isShowHydColumns As Boolean
    Private WithPS As Boolean

    'WQ Load
    Private NWISwdmFile As String
    Private dictFlowGages As SortedDictionary(Of String, String)
    Private FlowWDMData As clsFlowWDM
    Private isRexist As Boolean
    Private RPath As String

#End Region

End Class
