Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit

' The host runs in an application domain of the test process and uses one display: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Water-quality calibration (frmCalibWQ) from the plug-in's menu in the host stand-in: a model run by the engine
''' stand-in, an observed water-quality csv and a gage flow text file that the test writes; Generate Analysis,
''' then Compare LOADEST (the loadest.exe stand-in).
''' </summary>
Public Class WQCalibTests
    Implements IClassFixture(Of HostFixture)

    Const Timeout As Integer = 60000
    Const Ratio As Double = 2.0
    ''' <summary>A sample day that the gage record lacks.</summary>
    Private Shared ReadOnly Gap As Date = New Date(2005, 3, 9)
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly fx As HostFixture

    Public Sub New(fixture As HostFixture)
        fx = fixture
    End Sub

    ''' <summary>Model day: RO (cfs) and CONC1-3 as the engine wrote them.</summary>
    Private Class ModelDay
        Public RO, Conc1, Conc2, Conc3 As Double
    End Class

    ''' <summary>
    ''' Writes a one-subbasin model input and weather file for 2005, runs the engine stand-in on them, and writes
    ''' the observed samples (station S1 every 9th day to October, one day with two samples, a station S2 row
    ''' and a sample before the run) and the gage flows (up to November but for the day Gap: twice the modelled
    ''' flow, varied).
    ''' </summary>
    Private Function MakeRun(name As String, ByRef model As SortedDictionary(Of Date, ModelDay), ByRef gage As SortedDictionary(Of Date, Double)) As String()
        Dim dir As String = Path.Combine(fx.Data, name)
        Directory.CreateDirectory(Path.Combine(dir, "met"))
        Directory.CreateDirectory(Path.Combine(dir, "out"))
        Dim air As New List(Of String) From {"weather", "TT Date/time                      Values"}
        For i As Integer = 0 To 364
            Dim d As Date = New Date(2005, 1, 1).AddDays(i)
            Dim rain As Double = If(i Mod 4 = 0, 0.3 + (i Mod 7) * 0.2, 0.0)
            air.Add(String.Format(Inv, "{0} {1} {2} {3} 0 0 {4:0.000} 0.080 {5:0.0}", i + 1, d.Year, d.Month, d.Day, rain, 50 + 20 * Math.Sin(i / 58.0)))
        Next
        File.WriteAllLines(Path.Combine(dir, "met", "air1.air"), air)
        Dim inp As String = Path.Combine(dir, "wq.inp")
        File.WriteAllLines(inp, {"c water-quality test", "c", "c wfileid   wfilename   wparamnum   wparamid", "1   air1.air   2   1   2",
            "c------------------------------------------------------", "c", "c30 output file path",
            Path.Combine(dir, "out") & "/ " & Path.Combine(dir, "met") & "/", "c", "c snowfg  pwatfg  sedfg  pqalfg  tempfg", "0 1 1 1 1 0", "c",
            "c nsws   nrch    nrgroup    nlgroup    nlandp", "1   1   1   1   2", "c",
            "c mstart   mend    deltm mostart    moend   optlevel", "2005/01/01   2005/12/31   60   2005/01/01   2005/12/31   1", "c",
            "c subbasin   defid   nwst  wst1   wt1   wst2   wt2", "101   1   1   1   1.0   0   0.0", "c",
            "c deluid  deluname  premult  petmult", "1   Forest   1.0   1.0", "2   Urban    1.0   1.0", "c",
            "c deluid  sedconc  bodconc  tnconc  tpconc", "1   20.0   1.5   0.8   0.05", "2   80.0   4.0   2.5   0.30", "c",
            "c90  land use areas", "c", "c", "c", "c", "c", "c", "c", "c", "c", "c", "c",
            "101   1   1   1   3000.0   1.0   1.0", "101   2   2   1   1000.0   1.0   1.0", "c",
            "c420 general point source", "c", "c", "c", "c", "c", "0", "c end"})
        Dim si As New ProcessStartInfo("mono", """" & Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCModel50.exe") & """ """ & inp & """")
        si.UseShellExecute = False
        Using p As Process = Process.Start(si)
            Assert.True(p.WaitForExit(Timeout), "the engine did not finish")
        End Using

        model = New SortedDictionary(Of Date, ModelDay)
        For Each line As String In File.ReadLines(Path.Combine(dir, "out", "101.out"))
            Dim w() As String = line.Split(ControlChars.Tab)
            If w.Length < 26 OrElse w(0) <> "101" Then Continue For
            model(New Date(CInt(w(1)), CInt(w(2)), CInt(w(3)))) = New ModelDay With {.RO = OutNum(w(14)), .Conc1 = OutNum(w(23)), .Conc2 = OutNum(w(24)), .Conc3 = OutNum(w(25))}
        Next
        Assert.Equal(365, model.Count)

        gage = New SortedDictionary(Of Date, Double)
        Dim flow As New List(Of String) From {"12.5"}
        For i As Integer = -30 To 333
            Dim d As Date = New Date(2005, 1, 1).AddDays(i)
            Dim q As Double = If(model.ContainsKey(d), model(d).RO, 3.0) * Ratio * (1 + 0.15 * Math.Sin(i * 1.7))
            gage(d) = Math.Round(q, 3)
            If d <> Gap Then flow.Add(d.ToString("M/d/yyyy", Inv) & "," & gage(d).ToString(Inv))
        Next
        Directory.CreateDirectory(Path.Combine(dir, "LSPC"))
        File.WriteAllText(Path.Combine(dir, "LSPC", "gage.txt"), String.Join(vbLf, flow))

        Dim obs As New List(Of String) From {"Station,SampleDate,CBOD,TN,TP", "S1,12/20/2004,9.9,9.9,9.9", "S2,3/1/2005,7.7,7.7,7.7"}
        For i As Integer = 4 To 300 Step 9
            Dim d As Date = New Date(2005, 1, 1).AddDays(i)
            Dim q As Double = gage(d) / Ratio
            Dim cbod As Double = Math.Round(0.9 * q ^ 0.35 * (1 + 0.25 * Math.Sin(i * 0.9)), 2)
            Dim tn As String = If(i Mod 5 = 0, "", (0.5 * q ^ 0.2).ToString("0.000", Inv))
            Dim cell As String = If(i = 40, "1.2;1.8", cbod.ToString(Inv))
            obs.Add("S1," & d.ToString("M/d/yyyy", Inv) & "," & cell & "," & tn & "," & (0.03 * q ^ 0.5).ToString("0.000", Inv))
        Next
        File.WriteAllText(Path.Combine(dir, "LSPC", "obs.csv"), String.Join(vbLf, obs))
        Return {inp, Path.Combine(dir, "LSPC", "obs.csv"), Path.Combine(dir, "LSPC", "gage.txt"), Ratio.ToString(Inv)}
    End Function

    Private Shared Function OutNum(s As String) As Double
        Return Double.Parse(s, NumberStyles.Float, Inv)
    End Function

    Private Shared Function Num(s As String) As Double
        Return Double.Parse(s, NumberStyles.Float, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>A value the form shows or writes (text in the current culture) within tol of the expected one.</summary>
    Private Shared Sub Near(expected As Double, shown As String, tol As Double)
        Dim v As Double = Double.Parse(shown, NumberStyles.Float, CultureInfo.CurrentCulture)
        Assert.True(Math.Abs(v - expected) <= tol, "expected " & expected.ToString(Inv) & " +- " & tol.ToString(Inv) & ", shown " & shown)
    End Sub

    ''' <summary>Grid rows sent back from the host as tab-joined lines, the first the column names.</summary>
    Private Shared Function Table(domain As AppDomain, key As String) As List(Of Dictionary(Of String, String))
        Dim lines() As String = CType(domain.GetData(key), String())
        Dim names() As String = lines(0).Split(ControlChars.Tab)
        Return lines.Skip(1).Select(Function(l) names.Zip(l.Split(ControlChars.Tab), Function(n, v) New KeyValuePair(Of String, String)(n, v)).ToDictionary(Function(p) p.Key, Function(p) p.Value)).ToList()
    End Function

    Private Shared Function Dt(s As String) As Date
        Return Date.Parse(s, CultureInfo.CurrentCulture).Date
    End Function

    <Fact>
    Public Sub AnalysisComparesObservedAndModelledConcentrationsAndLoadsAndWritesTheReport()
        Dim model As SortedDictionary(Of Date, ModelDay) = Nothing, gage As SortedDictionary(Of Date, Double) = Nothing
        Dim files() As String = MakeRun("analysis", model, gage)
        ' the input of a run that ends in June is read first, then the run's own, as when the user picks another run
        Dim shorter As String = Path.Combine(Path.GetDirectoryName(files(0)), "june.inp")
        File.WriteAllText(shorter, File.ReadAllText(files(0)).Replace("2005/12/31", "2005/06/30"))
        Dim domain As AppDomain = RunHost(AddressOf StartAnalysis, files.Concat({shorter}).ToArray())

        ' one row per S1 sample day inside the run; the gage flow divided by the Gage:Basin ratio typed in
        Dim conc = Table(domain, "conc")
        Dim samples As List(Of Date) = Enumerable.Range(0, 33).Select(Function(k) New Date(2005, 1, 5).AddDays(9 * k)).ToList()
        Assert.Equal(samples, conc.Select(Function(r) Dt(r("Date"))).ToList())
        For Each r In conc
            Dim d As Date = Dt(r("Date"))
            If d = Gap Then Assert.Equal("", r("USGSFlow")) Else Near(gage(d) / Ratio, r("USGSFlow"), 0.006)
            Near(model(d).RO, r("LSPCFlow"), 0.006)
            Near(model(d).Conc1, r("CONC1"), 0.0006)
            Near(model(d).Conc3, r("CONC3"), 0.0006)
            ' a model value is shown only beside an observed one
            Assert.Equal(r("TN") = "", r("CONC2") = "")
        Next
        ' two samples on one day are averaged
        Near(1.5, conc.Single(Function(r) Dt(r("Date")) = New Date(2005, 2, 10))("CBOD"), 0.0001)

        ' the day without gage flow has no flow percentile
        Dim gapFlow = Table(domain, "obsflow").Single(Function(r) Dt(r("Date")) = Gap)
        Assert.Equal("", gapFlow("USGSFlow") & gapFlow("USGSQProb"))

        ' loads: concentration x flow x 5.3866 (observed with the gage flow, modelled with the model's); none on
        ' the day without gage flow
        Dim loads = Table(domain, "load")
        Dim flowed = conc.Where(Function(r) Dt(r("Date")) <> Gap).ToList()
        Assert.Equal(flowed.Count, loads.Count)
        For i As Integer = 0 To flowed.Count - 1
            Near(Num(flowed(i)("CBOD")) * Num(flowed(i)("USGSFlow")) * 5.3866, loads(i)("CBOD"), 0.051)
            Near(Num(flowed(i)("CONC1")) * Num(flowed(i)("LSPCFlow")) * 5.3866, loads(i)("CONC1"), 0.051)
        Next

        ' statistics: count and mean of the observed values, blanks left out
        Dim stats = Table(domain, "stats")
        Dim tn As List(Of Double) = conc.Where(Function(r) r("TN") <> "").Select(Function(r) Num(r("TN"))).ToList()
        Assert.Equal(tn.Count.ToString, stats(0)("TN"))
        Near(tn.Average(), stats.Single(Function(r) r("Statistics") = "Mean")("TN"), 0.0006)
        Near(Math.Exp(conc.Average(Function(r) Math.Log(Num(r("CBOD"))))), stats.Single(Function(r) r("Statistics") = "GeoMean")("CBOD"), 0.0006)

        ' the charts hold one variable's curves (observed, simulated or 1:1), also after another variable was picked
        Assert.Equal({"zgvWQP 2 33", "zgvWQP1 2 33", "zgvWQP2 2 33", "zgvWQPLoad 2 32", "zgvWQPLoad1 2 32", "zgvWQPLoad2 2 32", "zgvWQP1 2 27"},
                     CType(domain.GetData("charts"), String()))

        ' the report beside the model output, with the sample tables and the statistics
        Dim report As String = File.ReadAllText(Path.Combine(Path.GetDirectoryName(files(0)), "out", "CalibReports", "WQBasin101-BaseRun.htm"))
        For Each caption In {"Concentration Model Summary", "Concentration Summary Statistics", "Load Model Summary", "GeoMean"}
            Assert.Contains(caption, report)
        Next
        ' its load table holds the load grid's rows
        Dim loadTable As String = report.Substring(report.IndexOf("Load Model Summary"))
        loadTable = loadTable.Substring(0, loadTable.IndexOf("</table>"))
        Dim rows = Regex.Matches(loadTable, "<tr>(.*?)</tr>").Cast(Of Match).Skip(1).Select(
            Function(m) Regex.Matches(m.Groups(1).Value, "<td[^>]*>(.*?)</td>").Cast(Of Match).Select(Function(c) c.Groups(1).Value).ToList()).ToList()
        Assert.Equal(loads.Count, rows.Count)
        For i As Integer = 0 To loads.Count - 1
            Assert.Equal(Dt(loads(i)("Date")), Dt(rows(i)(0)))
            Assert.Equal(loads(i).Values.Skip(1), rows(i).Skip(1))
        Next
    End Sub

    <Fact>
    Public Sub LoadestIsCalibratedOnTheObservedSamplesAndComparedDayByDay()
        Dim model As SortedDictionary(Of Date, ModelDay) = Nothing, gage As SortedDictionary(Of Date, Double) = Nothing
        Dim files() As String = MakeRun("loadest", model, gage)
        Dim domain As AppDomain = RunHost(AddressOf StartLoadest, files)
        Dim dir As String = Path.Combine(Path.GetDirectoryName(files(0)), "out", "loadest")

        ' the files of the last run (CONC3): the calibration file holds the observed TP with the gage flow,
        ' not the model's CONC3, and leaves out the day without gage flow
        Dim conc = Table(domain, "conc").Where(Function(r) Dt(r("Date")) <> Gap).ToList()
        Dim calib As List(Of String()) = File.ReadAllLines(Path.Combine(dir, "LEcalib.inp")).Where(Function(l) Not l.StartsWith("#")).Select(Function(l) l.Split(ControlChars.Tab)).ToList()
        Assert.Equal(conc.Count, calib.Count)
        For i As Integer = 0 To conc.Count - 1
            Assert.Equal(Dt(conc(i)("Date")).ToString("yyyyMMdd"), calib(i)(0))
            Near(Num(conc(i)("USGSFlow")), calib(i)(2), 0.0001)
            Near(Num(conc(i)("TP")), calib(i)(3), 0.0001)
        Next

        ' every model day: the model's load, and LOADEST's estimate wherever the gage has a flow (to Nov 30 but Gap)
        Dim le = Table(domain, "loadest")
        Assert.Equal(365, le.Count)
        For Each r In le
            Dim d As Date = Dt(r("Date"))
            Near(model(d).RO * model(d).Conc1 * 5.3866, r("POQUAL1"), 0.1 + 0.003 * model(d).RO * model(d).Conc1 * 5.3866)
            Assert.Equal(d <= New Date(2005, 11, 30) AndAlso d <> Gap, r("POQUAL1_LE") <> "")
        Next
        ' the regression follows the samples: on sample days its estimate is near the observed load (but on
        ' the day of two samples, whose mean the test set apart from the rest)
        For Each r In conc.Where(Function(x) Dt(x("Date")) <> New Date(2005, 2, 10))
            Dim observed As Double = Num(r("CBOD")) * Num(r("USGSFlow")) * 5.394
            Dim estimate As Double = Num(le.Single(Function(x) Dt(x("Date")) = Dt(r("Date")))("POQUAL1_LE"))
            Assert.InRange(estimate, observed * 0.6, observed * 1.6)
        Next
        Dim stats = Table(domain, "lestats")
        Assert.Equal("365", stats(0)("POQUAL1"))
        Assert.Equal("333", stats(0)("POQUAL1_LE"))
        Assert.Equal({"zgvScat 2 333", "zgvLDC 2 333"}, CType(domain.GetData("lecharts"), String()))
    End Sub

    ' ---- the host and its driver (run in the host's domain)

    ''' <summary>
    ''' Runs the host in the run's folder: the host takes it as its project folder, so the form's file dialogs
    ''' open in its LSPC folder (a folder of images would start Mono's thumbnail thread, which can deadlock
    ''' with a quick Open).
    ''' </summary>
    Private Function RunHost(driver As CrossAppDomainDelegate, data As String()) As AppDomain
        Dim cwd As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = Path.GetDirectoryName(data(0))
        Try
            Return fx.RunHost(driver, 4 * Timeout, data)
        Finally
            Environment.CurrentDirectory = cwd
        End Try
    End Function


    Private Shared Sub StartAnalysis()
        Drive(Sub(d) Analysis(d))
    End Sub

    Private Shared Sub StartLoadest()
        Drive(Sub(d)
                  Dim frm As Form = Analysis(d)
                  Dim menu As MenuStrip = frm.MainMenuStrip
                  Later(Sub() menu.Items("mnuLoad").PerformClick())
                  Dim tabs As TabControl = UI(Function() Ctl(Of TabControl)(frm, "tabWQ"))
                  WaitDone(Function() tabs.SelectedTab.Name = "tabPageLoadest", "the LOADEST comparison")
                  SendGrid(frm, "dgvLoadest", "loadest")
                  SendGrid(frm, "dgvLoadestStats", "lestats")
                  AppDomain.CurrentDomain.SetData("lecharts", UI(Function() {Chart(frm, "zgvScat"), Chart(frm, "zgvLDC")}))
              End Sub)
    End Sub

    ''' <summary>LSPC > Water Quality Calibration: model input(s), observed csv, flow text file, ratio, Generate Analysis.</summary>
    Private Shared Function Analysis(data As String()) As Form
        ' The host has loaded its plug-ins when it has put its note in the status line.
        Dim item As ToolStripItem = WaitFor(Function() If(Ctl(Of StatusStrip)(MainForm).Items(0).Text = "", Nothing,
                                                          CType(MainForm.MainMenuStrip.Items("mnuLSPC"), ToolStripMenuItem).DropDownItems("mnuLSPCCalibWQ")), "the plug-in's menu")
        Later(Sub() item.PerformClick())
        ' R is looked for on the way (a file dialog, then a note that the NWIS query needs R): Cancel, OK
        Dim frm As Form = WaitFor(Function()
                                      For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If Not f.Visible Then Continue For
                                          If f.GetType().Name = "frmCalibWQ" Then Return f
                                          If f.GetType().FullName.Contains("MessageBox") Then
                                              Ctl(Of Button)(f, text:="OK")?.PerformClick()
                                          ElseIf IsFileDialog(f) AndAlso Settled(f) Then
                                              Ctl(Of Button)(f, text:="Cancel").PerformClick()
                                          End If
                                      Next
                                      Return Nothing
                                  End Function, "the water-quality form")
        ' a shorter run's input first when one is given (data(4)), then the run's own
        For Each inp As String In data.Skip(4).Concat({data(0)})
            UI(Sub() Ctl(Of TextBox)(frm, "txtInput").Text = inp)
        Next
        Later(Sub() Ctl(Of Button)(frm, "btnObsFile").PerformClick())
        AnswerFileDialog(data(1))
        WaitFor(Function() If(Ctl(Of ComboBox)(frm, "cboStation").Items.Count > 0, frm, Nothing), "the stations")
        UI(Sub()
               Ctl(Of RadioButton)(frm, "optText").Checked = True
               Ctl(Of TextBox)(frm, "txtRatio").Text = data(3)
           End Sub)
        Later(Sub() Ctl(Of Button)(frm, "btnImportNWIS").PerformClick())
        AnswerFileDialog(data(2))

        Dim menu As MenuStrip = frm.MainMenuStrip
        Dim tabs As TabControl = UI(Function() Ctl(Of TabControl)(frm, "tabWQ"))
        Later(Sub() menu.Items("mnuAnalysis").PerformClick())
        WaitDone(Function() tabs.TabPages.ContainsKey("tabPageLoadStat"), "the analysis")
        SendGrid(frm, "dgvConc", "conc")
        SendGrid(frm, "dgvObsWQ", "obsflow")
        SendGrid(frm, "dgvLoad", "load")
        SendGrid(frm, "dgvWQstats", "stats")
        Dim charts As New List(Of String)
        UI(Sub()
               For Each z In {"zgvWQP", "zgvWQP1", "zgvWQP2", "zgvWQPLoad", "zgvWQPLoad1", "zgvWQPLoad2"}
                   charts.Add(Chart(frm, z))
               Next
               Ctl(Of ComboBox)(frm, "cboWQP").SelectedIndex = 1
               charts.Add(Chart(frm, "zgvWQP1"))
               Ctl(Of ComboBox)(frm, "cboWQP").SelectedIndex = 0
           End Sub)
        AppDomain.CurrentDomain.SetData("charts", charts.ToArray())
        Return frm
    End Function

    ''' <summary>"name curves points-of-the-first-curve" of a chart (read late-bound: the tests don't reference the chart library).</summary>
    Private Shared Function Chart(frm As Form, name As String) As String
        Dim pane As Object = CType(Ctl(Of Control)(frm, name), Object).GraphPane
        Return name & " " & pane.CurveList.Count & " " & If(pane.CurveList.Count > 0, pane.CurveList(0).Points.Count, 0)
    End Function

    Private Shared Sub SendGrid(frm As Form, grid As String, key As String)
        AppDomain.CurrentDomain.SetData(key, UI(Function()
                                                    Dim t As DataTable = CType(Ctl(Of DataGridView)(frm, grid).DataSource, DataTable)
                                                    Return {String.Join(vbTab, t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))}.Concat(
                                                        t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(vbTab, r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToShortDateString, v.ToString))))).ToArray()
                                                End Function))
    End Sub

    ''' <summary>Waits for a step to finish; a message box on the way is a failure.</summary>
    Private Shared Sub WaitDone(done As Func(Of Boolean), what As String)
        WaitFor(Function()
                    Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().FullName.Contains("MessageBox") AndAlso f.Visible)
                    If box IsNot Nothing Then Throw New Exception("message during " & what & ": " & String.Join(" ", AllText(box)))
                    Return If(done(), MainForm, Nothing)
                End Function, what)
    End Sub

    ''' <summary>
    ''' A file dialog is answered once it has been open a while: Mono's dialog makes thumbnails of the images in
    ''' its folder on a thread of its own, and closing it while that thread works can deadlock the window.
    ''' </summary>
    Const DialogSettle As Integer = 1500
    Shared SeenDialog As Form, SeenAt As Date

    Private Shared Function Settled(f As Form) As Boolean
        If f IsNot SeenDialog Then
            SeenDialog = f
            SeenAt = Date.Now
        End If
        Return (Date.Now - SeenAt).TotalMilliseconds > DialogSettle
    End Function

    Private Shared Function AllText(root As Control) As IEnumerable(Of String)
        Return {root.Text}.Concat(root.Controls.Cast(Of Control).SelectMany(Function(c) AllText(c)))
    End Function




    Private Shared Function WaitFor(Of T As Class)(f As Func(Of T), what As String, Optional onUI As Boolean = True) As T
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Dim r As T = If(onUI, UI(f), f())
                If r IsNot Nothing Then Return r
            Catch ex As InvalidOperationException   ' the form list changed while read off the window's thread
            End Try
            If sw.ElapsedMilliseconds > Timeout Then Throw New TimeoutException("waited in vain for " & what & "; open: " &
                String.Join(", ", Application.OpenForms.Cast(Of Form).ToList().Select(Function(o) o.GetType().Name & If(o.Visible, "", "(hidden)"))))
            Thread.Sleep(200)
        Loop
    End Function

End Class
