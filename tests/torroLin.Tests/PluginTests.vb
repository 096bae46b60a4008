Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

''' <summary>
''' For all tests: a display of its own (Xvfb) with a window manager (evilwm: the project form takes its
''' project folder in Form.Activated, which Mono raises only when a window manager activates the window),
''' the test data (a UTM subbasin, reach and cataloging-unit layer, a weather database with two stations
''' and a pre-processed GIS file), and the host installed as a copy of out/ in a folder whose name has a space
''' (as under "Program Files"), with Plugins/ beside the tests pointing at its Plugins/, where the host looks
''' for its plug-ins.
''' </summary>
Public Class HostFixture
    Implements IDisposable

    Public ReadOnly OutDir As String
    Public ReadOnly Data As String = Path.Combine(Path.GetTempPath(), "torrolin" & Guid.NewGuid().ToString("N").Substring(0, 8))

    Public Sub New()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "out", "MapWindow.exe"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        ' a copy, not a link: Mono resolves a link in the entry assembly's location, where the plug-in finds its programs
        OutDir = Path.Combine(Data, "lspc copy", "out")
        Directory.CreateDirectory(Path.GetDirectoryName(OutDir))
        Run("cp", "-r """ & Path.Combine(dir, "out") & """ """ & OutDir & """").WaitForExit()

        Dim plugins As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plugins")
        Run("ln", "-sfn """ & Path.Combine(OutDir, "Plugins") & """ """ & plugins & """").WaitForExit()

        ' Xvfb ends by itself when its last client has gone: the host's windows stay connected to it until this
        ' process ends.
        Dim xvfb As Process = Run("Xvfb", "-displayfd 1 -terminate -screen 0 1280x1024x24 -nolisten tcp", True)
        Environment.SetEnvironmentVariable("DISPLAY", ":" & xvfb.StandardOutput.ReadLine().Trim())
        ' The window manager ends when this process has ended (however it ends); then Xvfb has no client left.
        Run("sh", "-c ""evilwm & wm=$!; while kill -0 " & Process.GetCurrentProcess().Id & " 2>/dev/null; do sleep 1; done; kill $wm""")
        Thread.Sleep(1000)

        MakeData()
    End Sub

    Private Function Run(file As String, args As String, Optional output As Boolean = False) As Process
        Dim si As New ProcessStartInfo(file, args)
        si.UseShellExecute = False
        si.RedirectStandardOutput = output
        Return Process.Start(si)
    End Function

    Const Utm17 As String = "PROJCS[""NAD_1983_UTM_Zone_17N"",GEOGCS[""GCS_North_American_1983"",DATUM[""D_North_American_1983"",SPHEROID[""GRS_1980"",6378137.0,298.257222101]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",-81.0],PARAMETER[""Scale_Factor"",0.9996],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"

    ''' <summary>A shapefile of one shape per part list, with an integer SUBBASIN field, and its .prj.</summary>
    Private Sub WriteLayer(name As String, type As MapWinGIS.ShpfileType, shapes As Double()())
        Dim sf As New MapWinGIS.Shapefile
        Dim file As String = Path.Combine(Data, name & ".shp")
        sf.CreateNew(file, type)
        sf.StartEditingShapes(True)
        sf.EditInsertField(New MapWinGIS.Field With {.Name = "SUBBASIN", .Type = MapWinGIS.FieldType.INTEGER_FIELD, .Width = 10}, 0)
        For i As Integer = 0 To shapes.Length - 1
            Dim shp As New MapWinGIS.Shape
            shp.Create(type)
            For k As Integer = 0 To shapes(i).Length - 1 Step 2
                shp.InsertPoint(New MapWinGIS.Point With {.x = shapes(i)(k), .y = shapes(i)(k + 1)}, shp.numPoints)
            Next
            sf.EditInsertShape(shp, i)
            sf.EditCellValue(0, i, i + 1)
        Next
        sf.StopEditingShapes(True, True)
        sf.Close()
        IO.File.WriteAllText(Path.ChangeExtension(file, ".prj"), Utm17)
    End Sub

    Private Sub MakeData()
        Directory.CreateDirectory(Data)
        Dim x As Double = 740000, y As Double = 3710000
        WriteLayer("subbasins", MapWinGIS.ShpfileType.SHP_POLYGON, {
            New Double() {x, y, x, y + 1000, x + 1000, y + 1000, x + 1000, y, x, y},
            New Double() {x + 1000, y, x + 1000, y + 1000, x + 2000, y + 1000, x + 2000, y, x + 1000, y}})
        WriteLayer("reaches", MapWinGIS.ShpfileType.SHP_POLYLINE, {
            New Double() {x + 500, y + 900, x + 500, y + 100, x + 1000, y + 100},
            New Double() {x + 1500, y + 900, x + 1500, y + 100, x + 1000, y + 100}})
        WriteLayer("Cataloging Unit Boundaries", MapWinGIS.ShpfileType.SHP_POLYGON, {
            New Double() {x, y, x, y + 1000, x + 2000, y + 1000, x + 2000, y, x, y}})

        ' The weather database (the text form of the WDM stand-in): an observed station with the seven
        ' constituents and an NLDAS grid cell with rain, at the same place.
        Dim lines As New List(Of String)
        Dim dsn As Integer = 0
        For Each c As String In {"PREC", "ATEM", "PEVT", "WIND", "SOLR", "DEWP", "CLOU", "NLDAS PREC"}
            dsn += 1
            Dim nldas As Boolean = c.StartsWith("NLDAS")
            lines.AddRange({"DSN " & dsn, "StaId: " & If(nldas, "X100Y200", "GA001"), "Constituent: " & c.Replace("NLDAS ", ""),
                            "Scenario: " & If(nldas, "NLDAS", "OBSERVED"), "Latitude: 33.5", "Longitude: -84.4", "Description: Test", "DATA"})
            For h As Integer = 0 To 23
                lines.Add("2000-01-01 " & h.ToString("00") & ":00 " & (dsn + h / 100.0).ToString(Globalization.CultureInfo.InvariantCulture))
            Next
            lines.Add("END")
        Next
        File.WriteAllLines(Path.Combine(Data, "met.wdm"), lines)
        File.WriteAllLines(Path.Combine(Data, "basin_GIS.txt"), {"LANDUSE,NLCD", "SUBBASIN,LUCODE,PERV_AC,IMP_AC,SINK_AC",
                           "1,41,240.0,7.1,0.0", "2,82,240.0,7.1,0.0", "@ELEV_BASIN", "1,250.5", "2,240.0", "@SOILS_BASIN", "1,B,247.1", "2,C,247.1"})
    End Sub

    Public ReadOnly Property Layers As String()
        Get
            Return {"subbasins.shp", "reaches.shp", "Cataloging Unit Boundaries.shp"}.Select(Function(f) Path.Combine(Data, f)).ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Runs the host in a domain of its own, the driver (a start in that domain) handed the data and the layers;
    ''' returns the domain once the host has closed, or throws what the driver or the host failed with.
    ''' </summary>
    Public Function RunHost(driver As CrossAppDomainDelegate, timeout As Integer, data As String(), Optional layers As String() = Nothing) As AppDomain
        Dim domain As AppDomain = AppDomain.CreateDomain("MapWindow" & Guid.NewGuid().ToString("N"), Nothing, AppDomain.CurrentDomain.SetupInformation)
        domain.SetData("data", data)
        domain.SetData("layers", layers)
        domain.DoCallBack(driver)
        Dim failed As Exception = Nothing
        Dim app As New Thread(Sub()
                                  Try
                                      domain.ExecuteAssembly(Path.Combine(OutDir, "MapWindow.exe"))
                                  Catch ex As Exception
                                      failed = ex
                                  End Try
                              End Sub)
        app.IsBackground = True
        app.Start()
        If Not app.Join(timeout) Then Throw New TimeoutException("the host did not close (a step or dialog hung); last step: " & CStr(domain.GetData("step")) & " " & CStr(domain.GetData("error")))
        If failed IsNot Nothing Then Throw failed
        Dim err As String = CStr(domain.GetData("error"))
        If err IsNot Nothing Then Throw New Xunit.Sdk.XunitException(err)
        Return domain
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Data, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' The plug-in in the host stand-in: out/MapWindow.exe runs through its own Main in an application domain of
''' its own and loads the plug-in from Plugins/; a thread in that domain clicks the menus and answers the
''' dialogs (Mono's dialogs are forms of their own), as a user would.
''' </summary>
Public Class PluginTests
    Implements IClassFixture(Of HostFixture)

    Const Timeout As Integer = 30000
    Private ReadOnly fx As HostFixture

    Public Sub New(fixture As HostFixture)
        fx = fixture
    End Sub

    <Fact>
    Public Sub PluginAddsItsMenuAndOpensEachForm()
        Dim project As String = Path.Combine(fx.Data, "menus", "menus.lpj")
        Directory.CreateDirectory(Path.GetDirectoryName(project))
        Dim domain As AppDomain = fx.RunHost(AddressOf StartOpenForms, 4 * Timeout, {project}, fx.Layers)
        Assert.Equal({"mnuLSPCBasins", "mnuLSPCCalib", "mnuLSPCCalibWQ", "mnuLSPCCompare"}, CType(domain.GetData("menu"), String()))
        Assert.Equal({"frmLSPCBasins", "frmCalib", "frmCalibWQ", "frmModelCompare"}, CType(domain.GetData("opened"), String()))
        ' a project file named in the dialog that did not exist is created (empty) for the new project
        Assert.True(File.Exists(project))
    End Sub

    <Fact>
    Public Sub CreatingAProjectWritesItsFilesDatabaseAndStationLayer()
        Dim dir As String = Path.Combine(fx.Data, "basin")
        Directory.CreateDirectory(dir)
        Dim project As String = Path.Combine(dir, "basin.lpj")
        Dim wdm As String = Path.Combine(fx.Data, "met.wdm"), gis As String = Path.Combine(fx.Data, "basin_GIS.txt")
        Dim domain As AppDomain = fx.RunHost(AddressOf StartCreateProject, 4 * Timeout, {project, wdm, gis}, fx.Layers)

        ' the project file, the database copied from the template, the folders and the model engine
        Dim settings As Dictionary(Of String, String) = File.ReadAllLines(project).ToDictionary(Function(l) l.Substring(0, l.IndexOf("="c)), Function(l) l.Substring(l.IndexOf("="c) + 1))
        Assert.Equal(Path.Combine(dir, "basin.mdb"), settings("ProjectDatabase"))
        Assert.Equal(wdm, settings("WeatherDatabase"))
        Assert.Equal(gis, settings("GISFile"))
        Assert.Equal("YES", settings("isDefaultMDB"))
        Assert.Equal((Date.Now.Year - 11).ToString, settings("PeriodFrom"))
        Assert.Equal((Date.Now.Year - 1).ToString, settings("PeriodTo"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCDefault.mdb")), File.ReadAllBytes(Path.Combine(dir, "basin.mdb")))
        Assert.True(Directory.Exists(Path.Combine(dir, "GIS")))
        Assert.True(Directory.Exists(Path.Combine(dir, "Weather")))
        Assert.True(File.Exists(Path.Combine(dir, "LSPCModel50.exe")))

        ' the weather-station layer: one point per data set, its projection from the cataloging-unit layer
        Dim layer As String = Path.Combine(dir, "GIS", "LSPCMetLayer.shp")
        Assert.Equal(File.ReadAllText(Path.Combine(fx.Data, "Cataloging Unit Boundaries.prj")), File.ReadAllText(Path.ChangeExtension(layer, ".prj")))
        Dim sf As New MapWinGIS.Shapefile
        Assert.True(sf.Open(layer))
        Assert.Equal(MapWinGIS.ShpfileType.SHP_POINT, sf.ShapefileType)
        Assert.Equal({"ID", "DSN", "LONGITUDE", "LATITUDE", "LOCATION", "CONSTITUEN", "SCENARIO"}, Enumerable.Range(0, sf.NumFields).Select(Function(f) sf.Field(f).Name).ToArray())
        Assert.Equal(8, sf.NumShapes)
        Dim rows = Enumerable.Range(0, sf.NumShapes).Select(Function(i) Enumerable.Range(0, sf.NumFields).Select(Function(f) Convert.ToString(sf.CellValue(f, i), Globalization.CultureInfo.InvariantCulture)).ToArray()).ToList()
        sf.Close()
        Assert.Equal({"PREC", "ATEM", "PEVT", "WIND", "SOLR", "DEWP", "CLOU", "PREC"}, rows.Select(Function(r) r(5)).ToArray())
        Assert.Equal(Enumerable.Repeat("GA001", 7).Concat({"X100Y200"}).ToArray(), rows.Select(Function(r) r(4)).ToArray())
        ' any source other than NLDAS is taken as NCDC; an NLDAS point sits on its cell corner and is moved
        ' half a step (0.125 degrees) south-west to the cell centre, so it lies west and south of the station
        Assert.Equal(Enumerable.Repeat("NCDC", 7).Concat({"NLDAS"}).ToArray(), rows.Select(Function(r) r(6)).ToArray())
        Assert.True(CDbl(rows(7)(2)) < CDbl(rows(0)(2)) - 10000 AndAlso CDbl(rows(7)(3)) < CDbl(rows(0)(3)) - 10000)

        ' the layer is on the map; the form went on to its hydrology step
        Assert.Contains("LSPCMetLayer", CType(domain.GetData("layers"), String()))
        Assert.Equal({"TabSubbasin", "False", "True"}, CType(domain.GetData("after"), String()))
        ' opened again, the form shows the saved project
        Assert.Equal({project, wdm, gis, (Date.Now.Year - 11).ToString, (Date.Now.Year - 1).ToString}, CType(domain.GetData("reopened"), String()))
    End Sub

    ' ---- in the host's domain


    Private Shared Sub StartOpenForms()
        Drive(Sub(data)
                  AddLayers()
                  OpenForms(data)
              End Sub)
    End Sub

    Private Shared Sub StartCreateProject()
        Drive(Sub(data)
                  AddLayers()
                  CreateProject(data)
              End Sub)
    End Sub

    ''' <summary>The user adds the layers: File > Add Layer...</summary>
    Private Shared Sub AddLayers()
        Dim add As ToolStripItem = UI(Function() CType(MainForm.MainMenuStrip.Items("mnuFile"), ToolStripMenuItem).DropDownItems("mnuAddLayer"))
        For Each layer As String In CType(AppDomain.CurrentDomain.GetData("layers"), String())
            Later(Sub() add.PerformClick())
            AnswerFileDialog(layer, "Open")
        Next
    End Sub

    Private Shared Sub OpenForms(data As String())
        Dim lspc As ToolStripMenuItem = WaitFor(Function() CType(MainForm.MainMenuStrip.Items("mnuLSPC"), ToolStripMenuItem), "the plug-in's menu")
        AppDomain.CurrentDomain.SetData("menu", UI(Function() lspc.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Name).ToArray()))
        Dim opened As New List(Of String)
        OpenProjectForm(data(0))
        opened.Add("frmLSPCBasins")
        For Each item In {"mnuLSPCCalib", "mnuLSPCCalibWQ", "mnuLSPCCompare"}
            Later(Sub() lspc.DropDownItems(item).PerformClick())
            Dim f As Form = WaitForForm(Choose(opened.Count, "frmCalib", "frmCalibWQ", "frmModelCompare"))
            opened.Add(f.GetType().Name)
        Next
        AppDomain.CurrentDomain.SetData("opened", opened.ToArray())
    End Sub

    Private Shared Sub CreateProject(data As String())
        Dim frm As Form = OpenProjectForm(data(0))
        UI(Sub()
               Find(Of TextBox)(frm, "txtWeaDB").Text = data(1)
               Find(Of TextBox)(frm, "txtImportGIS").Text = data(2)
           End Sub)
        Dim menu As MenuStrip = UI(Function() Find(Of MenuStrip)(frm, "mnuMain"))
        Dim create As ToolStripItem = UI(Function() menu.Items("mnuProject"))
        Later(Sub()
                  Try
                      create.PerformClick()
                  Catch ex As Exception
                      AppDomain.CurrentDomain.SetData("create", ex.ToString())
                  End Try
              End Sub)
        ' creating hides the Create menu; a message box or an error on the way is a failure
        WaitFor(Function()
                    Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().FullName.Contains("MessageBox") AndAlso f.Visible)
                    If box IsNot Nothing Then Throw New Exception("message while creating the project: " & String.Join(" ", AllText(box)))
                    If AppDomain.CurrentDomain.GetData("create") IsNot Nothing Then Throw New Exception(CStr(AppDomain.CurrentDomain.GetData("create")))
                    Return If(create.Visible, Nothing, frm)
                End Function, "the project to be created")
        AppDomain.CurrentDomain.SetData("after", UI(Function() New String() {Find(Of TabControl)(frm, "tabWCS").SelectedTab.Name,
                                                                            create.Visible.ToString, menu.Items("mnuCalculate").Enabled.ToString}))
        AppDomain.CurrentDomain.SetData("layers", UI(Function() Ctl(Of ListView)(MainForm).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()))

        ' opened again, the project form reads the project file
        UI(Sub() frm.Close())
        frm = OpenProjectForm(data(0))
        AppDomain.CurrentDomain.SetData("reopened", UI(Function() New String() {Find(Of Label)(frm, "lblProject").Text, Find(Of TextBox)(frm, "txtWeaDB").Text,
                                                                               Find(Of TextBox)(frm, "txtImportGIS").Text, Find(Of NumericUpDown)(frm, "numYearFrom").Value.ToString,
                                                                               Find(Of NumericUpDown)(frm, "numYearTo").Value.ToString}))
    End Sub

    ''' <summary>LSPC > Project Setup, the project file named in the file dialog; returns the project form.</summary>
    Private Shared Function OpenProjectForm(project As String) As Form
        Dim lspc As ToolStripMenuItem = WaitFor(Function() CType(MainForm.MainMenuStrip.Items("mnuLSPC"), ToolStripMenuItem), "the plug-in's menu")
        Later(Sub() lspc.DropDownItems("mnuLSPCBasins").PerformClick())
        AnswerFileDialog(project, "Save")
        Dim frm As Form = WaitForForm("frmLSPCBasins")
        ' Activated gives it its project folder
        WaitActivated(frm, Function() Ctl(Of Label)(frm, "lblProject").Text = project)
        Return frm
    End Function

    ''' <summary>Waits for a form to show, answering the dialogs it opens on the way (OK to messages, Cancel to file dialogs).</summary>
    Private Shared Function WaitForForm(name As String) As Form
        Return WaitFor(Function()
                           For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                               If Not f.Visible Then Continue For
                               If f.GetType().Name = name Then Return f
                               Dim answer As String = If(f.GetType().FullName.Contains("MessageBox"), "OK", If(f.GetType().FullName.Contains("CommonDialog"), "Cancel", Nothing))
                               If answer IsNot Nothing Then
                                   Thread.Sleep(500)
                                   UI(Sub()
                                          Dim b As Button = Ctl(Of Button)(f, text:=answer)
                                          If b IsNot Nothing AndAlso f.Visible Then b.PerformClick()
                                      End Sub)
                               End If
                           Next
                           Return Nothing
                       End Function, name, False)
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
            If sw.ElapsedMilliseconds > Timeout Then Throw New TimeoutException("waited in vain for " & what & "; open: " &
                String.Join(", ", Application.OpenForms.Cast(Of Form).Select(Function(o) o.GetType().FullName & If(o.Visible, "", "(hidden)"))))
            Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>The control of that name (which must be there).</summary>
    Private Shared Function Find(Of T As Control)(root As Control, name As String) As T
        Dim c As T = Ctl(Of T)(root, name)
        If c Is Nothing Then Throw New Exception("no " & GetType(T).Name & " " & name & " in " & root.Name)
        Return c
    End Function

End Class
