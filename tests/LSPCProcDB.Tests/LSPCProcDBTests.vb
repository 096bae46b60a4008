Imports System.IO
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' A display of its own (Xvfb) for the program's dialogs, and the install folder out/ the tests start
''' LSPCProcDB.exe from.
''' </summary>
Public Class DisplayFixture
    Implements IDisposable

    ''' <summary>
    ''' The out folder found by walking up from the test assembly's folder until
    ''' out/Plugins/LSPC/LSPCProcDB.exe exists. Every test takes the program, the template database
    ''' and the log from under it.
    ''' </summary>
    Public ReadOnly OutDir As String
    ''' <summary>
    ''' Holds ":" plus the display number Xvfb picked. RunBatch and Tool pass it as DISPLAY, so the
    ''' program's windows and xdotool meet on the same server.
    ''' </summary>
    Public ReadOnly Display As String
    Private ReadOnly xvfb As Process

    Public Sub New()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "out", "Plugins", "LSPC", "LSPCProcDB.exe"))
            ' TrimEnd is needed because BaseDirectory ends in a slash, and GetDirectoryName of
            ' "a/b/" gives "a/b" again instead of its parent. If no ancestor holds the program,
            ' GetDirectoryName eventually returns Nothing and Path.Combine throws.
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        OutDir = Path.Combine(dir, "out")
        ' With -displayfd 1, Xvfb chooses a free display number and writes it to its standard
        ' output once it is ready. With -nolisten tcp, it accepts only local connections.
        Dim si As New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1024x768x24 -nolisten tcp")
        si.UseShellExecute = False
        si.RedirectStandardOutput = True
        xvfb = Process.Start(si)
        ' Reading that line blocks until the server is up, so no test starts before its display
        ' exists.
        Display = ":" & xvfb.StandardOutput.ReadLine().Trim()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill throws on a process that has already exited, hence the check.
        If Not xvfb.HasExited Then xvfb.Kill()
    End Sub
End Class

''' <summary>
''' Part 002's job as the plug-in starts it: `LSPCProcDB.exe setup.lspc` uploads the setup file's tables and
''' the DMR csv into the model database, builds the derived tables, reports, and starts the model engine.
''' Each test makes its own setup file, DMR csv and copy of the template database in a temporary folder.
''' </summary>
Public Class LSPCProcDBTests
    Implements IClassFixture(Of DisplayFixture)

    ''' <summary>
    ''' One fixture, and so one Xvfb and one OutDir, serves every test of the class.
    ''' </summary>
    Private ReadOnly fx As DisplayFixture

    Public Sub New(fixture As DisplayFixture)
        fx = fixture
    End Sub

    Private Function NewProject() As String
        ' Each test gets a fresh folder named with 8 hex characters of a new Guid, e.g.
        ' lspcprocdb1a2b3c4d, so runs never share a database.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "lspcprocdb" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(dir)
        ' Each test works on its own copy, so the template LSPCDefault.mdb stays as installed.
        File.Copy(Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCDefault.mdb"), Path.Combine(dir, "model.mdb"))
        ' Holds two DMR rows for permit AL0001, parameter 00310, and one for AL0002, parameter
        ' 00665, with month/day/year dates. The assertions expect PARM stored as 310 and 665.
        File.WriteAllLines(Path.Combine(dir, "dmr.csv"), {
            "PERMIT,PIPE,PARM,NAME,DATE,FLOW_CFS,CONC",
            "AL0001,001,00310,BOD,1/1/2000,1.25,10",
            "AL0001,001,00310,BOD,2/1/2000,2,4",
            "AL0002,001,00665,TP,1/1/2000,0.5,0.2"})
        Return dir
    End Function

    ''' <summary>Two subbasins, two land uses, one weather station and two point sources.</summary>
    Private Shared Function WriteSetup(dir As String, database As String) As String
        Dim setup As String = Path.Combine(dir, "project.lspc")
        ' The first line is "database,dmr csv". Each table follows as "@TABLE=name", a header line
        ' of "@"-prefixed column names, then its rows, with text in single quotes. The ReachModel
        ' rows end in ", 0.0" with a space.
        File.WriteAllLines(setup, {
            database & "," & Path.Combine(dir, "dmr.csv"),
            "@TABLE=Input-Output File Paths", "@OUTPUT_PATH,WEATHER_PATH", Path.Combine(dir, "output") & "," & Path.Combine(dir, "weather"),
            "@TABLE=Output Time", "@OUTSTART,OUTEND,OUTOPTION", "1/1/2000,12/31/2000,1",
            "@TABLE=Simulation Time", "@RUNSTART,RUNEND,DELT_MIN", "1/1/2000,12/31/2000,60",
            "@TABLE=Landuse", "@SUBBASIN,LUCODE,LUDESC,AREA_AC", "101,41,'Forest',12.5", "101,21,'Developed Open',3.25", "102,41,'Forest',8",
            "@TABLE=SelWatershed", "@SUBBASIN", "101", "102",
            "@TABLE=ModelMapping", "@SUBBASIN,DEFID,COMMENT", "101,1,'A'", "102,2,'B'",
            "@TABLE=ReachModel", "@SUBBASIN,RCHID,RGID,TRGID,CONTROL,LAKEFG,DEPINIT_M,LEN_M,SLOPE,WID_M,DEP_M,R1,R2,W1,MANNING_N,CRRAT,KS,IrrigWD,IrrigDEP",
            "101,101,1,1,0,0,0.5,1000,0.01,5,1,0.5,1,1,0.035,1.5,0.5,0.0, 0.0", "102,102,1,1,0,0,0.5,800,0.02,4,1,0.5,1,1,0.035,1.5,0.5,0.0, 0.0",
            "@TABLE=ReachNetwork", "@RCHID,OUTLET,TARGETRCH", "101,0,102", "102,1,0",
            "@TABLE=SelParm", "@PARM", "310", "665",
            "@TABLE=WeatherFileNames", "@WFILEID,FILENAME,WFILETYPE", "1,'sta1.air',1",
            "@TABLE=WeatherFileStructure", "@WFILETYPE,WCOLUMN,WPARMID", "1,1,1", "1,2,2",
            "@TABLE=WeatherCombinations", "@WSTNUM,WFILENUM,WFILEID", "1,1,1",
            "@TABLE=WeatherMapping", "@SUBBASIN,WSTNUM,FRACTION,WSRANK", "101,1,1,1", "102,1,1,1",
            "@TABLE=WeatherMultipliers_DELUID", "@DELUID,PREMULT,PETMULT", "1,1.05,0.9",
            "@TABLE=SelDischarge", "@PERMIT,PIPE,SUBBASIN", "'AL0001','001',101", "'AL0002','001',102",
            "@TABLE=USERLIST-SedClass", "@SedClass", "1", "2", "3"})
        Return setup
    End Function

    ''' <summary>
    ''' Runs the program in batch mode and answers each dialog it opens with Enter; returns the dialogs' titles.
    ''' A run that opens no dialog for 10 s after its last one is stopped, and reported as not ended.
    ''' </summary>
    Private Function RunBatch(setup As String, ByRef exited As Boolean, Optional lang As String = Nothing) As List(Of String)
        ' Both paths are quoted so that a folder with spaces stays a single argument to mono.
        Dim si As New ProcessStartInfo("mono", """" & Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCProcDB.exe") & """ """ & setup & """")
        si.UseShellExecute = False
        si.RedirectStandardOutput = True
        si.EnvironmentVariables("DISPLAY") = fx.Display
        ' MONO_IOMAP=all has Mono match file paths case-insensitively and accept backslashes.
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        ' LANG sets the program's culture under Mono; de_DE.UTF-8, for example, gives a decimal
        ' comma.
        If lang IsNot Nothing Then si.EnvironmentVariables("LANG") = lang
        Dim titles As New List(Of String)
        ' With depth 0, the search matches only the root window; its id is excluded below when
        ' looking for dialogs.
        Dim root As String = Tool("search --maxdepth 0 --name .*").Trim()
        Using p As Process = Process.Start(si)
            ' No OutputDataReceived handler is attached, so the lines are read and dropped.
            ' Reading them keeps the pipe from filling up and stalling the program.
            p.BeginOutputReadLine()   ' the model engine writes its listing there
            Dim idle As Stopwatch = Stopwatch.StartNew()
            ' Polls every 300 ms until the program ends by itself.
            Do Until p.WaitForExit(300)
                ' a shown top-level window other than the main one ("LSPC Database Processor-<database>")
                Dim dialog As String = Tool("search --onlyvisible --maxdepth 1 --name .*").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
                    FirstOrDefault(Function(w) w <> root AndAlso Not Tool("getwindowname " & w).StartsWith("LSPC Database Processor"))
                If dialog IsNot Nothing Then
                    titles.Add(Tool("getwindowname " & dialog).TrimEnd(vbLf(0)))
                    ' Enter presses the dialog's default button. The 500 ms pause lets the dialog
                    ' close, so the next poll does not count it twice.
                    Tool("key --window " & dialog & " Return")
                    Thread.Sleep(500)
                    idle.Restart()
                ElseIf idle.Elapsed.TotalSeconds > If(titles.Count = 0, 60, 10) Then
                    p.Kill()
                    p.WaitForExit()
                    ' False tells the caller the program had to be stopped rather than ending on
                    ' its own.
                    exited = False
                    Return titles
                End If
            Loop
            exited = True
        End Using
        Return titles
    End Function

    ''' <summary>
    ''' Runs xdotool on the fixture's display and returns its standard output. Its error output is
    ''' redirected so that it stays out of the test output.
    ''' </summary>
    Private Function Tool(args As String) As String
        Dim si As New ProcessStartInfo("xdotool", args)
        si.UseShellExecute = False
        si.RedirectStandardOutput = True
        ' Lookups such as getwindowname on a window that vanished after the search report there.
        si.RedirectStandardError = True
        si.EnvironmentVariables("DISPLAY") = fx.Display
        Using p As Process = Process.Start(si)
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>
    ''' Returns one string per row, with the columns joined by "|". Values are formatted in the
    ''' invariant culture, so 12.5 becomes "12.5", a date becomes "01/01/2000 00:00:00" and a null
    ''' becomes "".
    ''' </summary>
    Private Shared Function Query(database As String, sql As String) As List(Of String)
        Dim rows As New List(Of String)
        ' FailIfMissing makes Open throw for a missing file instead of creating an empty database.
        Using cn As New SqliteConnection("Data Source=" & database & ";FailIfMissing=True")
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim values(r.FieldCount - 1) As Object
                        r.GetValues(values)
                        rows.Add(String.Join("|", values.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    Private Function LastLogLine() As String
        ' The log lives in out/ and is shared by every run, so only its last line reflects the run
        ' just made.
        Return File.ReadAllLines(Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCProcdb.log")).Last()
    End Function

    <Fact>
    Public Sub UploadFillsTheTablesAndBuildsTheDerivedOnes()
        Dim dir As String = NewProject()
        Dim db As String = Path.Combine(dir, "model.mdb")
        Dim exited As Boolean
        Dim dialogs As List(Of String) = RunBatch(WriteSetup(dir, db), exited)

        Assert.True(exited)
        ' Only one dialog should appear, and it has an empty title.
        Assert.Equal({""}, dialogs)                      ' "Uploaded Tables To <database>" only
        Assert.Equal("Finished uploading tables into database ...", LastLogLine())

        ' filled tables, the text values unquoted
        Assert.Equal({"101|21|Developed Open|3.25", "101|41|Forest|12.5", "102|41|Forest|8"},
                     Query(db, "SELECT SUBBASIN, LUCODE, LUDESC, AREA_AC FROM Landuse ORDER BY SUBBASIN, LUCODE"))
        Assert.Equal({"AL0001|001|101", "AL0002|001|102"}, Query(db, "SELECT PERMIT, PIPE, SUBBASIN FROM SelDischarge ORDER BY PERMIT"))
        ' The DMR PARM 00310 is stored as 310, and the csv's month/day dates are kept as dates.
        Assert.Equal({"AL0001|001|310|BOD|01/01/2000 00:00:00|1.25|10", "AL0001|001|310|BOD|02/01/2000 00:00:00|2|4", "AL0002|001|665|TP|01/01/2000 00:00:00|0.5|0.2"},
                     Query(db, "SELECT PERMIT, PIPE, PARM, NAME, [DATE], FLOW_CFS, CONC FROM DMR ORDER BY PERMIT, [DATE]"))
        Assert.Equal({"01/01/2000 00:00:00|12/31/2000 00:00:00|60"}, Query(db, "SELECT RUNSTART, RUNEND, DELT_MIN FROM [Simulation Time]"))
        Assert.Equal({"1", "2", "3"}, Query(db, "SELECT SedClass FROM [USERLIST-SedClass] ORDER BY SedClass"))
        ' The IrrigWD value " 0.0", written with a leading space, must still read as 0 for both
        ' reaches.
        Assert.Equal({"2"}, Query(db, "SELECT COUNT(*) FROM ReachModel WHERE IrrigWD = 0"))
        Assert.Equal({"1|1.05|0.9"}, Query(db, "SELECT DELUID, PREMULT, PETMULT FROM WeatherMultipliers_DELUID"))

        ' derived tables: every subbasin's land uses (by its DEFID in LandUseMap) with DWQID 0, each selected
        ' parameter's DWQID and each non-water-quality PSQID below 104
        Dim landUses As Integer = CInt(Query(db, "SELECT COUNT(*) FROM ModelMapping m JOIN LandUseMap l ON m.DEFID = l.DEFID")(0))
        ' Each land use gets 1 row for DWQID 0, 2 for the selected parameters and 3 for the
        ' PSQIDs. With 10 mapped land uses, for example, 60 rows are expected.
        Assert.Equal({CStr(landUses * (1 + 2 + 3))}, Query(db, "SELECT COUNT(*) FROM TMDLTable"))
        ' For subbasin 101: DWQID 0, then 1 and 3 for parameters 310 and 665, and PSQIDs 101 to
        ' 103.
        Assert.Equal({"0", "1", "3", "101", "102", "103"}, Query(db, "SELECT DISTINCT DWQID FROM TMDLTable WHERE SUBBASIN = 101 ORDER BY DWQID"))
        ' LOAD is FLOW times CONC in these rows: 1.25 × 10 = 12.5, 2 × 4 = 8 and 0.5 × 0.2 = 0.1.
        ' SUBBASIN comes from SelDischarge.
        Assert.Equal({"101|AL0001|310|1.25|12.5|01/01/2000 00:00:00", "101|AL0001|310|2|8|02/01/2000 00:00:00", "102|AL0002|665|0.5|0.1|01/01/2000 00:00:00"},
                     Query(db, "SELECT SUBBASIN, PERMIT, PARM, FLOW, ROUND(LOAD, 4), [Date] FROM PS_Timeseries ORDER BY PERMIT, [Date]"))
        ' There is one row per WPARMID in WeatherFileStructure (1 and 2) for station 1, with
        ' multiplier 1.
        Assert.Equal({"1|1|1", "1|2|1"}, Query(db, "SELECT WSTNUM, WPARMID, WMULT FROM WeatherMultipliers ORDER BY WPARMID"))
        Dim psParms As Integer = CInt(Query(db, "SELECT COUNT(*) FROM ListOfPOINT_GQUAL")(0)) + CInt(Query(db, "SELECT COUNT(*) FROM ListOfPOINT_OTHER")(0))
        ' Each of the two permits gets one row plus one per listed point-source parameter, in the
        ' same count for both.
        Assert.Equal({CStr(1 + psParms), CStr(1 + psParms)}, Query(db, "SELECT COUNT(*) FROM TMDLTablePS GROUP BY PERMIT ORDER BY PERMIT"))
    End Sub

    <Fact>
    Public Sub UploadOfASetupFileWithABlankLineAfterTheDatabaseLineFillsTheTables()
        Dim dir As String = NewProject()
        Dim db As String = Path.Combine(dir, "model.mdb")
        Dim setup As String = WriteSetup(dir, db)
        Dim lines As List(Of String) = File.ReadAllLines(setup).ToList()
        ' Index 1 places the blank line right after the database line.
        lines.Insert(1, "")
        File.WriteAllLines(setup, lines)
        Dim exited As Boolean
        Dim dialogs As List(Of String) = RunBatch(setup, exited)

        Assert.True(exited)
        Assert.Equal({""}, dialogs)                      ' "Uploaded Tables To <database>" only
        Assert.Equal({"3"}, Query(db, "SELECT COUNT(*) FROM Landuse"))
    End Sub

    <Fact>
    Public Sub UploadUnderACultureWithADecimalCommaKeepsTheValues()
        Dim dir As String = NewProject()
        Dim db As String = Path.Combine(dir, "model.mdb")
        Dim exited As Boolean
        ' Under a decimal-comma culture, 3.25 and 12.5 must be stored as such, not misread or
        ' dropped.
        Dim dialogs As List(Of String) = RunBatch(WriteSetup(dir, db), exited, "de_DE.UTF-8")

        Assert.True(exited)
        Assert.Equal({""}, dialogs)                      ' "Uploaded Tables To <database>" only
        Assert.Equal({"101|21|3.25", "101|41|12.5", "102|41|8"}, Query(db, "SELECT SUBBASIN, LUCODE, AREA_AC FROM Landuse ORDER BY SUBBASIN, LUCODE"))
    End Sub

    <Fact>
    Public Sub UploadIntoAMissingDatabaseIsReportedAsAnError()
        Dim dir As String = NewProject()
        ' The database path names a file that NewProject never creates.
        Dim db As String = Path.Combine(dir, "missing.mdb")
        Dim exited As Boolean
        Dim dialogs As List(Of String) = RunBatch(WriteSetup(dir, db), exited)

        ' The errors only: the database is not found, nothing is uploaded, no success is reported, and the
        ' program ends by itself.
        Assert.True(exited)
        Assert.NotEmpty(dialogs)
        Assert.All(dialogs, Sub(t) Assert.Equal("Error", t))
        ' The program must not create the database it failed to find.
        Assert.False(File.Exists(db))
        Assert.DoesNotContain("Finished uploading tables into database ...", File.ReadAllLines(Path.Combine(fx.OutDir, "Plugins", "LSPC", "LSPCProcdb.log")))
    End Sub

    <Fact>
    Public Sub UploadWhoseDerivedTablesFailIsNotReportedAsASuccess()
        Dim dir As String = NewProject()
        Dim db As String = Path.Combine(dir, "model.mdb")
        ' Without FailIfMissing this would create a file, but NewProject's copy already exists
        ' here. Dropping WeatherMultipliers makes the derived-table step fail after the uploads
        ' have run.
        Using cn As New SqliteConnection("Data Source=" & db)   ' a database without one of the derived tables
            cn.Open()
            Using cmd As New SqliteCommand("DROP TABLE WeatherMultipliers", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim exited As Boolean
        Dim dialogs As List(Of String) = RunBatch(WriteSetup(dir, db), exited)

        Assert.True(exited)
        Assert.Single(dialogs)                            ' "Error In Initializing TMDL/Weather Multiplier tables!"
        Assert.NotEqual("", dialogs(0))                   ' not "Uploaded Tables To"
        Assert.Equal("Error uploading tables into database ...", LastLogLine())
        ' The derived tables stay empty while the uploaded Landuse rows are kept.
        Assert.Equal({"0"}, Query(db, "SELECT COUNT(*) FROM TMDLTable"))
        Assert.Equal({"3"}, Query(db, "SELECT COUNT(*) FROM Landuse"))
    End Sub
End Class
