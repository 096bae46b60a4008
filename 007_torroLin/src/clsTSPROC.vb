' Runs the external tsproc64.exe program on daily flow series and reads its text output back into
' dictionaries. The first constructor writes one gage's daily flows to an .ssf file and a script
' that computes hydrologic indices and separates surface runoff with a digital filter. It then
' reads the runoff series back and takes baseflow as flow minus runoff. The second constructor
' reads existing basin and gage .ssf files from the working folder, compares simulated with
' observed total flow, runoff and baseflow, and reads the goodness-of-fit tables. SetupTSPROC must
' run first because every later step builds on its paths, and each reader parses the outFile or
' outSR that its script writer named.
Imports System.IO

Public Class clsTSPROC
    Private gage As String
    Private ihcflow As Dictionary(Of String, String)    ' high flow counts each year
    Private ihcsuro As Dictionary(Of String, String)    ' high runoff counts each year
    Private statsFlow As New Dictionary(Of String, String)  'goodness-of-fit statistics
    Private statsRunoff As New Dictionary(Of String, String)  'goodness-of-fit statistics
    Private statsBaseFlow As New Dictionary(Of String, String)  'goodness-of-fit statistics
    Private dlyQ As SortedDictionary(Of Date, String)  'gage runoff
    Private dlySR As SortedDictionary(Of Date, String)  'surface runoff
    Private dlyGW As SortedDictionary(Of Date, String)  'ground water contribution
    Private sdate As New List(Of String)
    ''' <summary>
    ''' Filled by SetupTSPROC; every working file lives under tsprocDir, and the exe lives in
    ''' appDir.
    ''' </summary>
    Public dataDir, tsprocDir, appDir As String
    ''' <summary>
    ''' Only the paths a run needs are set; outFile holds whichever output file the last script
    ''' writer named, and that is the file the readers then open.
    ''' </summary>
    Private ssfFile, outFile, outSR, batchFile, tsprocExe, inFile, datFile, recFile As String
    Private fCalib As Object
    Private begDate, endDate As Date
    Private USGSgage As String 'usgs gage used for for calibration and determination of goodness-of-fit statistics
    Private Basin As String
    Private gtable As String


    ''' <summary>
    ''' The calls must stay in this order: the paths come first, the .ssf file comes before the
    ''' script that reads it, tsproc must finish before its output is parsed, and Read_Runoff must
    ''' fill dlySR before Calc_BaseFlow subtracts it.
    ''' </summary>
    Public Sub New(ByVal DataType As String, _dlyQ As SortedDictionary(Of Date, String), _gage As String, _dataDir As String, _begDate As Date, _endDate As Date, ByRef _fCalib As Object)
        gage = _gage
        dlyQ = _dlyQ
        dataDir = _dataDir
        fCalib = _fCalib
        begDate = _begDate
        endDate = _endDate

        Call SetupTSPROC() 'creates directory, batch file, exe, etc and defines file names
        Call WriteSSF() 'writes gage data to a  ssf file. data extracted from dictionaries
        Call RunTSPROC(ssfFile) 'computes hydrologic indices and prepares input file for the optimization program
        Call RunProcess() ' run command line to execute tsproc
        Call Read_Runoff() 'reads surface runoff from TSPROC output
        Call Calc_BaseFlow() 'computes groundwater contribution using surface runoff
        Call Read_HydrologicIndices()
    End Sub
    ''' <summary>
    ''' Writes no .ssf file itself, so the files named after _Basin and _USGSGage must already be in
    ''' the tsproc folder when this runs.
    ''' </summary>
    Sub New(ByVal _USGSGage As String, _Basin As String, _dataDir As String, _begDate As Date, _endDate As Date)
        USGSgage = _USGSGage
        dataDir = _dataDir
        begDate = _begDate
        endDate = _endDate
        Basin = _Basin


        Call SetupTSPROC()
        Call RunTSPROCStatistics() 'computes hydrologic indices and prepares input file for the optimization program
        Call RunProcess() ' run command line to execute tsproc
        Call ReadModelStats()


    End Sub
    Private Sub SetupTSPROC()

        ' Paths hang off the folder of the entry assembly, not the current directory. The tsproc.*
        ' file names are fixed, so each run overwrites the previous run's script and record.
        appDir = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        tsprocDir = appDir & "\tsproc"
        If (My.Computer.FileSystem.DirectoryExists(tsprocDir) = False) Then
            My.Computer.FileSystem.CreateDirectory(tsprocDir)
        End If
        batchFile = tsprocDir & "\tsproc.bat"
        tsprocExe = appDir & "\tsproc64.exe"
        inFile = tsprocDir & "\tsproc.in"
        datFile = tsprocDir & "\tsproc.dat"
        recFile = tsprocDir & "\tsproc.rec"

        Debug.WriteLine("appdir=" & appDir)
        Debug.WriteLine("tsprocdir=" & tsprocDir)
        Debug.WriteLine("batchfile=" & batchFile)
        Debug.WriteLine("infile=" & inFile)
        Exit Sub

    End Sub


    ''' <summary>
    ''' Only days inside begDate..endDate are written. Any exception is caught, so an unwritable
    ''' file leaves tsproc with an .ssf file that is missing or stale.
    ''' </summary>
    Public Sub WriteSSF()

        Try
            ssfFile = tsprocDir & "\" & gage & ".ssf"
            Dim sw As New StreamWriter(ssfFile)

            For Each keyValuePair As KeyValuePair(Of Date, String) In dlyQ
                ' Round-tripping through the short date string drops the time of day, so a key at
                ' 18:00 on the last day still passes the endDate test.
                Dim d As Date = CDate(keyValuePair.Key.ToShortDateString)
                If d >= begDate Then
                    If d <= endDate Then
                        ' Each daily value is stamped at noon of its day, the date in the
                        ' month/day/year order the .dat file declares, whatever the culture.
                        Dim datestr() = keyValuePair.Key.Date.AddHours(12).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture).Split(" "c)
                        ' Each record is site, date, time and value separated by tabs; for
                        ' example, 3/5/2001 with 42.1 becomes the gage, then 03/05/2001, 12:00:00
                        ' and 42.1.
                        Dim flowstr As String = gage & vbTab & datestr(0) & vbTab & datestr(1) & vbTab & keyValuePair.Value.ToString & vbLf
                        sw.WriteLine(flowstr)
                    End If
                End If
            Next

            sw.Flush()
            sw.Close()
            sw.Dispose()

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Writes tsproc.in, which names the script and record files, and tsproc.dat, which holds the
    ''' script. The series and table names built here are the ones Read_Runoff and
    ''' Read_HydrologicIndices later search for in the output.
    ''' </summary>
    Public Sub RunTSPROC(ssfFile As String)

        ' Two outputs: outFile receives the index tables, and outSR receives the filtered runoff
        ' series in long format.
        outFile = tsprocDir & "\" & gage & ".out"
        outSR = tsprocDir & "\runoff" & gage & ".out"
        Dim sGage = "s" & gage
        gtable = "tbl" & gage

        Dim sw As New StreamWriter(inFile)
        sw.WriteLine(datFile)
        sw.WriteLine(recFile)
        sw.Close()
        sw.Dispose()

        ' Blocks run in the order written, so each series must be created before a later block
        ' refers to it by name.
        sw = New StreamWriter(datFile)

        ' The invariant culture keeps these dates in the mm/dd/yyyy form that the DATE_FORMAT line
        ' declares.
        Dim sd = begDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim ed = endDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        sw.WriteLine("START SETTINGS")
        sw.WriteLine("DATE_FORMAT mm/dd/yyyy")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("END SETTINGS")
        sw.WriteLine("START GET_SERIES_SSF")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILE " & ssfFile)
        sw.WriteLine("  SITE " & gage)
        sw.WriteLine("  NEW_SERIES_NAME flow")
        sw.WriteLine("END GET_SERIES_SSF")
        sw.WriteLine("START REDUCE_TIME_SPAN")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME flow")
        sw.WriteLine("  NEW_SERIES_NAME " & sGage)
        sw.WriteLine("  DATE_1 " & sd)
        ' A window of 0:00 on the first day to 12:00 on the last day contains the noon stamps
        ' WriteSSF writes. For example, the value on endDate at 12:00:00 equals TIME_2, so the
        ' last day is kept.
        sw.WriteLine("  TIME_1 0:00:00")
        sw.WriteLine("  DATE_2 " & ed)
        sw.WriteLine("  TIME_2 12:00:00")
        sw.WriteLine("END REDUCE_TIME_SPAN")
        sw.WriteLine("START HYDROLOGIC_INDICES")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME " & sGage)
        sw.WriteLine("  NEW_G_TABLE_NAME iflow" & gage)
        sw.WriteLine("END HYDROLOGIC_INDICES")
        sw.WriteLine("START DIGITAL_FILTER")
        sw.WriteLine("  CONTEXT ALL")
        ' Baseflow separation with ALPHA 0.95 and one pass turns the trimmed flow into
        ' runoff<gage>. Calc_BaseFlow later treats this series as the surface runoff part of the
        ' flow.
        sw.WriteLine("  FILTER_TYPE baseflow_separation")
        sw.WriteLine("  SERIES_NAME " & sGage)
        sw.WriteLine("  NEW_SERIES_NAME runoff" & gage)
        sw.WriteLine("  ALPHA 0.95")
        sw.WriteLine("  PASSES 1")
        sw.WriteLine("  CLIP_INPUT YES")
        sw.WriteLine("  CLIP_ZERO YES")
        sw.WriteLine("End DIGITAL_FILTER")
        sw.WriteLine("START HYDROLOGIC_INDICES")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME runoff" & gage)
        sw.WriteLine("  NEW_G_TABLE_NAME isuro" & gage)
        sw.WriteLine("END HYDROLOGIC_INDICES")
        ' Both index tables go to one file; Read_HydrologicIndices tells them apart by their iflow
        ' and isuro names.
        sw.WriteLine("START LIST_OUTPUT")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILE " & outFile)
        sw.WriteLine("  G_TABLE_NAME iflow" & gage)
        sw.WriteLine("  G_TABLE_NAME isuro" & gage)
        sw.WriteLine("END LIST_OUTPUT")
        sw.WriteLine("START LIST_OUTPUT")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILE " & outSR)
        sw.WriteLine("  SERIES_NAME runoff" & gage)
        sw.WriteLine("  SERIES_FORMAT long")
        sw.WriteLine("END LIST_OUTPUT")


        sw.Flush()
        sw.Close()
        sw.Dispose()

        Dim ifile As String = tsprocDir & "\" & gage & ".out"

    End Sub
    ''' <summary>
    ''' Builds one script that makes three comparisons, for total flow, filtered runoff and
    ''' baseflow. All three go to modelstats.out, which ReadModelStats parses by the simulated
    ''' series names.
    ''' </summary>
    Public Sub RunTSPROCStatistics()

        outFile = tsprocDir & "\" & "modelstats.out"
        ' The observed series comes from the gage file and the simulated one from the basin file;
        ' the SITE lines must match the site field inside each file.
        Dim usgSSF As String = tsprocDir & "\" & USGSgage & ".ssf"
        Dim lspSSF As String = tsprocDir & "\" & Basin & ".ssf"
        Dim sw As New StreamWriter(inFile)
        sw.AutoFlush = True
        sw.WriteLine(datFile)
        sw.WriteLine(recFile)
        sw.Close()
        sw.Dispose()

        sw = New StreamWriter(datFile)

        Dim sd = begDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim ed = endDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Both windows start and end at noon, the time of day WriteSSF gives each record.
        Const stime As String = "12:00:00"

        sw.WriteLine("START SETTINGS")
        sw.WriteLine("DATE_FORMAT mm/dd/yyyy")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("END SETTINGS")
        sw.WriteLine("START GET_SERIES_SSF")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILE " & lspSSF)
        sw.WriteLine("  SITE " & Basin)
        sw.WriteLine("  NEW_SERIES_NAME simflow")
        sw.WriteLine("End GET_SERIES_SSF")
        sw.WriteLine("START REDUCE_TIME_SPAN")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME simflow")
        sw.WriteLine("  NEW_SERIES_NAME sim_flow")
        sw.WriteLine("  DATE_1 " & sd)
        sw.WriteLine("  TIME_1 " & stime)
        sw.WriteLine("  DATE_2 " & ed)
        sw.WriteLine("  TIME_2 " & stime)
        sw.WriteLine("END REDUCE_TIME_SPAN")
        sw.WriteLine("START GET_SERIES_SSF")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILE " & usgSSF)
        sw.WriteLine("  SITE " & USGSgage)
        sw.WriteLine("  NEW_SERIES_NAME usgsflow")
        sw.WriteLine("END GET_SERIES_SSF")
        sw.WriteLine("START REDUCE_TIME_SPAN")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME usgsflow")
        sw.WriteLine("  NEW_SERIES_NAME  obsflow")
        sw.WriteLine("  DATE_1 " & sd)
        sw.WriteLine("  TIME_1 " & stime)
        sw.WriteLine("  DATE_2 " & ed)
        sw.WriteLine("  TIME_2 " & stime)
        sw.WriteLine("END REDUCE_TIME_SPAN")
        ' Resamples the observed flow onto the simulated series' time stamps so SERIES_COMPARE can
        ' pair the values day by day.
        sw.WriteLine("START NEW_TIME_BASE")
        sw.WriteLine("  CONTEXT ALL ")
        sw.WriteLine("  SERIES_NAME obsflow")
        sw.WriteLine("  TB_SERIES_NAME sim_flow")
        sw.WriteLine("  NEW_SERIES_NAME obs_flow")
        sw.WriteLine("END NEW_TIME_BASE")
        sw.WriteLine("START SERIES_COMPARE")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME_SIM sim_flow")
        sw.WriteLine("  SERIES_NAME_OBS obs_flow")
        sw.WriteLine("  NEW_C_TABLE_NAME statistics")
        sw.WriteLine("  DATE_1 " & sd)
        sw.WriteLine("  TIME_1 " & stime)
        sw.WriteLine("  DATE_2 " & ed)
        sw.WriteLine("  TIME_2 " & stime)
        sw.WriteLine("  BIAS yes")
        sw.WriteLine("  RELATIVE_BIAS yes")
        sw.WriteLine("  STANDARD_ERROR yes")
        sw.WriteLine("  RELATIVE_STANDARD_ERROR yes")
        sw.WriteLine("  NASH_SUTCLIFFE yes")
        sw.WriteLine("  COEFFICIENT_OF_EFFICIENCY yes")
        sw.WriteLine("  INDEX_OF_AGREEMENT yes")
        sw.WriteLine("  EXPONENT 1")
        sw.WriteLine("END SERIES_COMPARE")
        sw.WriteLine("START DIGITAL_FILTER")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILTER_TYPE baseflow_separation")
        sw.WriteLine("  SERIES_NAME sim_flow")
        sw.WriteLine("  NEW_SERIES_NAME simrunoff")
        sw.WriteLine("  ALPHA 0.95")
        sw.WriteLine("  PASSES 1")
        sw.WriteLine("  CLIP_INPUT YES")
        sw.WriteLine("  CLIP_ZERO YES")
        sw.WriteLine("End DIGITAL_FILTER")
        ' The observed filter runs on obsflow, before its time base is changed; its result is then
        ' rebased onto simrunoff below.
        sw.WriteLine("START DIGITAL_FILTER")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILTER_TYPE baseflow_separation")
        sw.WriteLine("  SERIES_NAME obsflow")
        sw.WriteLine("  NEW_SERIES_NAME obs_runoff")
        sw.WriteLine("  ALPHA 0.95")
        sw.WriteLine("  PASSES 1")
        sw.WriteLine("  CLIP_INPUT YES")
        sw.WriteLine("  CLIP_ZERO YES")
        sw.WriteLine("End DIGITAL_FILTER")
        sw.WriteLine("START NEW_TIME_BASE")
        sw.WriteLine("  CONTEXT ALL ")
        sw.WriteLine("  SERIES_NAME obs_runoff")
        sw.WriteLine("  TB_SERIES_NAME simrunoff")
        sw.WriteLine("  NEW_SERIES_NAME obsrunoff")
        sw.WriteLine("END NEW_TIME_BASE")
        sw.WriteLine("START SERIES_COMPARE")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME_SIM simrunoff")
        sw.WriteLine("  SERIES_NAME_OBS obsrunoff")
        sw.WriteLine("  NEW_C_TABLE_NAME srostatistics")
        sw.WriteLine("  DATE_1 " & sd)
        sw.WriteLine("  TIME_1 " & stime)
        sw.WriteLine("  DATE_2 " & ed)
        sw.WriteLine("  TIME_2 " & stime)
        sw.WriteLine("  BIAS yes")
        sw.WriteLine("  RELATIVE_BIAS yes")
        sw.WriteLine("  STANDARD_ERROR yes")
        sw.WriteLine("  RELATIVE_STANDARD_ERROR yes")
        sw.WriteLine("  NASH_SUTCLIFFE yes")
        sw.WriteLine("  COEFFICIENT_OF_EFFICIENCY yes")
        sw.WriteLine("  INDEX_OF_AGREEMENT yes")
        sw.WriteLine("  EXPONENT 1")
        sw.WriteLine("END SERIES_COMPARE")
        ' Baseflow is found by subtraction: total flow minus filtered runoff, for each series on
        ' its own time base.
        sw.WriteLine("START SERIES_EQUATION")
        sw.WriteLine("  CONTEXT ALL ")
        sw.WriteLine("  NEW_SERIES_NAME obsBaseflow")
        sw.WriteLine("  EQUATION obs_flow-obsrunoff")
        sw.WriteLine("END SERIES_EQUATION")
        sw.WriteLine("START SERIES_EQUATION")
        sw.WriteLine("  CONTEXT ALL ")
        sw.WriteLine("  NEW_SERIES_NAME simBaseflow")
        sw.WriteLine("  EQUATION sim_flow-simrunoff")
        sw.WriteLine("END SERIES_EQUATION")
        sw.WriteLine("START SERIES_COMPARE")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  SERIES_NAME_SIM simBaseflow")
        sw.WriteLine("  SERIES_NAME_OBS obsBaseflow")
        sw.WriteLine("  NEW_C_TABLE_NAME basestatistics")
        sw.WriteLine("  DATE_1 " & sd)
        sw.WriteLine("  TIME_1 " & stime)
        sw.WriteLine("  DATE_2 " & ed)
        sw.WriteLine("  TIME_2 " & stime)
        sw.WriteLine("  BIAS yes")
        sw.WriteLine("  RELATIVE_BIAS yes")
        sw.WriteLine("  STANDARD_ERROR yes")
        sw.WriteLine("  RELATIVE_STANDARD_ERROR yes")
        sw.WriteLine("  NASH_SUTCLIFFE yes")
        sw.WriteLine("  COEFFICIENT_OF_EFFICIENCY yes")
        sw.WriteLine("  INDEX_OF_AGREEMENT yes")
        sw.WriteLine("  EXPONENT 1")
        sw.WriteLine("END SERIES_COMPARE")
        ' The three C tables are listed in this order, and ReadModelStats finds each one by the
        ' simulated series name in its header.
        sw.WriteLine("START LIST_OUTPUT")
        sw.WriteLine("  CONTEXT ALL")
        sw.WriteLine("  FILE " & outFile)
        sw.WriteLine("  C_TABLE_NAME statistics")
        sw.WriteLine("  C_TABLE_NAME srostatistics")
        sw.WriteLine("  C_TABLE_NAME basestatistics")
        sw.WriteLine("END LIST_OUTPUT")

        sw.Flush()
        sw.Close()
        sw.Dispose()

    End Sub
    ''' <summary>
    ''' Writes a batch file that redirects tsproc.in into the exe, but the process below starts the
    ''' exe directly and does its own redirection.
    ''' </summary>
    Private Sub RunProcess()

        Dim sw As New StreamWriter(batchFile)
        ' Console output is not shown, so tsproc errors show only as missing output files or files
        ' left from an earlier run.
        sw.WriteLine("""" & tsprocExe & """ < """ & inFile & """ > nul")
        sw.Close()
        sw.Dispose()

        Dim tsprocProcess As New Process()
        ' tsproc is started itself with tsproc.in on its standard input, as the batch file runs it (only
        ' the Windows shell can run a .bat).
        tsprocProcess.StartInfo.FileName = tsprocExe
        tsprocProcess.StartInfo.UseShellExecute = False
        tsprocProcess.StartInfo.RedirectStandardInput = True
        tsprocProcess.StartInfo.CreateNoWindow = True
        tsprocProcess.StartInfo.ErrorDialog = True
        tsprocProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
        tsprocProcess.Start() 'start up the command line process to run the file
        ' tsproc reads the script and record file names from standard input, one per line, just as
        ' the batch file's redirection would feed them.
        tsprocProcess.StandardInput.Write(File.ReadAllText(inFile))
        tsprocProcess.StandardInput.Close()
        ' Blocks until tsproc exits, so the readers that follow see complete output files.
        tsprocProcess.WaitForExit()
        tsprocProcess.Dispose()
    End Sub
    ''' <summary>
    ''' Scans modelstats.out for the header of each comparison table and reads the eight statistic
    ''' lines that follow it, into one dictionary per table.
    ''' </summary>
    Private Sub ReadModelStats()

        Dim arrSeps() As String = {":"}
        Dim dStr As String

        Dim sr As New StreamReader(outFile)

        Try
            Do
                Dim str As String = sr.ReadLine

                ' Branches are tested in order, so a header line is assigned to the first series
                ' name it contains.
                If str.Contains("sim_flow") Then 'flow statistics
                    Dim cnt As Integer
                    ' Four lines sit between the header and the first statistic and are skipped.
                    For cnt = 1 To 4
                        sr.ReadLine()
                    Next
                    For cnt = 1 To 8
                        str = sr.ReadLine
                        ' Each statistic line has the form name:value; the text before the first
                        ' colon becomes the key and the next piece becomes the value. Surrounding
                        ' spaces are not trimmed.
                        Dim arrStr = str.Split(arrSeps, StringSplitOptions.RemoveEmptyEntries)
                        dStr = arrStr(0) & "-" & arrStr(1)
                        ' If a name appears twice, the first value read is kept.
                        If Not statsFlow.ContainsKey(arrStr(0)) Then
                            statsFlow.Add(arrStr(0), arrStr(1))
                        End If
                    Next

                ElseIf str.Contains("simrunoff") Then 'runoff statistics
                    Dim cnt As Integer
                    For cnt = 1 To 4
                        sr.ReadLine()
                    Next
                    For cnt = 1 To 8
                        str = sr.ReadLine
                        Dim arrStr = str.Split(arrSeps, StringSplitOptions.RemoveEmptyEntries)
                        dStr = arrStr(0) & "-" & arrStr(1)
                        If Not statsRunoff.ContainsKey(arrStr(0)) Then
                            statsRunoff.Add(arrStr(0), arrStr(1))
                        End If
                    Next

                ElseIf str.Contains("simbaseflow") Then 'baseflow statistics
                    Dim cnt As Integer
                    For cnt = 1 To 4
                        sr.ReadLine()
                    Next
                    For cnt = 1 To 8
                        str = sr.ReadLine
                        Dim arrStr = str.Split(arrSeps, StringSplitOptions.RemoveEmptyEntries)
                        dStr = arrStr(0) & "-" & arrStr(1)
                        If Not statsBaseFlow.ContainsKey(arrStr(0)) Then
                            statsBaseFlow.Add(arrStr(0), arrStr(1))
                        End If
                    Next

                End If

            Loop Until sr.EndOfStream


        Catch ex As Exception
            MessageBox.Show("Error reading goodness of fit statistics " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        sr.Close()
        sr.Dispose()

    End Sub
    ''' <summary>
    ''' Finds the iflow and isuro index tables in the .out file by name, matching without regard to
    ''' case. From each it reads the 163 lines after one skipped line, mapping each index name to
    ''' its value.
    ''' </summary>
    Private Sub Read_HydrologicIndices()

        ihcflow = New Dictionary(Of String, String)
        ihcsuro = New Dictionary(Of String, String)

        ' With both space and colon-space as separators, a line such as "MA1 : 12.5" keeps only
        ' its first token, MA1, as the key and its last token, 12.5, as the value.
        Dim arrSeps() As String = {" ", ": "}
        Dim sr As New StreamReader(outFile)

        Dim iroffile = "runoff" & gage
        Dim iflowfile = "iflow" & gage
        Dim isurofile = "isuro" & gage

        Try

            Dim cnt As Int16
            For cnt = 1 To 3
            Next

            Dim str As String
            Do
                str = sr.ReadLine
                If str.Contains(iroffile.ToUpper) Then

                ElseIf str.ToUpper.Contains(iflowfile.ToUpper) Then
                    str = sr.ReadLine
                    For c As Integer = 1 To 163
                        str = sr.ReadLine
                        Dim arrStr = str.Split(arrSeps, StringSplitOptions.RemoveEmptyEntries)
                        Dim arrlen As Integer = arrStr.Length
                        Dim dStr As String = arrStr(0) & "-" & arrStr(arrlen - 1)
                        If Not ihcflow.ContainsKey(arrStr(0)) Then
                            ihcflow.Add(arrStr(0), arrStr(arrlen - 1))

                        End If
                    Next


                ElseIf str.ToUpper.Contains(isurofile.ToUpper) Then
                    str = sr.ReadLine

                    For c As Integer = 1 To 163
                        str = sr.ReadLine
                        Dim arrStr = str.Split(arrSeps, StringSplitOptions.RemoveEmptyEntries)
                        Dim arrlen As Integer = arrStr.Length
                        Dim dStr As String = arrStr(0) & "-" & arrStr(arrlen - 1)
                        If Not ihcsuro.ContainsKey(arrStr(0)) Then
                            ihcsuro.Add(arrStr(0), arrStr(arrlen - 1))

                        End If

                    Next

                End If
            Loop Until sr.EndOfStream


        Catch ex As Exception
            MessageBox.Show("Error reading IHC output " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        sr.Close()
        sr.Dispose()

    End Sub
    ''' <summary>
    ''' Reads the long-format runoff listing in outSR into dlySR, keyed by date. The two header
    ''' lines are skipped first.
    ''' </summary>
    Private Sub Read_Runoff()
        dlySR = New SortedDictionary(Of Date, String)
        Dim arrSeps() As String = {" "}
        Dim dsr As New StreamReader(outSR)
        Dim dataType As String = "runoff" & gage

        Try
            Dim cnt As Int16
            For cnt = 1 To 2
                dsr.ReadLine()
            Next

            Dim dStr As String
            Do
                dStr = dsr.ReadLine()
                ' The fields are split on runs of spaces; the second field is the date and the
                ' fourth is the value, while the first and third are ignored.
                Dim rec() As String = dStr.Split(arrSeps, StringSplitOptions.RemoveEmptyEntries)
                Dim sID As String = rec(1) & "-" & rec(3)
                ' The key is the date without the noon time, so it matches the keys of dlyQ used
                ' in Calc_BaseFlow. For a repeated date, the first value is kept.
                If Not dlySR.ContainsKey(CDate(rec(1))) Then
                    dlySR.Add(CDate(rec(1)), rec(3))
                End If
            Loop Until dsr.EndOfStream

        Catch ex As Exception
            MessageBox.Show("Error reading surface runoff outputfile " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        dsr.Close()
        dsr.Dispose()
    End Sub
    'Determine the groundwater contribution based on streamflow and surface runoff
    Private Sub Calc_BaseFlow()

        dlyGW = New SortedDictionary(Of Date, String)
        Dim dailySR As String = String.Empty
        Dim dailyGW As String = String.Empty
        Dim qdate As Date
        Dim gwQ As String

        ' Walks every day in dlyQ, including days outside the analysis window, so the loop depends
        ' on what dlySR holds for each of those dates.
        For Each keyValuePair As KeyValuePair(Of Date, String) In dlyQ

            dailyGW = keyValuePair.Value.ToString
            qdate = keyValuePair.Key
            dlySR.TryGetValue(qdate, dailySR)
            ' Baseflow for a day is gage flow minus filtered runoff; for example, 120 minus 45
            ' gives "75". dlyQ keys are unique, so the Add calls cannot collide.
            gwQ = (CDbl(dailyGW) - CDbl(dailySR)).ToString
            dlyGW.Add(qdate, gwQ)
        Next
    End Sub
    ''' <summary>
    ''' Empty until Read_Runoff runs, and null when only the statistics constructor was used.
    ''' </summary>
    Public ReadOnly Property SurfaceRunoff As SortedDictionary(Of Date, String)
        Get
            Return dlySR
        End Get
    End Property
    Public ReadOnly Property BaseFlow As SortedDictionary(Of Date, String)
        Get
            Return dlyGW
        End Get
    End Property
    'count of flows falling into a category
    Public ReadOnly Property DischargeMetrics As Dictionary(Of String, String)
        Get
            Return ihcflow
        End Get
    End Property
    ''' <summary>
    ''' Like DischargeMetrics, these values are text taken from the isuro table and keyed by index
    ''' name.
    ''' </summary>
    Public ReadOnly Property SurfaceRunoffMetrics As Dictionary(Of String, String)
        Get
            Return ihcsuro
        End Get
    End Property
    ''' <summary>
    ''' Filled only by the statistics constructor; the dictionary keys are the statistic names
    ''' exactly as tsproc wrote them.
    ''' </summary>
    Public ReadOnly Property FlowStatistics As Dictionary(Of String, String)
        Get
            Return statsFlow
        End Get
    End Property
    Public ReadOnly Property RunoffStatistics As Dictionary(Of String, String)
        Get
            Return statsRunoff
        End Get
    End Property
    Public ReadOnly Property BaseFlowStatistics As Dictionary(Of String, String)
        Get
            Return statsBaseFlow
        End Get
    End Property
End Class
