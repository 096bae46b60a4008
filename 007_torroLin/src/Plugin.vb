' Loads observed water-quality rows from a comma-separated file into a caller's DataTable. It
' condenses a rainfall/PET text file into daily and annual totals, and runs the external tsproc64
' program to compute hydrologic indices or goodness-of-fit statistics. clsTSPROCWQ does all its
' work in its constructors. SetupTSPROC fixes the file paths, a writer builds the tsproc control
' file and input list, RunProcess runs tsproc through a batch file and waits, and a reader parses
' the listing named by outFile into a dictionary. Because outFile and the path fields are shared
' between those steps, they must run in that order.
Option Strict Off
Imports System.IO
Imports atcData
Imports atcUtility
Imports MapWinUtility
Imports LSPCRun
Imports System.Collections.Generic

''' <summary>
''' Holds the observed water-quality file path and date window, and fills the supplied DataTable as
''' soon as it is constructed.
''' </summary>
Public Class clsObsWQ
    Private dlyWQ As SortedDictionary(Of String, String)
    Private WQObsFile As String
    ''' <summary>
    ''' Late-bound calibration object (Option Strict Off allows this); only its LSPCBegDate and
    ''' LSPCEndDate members are read here.
    ''' </summary>
    Private fCalib As Object
    Private BegDate As Date
    Private EndDate As Date
    Private AppFolder As String
    Private tblObsWQ As DataTable
    ''' <summary>
    ''' Reading happens inside the constructor, so the table passed as _tblObsWQ must already have
    ''' its columns defined, because row values are matched to them by position.
    ''' </summary>
    Public Sub New(ByRef _fCalib As Object, ByVal _WQObsFile As String, ByVal _BegDate As Date, ByVal _EndDate As Date, Optional ByRef _tblObsWQ As DataTable = Nothing)
        fCalib = _fCalib
        WQObsFile = _WQObsFile
        BegDate = _BegDate
        EndDate = _EndDate
        tblObsWQ = _tblObsWQ
        ReadObsWQFile()
    End Sub

    ''' <summary>
    ''' Returns True only when every line after the header was copied into tblObsWQ. On any
    ''' exception it shows a message and returns False, and rows added before the failure stay in
    ''' the table.
    ''' </summary>
    Private Function ReadObsWQFile() As Boolean
        Dim pass As Boolean = False
        dlyWQ = New SortedDictionary(Of String, String)
        Dim colsep() As String = {","}
        ' The file is opened outside the Try, so a missing or locked file throws out of the
        ' constructor instead of showing the message box.
        Dim reader As New StreamReader(WQObsFile)

        ' The dates given to the constructor are replaced here by the values read late-bound from
        ' fCalib, so the caller's _BegDate and _EndDate are overwritten.
        BegDate = fCalib.LSPCBegDate
        EndDate = fCalib.LSPCEndDate
        Debug.WriteLine("In clsObsWQ pass from fCalib, dates based on form")
        Debug.WriteLine("LSPC BegDate = " & BegDate.ToString)
        Debug.WriteLine("LSPC EndDate = " & EndDate.ToString)

        Dim inline As String = ""
        Dim varCount As Integer = 0
        Dim dat As String
        Dim outstr As String
        Debug.WriteLine(vbCrLf & "In clsWQObs .........................")

        Try
            '''''''''''''read variable list'''''''''''''''''
            inline = reader.ReadLine
            ' The first line is treated as the variable header; it is only split and logged, and
            ' varCount is its field count minus one.
            Dim varl() As String = inline.Split(",")
            Debug.WriteLine("Var Count = " & varl.Count.ToString)
            varCount = varl.Count - 1
            For i As Integer = 0 To varl.Count - 1
                Debug.WriteLine("var=" & varl(i).ToString)
            Next
            varl = Nothing

            ' Do...Loop Until runs the body before testing EndOfStream, so a file holding only the
            ' header makes ReadLine return Nothing and Split throw, which lands in the Catch.
            Do
                inline = reader.ReadLine
                Dim varv() As String = inline.Split(",")
                Dim newrow As DataRow
                newrow = tblObsWQ.NewRow
                ' Values go into columns by index, so each data line needs at least as many
                ' comma-separated fields as the table has columns; extra fields are ignored and a
                ' short line throws IndexOutOfRangeException.
                For i As Integer = 0 To tblObsWQ.Columns.Count - 1
                    ' The raw string is handed to the DataRow, which converts it to the column's
                    ' type; a value that cannot convert throws and ends the read in the Catch.
                    newrow(i) = varv(i)
                Next
                tblObsWQ.Rows.Add(newrow)
                newrow = Nothing
                varv = Nothing
            Loop Until reader.EndOfStream
            pass = True
        Catch ex As Exception
            MessageBox.Show("Error reading observed WQ file! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            pass = False
        End Try
        ' Close runs after the Try, so the file is released whether or not parsing succeeded.
        reader.Close()
        reader.Dispose()
        Return pass
    End Function

End Class

''' <summary>
''' Turns one rainfall/PET text file into per-day totals and per-year totals, all held as strings in
''' SortedDictionary instances so enumeration is in ascending key order.
''' </summary>
Friend Class clsRainfall

    Private dictRain As SortedDictionary(Of DateTime, String)
    Private dictPET As SortedDictionary(Of DateTime, String)
    Private dictAnnRain As SortedDictionary(Of Integer, String)
    Private dictAnnPET As SortedDictionary(Of Integer, String)
    Private airfile As String

    Friend Sub New(ByVal _airfile As String)
        dictRain = New SortedDictionary(Of Date, String)
        dictPET = New SortedDictionary(Of Date, String)
        dictAnnRain = New SortedDictionary(Of Integer, String)
        dictAnnPET = New SortedDictionary(Of Integer, String)
        airfile = _airfile
        'Read Rainfile
        If Not String.IsNullOrEmpty(airfile) Then
            ' Annual totals are built from the daily dictionaries, so ReadRainfile must run first;
            ' with a Nothing or empty path neither runs and all four dictionaries stay empty.
            ReadRainfile(airfile)
            GetAnnualRainPet()
        End If
    End Sub

    ''' <summary>
    ''' Data records are split on spaces and tabs. Fields 1, 2 and 3 are joined with dashes and
    ''' parsed as a date, field 6 is rain and field 7 is PET, and all records sharing a date are
    ''' summed into one daily entry.
    ''' </summary>
    Friend Sub ReadRainfile(ByVal airfile As String)
        Dim rainreader As New StreamReader(airfile)
        Dim colsep() As String = {" ", vbTab}
        Dim inline As String = ""
        Dim curdate As DateTime
        Dim prevdate As DateTime
        Dim firstdate As Boolean = True
        Dim cumrain As Single = 0.0
        Dim cumpet As Single = 0.0
        Try
            Do
                inline = rainreader.ReadLine
                ' The data block starts after this header line. The line after it (a blank "1") is
                ' skipped and the record read below is the first data line. If the header never appears,
                ' that read returns Nothing, Split throws, and the dictionaries stay empty.
                If inline.Contains("Date/time                      Values") Then
                    inline = rainreader.ReadLine
                    Exit Do
                End If
            Loop Until rainreader.EndOfStream
            inline = rainreader.ReadLine
            ' The first record is used without the 13-field check applied in the loop below, so it
            ' must already have at least eight fields or the Catch is reached with nothing stored.
            Dim datav() As String = inline.Split(colsep, StringSplitOptions.RemoveEmptyEntries)
            'Set first date for this file
            Dim dat As String = datav(1) & "-" & datav(2) & "-" & datav(3)
            ' Only the three date fields form the key, so sub-daily records collapse onto their
            ' calendar date; Date.Parse reads the joined text with the current culture.
            curdate = Date.Parse(dat)
            cumrain += Convert.ToSingle(datav(6))
            cumpet += Convert.ToSingle(datav(7))
            prevdate = curdate

            ' Example: two records on one date with rain 0.1 and 0.2 give cumrain 0.3, which is
            ' stored under that date when the first record of the next date arrives, and cumrain
            ' then restarts from that record's value.
            Do
                inline = rainreader.ReadLine
                datav = inline.Split(colsep, StringSplitOptions.RemoveEmptyEntries)
                ' Lines that do not split into exactly 13 fields, such as blanks or trailers, are
                ' skipped without touching the running totals.
                If datav.Count = 13 Then
                    dat = datav(1) & "-" & datav(2) & "-" & datav(3)
                    curdate = Date.Parse(dat)
                    If curdate = prevdate Then
                        'another day on, just add rain and PET
                        cumrain += Convert.ToSingle(datav(6))
                        cumpet += Convert.ToSingle(datav(7))
                    Else 'write total of previous date and readjust cumrain and cumpet
                        ' Add throws ArgumentException if a date already stored reappears later in
                        ' the file; the Catch then shows a message and keeps what was stored so
                        ' far, without the pending day.
                        dictRain.Add(prevdate, cumrain.ToString)
                        dictPet.Add(prevdate, cumpet.ToString)
                        cumrain = Convert.ToSingle(datav(6))
                        cumpet = Convert.ToSingle(datav(7))
                        prevdate = curdate
                    End If
                Else
                    Continue Do
                End If
            Loop Until rainreader.EndOfStream
            'write total of the last date
            dictRain.Add(prevdate, cumrain.ToString)
            dictPET.Add(prevdate, cumpet.ToString)
        Catch ex As Exception
            MessageBox.Show("Error reading " & airfile & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        rainreader.Close()
        rainreader.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the live dictionary rather than a copy, so callers see, and can change, the stored
    ''' daily totals.
    ''' </summary>
    Public ReadOnly Property Rainfall() As SortedDictionary(Of DateTime, String)
        Get
            Return dictRain
        End Get
    End Property
    Public ReadOnly Property PET() As SortedDictionary(Of DateTime, String)
        Get
            Return dictPET
        End Get
    End Property

    ''' <summary>
    ''' Builds calendar-year totals by walking dictRain in date order and pairing each day with the
    ''' PET stored under the same date.
    ''' </summary>
    Private Sub GetAnnualRainPet()
        Dim avgrain As Double = 0.0
        Dim avgpet As Double = 0.0
        Dim firstdate As Boolean = True
        Dim curyear As Integer = 1900
        Dim prevyear As Integer = 1900
        Dim strpet As String = ""
        Dim cumrain As Double = 0.0
        Dim cumpet As Double = 0.0

        ' If ReadRainfile stored nothing, First throws InvalidOperationException here. Nothing in
        ' this method catches it, so it propagates out of the constructor.
        Dim curdate As Date = dictRain.First.Key
        curyear = curdate.Year

        For Each kvp As KeyValuePair(Of DateTime, String) In dictRain
            curdate = kvp.Key
            dictPET.TryGetValue(curdate, strpet)
            If curdate.Year = curyear Then
                cumrain += Convert.ToDouble(kvp.Value)
                cumpet += Convert.ToDouble(strpet)
            Else
                ' Example: the last day of year N with rain 1.0, followed by the first day of year
                ' N+1 with rain 2.0, stores year N's running total, restarts cumrain at 2.0 and
                ' moves curyear to N+1.
                dictAnnRain.Add(curyear, cumrain.ToString)
                dictAnnPET.Add(curyear, cumpet.ToString)
                cumrain = Convert.ToDouble(kvp.Value)
                cumpet = Convert.ToDouble(strpet)
                curyear = curdate.Year
            End If
            avgrain += Convert.ToDouble(kvp.Value)
            avgpet += Convert.ToDouble(strpet)
        Next
        ' The last year never meets a year change inside the loop, so its totals are added here
        ' after it.
        dictAnnRain.Add(curyear, cumrain.ToString)
        dictAnnPET.Add(curyear, cumpet.ToString)
        Dim annPET As Double = avgpet / dictPET.Count * 365
        Dim annRain As Double = avgrain / dictRain.Count * 365
        For Each kvp As KeyValuePair(Of Integer, String) In dictAnnRain
            strpet = ""
            curyear = kvp.Key
            dictAnnPET.TryGetValue(curyear, strpet)
        Next
    End Sub

    Public ReadOnly Property AnnualRainfall() As SortedDictionary(Of Integer, String)
        Get
            Return dictAnnRain
        End Get
    End Property

    Public ReadOnly Property AnnualPET() As SortedDictionary(Of Integer, String)
        Get
            Return dictAnnPET
        End Get
    End Property

End Class

''' <summary>
''' Each instance performs one tsproc run. The first constructor computes hydrologic indices for a
''' daily series keyed by date, the second compares a simulated and an observed series, and results
''' come back through WQMetrics or WQStatistics.
''' </summary>
Public Class clsTSPROCWQ
    Private gage As String
    Private WQihc As New Dictionary(Of String, String) 'Table of hydrologic indices
    Private WQstats As New Dictionary(Of String, String) 'Table of goodness of fit statistics
    Private dlyWQ As SortedDictionary(Of Date, String)
    Public dataDir As String
    Public tsprocDir As String
    Public appDir As String
    Private ssfFile As String
    Private outFile As String
    Private outSR As String
    Private batchFile As String
    Private tsprocExe As String
    Private inFile As String
    Private datFile As String
    Private recFile As String
    Private begDate As Date
    Private endDate As Date
    Private sdate As New List(Of String)
    Private USGSgage As String
    Private Basin As String
    Private gtable As String

    ''' <summary>
    ''' Stops right after WriteSSF if the series file could not be written, leaving WQMetrics empty.
    ''' </summary>
    Public Sub New(ByVal DataType As String,
                   ByVal _dlyWQ As SortedDictionary(Of Date, String), ByVal _gage As String,
                   ByVal _dataDir As String,
                   ByVal _begDate As Date, ByVal _endDate As Date,
                   ByRef _fCalib As Object)
        gage = _gage
        dlyWQ = _dlyWQ
        dataDir = _dataDir
        begDate = _begDate
        endDate = _endDate
        'begin tsproc interaction.  Prepare for and call tsproc
        SetupTSPROC()
        If Not WriteSSF() Then Exit Sub
        RunTSPROC(ssfFile)
        RunProcess()
        Read_HydrologicIndices()
    End Sub

    ''' <summary>
    ''' Reads &lt;USGSGage&gt;.ssf and &lt;Basin&gt;.ssf from tsprocDir. This constructor writes
    ''' neither file, so both must already be there when it runs.
    ''' </summary>
    Public Sub New(ByVal _USGSGage As String,
                   ByVal _Basin As String,
                   ByVal _dataDir As String,
                   ByVal _begDate As Date, ByVal _endDate As Date)
        USGSgage = _USGSGage
        dataDir = _dataDir
        begDate = _begDate
        endDate = _endDate
        Basin = _Basin
        'begin tsproc interaction.  Prepare for and call tsproc
        SetupTSPROC()
        RunTSPROCStatistics()
        RunProcess()

        ReadModelStats()
    End Sub

    Private Sub SetupTSPROC()
        ' All working files live in Plugins\LSPC\tsproc under the entry assembly's folder, and
        ' tsproc64.exe is expected directly in Plugins\LSPC. Paths are joined with backslashes.
        appDir = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        tsprocDir = appDir & "\tsproc"

        If Not My.Computer.FileSystem.DirectoryExists(tsprocDir) Then
            My.Computer.FileSystem.CreateDirectory(tsprocDir)
        End If

        batchFile = tsprocDir & "\tsproc.bat"
        tsprocExe = appDir & "\tsproc64.exe"

        ' tsproc.in lists the control and record file paths, and tsproc.dat is the control file
        ' itself. Every run overwrites these fixed names, so two instances must not run at the
        ' same time.
        inFile = tsprocDir & "\tsproc.in"
        datFile = tsprocDir & "\tsproc.dat"
        recFile = tsprocDir & "\tsproc.rec"
        Debug.WriteLine("appdir=" & appDir)
        Debug.WriteLine("tsprocdir=" & tsprocDir)
        Debug.WriteLine("batchfile=" & batchFile)
        Debug.WriteLine("infile=" & inFile)
    End Sub

    Private Function WriteSSF() As Boolean
        Try
            ' The series file is named after the gage and is overwritten on each run.
            ssfFile = tsprocDir & "\" & gage & ".ssf"
            Dim ssfWriter As New StreamWriter(ssfFile)
            ssfWriter.AutoFlush = True

            For Each kvp As KeyValuePair(Of Date, String) In dlyWQ
                ' Under Option Strict Off the short date string converts back to a Date with no
                ' time of day, so a reading at 15:00 on endDate still passes the filter.
                Dim d As Date = kvp.Key.ToShortDateString
                If d >= begDate AndAlso d <= endDate Then
                    ' Date and time columns come from the key formatted with the invariant culture,
                    ' so the date part reads as mm/dd/yyyy to match the DATE_FORMAT declared in the
                    ' control file.
                    Dim datesep() As String = kvp.Key.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture).Split(" ")
                    ' The gage goes in the first column because the control file's SITE line
                    ' selects rows by that value.
                    Dim WQ As String = gage & vbTab & datesep(0) & vbTab & datesep(1) & vbTab & kvp.Value.ToString & vbLf
                    ssfWriter.WriteLine(WQ)
                End If
            Next
            ssfWriter.Flush()
            ssfWriter.Close()
            ssfWriter.Dispose()
        Catch ex As Exception
            MessageBox.Show("Error writing TSPROC ssfile " & ssfFile & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Writes tsproc.in and the control file for an indices run but does not start tsproc, so
    ''' RunProcess must follow. The ssfFile argument is the file the control file tells tsproc to
    ''' read.
    ''' </summary>
    Public Sub RunTSPROC(ByVal ssfFile As String)
        outFile = tsprocDir & "\" & gage & "ihc.out"
        Dim sname As String = "s" & gage
        gtable = "tbl" & gage


        Dim inWriter As New StreamWriter(inFile)
        inWriter.AutoFlush = True
        inWriter.WriteLine(datFile)
        inWriter.WriteLine(recFile)
        inWriter.Close()
        inWriter.Dispose()

        Dim datWriter As New StreamWriter(datFile)
        datWriter.AutoFlush = True


        ' Invariant culture keeps the slash separators literal, matching DATE_FORMAT mm/dd/yyyy
        ' whatever the machine's locale.
        Dim dateBeg As String = begDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim dateEnd As String = endDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        datWriter.WriteLine("START SETTINGS")
        datWriter.WriteLine("DATE_FORMAT mm/dd/yyyy")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("END SETTINGS")

        datWriter.WriteLine("START GET_SERIES_SSF")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  FILE " & ssfFile)
        datWriter.WriteLine("  SITE " & gage)
        datWriter.WriteLine("  NEW_SERIES_NAME flow")
        datWriter.WriteLine("END GET_SERIES_SSF")

        ' The span runs from midnight on begDate to midnight on endDate, so readings later on
        ' endDate fall outside it even though WriteSSF kept them.
        datWriter.WriteLine("START REDUCE_TIME_SPAN")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  SERIES_NAME flow")
        datWriter.WriteLine("  NEW_SERIES_NAME " & sname)
        datWriter.WriteLine("  DATE_1 " & dateBeg)
        datWriter.WriteLine("  TIME_1 0:00:00")
        datWriter.WriteLine("  DATE_2 " & dateEnd)
        datWriter.WriteLine("  TIME_2 00:00:00")
        datWriter.WriteLine("END REDUCE_TIME_SPAN")

        datWriter.WriteLine("START HYDROLOGIC_INDICES")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  SERIES_NAME " & sname)
        ' LIST_OUTPUT writes the g-table named WQ<gage> to outFile, and Read_HydrologicIndices
        ' later locates it by searching for G_TABLE.
        datWriter.WriteLine("  NEW_G_TABLE_NAME WQ" & gage)
        datWriter.WriteLine("END HYDROLOGIC_INDICES")

        datWriter.WriteLine("START LIST_OUTPUT")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  FILE " & outFile)
        datWriter.WriteLine("  G_TABLE_NAME WQ" & gage)
        datWriter.WriteLine("END LIST_OUTPUT")

        datWriter.Flush()
        datWriter.Close()
        datWriter.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the comparison control file. Both series are trimmed to noon windows, the observed
    ''' series is resampled onto the simulated series' time base so SERIES_COMPARE pairs matching
    ''' times, and the results are listed from a c-table into WQmodelstats.out.
    ''' </summary>
    Public Sub RunTSPROCStatistics()
        outFile = tsprocDir & "\WQmodelstats.out"
        Dim obsfile As String = tsprocDir & "\" & USGSgage & ".ssf"
        Dim simfile As String = tsprocDir & "\" & Basin & ".ssf"

        Dim inWriter As New StreamWriter(inFile)
        inWriter.AutoFlush = True
        inWriter.WriteLine(datFile)
        inWriter.WriteLine(recFile)
        inWriter.Close()
        inWriter.Dispose()

        ' This writer does not set AutoFlush; the Flush and Close at the end write the whole file
        ' out.
        Dim datWriter As New StreamWriter(datFile)
        Dim dateBeg As String = begDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim dateEnd As String = endDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        datWriter.WriteLine("START SETTINGS")
        datWriter.WriteLine("DATE_FORMAT mm/dd/yyyy")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("END SETTINGS")

        datWriter.WriteLine("START GET_SERIES_SSF")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  FILE " & simfile)
        datWriter.WriteLine("  SITE " & Basin)
        datWriter.WriteLine("  NEW_SERIES_NAME simflow")
        datWriter.WriteLine("End GET_SERIES_SSF")

        'The 24-hr time base for simulated flow is 00:00 to 00:00 next day
        'Need to change this to 12:00 to 12:00 next day to compare to observed
        datWriter.WriteLine("START REDUCE_TIME_SPAN")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  SERIES_NAME simflow")
        datWriter.WriteLine("  NEW_SERIES_NAME sim_flow")
        datWriter.WriteLine("  DATE_1 " & dateBeg)
        datWriter.WriteLine("  TIME_1 12:00:00")
        datWriter.WriteLine("  DATE_2 " & dateEnd)
        datWriter.WriteLine("  TIME_2 12:00:00")
        datWriter.WriteLine("END REDUCE_TIME_SPAN")

        datWriter.WriteLine("START GET_SERIES_SSF")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  FILE " & obsfile)
        datWriter.WriteLine("  SITE " & USGSgage)
        datWriter.WriteLine("  NEW_SERIES_NAME usgsflow")
        datWriter.WriteLine("END GET_SERIES_SSF")

        datWriter.WriteLine("START REDUCE_TIME_SPAN")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  SERIES_NAME usgsflow")
        datWriter.WriteLine("  NEW_SERIES_NAME  obsflow")
        datWriter.WriteLine("  DATE_1 " & dateBeg)
        datWriter.WriteLine("  TIME_1 12:00:00")
        datWriter.WriteLine("  DATE_2 " & dateEnd)
        datWriter.WriteLine("  TIME_2 12:00:00")
        datWriter.WriteLine("END REDUCE_TIME_SPAN")

        ' This block refers to obsflow and sim_flow, the names created by the two REDUCE_TIME_SPAN
        ' blocks, so it must come after both.
        datWriter.WriteLine("START NEW_TIME_BASE")
        datWriter.WriteLine("  CONTEXT ALL ")
        datWriter.WriteLine("  SERIES_NAME obsflow")
        datWriter.WriteLine("  TB_SERIES_NAME sim_flow")
        datWriter.WriteLine("  NEW_SERIES_NAME obs_flow")
        datWriter.WriteLine("END NEW_TIME_BASE")
        datWriter.WriteLine("START SERIES_COMPARE")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  SERIES_NAME_SIM sim_flow")
        datWriter.WriteLine("  SERIES_NAME_OBS obs_flow")
        datWriter.WriteLine("  NEW_C_TABLE_NAME statistics")
        datWriter.WriteLine("  DATE_1 " & dateBeg)
        datWriter.WriteLine("  TIME_1 12:00:00")
        datWriter.WriteLine("  DATE_2 " & dateEnd)
        datWriter.WriteLine("  TIME_2 12:00:00")
        datWriter.WriteLine("  BIAS yes")
        datWriter.WriteLine("  RELATIVE_BIAS yes")
        datWriter.WriteLine("  STANDARD_ERROR yes")
        datWriter.WriteLine("  RELATIVE_STANDARD_ERROR yes")
        datWriter.WriteLine("  NASH_SUTCLIFFE yes")
        datWriter.WriteLine("  COEFFICIENT_OF_EFFICIENCY yes")
        datWriter.WriteLine("  INDEX_OF_AGREEMENT yes")
        datWriter.WriteLine("  EXPONENT 1")
        datWriter.WriteLine("END SERIES_COMPARE")
        datWriter.WriteLine("START LIST_OUTPUT")
        datWriter.WriteLine("  CONTEXT ALL")
        datWriter.WriteLine("  FILE " & outFile)
        datWriter.WriteLine("  C_TABLE_NAME statistics")
        datWriter.WriteLine("END LIST_OUTPUT")

        datWriter.Flush()
        datWriter.Close()
        datWriter.Dispose()
    End Sub

    ''' <summary>
    ''' Writes a one-line batch file that feeds tsproc.in to tsproc64.exe on standard input and
    ''' discards its console output. Each path is quoted so folders with spaces still work.
    ''' </summary>
    Private Sub RunProcess()
        Dim bWriter As New StreamWriter(batchFile)
        bWriter.WriteLine("""" & tsprocExe & """" & " " & "<" & " " & """" & inFile & """" & " " & ">" & " " & "nul")
        bWriter.Close()
        bWriter.Dispose()

        Dim objProcess As Process = New Process()

        objProcess.StartInfo.FileName = batchFile
        objProcess.StartInfo.UseShellExecute = True
        objProcess.StartInfo.CreateNoWindow = True
        objProcess.StartInfo.ErrorDialog = True
        objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized

        objProcess.Start()
        ' WaitForExit blocks the caller until tsproc finishes, so the listing file is fully
        ' written before a reader opens it.
        objProcess.WaitForExit()
        objProcess.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the first line mentioning sim_flow, skips the four lines after it, and splits each of
    ''' the next eight lines at colons. Text before the first colon becomes the key and the next
    ''' piece the value, with no trimming, and a key already present keeps its first value.
    ''' </summary>
    Private Sub ReadModelStats()
        Dim sepDash() As String = {":"}
        Dim line As String

        ' The reader is opened outside the Try, so a missing WQmodelstats.out, for example after a
        ' failed tsproc run, throws out of the constructor.
        Dim outReader As New StreamReader(outFile)
        Try
            Do
                line = outReader.ReadLine
                If line.Contains("sim_flow") Then
                    For i As Integer = 1 To 4
                        outReader.ReadLine()
                    Next
                    For i As Integer = 1 To 8
                        line = outReader.ReadLine
                        Dim stats() As String = line.Split(sepDash, StringSplitOptions.RemoveEmptyEntries)
                        Dim wqkey As String = stats(0) & "-" & stats(1)
                        If Not WQstats.ContainsKey(stats(0)) Then
                            Dim wqvalue As String = stats(1)
                            WQstats.Add(stats(0), wqvalue)
                            stats = Nothing
                            wqvalue = Nothing
                        End If
                    Next
                End If
            Loop Until outReader.EndOfStream
        Catch ex As Exception
            MessageBox.Show("Error reading goodness of fit statistics " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        outReader.Close()
        outReader.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the line containing G_TABLE, skips one more line, then reads 163 lines. Each line is
    ''' split on spaces and on colon-space; the first token becomes the key and the last token the
    ''' value, so any words between them are dropped.
    ''' </summary>
    Private Sub Read_HydrologicIndices()
        Dim parsechar() As String = {" ", ": "}
        Dim line As String
        Debug.WriteLine("OutFile=" & outFile)
        Dim outReader As New StreamReader(outFile)
        Dim subID As String = " WQ" & gage

        Try
            Do
                line = outReader.ReadLine
                If line.Contains("G_TABLE") Then
                    line = outReader.ReadLine
                    ' If the listing holds fewer lines than this, ReadLine returns Nothing and
                    ' Split throws. The Catch then shows a message and keeps the entries read so
                    ' far.
                    For i As Integer = 1 To 163
                        line = outReader.ReadLine
                        Dim ihc() As String = line.Split(parsechar, StringSplitOptions.RemoveEmptyEntries)
                        Dim lsplen As Integer = ihc.Length
                        Dim wqkey As String = ihc(0) & "-" & ihc(lsplen - 1)
                        If Not WQihc.ContainsKey(ihc(0)) Then
                            Dim wqvalue As String = ihc(lsplen - 1)
                            WQihc.Add(ihc(0), wqvalue)
                            ihc = Nothing
                            wqvalue = Nothing
                        End If
                    Next
                End If
            Loop Until outReader.EndOfStream
        Catch ex As Exception
            MessageBox.Show("Error reading metrics output " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        outReader.Close()
        outReader.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the live dictionary, which stays empty when the indices run stopped early or its
    ''' listing could not be parsed.
    ''' </summary>
    Public ReadOnly Property WQMetrics() As Dictionary(Of String, String)
        Get
            Return WQihc
        End Get
    End Property

    ''' <summary>
    ''' Filled only by the statistics constructor through ReadModelStats; after the indices
    ''' constructor it stays empty.
    ''' </summary>
    Public ReadOnly Property WQStatistics() As Dictionary(Of String, String)
        Get
            Return WQstats
        End Get
    End Property

End Class
