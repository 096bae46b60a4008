Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

''' <summary>
''' Hydrology calibration (frmCalib) from the plug-in's menu in the host stand-in: a model run by the engine
''' stand-in and an observed flow record the test writes (a gage text file, or an NWIS site read through R and
''' the R stand-in packages); Generate, then the tables, charts and the report are checked against values
''' worked out from the model's own output.
''' </summary>
Public Class CalibTests
    Implements IClassFixture(Of HostFixture)

    Const Timeout As Integer = 90000
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly fx As HostFixture

    Public Sub New(fixture As HostFixture)
        fx = fixture
    End Sub

    ''' <summary>
    ''' Writes a two-subbasin model input (land-use and stream output yearly) and its weather file for
    ''' first..last, runs the engine stand-in, and returns subbasin 101's modelled flow (ROVOL, cfs) by day.
    ''' </summary>
    Private Function MakeRun(dir As String, first As Date, last As Date) As SortedDictionary(Of Date, Double)
        Directory.CreateDirectory(Path.Combine(dir, "met"))
        Directory.CreateDirectory(Path.Combine(dir, "out"))
        ' the records start on the second line after the "Date/time ... Values" line, as the plug-in's air file writers write them
        Dim air As New List(Of String) From {"1    Weather data", "1    Date/time                      Values", "1   "}
        For i As Integer = 0 To (last - first).Days
            Dim d As Date = first.AddDays(i)
            Dim rain As Double = If(i Mod 5 = 0, 0.4 + (i Mod 9) * 0.15, If(i Mod 7 = 0, 0.1, 0.0))
            air.Add(String.Format(Inv, "1 {0} {1} {2} 24 0 {3:0.00} {4:0.000} {5:0.0} 0 0 0 0", d.Year, d.Month, d.Day, rain,
                                  0.05 + 0.12 * Math.Max(0, Math.Sin((d.DayOfYear - 80) / 58.1)), 55 + 20 * Math.Sin((d.DayOfYear - 110) / 58.1)))
        Next
        File.WriteAllLines(Path.Combine(dir, "met", "air1.air"), air)
        Dim inp As String = Path.Combine(dir, "model.inp")
        File.WriteAllLines(inp, {"c wfileid   wfilename   wparamnum   wparamid", "1   air1.air   7   1", "c" & New String("-"c, 54),
            "c30 output file path", Path.Combine(dir, "out") & "/   " & Path.Combine(dir, "met") & "/",
            "c nsws   nrch    nrgroup    nlgroup    nlandp", "2   2   1   1   2",
            "c snowfg  pwatfg  sedfg  pqalfg  tempfg", "0 1 0 0 0 0",
            "c Standard  Snow  Hydrology  Sediment", "1 0 0 0 0 0 0 2 2",
            "c mstart   mend    deltm mostart    moend   optlevel", "0 0 60 " & first.ToString("M/d/yyyy", Inv) & " " & last.ToString("M/d/yyyy", Inv) & " 1",
            "c subbasin   defid   nwst  wst1   wt1   wst2   wt2", "101 1 1 1 1.0 0 0", "102 1 1 1 1.0 0 0",
            "c deluid  deluname  premult  petmult", "1 Forest 1 1", "2 Urban 1.1 1",
            "c90  land use", "c", "c", "c", "c", "c", "c", "c", "c", "c", "c", "c",
            "101 1 Forest 1 20000.0 0 0", "101 2 Urban 2 5000.0 0 0", "102 1 Forest 1 8000.0 0 0", "102 2 Urban 2 2000.0 0 0",
            "c420 general point source", "c", "c", "c", "c", "c", "0"})
        Dim si As New ProcessStartInfo("mono", """" & Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCModel50.exe") & """ """ & inp & """")
        si.UseShellExecute = False
        Using p As Process = Process.Start(si)
            Assert.True(p.WaitForExit(Timeout), "the engine did not finish")
        End Using
        Dim q As New SortedDictionary(Of Date, Double)
        For Each line As String In File.ReadLines(Path.Combine(dir, "out", "101.out"))
            Dim w() As String = line.Split(ControlChars.Tab)
            If w.Length > 14 AndAlso w(0) = "101" Then q(New Date(CInt(w(1)), CInt(w(2)), CInt(w(3)))) = Double.Parse(w(14), Inv)
        Next
        Assert.Equal((last - first).Days + 1, q.Count)
        Return q
    End Function

    Private Shared Sub Near(expected As Double, shown As String, tol As Double, what As String)
        Dim v As Double = Double.Parse(shown.TrimEnd("%"c), NumberStyles.Float, CultureInfo.CurrentCulture)
        Assert.True(Math.Abs(v - expected) <= tol, what & ": expected " & expected.ToString(Inv) & " +- " & tol.ToString(Inv) & ", shown " & shown)
    End Sub

    ''' <summary>Grid rows sent back from the host as tab-joined lines, the first the column names.</summary>
    Private Shared Function Table(domain As AppDomain, key As String) As List(Of Dictionary(Of String, String))
        Dim lines() As String = CType(domain.GetData(key), String())
        Dim names() As String = lines(0).Split(ControlChars.Tab)
        Return lines.Skip(1).Select(Function(l) names.Zip(l.Split(ControlChars.Tab), Function(n, v) New KeyValuePair(Of String, String)(n, v)).ToDictionary(Function(p) p.Key, Function(p) p.Value)).ToList()
    End Function

    ''' <summary>The mean flow of each year over the given days.</summary>
    Private Shared Function AnnualMeans(q As IEnumerable(Of KeyValuePair(Of Date, Double))) As Dictionary(Of String, Double)
        Return q.GroupBy(Function(p) p.Key.Year).ToDictionary(Function(g) g.Key.ToString(), Function(g) g.Average(Function(p) p.Value))
    End Function

    ' ---- the comparison on the engine's output and a gage text file
    <Fact>
    Public Sub ComparisonWithAGageTextFileGivesStatisticsAnnualMeansChartsAndReport()
        Dim dir As String = Path.Combine(fx.Data, "calibtext")
        Dim sim As SortedDictionary(Of Date, Double) = MakeRun(dir, New Date(2005, 1, 1), New Date(2007, 12, 31))
        ' The gage: from March 2006 on, four times the modelled flow, read with a Gage:Basin area ratio of 2, so
        ' the observed flow is twice the modelled one. By hand: relative bias -50 %, correlation 1, bias ratio
        ' 0.5, variability ratio 1, Kling-Gupta 1 - sqrt(0.5^2) = 0.5, error-observed correlation -1 (the error
        ' is minus the modelled flow); bias = -(mean modelled flow); Nash-Sutcliffe 1 - sum(s^2) / (4 sum((s - mean)^2)).
        Dim start As New Date(2006, 3, 1)
        Dim lines As New List(Of String) From {"25.0"}
        Dim obs As New SortedDictionary(Of Date, Double)
        For Each kv In sim.Where(Function(p) p.Key >= start)
            Dim q4 As Double = Math.Round(4 * kv.Value, 2)
            lines.Add(kv.Key.ToString("M/d/yyyy", Inv) & "," & q4.ToString(Inv))
            obs(kv.Key) = Double.Parse((q4 / 2).ToString("#.00", Inv), Inv)
        Next
        File.WriteAllLines(Path.Combine(dir, "gage.txt"), lines)

        Dim domain As AppDomain = fx.RunHost(AddressOf StartCalib, 4 * Timeout, {"text", Path.Combine(dir, "model.inp"), Path.Combine(dir, "gage.txt"), "2", "t1"})

        Dim window = sim.Where(Function(p) p.Key >= start).ToList()
        Dim s() As Double = window.Select(Function(p) p.Value).ToArray()
        Dim o() As Double = window.Select(Function(p) obs(p.Key)).ToArray()
        Dim sMean As Double = s.Average(), oMean As Double = o.Average()
        Dim nse As Double = 1 - Enumerable.Range(0, s.Length).Sum(Function(i) (s(i) - o(i)) ^ 2) / o.Sum(Function(v) (v - oMean) ^ 2)
        Dim stats = Table(domain, "stats").ToDictionary(Function(r) r("Statistics"))
        Near(-50, stats("Relative bias")("Streamflow"), 0.05, "relative bias")
        Near(-sMean, stats("Bias")("Streamflow"), 0.01, "bias")
        Near(nse, stats("Nash-Sutcliffe coefficient")("Streamflow"), 0.002, "Nash-Sutcliffe")
        For Each col As String In {"Streamflow", "Surface Runoff", "Base Flow"}
            Near(-50, stats("Relative bias")(col), 0.1, col & " relative bias")
            Near(1, stats("Correlation")(col), 0.002, col & " correlation")
            Near(0.5, stats("Bias Ratio")(col), 0.002, col & " bias ratio")
            Near(1, stats("Variability Ratio")(col), 0.002, col & " variability ratio")
            Near(0.5, stats("Kling-Gupta Efficiency")(col), 0.002, col & " Kling-Gupta")
            Near(-1, stats("Error-Observed Correlation")(col), 0.002, col & " error-observed correlation")
        Next

        ' annual means over the days both records have: only 2006 (from March) and 2007
        Dim annual = Table(domain, "annual")
        Dim simYear = AnnualMeans(window), obsYear = AnnualMeans(obs)
        Assert.Equal({"2006", "2007"}, annual.Select(Function(r) r("Year")).ToArray())
        For Each r In annual
            Near(simYear(r("Year")), r("LSPC, cfs"), 0.001, "modelled mean " & r("Year"))
            Near(obsYear(r("Year")), r("USGS, cfs"), 0.001, "observed mean " & r("Year"))
        Next

        ' every model day is listed; the days before the gage have no observed flow
        Dim series = Table(domain, "series")
        Assert.Equal(sim.Count, series.Count)
        Assert.Equal("", series.First(Function(r) r("Date") = "01/15/2005")("USGS Flow"))
        ' the rain of the first day is its first record
        Assert.Equal(0.4, Double.Parse(series(0)("Rainfall"), Inv), 3)
        Near(obs(New Date(2007, 6, 1)), series.First(Function(r) r("Date") = "06/01/2007")("USGS Flow"), 0.001, "observed flow on 6/1/2007")

        ' flow durations: each year's observed quantiles are twice the modelled ones, so are their means
        Dim afdc = Table(domain, "afdc")
        Assert.Equal(99, afdc.Count)
        For Each r In afdc
            Near(2 * Double.Parse(r("LSPC Mean"), Inv), r("USGS Mean"), 0.02, "flow duration at " & r("Exceedance"))
        Next

        ' the charts plot the days with an observed flow (and the two years)
        Assert.Equal({"zGraphSeries " & window.Count, "zGraphCDF " & window.Count, "zgvAnnQ 2", "zedAFDC 99"}, CType(domain.GetData("charts"), String()))
        ' the subbasin summary (all subbasins) leaves the chosen subbasin's output file, which names the report
        Assert.Equal({Path.Combine(dir, "out") & "/101.out", "101,102"}, CType(domain.GetData("files"), String()))
        Dim report As String = Path.Combine(dir, "out", "CalibReports", "HydroBasin101-t1.htm")
        Assert.True(File.Exists(report), "no report " & report)
        Dim html As String = File.ReadAllText(report)
        Assert.Contains("Kling-Gupta Efficiency", html)
        Assert.Contains(">" & annual(1)("USGS, cfs") & "<", html)
    End Sub

    ' ---- the NWIS route: the R script run by the R program that R's registry entry names, with the R stand-in packages
    <Fact>
    Public Sub NwisGageIsReadThroughR()
        Dim dir As String = Path.Combine(fx.Data, "calibnwis")
        Dim sim As SortedDictionary(Of Date, Double) = MakeRun(dir, New Date(2005, 1, 1), New Date(2006, 12, 31))
        ' a 15-digit site number; its record starts before the run (the script asks from January 1 of the run's
        ' first year) and has one missing day
        Const site As String = "333140084291201"
        Dim nwis As String = Path.Combine(dir, "nwis")
        Directory.CreateDirectory(nwis)
        Dim lines As New List(Of String) From {"drain_area_va,42.5"}
        Dim obs As New SortedDictionary(Of Date, Double)
        For Each d As Date In Enumerable.Range(-20, 750).Select(Function(i) New Date(2005, 1, 1).AddDays(i))
            Dim q As Double = Math.Round(1.5 * If(sim.ContainsKey(d), sim(d), 10.0) + 3, 1)
            Dim na As Boolean = d = New Date(2005, 7, 4)
            lines.Add(d.ToString("yyyy-MM-dd", Inv) & "," & If(na, "NA", q.ToString(Inv)))
            If Not na AndAlso d.Year >= 2005 Then obs(d) = q
        Next
        File.WriteAllLines(Path.Combine(nwis, site & ".csv"), lines)
        Environment.SetEnvironmentVariable("NWIS_DATA_DIR", nwis)
        ' R's installer's entry, HKLM\SOFTWARE\R-core\R\<version> with InstallPath, whose bin holds Rscript.exe (here
        ' Debian's Rscript). Mono keeps HKLM in folders under MONO_REGISTRY_PATH and opens a key by its name in lower
        ' case, so each key also stands under that name.
        Dim rHome As String = Path.Combine(dir, "R 4.2.2"), software As String = Path.Combine(dir, "registry", "LocalMachine", "software")
        Directory.CreateDirectory(Path.Combine(rHome, "bin"))
        Directory.CreateDirectory(Path.Combine(software, "R-core", "R", "4.2.2"))
        File.WriteAllText(Path.Combine(software, "R-core", "R", "4.2.2", "values.xml"),
                          "<values><value name=""InstallPath"" type=""string"">" & Security.SecurityElement.Escape(rHome) & "</value></values>")
        Dim links As String = "ln -s /usr/bin/Rscript 'R 4.2.2/bin/Rscript.exe'; ln -s R-core registry/LocalMachine/software/r-core; ln -s R registry/LocalMachine/software/R-core/r"
        Process.Start(New ProcessStartInfo("sh", "-c """ & links & """") With {.WorkingDirectory = dir, .UseShellExecute = False}).WaitForExit()

        Dim domain As AppDomain
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(dir, "registry"))
        Try
            domain = fx.RunHost(AddressOf StartCalib, 4 * Timeout, {"nwis", Path.Combine(dir, "model.inp"), site, "1", "n1"})
        Finally
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Nothing)
        End Try

        Dim script As String = File.ReadAllText(Path.Combine(fx.OutDir, "Plugins", "LSPC", "tsproc", "nwis.R"))
        Assert.Contains("readNWISdv('" & site & "','00060','2005-01-01','')", script)
        Dim series = Table(domain, "series")
        Assert.Equal(obs(New Date(2005, 7, 3)).ToString("0.00", Inv), series.First(Function(r) r("Date") = "07/03/2005")("USGS Flow"))
        Assert.Equal("", series.First(Function(r) r("Date") = "07/04/2005")("USGS Flow"))
        Dim annual = Table(domain, "annual")
        Dim obsYear = AnnualMeans(obs.Where(Function(p) p.Key.Year <= 2006))
        Assert.Equal({"2005", "2006"}, annual.Select(Function(r) r("Year")).ToArray())
        For Each r In annual
            Near(obsYear(r("Year")), r("USGS, cfs"), 0.001, "observed mean " & r("Year"))
        Next
        Assert.True(File.Exists(Path.Combine(dir, "out", "CalibReports", "HydroBasin101-n1.htm")))
    End Sub

    ' ---- the host and its driver (run in the host's domain)


    Private Shared Sub StartCalib()
        Drive(AddressOf Calib)
    End Sub

    ''' <summary>
    ''' LSPC > Hydrology Calibration (R located as /usr/bin/Rscript, or for NWIS found in the registry); the model input,
    ''' run id, ratio, the land-use and stream summaries, the source (data: "text" + gage file, or "nwis" + site), then Generate.
    ''' </summary>
    Private Shared Sub Calib(data As String())
        Dim lspc As ToolStripMenuItem = UI(Function() CType(MainForm.MainMenuStrip.Items("mnuLSPC"), ToolStripMenuItem))
        Later(Sub() lspc.DropDownItems("mnuLSPCCalib").PerformClick())
        If data(0) <> "nwis" Then AnswerFileDialog("/usr/bin/Rscript")
        Dim frm As Form = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmCalib" AndAlso f.Visible), "the calibration form")
        UI(Sub()
               Member(Of TextBox)(frm, "txtInput").Text = data(1)
               Member(Of TextBox)(frm, "txtRatio").Text = data(3)
               Member(Of TextBox)(frm, "txtRun").Text = data(4)
               Member(Of CheckBox)(frm, "chkLanduse").Checked = True
               Member(Of CheckBox)(frm, "chkStream").Checked = True
           End Sub)
        If data(0) = "text" Then
            ' a WDM file whose one gage ends before the model starts offers no gage, and the form goes on working
            Dim wdm As String = Path.Combine(Path.GetDirectoryName(data(1)), "flow.wdm")
            File.WriteAllLines(wdm, {"DSN 1", "StaId: 02329600", "Constituent: FLOW", "DATA", "2004-12-01 00:00 5.0", "END"})
            Dim failed As String = "the click did not end"
            UI(Sub() Member(Of RadioButton)(frm, "optWDM").Checked = True)
            Later(Sub()
                      Try
                          Member(Of Button)(frm, "btnWDM").PerformClick()
                          failed = Nothing
                      Catch ex As Exception
                          failed = ex.ToString()
                      End Try
                  End Sub)
            AnswerFileDialog(wdm)
            Assert.Equal({Nothing, "0"}, UI(Function() {failed, CStr(Member(Of ComboBox)(frm, "cboGage").Items.Count)}))
            UI(Sub() Member(Of RadioButton)(frm, "optText").Checked = True)
            Later(Sub() Member(Of Button)(frm, "btnImportNWIS").PerformClick())
            AnswerFileDialog(data(2))
        Else
            UI(Sub()
                   Member(Of RadioButton)(frm, "optNWIS").Checked = True
                   Member(Of TextBox)(frm, "txtGage").Text = data(2)
               End Sub)
        End If

        Dim report As ToolStripMenuItem = Member(Of ToolStripMenuItem)(frm, "mnuReport")
        Later(Sub() Member(Of ToolStripMenuItem)(frm, "mnuGenerate").PerformClick())
        WaitDone(Function() report.Enabled, "the comparison")
        SendGrid(frm, "dgvStats", "stats")
        SendGrid(frm, "dgvAnnual", "annual")
        SendGrid(frm, "dgvSeries", "series")
        SendGrid(frm, "dgvAFDC", "afdc")
        AppDomain.CurrentDomain.SetData("charts", UI(Function() {"zGraphSeries", "zGraphCDF", "zgvAnnQ", "zedAFDC"}.Select(Function(z) Chart(frm, z)).ToArray()))
        AppDomain.CurrentDomain.SetData("files", UI(Function() New String() {Member(Of Label)(frm, "lblOutFile").Text,
                                                                            String.Join(",", CType(Member(Of DataGridView)(frm, "dgvSpatial").DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))}))
    End Sub

    ''' <summary>A control or field of the form by its name in the code (the form's controls carry no Name).</summary>
    Private Shared Function Member(Of T)(frm As Form, name As String) As T
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim p As PropertyInfo = frm.GetType().GetProperty(name, flags)
        Return CType(If(p IsNot Nothing, p.GetValue(frm), frm.GetType().GetField(name, flags).GetValue(frm)), T)
    End Function

    ''' <summary>"name points-of-the-first-curve" of a chart (read late-bound: the tests don't reference the chart library).</summary>
    Private Shared Function Chart(frm As Form, name As String) As String
        Dim pane As Object = CType(Member(Of Control)(frm, name), Object).GraphPane
        Return name & " " & If(pane.CurveList.Count > 0, pane.CurveList(0).Points.Count, 0)
    End Function

    Private Shared Sub SendGrid(frm As Form, grid As String, key As String)
        AppDomain.CurrentDomain.SetData(key, UI(Function()
                                                    Dim t As DataTable = CType(Member(Of DataGridView)(frm, grid).DataSource, DataTable)
                                                    Return {String.Join(vbTab, t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))}.Concat(
                                                        t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(vbTab, r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("MM/dd/yyyy", Inv), Convert.ToString(v, Inv)))))).ToArray()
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
                String.Join(", ", Application.OpenForms.Cast(Of Form).Select(Function(o) o.GetType().Name & " '" & o.Text & "'" & If(o.Visible, "", "(hidden)"))))
            Thread.Sleep(200)
        Loop
    End Function

End Class
