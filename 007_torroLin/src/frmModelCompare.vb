' Holds the designer-side part of a Windows form: disposal of its component container, plus the
' private state that the rest of the partial class shares. That state is mostly unsized arrays and
' dictionaries whose values are stored as strings, DataTables for tabular data, ZedGraph point
' lists and panes for plotting, and Boolean flags. Only Dispose has behaviour here; the other
' members are fields that other parts of the class fill and read.
Imports atcData
Imports atcUtility
Imports ZedGraph
Imports atcMwGisUtility
Imports HTMLBuilder

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmModelCompare
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally guarantees the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose(True) call, not during
            ' finalization, and only if the container was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents mnuReport As System.Windows.Forms.ToolStripMenuItem

    Private dictIHAwq As Generic.Dictionary(Of String, String)
    Private dictIHA As Generic.Dictionary(Of String, String)

    '***** GLOBAL VARIABLES *****
    ' holding base data
    Private LSPCdlyQ() As Generic.SortedDictionary(Of Date, String)
    ''' <summary>
    ''' Each SortedDictionary keyed by Date enumerates its entries in chronological order; these
    ''' arrays are declared without bounds, so they are Nothing until sized with ReDim.
    ''' </summary>
    Private LSPCdlyWQ() As Generic.SortedDictionary(Of Date, String)
    Private LSPCdlySRO() As Generic.SortedDictionary(Of Date, String)
    Private LSPCdlyGW() As Generic.SortedDictionary(Of Date, String)
    Private LSPCihc() As Generic.Dictionary(Of String, String)
    Private LSPCihcSRO() As Generic.Dictionary(Of String, String)
    ' holds computed stats
    Private dictStats As Generic.Dictionary(Of String, String)
    Private dictWQStats As Generic.Dictionary(Of String, String)
    Private dictStatsSRO As Generic.Dictionary(Of String, String)
    Private dictStatsBFLW As Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Arrays of lists of dictionaries; neither the array nor its elements exist until allocated
    ''' elsewhere.
    ''' </summary>
    Private lstWQMetrics() As List(Of Dictionary(Of String, String))
    Private lstWQStats() As List(Of Dictionary(Of String, String))
    'list of water quality variables corresponds to the dictionary keys in WQstats
    Private lstWQVars As List(Of String)
    Private lstWQWilcox As List(Of String)
    Private lstWQKruskal As List(Of String)
    Private dictWQVars As Generic.Dictionary(Of String, String)

    Private Model0 As String
    Private Model1 As String

    ' chosing two models
    Private LSPCInpFile() As String
    Private LSPCBasins() As List(Of String)
    ''' <summary>
    ''' Declared without bounds, so these arrays must be sized before any element is assigned.
    ''' </summary>
    Private SimBegDate() As Date
    Private SimEndDate() As Date
    Private LSPCOutDir() As String

    Private tblCompIHC As DataTable
    Private tblStats As DataTable
    Private tblWQCompIHC As DataTable
    Private tblWQStats As DataTable
    Private ModeBegDate As Date
    Private ModeEndDate As Date
    Private SelBasin() As String

    Public LSPCBegDate As Date
    Public LSPCEndDate As Date

    Private tblWQOut As DataTable
    Private tblHydOut As DataTable
    Private isSameModelDates As Boolean

    Private HydOutTable() As DataTable
    Private WQOutTable() As DataTable
    Private tsFolder As String
    Private csvFile1 As String
    Private csvFile2 As String

    Private PValues As List(Of String)
    Private IModel As Integer
    Private isHydroDone As Boolean
    Private isWQDone As Boolean
    Private isOutputRead As Boolean

    'plots
    Dim mod1Prob As PointPairList
    ''' <summary>
    ''' Class-level Dim declares private fields; these ZedGraph objects stay Nothing until created.
    ''' </summary>
    Dim mod2Prob As PointPairList
    Dim cdfPane As GraphPane

    Dim wq1Prob As PointPairList
    Dim wq2Prob As PointPairList
    Dim cdfPaneWQ As GraphPane

    Dim hb As clsHTMLBuilder
    Private RPath As String
    Private isRExist As Boolean

End Class
