' Sets up the LSPC project form: the constructor loads or creates the project file, fills the
' layer pickers from the open map and loads the soil and land use lookup files from the plug-in
' folder. The constructor order matters, because the project load sets the period years and file
' paths that InitializeProject then copies into the controls. Load hides the later tabs, disables
' the menus and resets the default date range, and it closes the form if the project could not be
' loaded. Activated re-derives the project and GIS output folders from the project file path.
' LoadLanduseMap builds the land use mapping table for the current land use type from the
' dictionaries that LoadLanduses fills.
Imports System.IO
Imports System.math
Imports MapWindow.Interfaces
Imports atcUtility
Imports atcWDM
Imports atcData
Imports MapWinUtility
Imports atcMwGisUtility
Imports atcWdmVb
Imports ZedGraph
Imports System.Windows.Forms
Imports System.Linq
Imports MapWinGeoProc

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

#Region "Variables"

    ''' <summary>
    ''' The form's own progress status object. The constructor installs it in place of the logger's
    ''' status and chains the previous status behind it.
    ''' </summary>
    Private pProgressStatus As New clsProgressStatus 'progress status for this plug-in
    Friend isDebug As Boolean = False
    Private LSPCProjectOpen As Boolean = False
    Private isGISProcessDone As Boolean = False
    Private isTablesUploaded As Boolean = False
    Friend IsAirfileProcessed As Boolean = False
    ''' <summary>
    ''' Set once the air file has been written. IsAirfileProcessed above is Friend, so code outside
    ''' this class can read and set it.
    ''' </summary>
    Private IsAirFileWritten As Boolean = False
    Private IsPCSProcessed As Boolean = False
    Private WithPointSources As Boolean = False
    Private WithWithdrawals As Boolean = False
    Private CopiedDefaultDatabase As Boolean = True
    ''' <summary>
    ''' Scale between map units and meters. It stays 1.0 for meter maps and for unsupported units,
    ''' and becomes 3.2808 for feet (see InitializeProject).
    ''' </summary>
    Private DistFactor As Double = 1.0
    Private Project As clsProject
    Private ProjectExists As Boolean = False
    Private Period As atcTimeframe.atcTimeframe 'period of interest
    Private WeatherType As FileWeatherSampling
    Private OutputFolder As String
    Private optionWea As String = "NLDAS"
    Private optionRain As String = "NCDC"
    Private LSPCExeModel As String = "LSPCModel50.exe"
    Private ProjectFolder As Object
    Friend WeatherDatabase As String
    Private isImportNLCD As Boolean = True
    Private isImportGIS As Boolean = True
    Private isProjectNew As Boolean = False 'false by default
    Private pBasinsGisFileNames As String  'LSPC case don't use BASINS GIS convention file name
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False.
    ''' </summary>
    Private IsSWMMRunStormwaterModule As Boolean = Nothing
    Private ErrMsg As String = String.Empty                                    'Try/Catch error message
    Private OutputErrMsg As String                                             'Adding Process error message
    ''' <summary>
    ''' Set by LSPCProjectLoad when it throws. frmLSPCBasins_Load reads it and closes the form.
    ''' </summary>
    Private isProjectLoadFailed As Boolean = False                             'set when the project file cannot be read or created

#End Region

#Region "Soil Variables"
    Private dictSoil As New SortedDictionary(Of String, clsSoil)               'collection of SOIL defined by a SOILS code and associated fractions
    Private ListSoilGroup As New List(Of clsSoilGroup)
    Private LstEMCMAP As List(Of clsEMC) = Nothing                             'Lists of Event Mean Concentration for each pollutant
    Private LstEMC As New List(Of clsEMC)                                      'Lists of Event Mean Concentration for each pollutant
    Private ClimateExistingRecords As atcTimeseriesGroup = Nothing
    Private NewClimateRecords As atcTimeseriesGroup = Nothing
    Private TotalClimateRecords As atcTimeseriesGroup = Nothing

    'Progress Bar
    Private progressbar As GroupBox = Nothing
    Private progressbar1 As ProgressBar = Nothing
    Private ProgressLabel As System.Windows.Forms.Label = Nothing

    Private GISLayerName As String = Nothing
#End Region

#Region "Land Use Variables"

    'begin translated VB6 code
    Private isTaudemBasinsDelineated As Boolean = False
    Private lstUniqueAirFiles As New List(Of String)

    ''' <summary>
    ''' The F suffix makes these Single literals, so each Double holds the Single-rounded value
    ''' (0.13F widens to about 0.1299999952, not exactly 0.13).
    ''' </summary>
    Private DepthAlpha As Double = 0.13F
    Private DepthBeta As Double = 0.6F
    Private WidthAlpha As Double = 1.29F
    Private WidthBeta As Double = 0.4F

    ''' <summary>
    ''' While False, LoadLanduseMap leaves out the rows for sinkhole land uses.
    ''' </summary>
    Dim procSink As Boolean = False         'Dont process within sinkhole area for imcrv, perlnd, implnd

    Dim chkLULCmap As Boolean = True
    Dim LandUseMapName As String = String.Empty
#End Region

#Region "LSPC table"
    Dim lstOfTables As New List(Of String) From {"Landuse", "SelWatershed", "LandUseCodeMD", "ModelMapping", "Watershed_Physical", "ReachModel", "ReachNetwork",  _
                                                 "DMR", "WeatherFileNames", "WeatherFileStructure", _
                                                 "WeatherCombinations", "WeatherElevation", "WeatherMapping", "SelDischarge"}

#End Region


#Region "Constructor"


    ''' <summary>
    ''' The order of steps matters. Project must exist before LSPCProjectLoad reads its path. The
    ''' date pickers must be set before a new project takes its PeriodFrom and PeriodTo from them.
    ''' LSPCProjectLoad must run before InitializeProject, which copies those periods into the year
    ''' controls.
    ''' </summary>
    Public Sub New(ByVal aMapWin As IMapWin, ByVal _LSPCProject As String, ByVal _isProjNew As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        pMapWin = aMapWin
        ' Saves the GIS status display and the logger's progress status so they are on record
        ' while the form's own status is in use.
        pStatusShowOriginal = GisUtil.StatusShow
        GisUtil.MappingObject = pMapWin
        pProgressStatus.ProgressLabel = lblDefine
        pProgressStatusOriginal = Logger.ProgressStatus
        pProgressStatus.ProgressStatusOther = Logger.ProgressStatus
        Logger.ProgressStatus = pProgressStatus

        LSPCProject = _LSPCProject
        isProjectNew = _isProjNew
        ' Default period: with the current year 2024, the end is 31 Dec 2023 and the start is 1
        ' Jan 2013.
        Dim ThisYear As Integer = Date.Now.Year
        dtEndDate.Value = New DateTime(ThisYear - 1, 12, 31, 0, 0, 0, 0)
        dtStartDate.Value = New DateTime(ThisYear - 11, 1, 1, 0, 0, 0, 0)
        Project = New clsProject()
        Project.LSPCProject = LSPCProject 'unit test purpose
        LSPCProjectLoad()
        LSPCModel = New clsLSPCModel()
        InitializeProject()

        LSPCDataSet = New DataSet()
        LSPCDataSet = CreateLSPCDataTables()
        SetTabControls()

    End Sub
#End Region

#Region "Basins_Load and Form activate"

    ''' <summary>
    ''' Hides every tab except the first setup pages and disables the output menus. The code shown
    ''' here does not bring them back.
    ''' </summary>
    Private Sub frmLSPCBasins_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mnuCalculate.Visible = False
        If tabWCS.TabPages.Contains(TabSubbasin) Then tabWCS.TabPages.Remove(TabSubbasin)
        If tabWCS.TabPages.Contains(TabSoilLULC) Then tabWCS.TabPages.Remove(TabSoilLULC)
        If tabWCS.TabPages.Contains(TabPCS) Then tabWCS.TabPages.Remove(TabPCS)
        If tabWCS.TabPages.Contains(TabWQ) Then tabWCS.TabPages.Remove(TabWQ)
        If tabWCS.TabPages.Contains(TabLSPCTable) Then tabWCS.TabPages.Remove(TabLSPCTable)
        If tabWCS.TabPages.Contains(TabWeather) Then tabWCS.TabPages.Remove(TabWeather)

        mnuWriteAirFile.Enabled = False
        mnuWriteInp.Enabled = False
        mnuUploadDB.Enabled = False
        mnuCalculate.Enabled = False

        ' The year limits must be set before the year controls take values. A NumericUpDown throws
        ' if its Value falls outside Minimum..Maximum.
        numYearFrom.Minimum = 1900
        numYearTo.Minimum = 1900
        numYearFrom.Maximum = Date.Now.Year - 1
        numYearTo.Maximum = Date.Now.Year - 1
        Dim endyear As Integer
        Dim startyear As Integer
        endyear = Date.Now.Year - 1
        startyear = endyear - 10
        Dim LSPCenddate As String = "12/31/" + endyear.ToString
        Dim LSPCstartdate As String = "01/01/" + startyear.ToString
        dtEndDate.Value = Date.ParseExact(LSPCenddate, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        dtStartDate.Value = Date.ParseExact(LSPCstartdate, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        AddHandler GisUtil.Progress, AddressOf UpdProg
        ' BeginInvoke posts the close to the message loop, so it runs after Load has returned
        ' rather than inside it.
        If isProjectLoadFailed Then Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))

    End Sub

    ''' <summary>
    ''' Creates or reads the project file and pushes its settings into the controls and fields. Any
    ''' exception is shown in a message box and recorded in isProjectLoadFailed instead of being
    ''' rethrown.
    ''' </summary>
    Private Sub LSPCProjectLoad()
        Try
            If (Not File.Exists(Project.LSPCProject)) Then
                ' Creates an empty project file and closes its handle at once, so the file is not
                ' held open later.
                File.Create(Project.LSPCProject).Close()

                ProjectExists = False
                ProjectFolder = System.IO.Path.GetDirectoryName(Project.LSPCProject)
                LSPCProjectName = System.IO.Path.GetFileNameWithoutExtension(Project.LSPCProject)
                Project.ProjectFolder = ProjectFolder
                Project.ProjectName = System.IO.Path.GetFileNameWithoutExtension(Project.LSPCProject)
                Project.DMRFile = String.Empty
                Project.GISFile = String.Empty
                Project.isDefaultLUMAP = "YES"
                chkLUMAP.CheckState = CheckState.Checked

                Project.isDefaultMDB = "YES"
                chkDB.CheckState = CheckState.Checked
                Project.isPointSource = "NO"
                chkPS.CheckState = CheckState.Unchecked
                Project.isSinkHole = "NO"
                chkSink.CheckState = CheckState.Unchecked
                Project.WeatherDatabase = String.Empty
                Project.isProjectNew = True
                ' A new project takes its period from the date pickers that the constructor has
                ' just set.
                PeriodFrom = dtStartDate.Value.Year
                PeriodTo = dtEndDate.Value.Year
                Project.OutputFolder = System.IO.Path.Combine(CStr(ProjectFolder), "GIS")
                Debug.WriteLine("ProjectOutputFolder=" & Project.OutputFolder)

            Else
                Debug.WriteLine("In Main Project.LSPCProject: " & Project.LSPCProject)
                ProjectExists = True
                Project.Load(Project.LSPCProject)
                ProjectFolder = project.ProjectFolder
                Project.isProjectNew = False
                Project.OutputFolder = System.IO.Path.Combine(CStr(ProjectFolder), "GIS")
                Debug.WriteLine("ProjectOutputFolder=" & Project.OutputFolder)

                ' The saved years pass through the year controls before they reach PeriodFrom and
                ' PeriodTo.
                numYearFrom.Value = CType(Project.PeriodFrom, Integer)
                numYearTo.Value = CType(Project.PeriodTo, Integer)
                PeriodFrom = Convert.ToInt32(numYearFrom.Value)
                PeriodTo = Convert.ToInt32(numYearTo.Value)

                ' Project flags are stored as text, and any value that contains "YES" counts as
                ' set.
                If Project.isDefaultLUMAP.Contains("YES") Then
                    chkLUMAP.Checked = True
                    chkLULCmap = True
                Else
                    chkLUMAP.Checked = False
                    chkLULCmap = False
                    txtLULCMAP.Text = Project.LUmapFile
                    LandUseMapName = Project.LUmapFile
                End If

                If Project.isPointSource.Contains("YES") Then
                    chkPS.Checked = True
                    WithPointSources = True
                    txtDMRFile.Text = Project.DMRFile
                    DMRFile = Project.DMRFile
                Else
                    chkPS.Checked = False
                    WithPointSources = False
                End If

                ' Only the checkbox is restored here. procSink is not changed.
                If Project.isSinkHole.Contains("YES") Then
                    chkSink.CheckState = CheckState.Checked

                Else
                    chkSink.CheckState = CheckState.Unchecked

                End If

                If Project.isDefaultMDB.Contains("YES") Then
                    chkDB.Checked = True
                Else
                    chkDB.Checked = False
                    txtLSPCdb.Text = Project.UserDatabase
                End If

                ' Weather and GIS settings are restored whether or not the flags above are set.
                txtWeaDB.Text = Project.WeatherDatabase
                WeatherDatabase = Project.WeatherDatabase
                WeatherFolder = Project.WeatherFolder
                txtImportGIS.Text = Project.GISFile
                ImportedGISFile = Project.GISFile

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error!" & vbCrLf & vbCrLf & ex.Message & ex.StackTrace)
            ' The form cannot close while it is still being constructed; Load closes it instead.
            isProjectLoadFailed = True
        End Try
    End Sub
#End Region

#Region "Initialize Form"

    ''' <summary>
    ''' Runs on every activation and overwrites the folders loaded from the project file with the
    ''' project file's own directory and its GIS subfolder. This keeps OutputFolder and
    ''' ProjectFolder in step with where the project file is.
    ''' </summary>
    Private Sub frmLSPCBasins_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        lblProject.Text = Project.LSPCProject
        Project.ProjectFolder = System.IO.Path.GetDirectoryName(Project.LSPCProject)
        Project.OutputFolder = System.IO.Path.GetDirectoryName(Project.LSPCProject) + "\GIS"
        OutputFolder = project.OutputFolder
        ProjectFolder = project.ProjectFolder
        Debug.WriteLine("In Activate: ProjectOutputFolder=" & Project.OutputFolder)
        Debug.WriteLine("In Activate: ProjectFolder=" + Project.ProjectFolder)
        Debug.WriteLine("In Activate: Project.ProjectName=" + Project.ProjectName)
        Debug.WriteLine("In Activate: Project.ProjectFolder=" + Project.ProjectFolder)
        Debug.WriteLine("In Activate: Project.OutputFolder=" + Project.OutputFolder)
        Debug.WriteLine("In Activate: Project.WeatherFolder=" + Project.WeatherFolder)
        Debug.WriteLine("In Activate: Project.Database=" + Project.ProjectDatabase)
        Debug.WriteLine("In Activate: Project.Weather=" + Project.WeatherDatabase)
        Debug.WriteLine("In Activate: Project.GISFile=" + Project.GISFile)
        Debug.WriteLine("In Activate: Project.DMRFile=" + Project.DMRFile)
        Debug.WriteLine("In Activate: Project.LUMAPFile=" + Project.LUmapFile)
    End Sub

    ''' <summary>
    ''' Fills each layer combo box from the open map and picks a default for each one by matching
    ''' file names. Later matches override earlier ones unless a loop exits or checks SelectedIndex.
    ''' It then sets the year controls and the distance factor, and loads the soil and land use
    ''' lookups.
    ''' </summary>
    Private Sub InitializeProject()
        AppFolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) + "\Plugins\LSPC"

        LandUseMapName = AppFolder & "\LanduseMap.txt"

        lstLandType = New List(Of String) From {"NLCD", "FLUCCS", "GLUT", "USER"}
        lblLanduse.Text = String.Empty

        lblLanduse.Visible = False
        lblLanduseType.Visible = False
        txtLULCMAP.Enabled = False
        btnLUMAP.Enabled = False

        cboLayer.Items.Clear()
        ' Polygon layers: the current layer is selected first. A later layer whose file path
        ' contains "subbasin" or "elev_cm_2w" replaces that choice.
        For i As Integer = 0 To GisUtil.NumLayers - 1
            If GisUtil.LayerType(i) = eLayerType.PolygonShapefile Then
                cboLayer.Items.Add(GisUtil.LayerName(i))
                If GisUtil.CurrentLayer = i Then cboLayer.SelectedIndex = cboLayer.Items.Count - 1

                If GisUtil.LayerFileName(i).Contains("subbasin") Then cboLayer.SelectedIndex = cboLayer.Items.Count - 1
                If GisUtil.LayerFileName(i).Contains("elev_cm_2w") Then
                    cboLayer.SelectedIndex = cboLayer.Items.Count - 1
                End If
            End If
        Next

        ' A layer name containing "elev_cm_2w" wins over the file-path picks above. If nothing is
        ' selected, the layer named "Watershed Shapefile" is used. IndexOf returns -1 when that
        ' name is absent, which leaves the box unselected.
        For k As Integer = 0 To cboLayer.Items.Count - 1
            If cboLayer.Items(k).ToString.Contains("elev_cm_2w") Then cboLayer.SelectedIndex = k
        Next

        If cboLayer.SelectedIndex = -1 Then cboLayer.SelectedIndex = cboLayer.Items.IndexOf("Watershed Shapefile")

        cboUnits.Items.Add("Feet")
        cboUnits.Items.Add("Meters")
        cboUnits.Items.Add("Centimeters")

        cboLanduse.SelectedIndex = 0
        LandLayerType = 0
        cboDEM.Items.Clear()
        ' DEM candidates include point shapefiles and grids. A point layer under \dem\ is chosen
        ' only while nothing is selected. A grid whose path contains \demg\, \dem\, \ned\ or
        ' "elev" always replaces the current choice, so the last such grid wins.
        For jCnt As Integer = 0 To GisUtil.NumLayers - 1
            Dim lsLyrName As String = GisUtil.LayerName(jCnt)
            If GisUtil.LayerType(jCnt) = eLayerType.PointShapefile Then
                cboDEM.Items.Add(lsLyrName)
                If GisUtil.LayerFileName(jCnt).IndexOf("\dem\") >= 0 And cboDEM.SelectedIndex = -1 Then
                    cboDEM.SelectedIndex = cboDEM.Items.Count - 1
                End If
            ElseIf GisUtil.LayerType(jCnt) = eLayerType.Grid Then
                cboDEM.Items.Add(lsLyrName)
                If GisUtil.LayerFileName(jCnt).IndexOf("\demg\") >= 0 Or GisUtil.LayerFileName(jCnt).IndexOf("\dem\") >= 0 Then
                    cboDEM.SelectedIndex = cboDEM.Items.Count - 1
                ElseIf GisUtil.LayerFileName(jCnt).IndexOf("\ned\") >= 0 Then

                    cboDEM.SelectedIndex = cboDEM.Items.Count - 1
                ElseIf GisUtil.LayerFileName(jCnt).IndexOf("elev") >= 0 Then
                    cboDEM.SelectedIndex = cboDEM.Items.Count - 1

                End If
            End If
        Next

        ' With no DEM selected, the calculate menu stays disabled.
        If cboDEM.SelectedIndex = -1 Then mnuCalculate.Enabled = False

        cboReach.Items.Clear()

        For lCount As Integer = 0 To GisUtil.NumLayers - 1
            If GisUtil.LayerType(lCount) = eLayerType.LineShapefile Then
                cboReach.Items.Add(GisUtil.LayerName(lCount))

                If GisUtil.LayerFileName(lCount).Contains("elev_cm_2net") Then cboReach.SelectedIndex = cboReach.Items.Count - 1
            End If
        Next

        ' The first reach layer whose name contains "elev_cm_2net.shp" wins, because the loop
        ' exits there.
        For i As Integer = 0 To cboReach.Items.Count - 1
            If cboReach.Items(i).ToString.Contains("elev_cm_2net.shp") Then
                cboReach.SelectedIndex = i
                Exit For
            End If
        Next

        cboPCSLayer.Items.Clear()
        Dim FileName As String = String.Empty
        For iLayer As Integer = 0 To GisUtil.NumLayers - 1
            FileName = GisUtil.LayerFileName(iLayer)
            'Only initialize those shapefiles. 
            If (GisUtil.LayerType(iLayer) = eLayerType.PointShapefile) Then
                cboPCSLayer.Items.Add(GisUtil.LayerName(iLayer))
            End If
        Next

        ' The last point layer whose upper-cased name contains PCS, PS or NPDES becomes the point
        ' source layer. Any name that contains "PCS" also contains "PS".
        For p As Integer = 0 To cboPCSLayer.Items.Count - 1
            If cboPCSLayer.Items(p).ToUpper.ToString.Contains("PCS") Then
                cboPCSLayer.SelectedIndex = p
            ElseIf cboPCSLayer.Items(p).ToUpper.ToString.Contains("PS") Then
                cboPCSLayer.SelectedIndex = p
            ElseIf cboPCSLayer.Items(p).ToUpper.ToString.Contains("NPDES") Then
                cboPCSLayer.SelectedIndex = p
            End If
        Next
        cboRain.SelectedIndex = 0
        optionRain = "NLDAS"
        cboWea.SelectedIndex = 0
        optionWea = "NCDC"

        numYearFrom.Minimum = 1900
        numYearTo.Minimum = 1900
        numYearFrom.Maximum = Date.Now.Year - 1
        numYearTo.Maximum = Date.Now.Year - 1
        ' PeriodFrom and PeriodTo must lie within 1900 to last year, or the NumericUpDown rejects
        ' them.
        numYearFrom.Value = PeriodFrom
        numYearTo.Value = PeriodTo

        ' Meter maps keep a factor of 1. Feet maps get a warning and a factor of 3.2808 feet per
        ' meter. Any other unit is reported as an error, and DistFactor stays at its current
        ' value.
        Select Case GisUtil.MapUnits.ToUpper

            Case "METERS"
                DistFactor = 1.0

            Case "FEET"
                modLSPC.WarningMsg("The current project mapping units are set to 'feet', however BASINS is normally set up to user 'meters'.")
                DistFactor = 3.2808

            Case Else
                Logger.Message("The current BASINS project units are not compatible with this tool: " & GisUtil.MapUnits, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, DialogResult.OK)
        End Select

        InitSoilLULC()
        pOrigCursor = pMapWin.View.MapCursor
    End Sub

    ''' <summary>
    ''' Hides the EMC and wash-off subtabs of the water quality tab. isImportNLCD takes the value of
    ''' isImportGIS.
    ''' </summary>
    Public Sub SetTabControls()
        If tabCtrlWQ.Contains(TabEMCS) Then tabCtrlWQ.TabPages.Remove(TabEMCS)
        If tabCtrlWQ.Contains(TabWashOff) Then tabCtrlWQ.TabPages.Remove(TabWashOff)

        mnuUploadDB.Enabled = False
        isImportNLCD = isImportGIS
    End Sub

    Public Sub InitSoilLULC()
        LoadSoils()
        LoadLanduses()
    End Sub

#End Region

#Region "Soil Loading"
    ''' <summary>
    ''' Expects, for each land use type from NLCD to User in enum order, a header line
    ''' "name&lt;TAB&gt;count" followed by count lines "code&lt;TAB&gt;description". If the file is
    ''' missing, it is first written from the embedded default. A line without exactly two tab
    ''' fields throws and is reported. A file that ends early makes ReadLine return Nothing, which
    ''' also throws. Either way, the dictionaries filled so far are kept.
    ''' </summary>
    Friend Sub LoadLanduses()
        AppFolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) + "\Plugins\LSPC"
        Dim fnLandusesDat As String = AppFolder & "\Landuses.txt"
        If Not My.Computer.FileSystem.FileExists(fnLandusesDat) Then
            modLSPC.WarningMsg("Unable to find required file: {0}; replacing with default values.", fnLandusesDat)
            System.IO.File.WriteAllText(fnLandusesDat, My.Resources.Landuses)
        End If

        Dim srLandusesDat As New StreamReader(fnLandusesDat)
        Try
            For ltype As enumLandUseType = enumLandUseType.NLCD To enumLandUseType.User
                dictLanduse(ltype) = New SortedDictionary(Of String, clsLanduse)

                Dim arrLnLine() As String = srLandusesDat.ReadLine().Split(vbTab)
                If arrLnLine.Length <> 2 Then Throw New ApplicationException("Invalid file format in " & fnLandusesDat)
                Dim ctGrps As Integer = CInt(arrLnLine(1))
                For g As Integer = 0 To ctGrps - 1
                    arrLnLine = srLandusesDat.ReadLine().Split(vbTab)
                    If arrLnLine.Length <> 2 Then Throw New ApplicationException("Invalid file format in " & fnLandusesDat)
                    ' Codes are the dictionary keys, so a repeated code within a type throws from
                    ' Add and ends the read.
                    dictLanduse(ltype).Add(arrLnLine(0), New clsLanduse(arrLnLine(0), arrLnLine(1), 0))
                Next
            Next
        Catch ex As Exception
            modLSPC.ErrorMsg("Unable to read landuse data file: " & fnLandusesDat, ex)
        Finally
            srLandusesDat.Close()
            srLandusesDat.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Skips one header line, then reads "code&lt;TAB&gt;name&lt;TAB&gt;value" lines into dictSoil.
    ''' Lines with fewer than three fields are skipped, and a repeated code keeps its first entry.
    ''' The Do...Loop Until body runs before EndOfStream is checked, so a file that holds only a
    ''' header throws on the second ReadLine, and the exception is reported.
    ''' </summary>
    Friend Sub LoadSoils()
        AppFolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) + "\Plugins\LSPC"
        Dim fnSoilsDat As String = AppFolder & "\SoilNames.txt"
        If Not My.Computer.FileSystem.FileExists(fnSoilsDat) Then
            modLSPC.WarningMsg("Unable to find required file: {0}; replacing with default values.", fnSoilsDat)

            System.IO.File.WriteAllText(fnSoilsDat, My.Resources.SoilNames)
        End If

        Dim srSoilsDat As New StreamReader(fnSoilsDat)
        Try
            srSoilsDat.ReadLine()
            Do
                Dim arrLnLine() As String = srSoilsDat.ReadLine().Split(vbTab)
                If arrLnLine.Length < 3 Then Continue Do
                If Not dictSoil.ContainsKey(arrLnLine(0)) Then
                    dictSoil.Add(arrLnLine(0), New clsSoil(arrLnLine(0), arrLnLine(1), arrLnLine(2)))
                End If
            Loop Until srSoilsDat.EndOfStream
        Catch ex As Exception
            modLSPC.ErrorMsg("Unable to read soils data file: " & fnSoilsDat, ex)
        Finally
            srSoilsDat.Close()
            srSoilsDat.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Reads the land use map (the default file in the plug-in folder, or the user's file when the
    ''' default box is unchecked) into dictLanduseMap. It then refills dtlulcMap for LandLayerType
    ''' only, adding offsets to impervious and sinkhole codes so they cannot collide with ordinary
    ''' codes.
    ''' </summary>
    Friend Sub LoadLanduseMap(ByVal dtlulcMap As DataTable)
        Dim FNLanduseMapDat As String = String.Empty
        If chkLUMAP.Checked Then
            AppFolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) + "\Plugins\LSPC"
            FNLanduseMapDat = AppFolder & "\LanduseMap.txt"
            If Not My.Computer.FileSystem.FileExists(FNLanduseMapDat) Then
                modLSPC.WarningMsg("Unable to find required file: {0}; replacing with default values.", FNLanduseMapDat)
                System.IO.File.WriteAllText(FNLanduseMapDat, My.Resources.LanduseMap)
            End If
        Else
            FNLanduseMapDat = txtLULCMAP.Text
        End If

        Dim SrLanduseMapDat As New StreamReader(FNLanduseMapDat)
        Try
            SrLanduseMapDat.ReadLine()
            For ltype As enumLandUseType = enumLandUseType.NLCD To enumLandUseType.User
                dictLanduseMap(ltype) = New SortedDictionary(Of String, clsLanduseMap)
                'make a line
                Dim arrLnLine() As String = SrLanduseMapDat.ReadLine().Split(",")
                If arrLnLine.Length <> 2 Then Throw New ApplicationException("Invalid file format in " & FNLanduseMapDat)
                'get how many in group
                Dim ctGrps As Integer = CInt(arrLnLine(1))
                For g As Integer = 0 To ctGrps - 1
                    'pop next line
                    arrLnLine = SrLanduseMapDat.ReadLine().Split(",")
                    'make sure enough info on line
                    If arrLnLine.Length <> 5 Then Throw New ApplicationException("Invalid file format in " & FNLanduseMapDat)
                    'make entry in our dictionary for this group has:
                    dictLanduseMap(ltype).Add(arrLnLine(3), New clsLanduseMap(CInt(arrLnLine(0)), arrLnLine(1), CInt(arrLnLine(2)), arrLnLine(3), 1.0F, CInt(arrLnLine(4))))
                Next
            Next
        Catch ex As Exception
            modLSPC.ErrorMsg("Unable to read landuse data file: " & FNLanduseMapDat, ex)
        Finally
            SrLanduseMapDat.Close()
            SrLanduseMapDat.Dispose()
        End Try

        'find max lucode assigned to a user grp
        'need to know cause user classes hooking on to the end of the
        'FLUCCS\NLCD\GLUT difference sets might get mixed in (ref landuse.txt table)
        Dim UBoundMaxLUCODE As Integer = 0
        ' The string keys of the land use dictionary are converted to Integer here, so a code that
        ' is not numeric throws. An empty dictionary leaves the maximum at 0.
        Dim PreviousMaxLUCODE As Integer = 0
        For Each kvplandusetypes As KeyValuePair(Of String, clsLanduse) In dictLanduse(LandLayerType)
            PreviousMaxLUCODE = kvplandusetypes.Key
            UBoundMaxLUCODE = Math.Max(UBoundMaxLUCODE, PreviousMaxLUCODE)
        Next

        MaxLUCODE = UBoundMaxLUCODE 'no possiblity of crossing over. If 200+ for impervious grp. sinkhole grp would be 300+.

        dtlulcMap.Rows.Clear()
        Dim LanduseMapName As String = String.Empty

        'determine the + to add for each  impervious and sinkhole grps
        Dim rowIncr2 As Integer = 0

        Dim rowIncreaser As Integer = 0
        ' Example: with a highest code of 95, impervious code 21 becomes 121 and sinkhole code 21
        ' becomes 521. With a highest code of 250, the offsets are 10000 and 50000. A maximum of
        ' 10000 or more matches neither case, so both offsets stay 0.
        Select Case MaxLUCODE
            Case 0 To 99
                rowIncr2 = 100
                rowIncreaser = 500

            Case 100 To 9999
                rowIncr2 = 10000
                rowIncreaser = 50000
        End Select


        ' The name checks are case-sensitive substring tests on the dictionary key. A key
        ' containing both words is treated as impervious.
        For Each kvplanduse_Map As KeyValuePair(Of String, clsLanduseMap) In dictLanduseMap(LandLayerType)
            Dim LUmap As clsLanduseMap = kvplanduse_Map.Value                    'a landuse/grid value
            LanduseMapName = kvplanduse_Map.Key                                  'the name of landuse/grid
            ' have to manage a little differently if we are in sinks or if we are in impervious grp
            'so impervious codes dont overlap sinks
            If LanduseMapName.Contains("Impervious") Then
                dtlulcMap.Rows.Add(LUmap.DELUID, LUmap.DELUNAME, LUmap.LUCODE + rowIncr2, LUmap.LUDESC, 1.0, LUmap.PERIMP)
            ElseIf LanduseMapName.Contains("Sinkhole") Then
                'For sinkholes, we need to update the map such that the landuse code and description show up for the next landuse type
                'at the end of the previous landuse/gridcode list in the drop down box and table
                'We don't want all the numbers just a new sinkhole grp is listed 200+ so sinks are distinct in table
                If procSink Then
                    dtlulcMap.Rows.Add(LUmap.DELUID, LUmap.DELUNAME, LUmap.LUCODE + rowIncreaser, LUmap.LUDESC, 1.0, LUmap.PERIMP)
                End If
            Else
                'For landuse types, we need to update the map such that the landuse code and description show up for the next landuse type
                'in the drop down
                dtlulcMap.Rows.Add(LUmap.DELUID, LUmap.DELUNAME, LUmap.LUCODE, LUmap.LUDESC, 1.0, LUmap.PERIMP)
            End If
        Next

    End Sub

#End Region


#Region "Common Properties"
    'prepare to set landuse and soil information
    Dim dictLanduse(3) As SortedDictionary(Of String, clsLanduse)
    ''' <summary>
    ''' Each array is declared with upper bound 3, so it holds slots 0 to 3, one per land use type,
    ''' indexed by the enumLandUseType value in the load loops and by LandLayerType in
    ''' LoadLanduseMap.
    ''' </summary>
    Dim dictLanduseMap(3) As SortedDictionary(Of String, clsLanduseMap)

    'prepare landuse values
    Dim MaxLUCODE As Integer = 99

#End Region

#Region "Public Properties"
    Private SoilLayerType As Integer = 0
    ''' <summary>
    ''' Index into dictLanduse and dictLanduseMap for the land use type in use. InitializeProject
    ''' sets it to 0 along with the first cboLanduse entry.
    ''' </summary>
    Private LandLayerType As Integer = 0

    Enum enumMetSta
        NCDC = 0
        LDAS = 1
    End Enum

    ''' <summary>
    ''' Weather station source, NCDC by default. The enum values run from 0 upward.
    ''' </summary>
    Dim MetStaType As enumMetSta = enumMetSta.NCDC
    Dim LanduseClass As Integer = 0 'NLCD for Taudem = 0
    Private NumLanduseType As Integer = 2


    Private lstPREC As New List(Of Integer)
    Private lstTEMP As New List(Of Integer)
    Private lstPET As New List(Of Integer)
    Private lstWIND As New List(Of Integer)
    Private lstDEWP As New List(Of Integer)
    Private lstSOLR As New List(Of Integer)
    Private lstCLOU As New List(Of Integer)

    Private lstNumNCDC As New List(Of Integer)
    Private dtWDM As New DataTable

    Private dtProclulc As New DataTable

    Private isBasinTaudemDelineated As Boolean = False

#End Region


End Class
