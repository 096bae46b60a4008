' Holds the state for the form's partial class: map and layer names, database and file paths, the
' simulation period, setup counts and ID lists, weather station collections, a database
' connection, a cancel flag and a progress event. Reference fields have no initializers, so each
' is Nothing until assigned. Value fields start at zero, False or the enum's zero member. The map
' reference and the Progress event are Shared, so every instance of the form uses the same ones.
Imports atcMwGisUtility
Imports atcUtility
Imports atcWdmVb
Imports LSPCRun
Imports MapWindow.Interfaces
Imports MapWinUtility
Imports OfficeOpenXml
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "General Variables"
  ''' <summary>
  ''' Shared, so assigning it from one form instance changes it for all instances.
  ''' </summary>
  Private Shared pMapWin As IMapWin
  Private Const UseCurrent As Integer = -1
  ''' <summary>
  ''' Dim at class level gives private access, the same as the Private fields around it.
  ''' </summary>
  Dim pOrigCursor As MapWinGIS.tkCursor
  Public pOperatingShapefileName As String
  Public pProgressStatusOriginal As MapWinUtility.IProgressStatus 'Just used to save whatever original progress status was
  Public pStatusShowOriginal As Boolean ''just used to save whether original progress status dialog was showing
  Public SoilLULCmap As frmSoilLULCmap
#End Region

#Region "Global Variables"
  ''' <summary>
  ''' Uses the default string comparer, so keys that differ only in case are distinct entries, and
  ''' adding an existing key throws ArgumentException.
  ''' </summary>
  Friend dictPCS As Generic.Dictionary(Of String, Integer)
  Friend ProjectDatabase As String
  Friend MdbDatabaseName As String
  Friend UserDatabaseName As String
  Friend BasinProjectFileName As String
  Friend NLDASDatabase As String
  Friend WeatherFolder As String
  Private NLDASFolder As String
  Public MetGagesLayer As String
  Public NLDASGagesLayer As String

  Public LSPCProject As String                  ' name of LSPC Project Folder/name
  Public LSPCProjectName As String

  Private SubbasinLayer As String
  Private SubbasinField As String
  Private ElevLayer As String
  Private SoilLayer As String
  Private SoilField As String
  Private PCSLayer As String
  Private PCSNpdesField As String
  Private PCSFacNameField As String
  Private PCSActiveField As String
  Private PCSActiveOnly As Boolean
  Private DMRDatabase As String
  Private DMRTableName As String
  Private DMRFile As String
  Private ImperviousLayer As String
  Private ImportedNLCDFile As String
  Private ImportedGISFile As String
  Private InputProcGisFile As String

  Private LSPCModel As clsLSPCModel
  ''' <summary>
  ''' Nothing until assigned, so any table access before then throws NullReferenceException.
  ''' </summary>
  Private LSPCDataSet As DataSet

#End Region

#Region "Basin Delineation Variables"
#End Region

#Region "Model Weather Variables"
  Private MetDatabase As String
  Public MetWDMData As clsDataWDM
#End Region

#Region "Excel Variables"
  Private ExcelWea As clsExcelEPP
  Private ExcelWeaFile As String
  Private WebReport As String
  Private TxtSetupFile As String
  Private TxtSetup As clsExportSetup
  Public PeriodFrom As Integer
  Public PeriodTo As Integer
  Public begSim As String
  Public endSim As String
  ''' <summary>
  ''' The string pair begSim/endSim and this Date pair are separate fields, and setting one pair
  ''' does not update the other.
  ''' </summary>
  Public SimStart As Date
  Public SimEnd As Date
#End Region

#Region "Reach Hydraulic Parameters"
#End Region

#Region "Model Setup Variables"
  Public numBasins As Integer                   'number of BASINS in project
  Public numReach As Integer
  Public numLanduseCode As Integer              'number of Landuse types for each class.
  Public numModelLanduse As Integer
  Public numSoilGroup As Integer
  Public numWeather As Integer
  Public numWQParam As Integer
  Public numPCS As Integer
  Public numRGID As Integer
  ''' <summary>
  ''' These lists are declared without New, so calling Add before a list is created throws
  ''' NullReferenceException.
  ''' </summary>
  Public lstDEFID As Generic.List(Of Integer)

  Public lstRGID As Generic.List(Of Integer)
  Public lstDWQID As Generic.List(Of Integer)
  Public lstDELUID As Generic.List(Of Integer)
  Public lstSUBBASINS As Generic.List(Of Integer)
  Private ExcelSetup As clsExcelEPP
  Private SetupFile As String
  Private SetupFileCSV As String

#End Region

#Region "Model Layer Variables"
  Private LSPCSubLayer As String
  Private LSPCRchLayer As String
  Private LSPCMetLayer As String
#End Region

#Region "LULCMAP"

  ''' <summary>
  ''' Starts at the enum's zero value until assigned.
  ''' </summary>
  Public LSPCTable As enumTable

#End Region

#Region "Enumeration Variables"

  Private SoilGroup As enumSoilGroup
  Private LanduseType As enumLandUseType

#End Region

#Region "Land Use Variables"

  Private lstLandType As List(Of String)
  Private LanduseLayer As String
  Private LanduseField As String
  Private LanduseIDShown As Boolean

#End Region

#Region "Weather Variables"

  'Weather window
  ''' <summary>
  ''' Stations enumerate in ascending integer key order. A repeated station key on Add throws
  ''' ArgumentException.
  ''' </summary>
  Public dictStations As SortedDictionary(Of Integer, clsMetGages)
  ''' <summary>
  ''' String keys enumerate in the order of the default comparer, which is culture-sensitive, and a
  ''' repeated key on Add throws ArgumentException.
  ''' </summary>
  Public dictWDM As SortedDictionary(Of String, String)
#End Region

#Region "Tables/Datatable"
#End Region

#Region "Taudem Basins"
#End Region

#Region "Database Connection"
  ''' <summary>
  ''' Public and Nothing until created, so callers must check it before opening it or issuing
  ''' commands.
  ''' </summary>
  Public dbconn As OleDbConnection
#End Region

  ''' <summary>
  ''' Starts False.
  ''' </summary>
  Private Cancel As Boolean

  ''' <summary>
  ''' A Shared event, so handlers attach to the type rather than to one form and stay subscribed
  ''' until removed.
  ''' </summary>
  Public Shared Event Progress As ProgressEventHandler

End Class
