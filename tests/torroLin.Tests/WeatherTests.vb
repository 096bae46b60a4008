Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

''' <summary>
''' The weather (.air) files of a project, written from the project form's "Write Air Files" menu in
''' the host: from a WDM file through the weather writer (WeatherProc\LSPCWriteAir.exe), through HSPF
''' (Plugins\LSPC\WinHspfLt.exe) when that writer is not installed, and from text files (frmImportWea). The
''' air file names are the ones the station assignment of the Calculate step hands over.
''' </summary>
Public Class WeatherTests
    Implements IClassFixture(Of HostFixture)

    Const Timeout As Integer = 60000
    Private ReadOnly fx As HostFixture
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    ' The constituents in the order of an air file's columns and of its name's parts.
    Private Shared ReadOnly Cons As String() = {"PREC", "PEVT", "ATEM", "WIND", "SOLR", "DEWP", "CLOU"}
    ' One station for all seven, and the two stations taken in turn.
    Private Shared ReadOnly AirFiles As String() = {"STA1_STA1_STA1_STA1_STA1_STA1_STA1.air", "STA1_STA2_STA1_STA2_STA1_STA2_STA1.air"}

    Public Sub New(fixture As HostFixture)
        fx = fixture
    End Sub

    ''' <summary>Station s (1, 2), constituent k, hour h of the data (0 = the first hour of 2001).</summary>
    Private Shared Function Value(s As Integer, k As Integer, h As Integer) As Double
        Return s * 100 + (k + 1) * 10 + h / 100.0
    End Function

    Private Shared Function Station(file As String, k As Integer) As Integer
        Return CInt(file.Split("_"c, "."c)(k).Substring(3))
    End Function

    ''' <summary>A project folder with a WDM file of two stations: 48 hourly values of each constituent.</summary>
    Private Function NewProject(name As String) As String()
        Dim dir As String = Path.Combine(fx.Data, name)
        Directory.CreateDirectory(dir)
        Dim lines As New List(Of String)
        For s As Integer = 1 To 2
            For k As Integer = 0 To 6
                lines.AddRange({"DSN " & (s * 100 + k + 1), "StaId: STA" & s, "Constituent: " & Cons(k), "Scenario: OBSERVED",
                                "Latitude: 33." & s, "Longitude: -84.4", "Description: Station" & s, "DATA"})
                For h As Integer = 0 To 47
                    lines.Add(New Date(2001, 1, 1).AddHours(h).ToString("yyyy-MM-dd HH:mm", Inv) & " " & Value(s, k, h).ToString(Inv))
                Next
                lines.Add("END")
            Next
        Next
        File.WriteAllLines(Path.Combine(dir, "met.wdm"), lines)
        Return {Path.Combine(dir, name & ".lpj"), Path.Combine(dir, "met.wdm"), Path.Combine(fx.Data, "basin_GIS.txt")}.Concat(AirFiles).ToArray()
    End Function

    Private Shared ReadOnly AirHeader As String() = {
        "1    LSPC METEOROLOGICAL DATA FILE FOR DRIVING WATERSHED MODEL",
        "1    Time interval:  60 mins          Last month in printout year: 12",
        "1    No. of curves plotted:  Point-valued:  0   Mean-valued:  7   Total  7",
        "1    Label flag:  0          Pivl:    1          Idelt:  60",
        Nothing,
        "1    Scale info:  Ymin:  0.00000               Threshold:-0.10000E+31",
        "1                 Ymax:   1000.0",
        "1                 Time:   20.000     intervals/inch",
        "1    Data for each curve (Point-valued first, then mean-valued):",
        "1    Label                   LINTYP     INTEQ    COLCOD      TRAN   TRANCOD",
        "1    PRECIPI IN/TIMESTEP          0         5         1      AVER         2",
        "1    POT ET, IN/TIMESTEP          0         5         1      AVER         2",
        "1    AIR TEMP, DEG F              0         5         1      AVER         2",
        "1    WIND SPEED,MI/TIMESTEP       0         5         1      AVER         2",
        "1    SOLAR RAD,LY/TIMESTEP        0         5         1      AVER         2",
        "1    DEW POINT, DEG F             0         5         1      AVER         2",
        "1    CLOUD COVER, TENTHS          0         5         1      AVER         2",
        "1   ", "1   ", "1    Time series (pt-valued, then mean-valued):", "1   ", "1    Date/time                      Values", "1   "}

    Private Shared Sub AssertHeader(lines As String(), file As String)
        For i As Integer = 0 To AirHeader.Length - 1
            If AirHeader(i) Is Nothing Then
                Assert.StartsWith("1    Plot title: ", lines(i))
                Assert.EndsWith(file, lines(i))
            Else
                Assert.Equal(AirHeader(i), lines(i))
            End If
        Next
    End Sub

    <Fact>
    Public Sub AirFilesFromAWdmFileThroughTheWeatherWriter()
        Dim data As String() = NewProject("wdmwriter")
        Dim r As Dictionary(Of String, String) = RunHost("wdm", data, withWriter:=True)
        Dim weather As String = Path.Combine(Path.GetDirectoryName(data(0)), "Weather")
        Assert.Equal("", r("messages"))

        ' dsn.wea: the WDM file, the files, the period's dates; per file its DSNs in the order PREC, PEVT, ATEM, WIND,
        ' SOLR, DEWP, CLOU, found by station and constituent (the product's paths are joined with backslashes)
        Dim folder As String = Path.GetDirectoryName(data(0)) & "\Weather\"
        Assert.Equal({data(1) & ",2,01/01/2001,12/31/2001",
                      folder & AirFiles(0) & ",101,102,103,104,105,106,107",
                      folder & AirFiles(1) & ",101,202,103,204,105,206,107"}, File.ReadAllLines(Path.Combine(weather, "dsn.wea")))

        ' The writer runs on its own: each file, once complete, is the header and the 48 hours of data, values in
        ' the columns of the header (WIND before SOLR).
        Dim formats As String() = {"0.#####", "0.#####", "0.##", "0.###", "0.##", "0.##", "0.##"}
        For Each air As String In AirFiles
            Dim lines As String() = WaitForLines(Path.Combine(weather, air), 23 + 48)
            AssertHeader(lines, air)
            For h As Integer = 0 To 47
                Dim e As Date = New Date(2001, 1, 1).AddHours(h + 1)
                Dim day As Date = If(e.Hour = 0, e.AddDays(-1), e)
                Dim expected As String = String.Join(vbTab, {"1", day.Year, day.Month, day.Day, If(e.Hour = 0, 24, e.Hour), 0}) &
                    String.Concat(Enumerable.Range(0, 7).Select(Function(k) vbTab & Value(Station(air, k), k, h).ToString(formats(k), Inv)))
                Assert.Equal(expected, lines(23 + h))
            Next
        Next
        Assert.Equal("True", r("processed"))
    End Sub

    <Fact>
    Public Sub AirFilesFromAWdmFileThroughHspfWithoutTheWeatherWriter()
        Dim data As String() = NewProject("wdmhspf")
        Dim r As Dictionary(Of String, String) = RunHost("wdm", data, withWriter:=False)
        Dim weather As String = Path.Combine(Path.GetDirectoryName(data(0)), "Weather")

        ' the writer could not be started (its message answered); the plot files of HSPF's runs of the year 2001
        ' (the period's years) became the air files: the plot file's 25 header lines, then a line per hour of the
        ' year from the first (the data's 48 hours, then gaps taken as 0)
        Assert.StartsWith("Error in writing airfiles!", r("messages"))
        Assert.DoesNotContain(" | ", r("messages"))
        Dim formats As String() = {"0.00000", "0.000000", "##0.00", "##0.00", "##0.00000", "##0.00", "###.00"}
        For Each air As String In AirFiles
            Dim lines As String() = File.ReadAllLines(Path.Combine(weather, air))
            Assert.Equal(25 + 8760, lines.Length)
            Assert.Equal("1    HSPF FILE FOR DRIVING SEPARATE PLOT PROGRAM", lines(0))
            Assert.Equal("1    No. of curves plotted:  Point-valued:  0   Mean-valued:  7   Total  7", lines(2))
            Assert.Equal("1    Date/time                      Values", lines(22))
            For h As Integer = 0 To 48
                Dim e As Date = New Date(2001, 1, 1).AddHours(h + 1)
                Dim day As Date = If(e.Hour = 0, e.AddDays(-1), e)
                Dim expected As String = "1     " & day.Year & day.Month.ToString.PadLeft(3) & day.Day.ToString.PadLeft(3) & If(e.Hour = 0, 24, e.Hour).ToString.PadLeft(3) & "  0" &
                    String.Concat(Enumerable.Range(0, 7).Select(Function(k) "  " & CSng(If(h < 48, Value(Station(air, k), k, h), 0)).ToString(formats(k))))
                Assert.Equal(expected, lines(25 + h))
            Next
            Assert.StartsWith("1     2001 12 31 24  0", lines(lines.Length - 1))
        Next
        Assert.Equal("True", r("processed"))
    End Sub

    <Fact>
    Public Sub AirFilesFromTextFiles()
        Dim data As String() = NewProject("text")
        Dim r As Dictionary(Of String, String) = RunHost("text", data)
        Assert.Equal("Generated 2 AirFiles", r("messages"))
        Assert.Equal("WeatherFile :   " & AirFiles(0) & " 3", r("view"))
        Dim weather As String = Path.Combine(Path.GetDirectoryName(data(0)), "Weather")

        ' each file: the header and the three hours all seven text files have, its stations' values in the
        ' columns of the header (the text files list the stations the other way round)
        For Each air As String In AirFiles
            Dim lines As String() = File.ReadAllLines(Path.Combine(weather, air))
            Assert.Equal(23 + 3, lines.Length)
            AssertHeader(lines, air)
            For h As Integer = 0 To 2
                Assert.Equal("1" & vbTab & "2001" & vbTab & "01" & vbTab & "01" & vbTab & (h + 1).ToString("00") & vbTab & "0" &
                             String.Concat(Enumerable.Range(0, 7).Select(Function(k) vbTab & TextValue(Station(air, k), k, h))), lines(23 + h))
            Next
        Next
        Assert.Equal("True", r("processed"))
    End Sub

    Private Shared Function TextValue(s As Integer, k As Integer, h As Integer) As String
        Return (s * 1000 + k * 10 + h).ToString(Inv)
    End Function

    ''' <summary>One text file per constituent in the project's weather folder: both stations, hours 1 to 3 of 2001.</summary>
    Friend Shared Sub WriteTextFiles(weather As String)
        For k As Integer = 0 To 6
            Dim lines As New List(Of String) From {"CONSTITUENT" & vbTab & Cons(k) & vbTab & Cons(k), "LOCATION" & vbTab & "STA2" & vbTab & "STA1"}
            For h As Integer = 0 To 2
                lines.Add("2001/01/01 " & (h + 1).ToString("00") & ":00" & vbTab & TextValue(2, k, h) & vbTab & TextValue(1, k, h))
            Next
            File.WriteAllLines(Path.Combine(weather, Cons(k).ToLowerInvariant() & ".txt"), lines)
        Next
    End Sub

    ''' <summary>Waits until the file has the lines (it is written by a program of its own).</summary>
    Private Shared Function WaitForLines(file As String, count As Integer) As String()
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            If IO.File.Exists(file) Then
                Dim lines As String() = IO.File.ReadAllLines(file)
                If lines.Length >= count Then Return lines
            End If
            If sw.ElapsedMilliseconds > Timeout Then Throw New TimeoutException("waited in vain for " & file)
            Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>
    ''' Runs the host program as a process of its own (the plug-in finds its programs beside the running program,
    ''' Application.StartupPath) in an install folder beside the host's copy of out/ (under a name with a space),
    ''' made of links into it: the host, its libraries, Plugins/LSPC, WeatherProc when the writer is installed, and
    ''' the driver plug-in (WeatherDriver, in this test assembly), which clicks through the scenario as a user would
    ''' and writes what it saw to a file.
    ''' </summary>
    Private Function RunHost(scenario As String, data As String(), Optional withWriter As Boolean = True) As Dictionary(Of String, String)
        Dim install As String = Path.Combine(Path.GetDirectoryName(fx.OutDir), "install-" & scenario & "-" & Guid.NewGuid().ToString("N").Substring(0, 6))
        Dim plugin As String = Path.Combine(install, "Plugins", "LSPC"), driver As String = Path.Combine(install, "Plugins", "WeatherDriver")
        Directory.CreateDirectory(plugin)
        Directory.CreateDirectory(driver)
        Dim links As New List(Of String())
        For Each f As String In Directory.GetFiles(fx.OutDir)
            links.Add({f, Path.Combine(install, Path.GetFileName(f))})
        Next
        For Each f As String In Directory.GetFileSystemEntries(Path.Combine(fx.OutDir, "Plugins", "LSPC")).Where(Function(e) Path.GetFileName(e) <> "cache")
            links.Add({f, Path.Combine(plugin, Path.GetFileName(f))})
        Next
        If withWriter Then links.Add({Path.Combine(fx.OutDir, "WeatherProc"), Path.Combine(install, "WeatherProc")})
        For Each f As String In {"torroLin.Tests.dll", "xunit.core.dll", "xunit.abstractions.dll", "xunit.assert.dll"}
            links.Add({Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(driver, f)})
        Next
        Dim script As New Text.StringBuilder
        For Each l As String() In links
            script.Append("ln -s '" & l(0) & "' '" & l(1) & "'; ")
        Next
        Using ln As Process = Process.Start(New ProcessStartInfo("sh", "-c """ & script.ToString() & """") With {.UseShellExecute = False})
            ln.WaitForExit()
        End Using

        Dim result As String = Path.Combine(install, "result.txt")
        Dim si As New ProcessStartInfo("mono", "--debug """ & Path.Combine(install, "MapWindow.exe") & """ " & String.Join(" ", fx.Layers.Select(Function(l) """" & l & """")))
        si.UseShellExecute = False
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        si.EnvironmentVariables("WEATHER_DRIVER") = scenario & vbTab & result & vbTab & String.Join(vbTab, data)
        Using host As Process = Process.Start(si)
            ' The driver writes its results, then closes the host window. Mono now and then drops the quit message
            ' of the closed main window (it is read after the window is gone) and the host runs on without a
            ' window: a host that has written its results is given ten seconds to exit, then stopped.
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Do Until host.WaitForExit(500) OrElse File.Exists(result)
                If sw.ElapsedMilliseconds > 2 * Timeout Then
                    host.Kill()
                    Throw New TimeoutException("the host did not close (a step or dialog hung)")
                End If
            Loop
            If Not host.WaitForExit(10000) Then host.Kill()
        End Using
        Dim r As Dictionary(Of String, String) = File.ReadAllLines(result).ToDictionary(Function(l) l.Substring(0, l.IndexOf(vbTab)), Function(l) l.Substring(l.IndexOf(vbTab) + 1).Replace("\n", vbLf))
        If r.ContainsKey("error") Then Throw New Xunit.Sdk.XunitException(r("error"))
        Return r
    End Function
End Class

''' <summary>
''' A plug-in of the host that drives the weather tests (WeatherTests) inside the host process when the
''' environment variable WEATHER_DRIVER names the scenario, the result file and the data; otherwise it does nothing.
''' </summary>
Public Class WeatherDriver
    Implements MapWindow.Interfaces.IPlugin

    Const Timeout As Integer = 60000
    Shared ReadOnly Results As New Dictionary(Of String, String)

    Public ReadOnly Property Name As String Implements MapWindow.Interfaces.IPlugin.Name
        Get
            Return "Weather test driver"
        End Get
    End Property

    Public Sub Initialize(mapWin As MapWindow.Interfaces.IMapWin, parentHandle As Integer) Implements MapWindow.Interfaces.IPlugin.Initialize
        Dim job As String = Environment.GetEnvironmentVariable("WEATHER_DRIVER")
        If String.IsNullOrEmpty(job) Then Return
        Dim parts As String() = job.Split(CChar(vbTab))
        Dim t As New Thread(Sub() Drive(parts(0), parts(1), parts.Skip(2).ToArray()))
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub Terminate() Implements MapWindow.Interfaces.IPlugin.Terminate
    End Sub

    Public Sub ItemClicked(itemName As String, ByRef handled As Boolean) Implements MapWindow.Interfaces.IPlugin.ItemClicked
    End Sub

    Private Shared Sub Drive(scenario As String, result As String, data As String())
        Try
            WaitHost()
            If scenario = "text" Then WriteAirFilesFromText(data) Else WriteAirFiles(data)
        Catch ex As Exception
            Results("error") = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex).ToString()
            CloseLeftOpen()
        End Try
        File.WriteAllLines(result, Results.Select(Function(kv) kv.Key & vbTab & kv.Value.Replace(vbCrLf, "\n").Replace(vbLf, "\n")))
        ' the user closes the host window
        If MainForm IsNot Nothing Then MainForm.BeginInvoke(New Action(AddressOf MainForm.Close))
    End Sub

    Private Shared Function IsProcessed(frm As Form) As String
        Return UI(Function() frm.GetType().GetField("IsAirfileProcessed", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm).ToString())
    End Function

    ''' <summary>
    ''' LSPC > Project Setup: a new project on the WDM file for the year 2001, then the air file names handed over
    ''' as the Calculate step's station assignment would (which also enables the menu).
    ''' </summary>
    Private Shared Function PrepareProject(data As String()) As Form
        Dim frm As Form = CreateProject(data)
        UI(Sub()
               frm.GetType().GetField("lstUniqueAirFiles", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, New List(Of String)(data.Skip(3)))
               frm.MainMenuStrip.Items("mnuWriteAirFile").Enabled = True
           End Sub)
        Return frm
    End Function

    ''' <summary>Write Air Files; the message boxes on the way are answered and their text kept.</summary>
    Private Shared Sub WriteAirFiles(data As String())
        Dim frm As Form = PrepareProject(data)
        Dim menu As MenuStrip = frm.MainMenuStrip
        Dim done As Boolean = False
        Later(Sub()
                  menu.Items("mnuWriteAirFile").PerformClick()
                  done = True
              End Sub)
        Dim messages As New List(Of String)
        WaitFor(Function()
                    AnswerMessages(messages)
                    Return If(done, frm, Nothing)
                End Function, "the air files to be written")
        Results("messages") = String.Join(" | ", messages)
        Results("processed") = IsProcessed(frm)
    End Sub

    ''' <summary>The text files put in the weather folder, Write Air Files, then Read, Write and View in the form it opens.</summary>
    Private Shared Sub WriteAirFilesFromText(data As String())
        Dim frm As Form = PrepareProject(data)
        WeatherTests.WriteTextFiles(Path.Combine(Path.GetDirectoryName(data(0)), "Weather"))
        Dim menu As MenuStrip = frm.MainMenuStrip
        Later(Sub() menu.Items("mnuWriteAirFile").PerformClick())
        Dim wea As Form = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmImportWea" AndAlso f.Visible), "the text file form")
        ' Read (the seven files are found in the weather folder: no message), then Write, whose message is answered
        Dim messages As New List(Of String)
        Later(Sub() Ctl(Of Button)(wea, "btnRead").PerformClick())
        WaitFor(Function()
                    If AnswerMessages(messages) Then Throw New Exception("message while reading: " & messages(0))
                    Return If(Ctl(Of Button)(wea, "btnWrite").Enabled, wea, Nothing)
                End Function, "the text files to be read")
        Later(Sub() Ctl(Of Button)(wea, "btnWrite").PerformClick())
        WaitFor(Function() If(AnswerMessages(messages), wea, Nothing), "the message of Write")
        Results("messages") = String.Join(" | ", messages)
        ' View (enabled once Write has finished) shows the first file's rows
        WaitFor(Function() If(Ctl(Of Button)(wea, "btnView").Enabled, wea, Nothing), "Write to finish")
        Later(Sub() Ctl(Of Button)(wea, "btnView").PerformClick())
        ' a modal window: watched from this thread, as the file dialog is (calls into the window thread while Mono
        ' builds it can stall it), and looked at once it has settled
        Dim view As Form = WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmAirfile" AndAlso f.Visible), "the air file view", False)
        Thread.Sleep(1000)
        Results("view") = UI(Function() view.Text & " " & Ctl(Of DataGridView)(view).Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        UI(Sub() Ctl(Of Button)(view, "btnOK").PerformClick())
        Results("processed") = IsProcessed(frm)
        UI(Sub() Ctl(Of Button)(wea, "btnClose").PerformClick())
    End Sub

    ''' <summary>Clicks OK on the message boxes shown; True when there was one.</summary>
    Private Shared Function AnswerMessages(messages As List(Of String)) As Boolean
        Dim answered As Boolean = False
        For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.GetType().FullName.Contains("MessageBox")).ToList()
            messages.Add(MessageText(box))
            Ctl(Of Button)(box, text:="OK").PerformClick()
            answered = True
        Next
        Return answered
    End Function

    Private Shared Function MessageText(box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>LSPC > Project Setup (the project file named in the file dialog), the weather database, the GIS file and the period, Create.</summary>
    Private Shared Function CreateProject(data As String()) As Form
        Dim lspc As ToolStripMenuItem = WaitFor(Function() CType(MainForm.MainMenuStrip.Items("mnuLSPC"), ToolStripMenuItem), "the plug-in's menu")
        Later(Sub() lspc.DropDownItems("mnuLSPCBasins").PerformClick())
        AnswerFileDialog(data(0), "Save")
        Dim opening As New List(Of String)
        Dim frm As Form = WaitFor(Function()
                                      AnswerMessages(opening)
                                      Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmLSPCBasins" AndAlso f.Visible)
                                  End Function, "the project form")
        If opening.Count > 0 Then Throw New Exception("message while opening the project form: " & String.Join(" | ", opening))
        WaitActivated(frm, Function() Ctl(Of Label)(frm, "lblProject").Text = data(0))
        UI(Sub()
               Ctl(Of TextBox)(frm, "txtWeaDB").Text = data(1)
               Ctl(Of TextBox)(frm, "txtImportGIS").Text = data(2)
               Ctl(Of DateTimePicker)(frm, "dtStartDate").Value = New Date(2001, 1, 1)
               Ctl(Of DateTimePicker)(frm, "dtEndDate").Value = New Date(2001, 12, 31)
           End Sub)
        Dim menu As MenuStrip = frm.MainMenuStrip
        Later(Sub() menu.Items("mnuProject").PerformClick())
        WaitFor(Function()
                    Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().FullName.Contains("MessageBox") AndAlso f.Visible)
                    If box IsNot Nothing Then Throw New Exception("message while creating the project: " & MessageText(box))
                    Return If(menu.Items("mnuProject").Visible, Nothing, frm)
                End Function, "the project to be created")
        Return frm
    End Function




    Private Shared Function WaitFor(Of T As Class)(f As Func(Of T), what As String, Optional onUI As Boolean = True) As T
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Dim r As T = If(onUI, UI(f), f())
                If r IsNot Nothing Then Return r
            Catch ex As InvalidOperationException   ' the form list changed while read off the window's thread
            End Try
            If sw.ElapsedMilliseconds > Timeout Then
                Throw New TimeoutException("waited in vain for " & what & "; open: " & String.Join(", ", UI(Function() Application.OpenForms.Cast(Of Form).Where(Function(o) o.Visible).Select(Function(o) If(o.GetType().FullName.Contains("MessageBox"), MessageText(o), o.GetType().Name)).ToArray())))
            End If
            Thread.Sleep(200)
        Loop
    End Function

End Class
