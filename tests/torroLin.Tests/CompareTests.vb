Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

''' <summary>
''' Run comparison (frmModelCompare) from the plug-in's menu in the host stand-in: two runs of the engine stand-in
''' over the same weather, with different rain and PET multipliers, land-use areas and urban BOD; model 1 is the
''' reference. Compare (hydrology and water quality), then the statistics table, the R test p-values and the report.
''' </summary>
Public Class CompareTests
    Implements IClassFixture(Of HostFixture)

    Const Timeout As Integer = 120000
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared ReadOnly PValue As String = "^(<0\.001|\.\d{3}|1\.000)$"
    Private ReadOnly fx As HostFixture

    Public Sub New(fixture As HostFixture)
        fx = fixture
    End Sub

    ''' <summary>Daily weather for 2005-2007: rain on about one day in three, PET and air temperature by season.</summary>
    Private Function NewFolder(name As String) As String
        Dim dir As String = Path.Combine(fx.Data, name)
        Directory.CreateDirectory(Path.Combine(dir, "met"))
        Dim rnd As New Random(7)
        Dim lines As New List(Of String) From {"weather", "TT Date/time                      Values", ""}
        Dim d As New Date(2005, 1, 1)
        Do While d.Year < 2008
            Dim rain As Double = If(rnd.NextDouble() < 0.3, -0.9 * Math.Log(1 - rnd.NextDouble()), 0.0)
            Dim season As Double = Math.Sin((d.DayOfYear - 80) / 365.0 * 2 * Math.PI)
            lines.Add(String.Format(Inv, "1 {0} {1} {2} 24 0 {3:0.00} {4:0.000} {5:0.0} 0 0 0 0", d.Year, d.Month, d.Day, rain, 0.05 + 0.12 * Math.Max(0, season), 55 + 25 * season))
            d = d.AddDays(1)
        Loop
        File.WriteAllLines(Path.Combine(dir, "met", "air1.air"), lines)
        Return dir
    End Function

    ''' <summary>
    ''' A model input of two subbasins with forest and urban land, run by the engine stand-in into the folder
    ''' named after it. mult: rain multiplier; urbanPet: urban PET multiplier; urban: urban acres of 101; bod: urban BOD, mg/l.
    ''' </summary>
    Private Function RunModel(dir As String, name As String, mult As Double, urbanPet As Double, urban As Integer, bod As Integer, Optional last As String = "12/31/2007") As String
        Dim inp As String = Path.Combine(dir, name & ".inp")
        Dim lines As New List(Of String) From {
            "c wfileid   wfilename   wparamnum   wparamid", "1   air1.air   7   1", "c" & New String("-"c, 54),
            "c30 output file path", Path.Combine(dir, name) & "/   " & Path.Combine(dir, "met") & "/",
            "c nsws   nrch    nrgroup    nlgroup    nlandp", "2   2   1   1   2",
            "c snowfg  pwatfg  sedfg  pqalfg  tempfg", "0 1 1 1 1 0",
            "c Standard  Snow  Hydrology  Sediment", "1 0 0 0 0 0 0 0 0",
            "c mstart   mend    deltm mostart    moend   optlevel", "0 0 1440 1/1/2005 " & last & " 1",
            "c subbasin   defid   nwst  wst1   wt1   wst2   wt2", "101 1 1 1 1.0 0 0", "102 1 1 1 1.0 0 0",
            "c deluid  deluname  premult  petmult", String.Format(Inv, "1 Forest {0} 1", mult), String.Format(Inv, "2 Urban {0} {1}", mult, urbanPet),
            "c deluid  sedconc  bodconc  tnconc  tpconc", "1 20 2 0.8 0.05", "2 80 " & bod & " 2.5 0.4",
            "c90  land use"}
        lines.AddRange(Enumerable.Repeat("c", 11))
        lines.AddRange({"101 1 Forest 1 4000 0 0", "101 2 Urban 2 " & urban & " 0 0", "102 1 Forest 1 8000 0 0", "102 2 Urban 2 1000 0 0"})
        File.WriteAllLines(inp, lines)
        Dim si As New ProcessStartInfo("mono", """" & Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCModel50.exe") & """ """ & inp & """")
        si.UseShellExecute = False
        si.RedirectStandardOutput = True
        Using p As Process = Process.Start(si)
            p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(Timeout), "the engine did not finish")
            Assert.Equal(0, p.ExitCode)
        End Using
        Return inp
    End Function

    <Fact>
    Public Sub TwoRunsAreComparedWithStatisticsTestsAndAReport()
        Dim dir As String = NewFolder("compare")
        Dim inp1 As String = RunModel(dir, "base", 1.0, 0.5, 1000, 6)
        Dim inp2 As String = RunModel(dir, "wetter", 1.1, 0.4, 2500, 8)
        Dim domain As AppDomain = fx.RunHost(AddressOf StartCompare, 4 * Timeout, {inp1, inp2})

        ' the years of each run come from its input file
        Assert.Equal({"2005", "2007", "2005", "2007"}, CType(domain.GetData("years"), String()))

        ' model 2 against model 1 (the reference, in place of the observed series): more rain on more urban
        ' land, so more flow
        Dim stats = Table(domain, "stats")
        Assert.Equal({"Statistics", "Streamflow", "Surface Runoff", "Base Flow"}, stats(0).Keys.ToArray())
        Dim row = Function(name As String) stats.Single(Function(r) r("Statistics") = name)
        Assert.True(Num(row("Bias")("Streamflow")) > 0, "bias of model 2's streamflow")
        Assert.InRange(Num(row("Nash-Sutcliffe coefficient")("Streamflow")), -10.0, 0.9999)
        ' the R tests of the day-by-day differences and of the two samples, for each kind of flow
        For Each col In {"Streamflow", "Surface Runoff", "Base Flow"}
            Assert.Matches(PValue, row("Wilcoxon signed-rank test, p-value")(col))
            Assert.Matches(PValue, row("Kruskal-Wallis test, p-value")(col))
        Next
        ' model 2's flow is higher on almost every day: the signed-rank test can't miss it
        Assert.Equal("<0.001", row("Wilcoxon signed-rank test, p-value")("Streamflow"))

        ' flow metrics of each run (tsproc), model 2's difference from model 1
        Dim ihc = Table(domain, "ihc")
        Dim ma1 = ihc.Single(Function(r) r("Metric") = "MA1")
        Assert.True(Num(ma1("Model 2 Flow")) > Num(ma1("Model 1 Flow")), "mean daily flow")
        Assert.True(Num(ma1("%Diff Flow")) > 0)

        ' water quality: model 2's urban land is larger and carries more BOD
        Dim wq = Table(domain, "wq")
        Dim bod = wq.Single(Function(r) r("Constituent") = "CONC1")
        Assert.True(Num(bod("Model 2 Mean")) > Num(bod("Model 1 Mean")), "mean BOD concentration")
        Assert.Equal("<0.001", bod("Wilcoxon p-value"))
        Assert.Matches(PValue, bod("Kruskal-Wallis p-value"))
        Assert.Equal("2 1095", CStr(domain.GetData("cdf")))

        ' the report beside model 1's output
        Dim report As String = File.ReadAllText(Directory.GetFiles(Path.Combine(dir, "base", "CalibReports"), "*.htm").Single())
        For Each caption In {"Wilcoxon signed-rank test, p-value", "Nash-Sutcliffe coefficient", "Flow Metrics", "CONC1"}
            Assert.Contains(caption, report)
        Next
    End Sub

    <Fact>
    Public Sub RunsOverDifferentYearsAreComparedOverTheYearsPicked()
        Dim dir As String = NewFolder("years")
        Dim inp1 As String = RunModel(dir, "base", 1.0, 0.5, 1000, 6)
        Dim inp2 As String = RunModel(dir, "short", 1.1, 0.4, 2500, 8, "12/31/2006")
        Dim domain As AppDomain = fx.RunHost(AddressOf StartYears, 4 * Timeout, {inp1, inp2})

        ' 2005-2007 against 2005-2006: no day-by-day statistics and no tests, flow metrics of each run still
        Assert.Equal({"2005", "2007", "2005", "2006"}, CType(domain.GetData("years"), String()))
        Dim stats = Table(domain, "stats")
        Assert.Equal("The models cover different years: no day-by-day comparison", stats.Single()("Statistics"))
        Assert.NotEmpty(Table(domain, "ihc").Where(Function(r) r("Model 1 Flow") <> "" AndAlso r("Model 2 Flow") <> ""))

        ' model 1 cut to 2006 as well: 730 days compared, and tested
        stats = Table(domain, "stats2")
        Assert.Equal(730, CInt(Num(stats.Single(Function(r) r("Statistics") = "Number of terms compared")("Streamflow"))))
        Assert.Matches(PValue, stats.Single(Function(r) r("Statistics") = "Wilcoxon signed-rank test, p-value")("Streamflow"))
    End Sub

    ' ---- the host and its driver (run in the host's domain)

    Shared Compare As Form

    Private Shared Sub StartCompare()
        Drive(AddressOf CompareRuns)
    End Sub

    Private Shared Sub StartYears()
        Drive(Sub(data)
                  OpenAndPick(data, False)
                  Later(Sub() Member(Of ToolStripMenuItem)("mnuCompHyd").PerformClick())
                  WaitCompared()
                  SendGrid("dgvCompStats", "stats")
                  SendGrid("dgvCompIHC", "ihc")
                  UI(Sub() Member(Of NumericUpDown)("EndYr1").Value = 2006)
                  Later(Sub() Member(Of ToolStripMenuItem)("mnuCompHyd").PerformClick())
                  AnswerFileDialog("/usr/bin/Rscript")
                  WaitCompared()
                  SendGrid("dgvCompStats", "stats2")
              End Sub)
    End Sub

    Private Shared Sub CompareRuns(data As String())
        OpenAndPick(data, True)
        ' Compare asks where R is (a file dialog) before its first test
        Later(Sub() Member(Of ToolStripMenuItem)("mnuCompHyd").PerformClick())
        AnswerFileDialog("/usr/bin/Rscript")
        WaitCompared()
        SendGrid("dgvCompStats", "stats")
        SendGrid("dgvCompIHC", "ihc")
        SendGrid("dgvWQCompStats", "wq")
        ' the water-quality CDF: "curves points-of-the-first-curve" (read late-bound: the tests don't reference the chart library)
        AppDomain.CurrentDomain.SetData("cdf", UI(Function()
                                                      Dim pane As Object = CType(Member(Of Control)("zGraphWQ"), Object).GraphPane
                                                      Return pane.CurveList.Count & " " & pane.CurveList(0).Points.Count
                                                  End Function))
    End Sub

    ''' <summary>LSPC > Compare Model Runs: both input files, subbasin 101 of each, hydrology (and water quality).</summary>
    Private Shared Sub OpenAndPick(data As String(), wq As Boolean)
        ' The host loads its plug-ins while its window loads: wait for the plug-in's menu
        Dim lspc As ToolStripMenuItem = WaitFor(Function() CType(MainForm.MainMenuStrip.Items("mnuLSPC"), ToolStripMenuItem), "the plug-in's menu")
        Later(Sub() lspc.DropDownItems("mnuLSPCCompare").PerformClick())
        Compare = WaitFor(Function()
                              Dim other As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name <> "frmMain" AndAlso f.GetType().Name <> "frmModelCompare")
                              If other IsNot Nothing Then Throw New Exception("window instead of the comparison form: " & String.Join(" ", AllText(other)))
                              Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmModelCompare" AndAlso f.Visible)
                          End Function, "the comparison form")
        Later(Sub() Member(Of Button)("brwsModel1").PerformClick())
        AnswerFileDialog(data(0))
        Later(Sub() Member(Of Button)("brwsModel2").PerformClick())
        AnswerFileDialog(data(1))
        AppDomain.CurrentDomain.SetData("years", UI(Function() {"BegYr1", "EndYr1", "BegYr2", "EndYr2"}.Select(Function(n) Member(Of NumericUpDown)(n).Value.ToString(Inv)).ToArray()))
        UI(Sub()
               Member(Of ComboBox)("cboBasin1").SelectedItem = "101"
               Member(Of ComboBox)("cboBasin2").SelectedItem = "101"
               Member(Of CheckBox)("chkHydro").Checked = True
               Member(Of CheckBox)("chkWQ").Checked = wq
           End Sub)
    End Sub

    ''' <summary>The comparison runs on the window's thread: done when the form is ready again with its statistics.</summary>
    Private Shared Sub WaitCompared()
        WaitDone(Function() Member(Of ToolStripStatusLabel)("lblStatus").Text = "Ready ..." AndAlso Member(Of DataGridView)("dgvCompStats").DataSource IsNot Nothing, "the comparison")
    End Sub

    ''' <summary>A control or menu item of the comparison form, by its field name.</summary>
    Private Shared Function Member(Of T As Class)(name As String) As T
        Return CType(Compare.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Compare), T)
    End Function

    Private Shared Sub SendGrid(grid As String, key As String)
        AppDomain.CurrentDomain.SetData(key, UI(Function()
                                                    Dim t As DataTable = CType(Member(Of DataGridView)(grid).DataSource, DataTable)
                                                    Return {String.Join(vbTab, t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))}.Concat(
                                                        t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(vbTab, r.ItemArray.Select(Function(v) v.ToString)))).ToArray()
                                                End Function))
    End Sub

    ''' <summary>Grid rows sent back from the host as tab-joined lines, the first the column names.</summary>
    Private Shared Function Table(domain As AppDomain, key As String) As List(Of Dictionary(Of String, String))
        Dim lines() As String = CType(domain.GetData(key), String())
        Dim names() As String = lines(0).Split(ControlChars.Tab)
        Return lines.Skip(1).Select(Function(l) names.Zip(l.Split(ControlChars.Tab), Function(n, v) New KeyValuePair(Of String, String)(n, v)).ToDictionary(Function(p) p.Key, Function(p) p.Value)).ToList()
    End Function

    Private Shared Function Num(s As String) As Double
        Return Double.Parse(s.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>Waits for a step to finish; a message box on the way is a failure.</summary>
    Private Shared Sub WaitDone(done As Func(Of Boolean), what As String)
        WaitFor(Function()
                    Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().FullName.Contains("MessageBox") AndAlso f.Visible)
                    If box IsNot Nothing Then Throw New Exception("message during " & what & ": " & String.Join(" ", AllText(box)))
                    Return If(done(), MainForm, Nothing)
                End Function, what)
    End Sub

    ''' <summary>The texts of a form and its controls, and (Mono's message box paints its message) its text fields.</summary>
    Private Shared Function AllText(root As Control) As IEnumerable(Of String)
        Dim fields = root.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String) AndAlso f.DeclaringType Is root.GetType())
        Return {root.Text}.Concat(fields.Select(Function(f) CStr(f.GetValue(root)))).Concat(root.Controls.Cast(Of Control).SelectMany(Function(c) AllText(c)))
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
