Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

''' <summary>
''' The project form's Calculate step on a small project (SetupData) in the host stand-in writes the
''' setup file (.lspc) with the model tables, adds the LSPCSubbasins and LSPCReaches layers and the GIS report;
''' Upload runs part 002 (LSPCProcDB.exe) on it and the project database holds the tables; Write Input starts
''' the model on the database. The host runs in an application domain of its own, driven by a thread there.
''' </summary>
Public Class SetupTests
    Implements IClassFixture(Of HostFixture)

    Const Timeout As Integer = 60000
    Private ReadOnly fx As HostFixture

    Public Sub New(fixture As HostFixture)
        fx = fixture
    End Sub

    ''' <summary>
    ''' The weather (.air) files of the stations Calculate assigns to subbasins 1 and 2: precipitation from the
    ''' rain source (the NLDAS cell, or else the nearest observed station), the other six from the nearest
    ''' observed station (the weather source).
    ''' </summary>
    Private Shared Function AirFiles(rain As String) As String()
        Return {1, 2}.Select(Function(s) If(rain = "NLDAS", "X1Y1", "ST" & s) & String.Concat(Enumerable.Repeat("_ST" & s, 6)) & ".air").ToArray()
    End Function

    ''' <summary>A project in a new folder of the test data: the map layers and the host's data for Setup.</summary>
    Private Function NewProject(name As String, rain As String, withPointSources As Boolean, ByRef layers As String()) As String()
        Dim dir As String = Path.Combine(fx.Data, name)
        layers = SetupData.Make(dir)
        Directory.CreateDirectory(Path.Combine(dir, "basin"))
        Return {Path.Combine(dir, "basin", "basin.lpj"), Path.Combine(dir, "met.wdm"), Path.Combine(dir, "subbasins_GIS.csv"),
                If(withPointSources, Path.Combine(dir, "dmr.csv"), ""), rain}
    End Function

    ''' <summary>The .lspc file's tables: name => rows (the column line first).</summary>
    Private Shared Function Sections(lines As String()) As Dictionary(Of String, List(Of String))
        Dim tables As New Dictionary(Of String, List(Of String))
        Dim current As List(Of String) = Nothing
        For Each l As String In lines.Skip(1)
            If l.StartsWith("@TABLE=") Then
                current = New List(Of String)
                tables.Add(l.Substring(7), current)
            Else
                current.Add(l)
            End If
        Next
        Return tables
    End Function

    Private Shared Function Query(database As String, sql As String) As String()
        Using p As Process = Process.Start(New ProcessStartInfo("sqlite3", "-separator , """ & database & """ """ & sql & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    <Fact>
    Public Sub CalculateWritesTheSetupFileTheUploadFillsTheDatabaseAndWriteInputStartsTheModel()
        Dim layers As String() = Nothing
        Dim data As String() = NewProject("setup", "NLDAS", True, layers)
        Dim dir As String = Path.GetDirectoryName(data(1))
        Dim db As String = Path.Combine(dir, "basin", "basin.mdb"), dmr As String = data(3)
        Dim domain As AppDomain = fx.RunHost(AddressOf StartSetup, 5 * Timeout, data, layers)
        Dim air As String() = AirFiles("NLDAS")

        ' The setup file: the database and the DMR file, then the tables.
        Dim lines As String() = File.ReadAllLines(Path.Combine(dir, "basin", "basin.lspc"))
        Assert.Equal(db & "," & dmr, lines(0))
        Dim t As Dictionary(Of String, List(Of String)) = Sections(lines)
        Dim period As String = New Date(Date.Now.Year - 11, 1, 1).ToShortDateString & "," & New Date(Date.Now.Year - 1, 12, 31).ToShortDateString
        Assert.Equal({"@RUNSTART,RUNEND,DELT_MIN", period & ",60"}, t("Simulation Time"))
        ' land use: pervious and impervious rows (code + 100) of the GIS file, named from the NLCD list
        Assert.Equal({"@SUBBASIN,LUCODE,LUDESC,AREA_AC", "1,41,'Deciduous Forest',150", "1,141,'Impervious Deciduous Forest',0", "1,21,'Developed Open Space',90",
                      "1,121,'Impervious Developed Open Space',7.1", "2,82,'Cultivated Crops',200", "2,182,'Impervious Cultivated Crops',0",
                      "2,21,'Developed Open Space',40", "2,121,'Impervious Developed Open Space',7.1"}, t("Landuse"))
        Assert.Equal({"@SUBBASIN", "1", "2"}, t("SelWatershed"))
        Assert.Equal(33, t("LandUseReclass").Count)
        ' the soil group of the largest area (W is no hydrologic group); DEFID 1 to 4 for A to D
        Assert.Equal({"@SUBBASIN,DEFID,COMMENT", "1,2,'B'", "2,3,'C'"}, t("ModelMapping"))
        ' per subbasin and model land use (1 to 10), once after two Calculates: the grid's slope 0.05, and the mean
        ' elevation (m) in feet
        Assert.Equal(21, t("Watershed_Physical").Count)
        Assert.Equal("1,1,0.05,300,902,902", t("Watershed_Physical")(1))
        Assert.Equal("2,10,0.05,300,738,738", t("Watershed_Physical")(20))
        ' the Taudem reaches: length, slope (% to m/m) and the width and depth from the upstream area
        Assert.Equal({"1,1,1,1,0,0,0.13,800,0.025,1.29,0.13,1,1,2,0.04,1.5,0.5,0.0, 0.0",
                      "2,2,1,1,0,0,0.1970432,1200,0.01,1.702165,0.1970432,1,1,2,0.04,1.5,0.5,0.0, 0.0"}, t("ReachModel").Skip(1))
        Assert.Equal({"@RCHID,OUTLET,TARGETRCH", "1,1,2", "2,1,0"}, t("ReachNetwork"))
        Assert.Equal({"@WFILEID,FILENAME,WFILETYPE", "1,'" & air(0) & "',1", "2,'" & air(1) & "',1"}, t("WeatherFileNames"))
        Assert.Equal({"@SUBBASIN,WSTNUM,FRACTION,WSRANK", "1,1,1,1", "2,2,1,1"}, t("WeatherMapping"))
        Assert.Equal({"@WSTNUM,ElevationFt", "1,908.56", "2,744.56"}, t("WeatherElevation"))
        ' the permit found in subbasin 2 (both its pipes), not the one outside; its withdrawal
        Assert.Equal({"@PERMIT,PIPE,SUBBASIN", "'GA0000001','001',2", "'GA0000001','002',2"}, t("SelDischarge"))
        Assert.Equal({"@SUBBASIN,PERMIT,PIPE,WD_Target", "'2','GA0000001','002',-1"}, t("PS_Withdrawal_Target"))
        Assert.Equal({"@DEFID", "2", "3"}, t("USERLIST-DEFID"))
        Assert.Equal({"@RGID", "1"}, t("USERLIST-RGID"))
        Assert.Equal(Enumerable.Range(1, 10).Select(Function(i) i.ToString), t("USERLIST-Landuse").Skip(1))

        ' the subbasin layer's calculated fields and stations
        Dim sf As New MapWinGIS.Shapefile
        Assert.True(sf.Open(Path.Combine(dir, "basin", "GIS", "LSPCsubbasin.shp")))
        Dim fields As String() = Enumerable.Range(0, sf.NumFields).Select(Function(f) sf.Field(f).Name).ToArray()
        Dim cell = Function(name As String, i As Integer) Convert.ToString(sf.CellValue(Array.IndexOf(fields, name), i), Globalization.CultureInfo.InvariantCulture)
        Assert.Equal({"0.05", "275", "X1Y1", "ST1", "ST1"}, {cell("SLO1", 0), cell("MEANELEV", 0), cell("PREC", 0), cell("ATEM", 0), cell("CLOU", 0)})
        Assert.Equal({"0.05", "225", "X1Y1", "ST2", "ST2"}, {cell("SLO1", 1), cell("MEANELEV", 1), cell("PREC", 1), cell("ATEM", 1), cell("CLOU", 1)})
        Assert.Equal(1000000 / 4046.86, CDbl(sf.CellValue(Array.IndexOf(fields, "AREAACRES"), 0)), 4)
        sf.Close()
        Assert.Contains("LSPCSubbasins", CType(domain.GetData("layers"), String()))
        Assert.Contains("LSPCReaches", CType(domain.GetData("layers"), String()))

        ' the GIS report, with the soils and the point sources
        Dim report As String = File.ReadAllText(Directory.GetFiles(Path.Combine(dir, "basin", "GIS"), "*.htm").Single())
        Assert.Contains("Hydrologic soil group B", report)
        Assert.Contains("<td align=""center"">Town WWTP</td>", report)
        Assert.Equal({"True", "False", "True"}, CType(domain.GetData("menus"), String()))
        Assert.Equal("frmViewReports", CStr(domain.GetData("report")))
        ' the tree shows each table; the water-quality grids are the database's parameters
        Assert.Equal({"SUBBASINS 2", "REACHES 2", "SOILMAPPING 2", "LANDUSECODEMD 32", "WATERSHEDPHYSICAL 20", "DMR 4", "PCSOUTFALL 2", "WEATHERMAPPING 2", "MODELPARAM 7"},
                     CType(domain.GetData("tree"), String()))
        Assert.Equal({"TabWQ", "7", "0", "6"}, CType(domain.GetData("wq"), String()))

        ' Upload: the database holds the tables; then Write Input started the model and closed the form.
        Assert.Equal({"1,41,Deciduous Forest,150.0", "2,121,Impervious Developed Open Space,7.1"}, Query(db, "SELECT * FROM Landuse WHERE (SUBBASIN, LUCODE) IN (VALUES (1, 41), (2, 121)) ORDER BY SUBBASIN"))
        Assert.Equal({"1,2,B", "2,3,C"}, Query(db, "SELECT * FROM ModelMapping ORDER BY SUBBASIN"))
        Assert.Equal({"20"}, Query(db, "SELECT COUNT(*) FROM WATERSHED_PHYSICAL"))
        Assert.Equal({"1,1,0.025,800.0", "2,2,0.01,1200.0"}, Query(db, "SELECT SUBBASIN, RCHID, SLOPE, LEN_M FROM ReachModel ORDER BY RCHID"))
        Assert.Equal({"1,2", "2,0"}, Query(db, "SELECT RCHID, TARGETRCH FROM ReachNetwork ORDER BY RCHID"))
        Assert.Equal({"1," & air(0), "2," & air(1)}, Query(db, "SELECT WFILEID, FILENAME FROM WeatherFileNames ORDER BY WFILEID"))
        Assert.Equal({"GA0000001,001,2", "GA0000001,002,2"}, Query(db, "SELECT * FROM SelDischarge ORDER BY PIPE"))
        Assert.Equal({"4"}, Query(db, "SELECT COUNT(*) FROM DMR"))
        Assert.Equal({"True", "True"}, CType(domain.GetData("written"), String()))
    End Sub

    <Fact>
    Public Sub WithoutPointSourcesAndWithObservedRainTheSetupHasNoDischarges()
        Dim layers As String() = Nothing
        Dim data As String() = NewProject("observed", "NCDC", False, layers)
        Dim db As String = Path.Combine(Path.GetDirectoryName(data(0)), "basin.mdb")
        fx.RunHost(AddressOf StartSetup, 5 * Timeout, data, layers)

        ' the database alone on the first line; no discharge or withdrawal tables; precipitation from the
        ' nearest observed station
        Dim lines As String() = File.ReadAllLines(Path.ChangeExtension(data(0), ".lspc"))
        Assert.Equal(db, lines(0))
        Dim t As Dictionary(Of String, List(Of String)) = Sections(lines)
        Assert.DoesNotContain("SelDischarge", t.Keys)
        Assert.DoesNotContain("PS_Withdrawal_Target", t.Keys)
        Dim air As String() = AirFiles("NCDC")
        Assert.Equal({"@WFILEID,FILENAME,WFILETYPE", "1,'" & air(0) & "',1", "2,'" & air(1) & "',1"}, t("WeatherFileNames"))
        Assert.Empty(Query(db, "SELECT * FROM SelDischarge"))
        Assert.Equal({"1," & air(0), "2," & air(1)}, Query(db, "SELECT WFILEID, FILENAME FROM WeatherFileNames ORDER BY WFILEID"))
    End Sub

    ' ---- in the host's domain


    Private Shared Sub StartSetup()
        Drive(Sub(data)
                  ' the layers on the map, as File > Add Layer adds them (the host's IMapWin, late bound: the
                  ' host has its own copy of the interface library)
                  Dim mapWin As Object = MainForm.GetType().GetField("mMapWin", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MainForm)
                  For Each layer As String In CType(AppDomain.CurrentDomain.GetData("layers"), String())
                      UI(Sub() mapWin.Layers.Add(layer))
                  Next
                  Setup(data)
              End Sub)
    End Sub

    ''' <summary>
    ''' Project Setup: a new project on the weather database, the GIS file, the DMR file (point sources, when
    ''' given) and the rain source, created; the reach layer and the point source fields chosen; Calculate; the tables, the report and the
    ''' water-quality grids looked at; Upload (the uploader's message answered); Write Input.
    ''' </summary>
    Private Shared Sub Setup(data As String())
        Dim frm As Form = OpenProjectForm(data(0))
        UI(Sub()
               Ctl(Of TextBox)(frm, "txtWeaDB").Text = data(1)
               Ctl(Of TextBox)(frm, "txtImportGIS").Text = data(2)
               Ctl(Of CheckBox)(frm, "chkPS").Checked = data(3) <> ""
               Ctl(Of TextBox)(frm, "txtDMRFile").Text = data(3)
               Ctl(Of ComboBox)(frm, "cboRain").SelectedItem = data(4)
           End Sub)
        Dim menu As MenuStrip = frm.MainMenuStrip
        Dim item = Function(name As String) menu.Items(name)
        Later(Sub() item("mnuProject").PerformClick())
        WaitFor(Function() If(NoMessage("creating the project") AndAlso item("mnuProject").Visible, Nothing, frm), "the project to be created")

        ' the weather files, as written before (Write Air Files)
        For Each air As String In AirFiles(data(4))
            File.WriteAllText(Path.Combine(Path.GetDirectoryName(data(0)), "Weather", air), "1    LSPC METEOROLOGICAL DATA FILE" & vbLf)
        Next
        UI(Sub()
               Ctl(Of ComboBox)(frm, "cboReach").SelectedItem = "streams"
               If data(3) = "" Then Exit Sub
               Ctl(Of ComboBox)(frm, "cboNPDESField").SelectedItem = "NPDES"
               Ctl(Of ComboBox)(frm, "cboFacNameField").SelectedItem = "FAC_NAME"
           End Sub)
        Later(Sub() item("mnuCalculate").PerformClick())
        WaitFor(Function() If(NoMessage("calculating") AndAlso item("mnuCalculate").Visible, Nothing, frm), "the calculation")
        AppDomain.CurrentDomain.SetData("menus", UI(Function() {item("mnuUploadDB").Enabled.ToString, item("mnuWriteInp").Enabled.ToString, item("mnuViewGISReports").Enabled.ToString}))
        AppDomain.CurrentDomain.SetData("layers", UI(Function() Ctl(Of ListView)(MainForm).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()))

        Dim tree As TreeView = Ctl(Of TreeView)(frm, "treeLSPC")
        Dim shown As New List(Of String)
        For Each node In {"SUBBASINS:dgvBasins", "REACHES:dgvReach", "SOILMAPPING:dgvSoils", "LANDUSECODEMD:dgvLanduseCode", "WATERSHEDPHYSICAL:dgvWatershed",
                          "DMR:dgvDMR", "PCSOUTFALL:dgvPCS", "WEATHERMAPPING:dgvWeaMap", "MODELPARAM:dgvWQParm"}.Select(Function(n) n.Split(":"c))
            shown.Add(node(0) & " " & UI(Function()
                                               tree.SelectedNode = tree.Nodes.Find(node(0), True)(0)
                                               Return CType(Ctl(Of DataGridView)(frm, node(1)).DataSource, DataTable).Rows.Count
                                           End Function))
        Next
        AppDomain.CurrentDomain.SetData("tree", shown.ToArray())

        Later(Sub() item("mnuViewGISReports").PerformClick())
        Dim report As Form = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmViewReports" AndAlso f.Visible), "the report")
        AppDomain.CurrentDomain.SetData("report", report.GetType().Name)
        UI(Sub() report.Close())

        UI(Sub() item("mnuWQParam").PerformClick())
        AppDomain.CurrentDomain.SetData("wq", UI(Function() New String() {Ctl(Of TabControl)(frm, "tabWCS").SelectedTab.Name,
                                                                         CType(Ctl(Of DataGridView)(frm, "dgvWQParam").DataSource, DataTable).Rows.Count.ToString,
                                                                         CType(Ctl(Of DataGridView)(frm, "dgvSelParm").DataSource, DataTable).Rows.Count.ToString,
                                                                         CType(Ctl(Of DataGridView)(frm, "dgvOtherParam").DataSource, DataTable).Rows.Count.ToString}))

        ' Calculate again, back on the hydrology tabs with the reach layer chosen anew: the tables are refilled, not added to
        UI(Sub()
               item("mnuHydrology").PerformClick()
               Ctl(Of ComboBox)(frm, "cboReach").SelectedIndex = -1
               Ctl(Of ComboBox)(frm, "cboReach").SelectedItem = "streams"
           End Sub)
        Later(Sub() item("mnuCalculate").PerformClick())
        WaitFor(Function() If(NoMessage("calculating again") AndAlso item("mnuCalculate").Visible, Nothing, frm), "the second calculation")

        ' Upload: the window's thread waits for the uploader, whose message (a window of its own, no title) is
        ' answered here; the flag is queued behind the click.
        Dim uploaded As Boolean = False
        Dim ours As Long = UI(Function() MainForm.Handle.ToInt64() >> 21)
        Later(Sub() item("mnuUploadDB").PerformClick())
        Later(Sub() uploaded = True)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        AppDomain.CurrentDomain.SetData("step", "the upload")
        Do Until uploaded
            For Each w As String In Tool("search --onlyvisible --maxdepth 2 --name .*").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If CLng(w) >> 21 <> ours AndAlso CLng(w) >> 21 <> 0 AndAlso Tool("getwindowname " & w).Trim() = "" Then Tool("key --window " & w & " Return")
            Next
            If sw.ElapsedMilliseconds > 2 * Timeout Then Throw New TimeoutException("waited in vain for the upload")
            Thread.Sleep(500)
        Loop
        Dim canWrite As Boolean = UI(Function() item("mnuWriteInp").Enabled)
        Later(Sub() item("mnuWriteInp").PerformClick())
        WaitFor(Function() If(frm.IsDisposed, frm, Nothing), "the form to close after Write Input")
        AppDomain.CurrentDomain.SetData("written", {canWrite.ToString, frm.IsDisposed.ToString})
    End Sub

    ''' <summary>True while no message box is open; a message box on the way is a failure.</summary>
    Private Shared Function NoMessage(what As String) As Boolean
        Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().FullName.Contains("MessageBox") AndAlso f.Visible)
        If box IsNot Nothing Then Throw New Exception("message while " & what & ": " & String.Join(" ", AllText(box)))
        Return True
    End Function

    Private Shared Function Tool(args As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>LSPC > Project Setup, the project file named in the file dialog; returns the project form.</summary>
    Private Shared Function OpenProjectForm(project As String) As Form
        Dim lspc As ToolStripMenuItem = WaitFor(Function() CType(MainForm.MainMenuStrip.Items("mnuLSPC"), ToolStripMenuItem), "the plug-in's menu")
        Later(Sub() lspc.DropDownItems("mnuLSPCBasins").PerformClick())
        AnswerFileDialog(project, "Save")
        Dim frm As Form = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmLSPCBasins" AndAlso f.Visible), "the project form")
        ' Activated gives it its project folder
        WaitActivated(frm, Function() Ctl(Of Label)(frm, "lblProject").Text = project)
        Return frm
    End Function

    Private Shared Function AllText(root As Control) As IEnumerable(Of String)
        Return {root.Text}.Concat(root.Controls.Cast(Of Control).SelectMany(Function(c) AllText(c)))
    End Function




    Private Shared Function WaitFor(Of T As Class)(f As Func(Of T), what As String, Optional onUI As Boolean = True) As T
        AppDomain.CurrentDomain.SetData("step", what)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Dim r As T = If(onUI, UI(f), f())
                If r IsNot Nothing Then Return r
            Catch ex As InvalidOperationException   ' the form list changed while read off the window's thread
            End Try
            If sw.ElapsedMilliseconds > Timeout Then Throw New TimeoutException("waited in vain for " & what)
            Thread.Sleep(200)
        Loop
    End Function

End Class
