' Sets up the calibration form before any analysis runs. The constructor builds empty result
' tables and two-slot daily-flow and indicator dictionaries, sets control defaults, hides the
' result tabs, calls Load_IHAIndicators, and then looks for Rscript.exe. R is found through the
' registry or, failing that, through FindFile. Only when R is found are the NWIS gage query option
' and gage box enabled; otherwise the form switches to the WDM source. Each date picker copies its
' value into both the LSPC and USGS date fields, and each date or gage edit re-runs CheckControls
' to enable or disable the Generate menu.
Imports System.IO
Imports atcUtility
Imports atcData
Imports atcWDM
Imports LSPC
Imports MapWinUtility
Imports MapWindow.Interfaces
Imports ZedGraph
Imports System.Windows.Forms

Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so every frmCalib instance sees one map interface, and each new form's constructor
    ''' overwrites it.
    ''' </summary>
    Shared pMapWin As MapWindow.Interfaces.IMapWin
    ''' <summary>
    ''' Starts at 1.0; InitializeControls then reads it back from txtRatio, so the text box default
    ''' decides the value actually used.
    ''' </summary>
    Private AreaRatio As Double = 1.0
    Private GageArea As Double = 0.0
    Private AreaCalibBasin As Double = 0.0
    ''' <summary>
    ''' Set from txtAlpha in InitializeControls, which writes 0.95 there first.
    ''' </summary>
    Private Alpha As Double
    Private isGageDataDownloaded As Boolean = False
    ''' <summary>
    ''' USGSBegDate and USGSEndDate are overwritten by the LSPC picker handlers, so the
    ''' observed-data window follows the model window.
    ''' </summary>
    Public USGSBegDate As Date
    Public USGSEndDate As Date
    ''' <summary>
    ''' Set only by txtGage_TextChanged, and only when the text parses as a nonzero whole number.
    ''' </summary>
    Private USGSGage As String
    Private RScript As String
    Private LanduseSum As Boolean = False
    Private StreamSum As Boolean = False
    ''' <summary>
    ''' The upper bound 2 gives three slots, but InitializeDataTables creates dictionaries only at
    ''' indices 0 and 1, so index 2 of these four arrays stays Nothing.
    ''' </summary>
    Private LSPCdlyQ(2) As SortedDictionary(Of Date, String)
    Private USGSdlyQ(2) As SortedDictionary(Of Date, String)
    Private USGSihc(2) As Dictionary(Of String, String)
    Private LSPCihc(2) As Dictionary(Of String, String)
    Private LSPCCalibFile As String = String.Empty
    Private tblSeries As DataTable
    Private tblIHC As DataTable
    Private tblStats As DataTable
    Private tblAnnStatsQ As DataTable
    Private tblLSPCOut As DataTable
    Private tblHydSpatial As DataTable
    Private tblAFDC As New Data.DataTable
    Private RunHydroAnal As Boolean = True
    Private RunWQAnal As Boolean = False
    Public LSPCBegDate As Date
    Public LSPCEndDate As Date
    Public LSPCSubbasinLayer As String = String.Empty
    Private OutputDir As String = ""
    Private MetDir As String = ""
    Private OutputType As String = "Standard"
    Private LanduseOutput As Integer = 0
    Private StreamOutput As Integer = 0
    Private SelectedBasin As String = ""
    Private LSPCBasinAreas As New List(Of Dictionary(Of Integer, Single))
    Private WithPS As Boolean = False
    Private DOBODModule As Integer = 0
    Private sdbFile As String = String.Empty
    Private NWISwdmFile As String = String.Empty
    Private USGSDataFile As String = String.Empty
    ''' <summary>
    ''' Declared with Dim at class level, which in a class makes this field Private like its
    ''' neighbours.
    ''' </summary>
    Dim dictFlowGages As New SortedDictionary(Of String, String)
    Private dictTblPCODE As New Dictionary(Of String, List(Of String))
    Private dictTblSTA As New Dictionary(Of String, List(Of String))
    Private selTable As String = String.Empty
    Private selPCODE As String = String.Empty
    Private lstStation As New List(Of String)
    Private dictSeries As New SortedDictionary(Of Date, List(Of String))
    Private USGSDataSource As Integer = 0
    Private lstObsWQVar As New List(Of String)
    Private isValidWQObsFile As Boolean = True

    Friend WithEvents txtAlpha As System.Windows.Forms.TextBox
    Friend WithEvents txtGage As System.Windows.Forms.TextBox
    Friend WithEvents optNWIS As System.Windows.Forms.RadioButton
    Friend WithEvents optWDM As System.Windows.Forms.RadioButton
    Friend WithEvents begDateLSPC As System.Windows.Forms.DateTimePicker
    Friend WithEvents endDateLSPC As System.Windows.Forms.DateTimePicker
    Friend WithEvents cboProbType As System.Windows.Forms.ComboBox
    Friend CalibType As Integer = 0
    ''' <summary>
    ''' With "As New" on a multi-name declaration, each name gets its own separate PointPairList
    ''' instance, not a shared one.
    ''' </summary>
    Private simSeries, obsSeries, errSeries As New PointPairList
    Private simProb As New PointPairList 'simulated series
    Private obsProb As New PointPairList 'observed series
    Private simflw, obsflw As New PointPairList
    Private simsro, obssro As New PointPairList
    Private AnnObsSeries As New PointPairList
    Private AnnFitSeries As New PointPairList
    Private QQObsSeries As New PointPairList
    Private QQFitSeries As New PointPairList
    ''' <summary>
    ''' ObsDly, SimDly and TimeDly are three independent lists, each created by its own New.
    ''' </summary>
    Private ObsDly, SimDly, TimeDly As New List(Of Double)
    Private AFDCsim, USGSobs, LCLobs, UCLobs As New PointPairList
    Private AFDCProb As New List(Of Double)
    Private isMap As Boolean = False
    ''' <summary>
    ''' Written only by CheckIfRExist, which runs last in the constructor.
    ''' </summary>
    Private isRExist As Boolean = False 'check if R exists
    ''' <summary>
    ''' Holds the full path of Rscript.exe, or an empty string when R is not available.
    ''' </summary>
    Private RPath As String = String.Empty

#Region "InitializeForm"
    ''' <summary>
    ''' The order of calls matters: the tables and dictionaries exist before any handler uses them,
    ''' and control defaults are set before CheckIfRExist switches the NWIS and WDM options.
    ''' </summary>
    Public Sub New(ByVal _aMapWin As MapWindow.Interfaces.IMapWin)
        '  This call is required by the Windows Form Designer.
        InitializeComponent()

        '  Add any initialization after the InitializeComponent() call.
        pMapWin = _aMapWin

        Call InitializeDataTables()
        Call InitializeControls()
        Call Load_IHAIndicators()
        ' Runs inside the constructor, so a missing R shows a message box before the form is first
        ' displayed.
        RPath = CheckIfRExist() 'Check if R program is installed
    End Sub

    ''' <summary>
    ''' Returns the Rscript.exe path, or an empty string, and sets isRExist and the NWIS/WDM radio
    ''' buttons to match the result.
    ''' </summary>
    Private Function CheckIfRExist() As String
        'returns the path to R exe; eg. C:\Program Files\R\R-3.1.1\bin\Rscript.exe
        Dim strRPath As String = String.Empty
        Dim boolRCore As Boolean = False

        ' RInstalled fills strRPath through ByRef; the returned flag, not the string, decides
        ' which branch runs below.
        boolRCore = RInstalled(strRPath) 'pass strRPath by ref to function RInstalled for output

        If Not boolRCore Then
            isRExist = False
            strRPath = String.Empty
            If Not isRExist Then
                Dim msg As String = "Calibration routine uses the option to query NWIS gage data. Please install R and " &
                                    "the USGS dataRetrieval/EGRET packages to use this option." & vbNewLine & vbNewLine &
                                    "Without R, calibration routines needs flow data in a wdm or wrdb sqlite database!"
                Call Windows.Forms.MessageBox.Show(msg, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Else
            isRExist = True
        End If

        ' Without R, the gage box and NWIS option are disabled and WDM is checked, so flow data
        ' must come from a file source.
        If isRExist Then
            optNWIS.Enabled = True
            txtGage.Enabled = True
            optNWIS.Checked = True
        Else
            strRPath = String.Empty
            optNWIS.Enabled = False
            txtGage.Enabled = False
            optNWIS.Checked = False
            optWDM.Checked = True
        End If

        Return strRPath
    End Function

    ''' <summary>
    ''' Searches HKLM\SOFTWARE for a key whose name contains "R-core", then a child containing "R",
    ''' then reads InstallPath from that child's first subkey. Its bin\Rscript.exe goes out only through
    ''' the ByRef RPath; the return value says whether R was found.
    ''' </summary>
    Private Function RInstalled(ByRef RPath As String) As Boolean
        ' Becomes True as soon as any SOFTWARE subkey name contains "R-core", so the FindFile
        ' fallback below is reached only when no such key exists at all.
        Dim rInsatlled As Boolean = False

        Try
            'http://stackoverflow.com/questions/24601109/finding-installed-r-software-version-from-registry
            Dim regR As Microsoft.Win32.RegistryKey
            Dim regC As Microsoft.Win32.RegistryKey
            Dim regUPath As Microsoft.Win32.RegistryKey
            Dim strRPath As String

            regR = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
            For Each valUser As String In regR.GetSubKeyNames()
                If valUser.Contains("R-core") Then
                    rInsatlled = True
                    Debug.WriteLine("R-core found!")
                    regC = regR.OpenSubKey(valUser)
                    ' This loop only writes debug output; the next loop walks the same subkey
                    ' names to find the path.
                    For Each valueKey As String In regC.GetSubKeyNames()
                        Debug.WriteLine("keys = " + valueKey)
                    Next
                    For Each valkey3 As String In regC.GetSubKeyNames()
                        Debug.WriteLine("keys = " + valkey3)
                        'read the path from the key value pair; it either exists as R64 or R or R32
                        If valkey3.Contains("R64") Or valkey3.Contains("R32") Or valkey3.Contains("R") Then
                            Debug.WriteLine("keys in if block = " + valkey3)
                            regUPath = regC.OpenSubKey(valkey3)
                            ' Returns on the first child subkey, so only that subkey's InstallPath
                            ' is used. For example, an InstallPath of D:\Apps\R yields
                            ' D:\Apps\R\bin\Rscript.exe.
                            For Each valuser2 As String In regUPath.GetSubKeyNames()
                                Debug.WriteLine("R : user subkey =" + valuser2)
                                Dim regFinal As Microsoft.Win32.RegistryKey = regUPath.OpenSubKey(valuser2)
                                'Then read its value containing the path (InstallPath)
                                strRPath = CStr(regFinal.GetValue("InstallPath"))
                                Debug.WriteLine("R Path =" + strRPath)
                                RPath = Path.Combine(strRPath, "bin", "Rscript.exe")
                                rInsatlled = True
                                Return rInsatlled
                            Next
                        End If
                    Next
                End If
            Next

            'Defaulting the path manually.
            If Not (rInsatlled) Then
                Dim strFilePath As String = String.Empty
                Dim subFolder As String = "Please specify path to R"
                Dim filename As String = "RScript.exe"
                Dim ext As String = ""
                Dim parent As String = ""
                Dim boolCheckValidFile As Boolean = False
                Dim boolPromptForFile As Boolean = False
                Dim nLevels As Integer = 1
                strFilePath = FindFile(subFolder, filename, ext, parent, boolCheckValidFile, boolPromptForFile, nLevels)
                If String.IsNullOrEmpty(strFilePath) Then
                    rInsatlled = False
                    Return rInsatlled
                Else
                    Debug.WriteLine("Rpath from findfile: frmCalib=" + strFilePath)
                    RPath = strFilePath
                    rInsatlled = True
                    Return rInsatlled
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error in checking Registry for path of R!" + vbCrLf + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)
            Return False
        End Try

        Return rInsatlled
    End Function

    ''' <summary>
    ''' Numeric result columns are typed as String, so values must be formatted before they are
    ''' stored; only the Date and Year columns are typed.
    ''' </summary>
    Private Sub InitializeDataTables()
        'Initialize the IHA table
        tblIHC = New Data.DataTable
        tblIHC.Columns.Add("Metric", GetType(String))
        tblIHC.Columns.Add("Description", GetType(String))
        tblIHC.Columns.Add("USGS Flow", GetType(String))
        tblIHC.Columns.Add("LSPC Flow", GetType(String))
        tblIHC.Columns.Add("%Diff Flow", GetType(String))
        tblIHC.Columns.Add("USGS Runoff", GetType(String))
        tblIHC.Columns.Add("LSPC Runoff", GetType(String))
        tblIHC.Columns.Add("%Diff Runoff", GetType(String))

        'Total Streamflow (cfs), Total Runoff (in/time_interval)
        'Initialize the Data series table
        tblSeries = New Data.DataTable
        tblSeries.Columns.Add("Date", GetType(Date))
        tblSeries.Columns.Add("Rainfall", GetType(String))
        tblSeries.Columns.Add("USGS Flow", GetType(String))
        tblSeries.Columns.Add("LSPC Flow", GetType(String))
        tblSeries.Columns.Add("USGS Runoff", GetType(String))
        tblSeries.Columns.Add("LSPC Runoff", GetType(String))

        'Initialize the Statistics series table
        tblStats = New Data.DataTable
        tblStats.Columns.Add("Statistics", GetType(String))
        tblStats.Columns.Add("Streamflow", GetType(String))
        tblStats.Columns.Add("Surface Runoff", GetType(String))
        tblStats.Columns.Add("Base Flow", GetType(String))

        'Initialize the Annual Statistics series table
        tblAnnStatsQ = New Data.DataTable
        tblAnnStatsQ.Columns.Add("Year", GetType(Integer))
        tblAnnStatsQ.Columns.Add("USGS, cfs", GetType(String))
        tblAnnStatsQ.Columns.Add("LSPC, cfs", GetType(String))
        tblAnnStatsQ.Columns.Add("Rainfall, in", GetType(String))
        tblAnnStatsQ.Columns.Add("PET, in", GetType(String))

        'Initialize the LSPC output table
        tblLSPCOut = New Data.DataTable
        tblLSPCOut.Columns.Add("Date", GetType(Date))
        tblLSPCOut.Columns.Add("YearMon", GetType(String))
        tblLSPCOut.Columns.Add("SSEDOUT", GetType(String))
        tblLSPCOut.Columns.Add("POQUAL1", GetType(String))
        tblLSPCOut.Columns.Add("POQUAL2", GetType(String))
        tblLSPCOut.Columns.Add("POQUAL3", GetType(String))
        tblLSPCOut.Columns.Add("CONC1", GetType(String))
        tblLSPCOut.Columns.Add("CONC2", GetType(String))
        tblLSPCOut.Columns.Add("CONC3", GetType(String))
        tblLSPCOut.Columns.Add("DOX", GetType(String))
        tblLSPCOut.Columns.Add("TEMP", GetType(String))

        tblHydSpatial = New Data.DataTable
        tblHydSpatial.Columns.Add("Subbasin", GetType(String))
        tblHydSpatial.Columns.Add("Rainfall, in", GetType(String))
        tblHydSpatial.Columns.Add("Surface Runoff, in", GetType(String))
        tblHydSpatial.Columns.Add("Interflow, in", GetType(String))
        tblHydSpatial.Columns.Add("Groundwater, in", GetType(String))
        tblHydSpatial.Columns.Add("Total Outflow, in", GetType(String))
        tblHydSpatial.Columns.Add("Streamflow, cfs", GetType(String))


        'Initialize the IHA dictionary
        Dim sIndx As Integer
        ' Fills only slots 0 and 1 of each two-slot array, with a USGS and an LSPC dictionary at
        ' each index.
        For sIndx = 0 To 1
            USGSihc(sIndx) = New Dictionary(Of String, String)
            LSPCihc(sIndx) = New Dictionary(Of String, String)
            USGSdlyQ(sIndx) = New SortedDictionary(Of Date, String)
            LSPCdlyQ(sIndx) = New SortedDictionary(Of Date, String)
        Next

    End Sub

    ''' <summary>
    ''' Runs after InitializeComponent, so setting values here fires the WithEvents handlers below.
    ''' </summary>
    Private Sub InitializeControls()
        'Initialize LSPC ending date
        endDateLSPC.Value = System.DateTime.Now

        'Disable the Generate menu when all controls are not initialized
        mnuGenerate.Enabled = False
        mnuReport.Enabled = False

        txtAlpha.Text = (0.95).ToString
        txtRatio.Text = (1.0).ToString("0.0")
        Alpha = Convert.ToDouble(txtAlpha.Text)
        AreaRatio = Convert.ToDouble(txtRatio.Text)
        cboSeriesType.SelectedIndex = 0
        cboProbType.SelectedIndex = 0

        ' Hides the result tabs so the form opens on the setup pages; each Contains check stops
        ' Remove from running on a page that is already gone.
        If tabCtl.Contains(tabPageSeries) Then tabCtl.TabPages.Remove(tabPageSeries)
        If tabCtl.Contains(tabPageAnal) Then tabCtl.TabPages.Remove(tabPageAnal)
        If tabCtl.Contains(tabPageGraph) Then tabCtl.TabPages.Remove(tabPageGraph)
        If tabCtl.Contains(tabPageAnal) Then tabCtl.TabPages.Remove(tabPageAnal)
        If tabCtl.Contains(tabPageSpatial) Then tabCtl.TabPages.Remove(tabPageSpatial)
        If tabCtl.Contains(tabPageAFDC) Then tabCtl.TabPages.Remove(tabPageAFDC)
        If tabCtl.Contains(tabPageLUsum) Then tabCtl.TabPages.Remove(tabPageLUsum)
        If tabCtl.Contains(tabPageRCHsum) Then tabCtl.TabPages.Remove(tabPageRCHsum)

    End Sub


    ''' <summary>
    ''' With AndAlso it returns False only when the gage box and both picker strings are all empty;
    ''' for example, an empty gage box alone still returns True.
    ''' </summary>
    Private Function CheckControls() As Boolean
        If String.IsNullOrEmpty(txtGage.Text) AndAlso String.IsNullOrEmpty(begDateLSPC.ToString) AndAlso String.IsNullOrEmpty(endDateLSPC.ToString) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Copies the start date into both LSPC and USGS fields, then refreshes whether Generate is
    ''' enabled.
    ''' </summary>
    Private Sub begDateLSPC_ValueChanged(sender As Object, e As EventArgs) Handles begDateLSPC.ValueChanged
        LSPCBegDate = CDate(begDateLSPC.Value)
        USGSBegDate = LSPCBegDate
        If CheckControls() Then mnuGenerate.Enabled = True Else mnuGenerate.Enabled = False
    End Sub

    Private Sub endDateLSPC_ValueChanged(sender As Object, e As EventArgs) Handles endDateLSPC.ValueChanged
        LSPCEndDate = CDate(endDateLSPC.Value)
        USGSEndDate = LSPCEndDate
        If CheckControls() Then mnuGenerate.Enabled = True Else mnuGenerate.Enabled = False
    End Sub
    ''' <summary>
    ''' Any text that Convert.ToInt64 cannot parse, including an empty box, throws and resets the
    ''' box to the default gage. That reset raises TextChanged again, and the second pass then
    ''' parses.
    ''' </summary>
    Private Sub txtGage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGage.TextChanged
        Try
            ' The raw text, not the parsed number, is stored, so leading zeros survive: "02329600"
            ' parses to 2329600, which is nonzero, and USGSGage becomes "02329600". A text of "0"
            ' leaves USGSGage unchanged.
            If Convert.ToInt64(txtGage.Text) <> 0 Then USGSGage = txtGage.Text
        Catch ex As Exception
            txtGage.Text = "02329600"
        End Try
        If CheckControls() Then mnuGenerate.Enabled = True Else mnuGenerate.Enabled = False
    End Sub
    Private Sub txtOut_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If CheckControls() Then
        Else
        End If
    End Sub

    Private Sub begDateUSGS_ValueChanged(sender As Object, e As EventArgs)
    End Sub
#End Region


End Class
