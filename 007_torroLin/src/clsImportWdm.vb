' Turns the list of air file names into a dsn.wea control file in the weather folder and hands
' that file to an external writer program; it also holds routines that read WDM timeseries, write
' or copy air files, and parse them back into a table. Each air file name is split on underscores
' and dots, and its first seven pieces are taken as station IDs for the seven constituents. GetDSN
' maps each constituent and station pair to a dataset number from the main form's station
' dictionary. The constructor runs ReadDatasetsFromWDM at once, so creating an instance writes
' dsn.wea, starts the writer and records the outcome in the form's IsAirfileProcessed flag.
' ReadWDMDataRev passes data on as a list of string lists: element 0 holds timestamps and the rest
' hold constituent values, which is the layout WriteAirFileRevOLD062317 reads. The air-file
' writers emit a 23-line header that ReadAirFile skips.
Option Strict On
Option Explicit On
Imports atcData
Imports MapWinUtility
Imports atcUtility
Imports System
Imports System.IO
Imports System.Text
Imports System.Math
Imports System.Reflection
Imports System.Windows.Forms

Public Class clsImportWdm
    ''' <summary>
    ''' Constituent codes in the column order SetAirFileTable uses, with SOLR before WIND; the DSN
    ''' lists and air-file headers put WIND before SOLR, so enum ordinals do not index those lists.
    ''' </summary>
    Enum enumMetVar
        PREC
        PEVT
        ATEM
        SOLR
        WIND
        DEWP
        CLOU
    End Enum

    Private lstAirFiles As List(Of String) 'List of all the airfiles to process
    Private WeatherFolder As String 'Folder where the airfile WDM I/O timeseries will be written out
    Private WeatherDatabase As String 'relative path for the airfile WDM I/O timeseries sends to pltgen
    Private Stations As New List(Of String) 'List of all the unique stations
    Private FrmMain As frmLSPCBasins 'Reference of main LSPC GUI form
    Private AirFileTable As DataTable 'Datatable that includes all the airfiles 
    Private lstUniqueSta As List(Of String) 'Read all the unique stations from the airfiles
    Private lstUniqueStaIndex As List(Of Integer) 'Read all the indices of the unique stations that are found in the airfile
    ''' <summary>
    ''' Holds the same instance as FrmMain.dictStations, not a copy, so changes made on the form are
    ''' seen here; keys are DSNs, and GetDSN walks them in ascending key order.
    ''' </summary>
    Private dictGages As SortedDictionary(Of Integer, clsMetGages) 'Dictionary of all the stations read from the .GEN file
    Private dictAirFileGages As SortedDictionary(Of Integer, List(Of Integer)) 'dictionary of all the airfiles and their unique stations 
    Private dictAirFile As SortedDictionary(Of Integer, DataTable) 'List of all the airfile DataTables 
    Private CurAirFile As String = Nothing 'Airfile that is currently active/selected 
    ''' <summary>
    ''' Set by CreateExcelAirfile; each call replaces the previous object.
    ''' </summary>
    Private ExcelWea As clsExcelEPP
    Private SelectedVar As enumMetVar 'Current selected constituent 

    ''' <summary>
    ''' Stores the inputs, then immediately writes dsn.wea and launches the writer, so the form's
    ''' PeriodFrom, PeriodTo, WeatherDatabase and dictStations must already be set before
    ''' construction. ReadDatasetsFromWDM reports and absorbs failures inside its own Try; the
    ''' handler here only sees exceptions raised before that Try, such as from the cursor or period
    ''' lookups at its start.
    ''' </summary>
    Public Sub New(ByVal _WeatherDir As String,
                   ByVal _AirFiles As List(Of String),
                   ByRef _main As frmLSPCBasins)

        lstAirFiles = _AirFiles
        WeatherFolder = _WeatherDir
        FrmMain = _main
        ' If _main is Nothing this line throws outside the Try below, so the exception reaches
        ' whoever called New.
        dictGages = FrmMain.dictStations
        Try
            'read all the airfiles into a list of data tables
            Dim bok As Boolean = ReadDatasetsFromWDM()

        Catch ex As Exception
            MessageBox.Show("Error in reading/writing airfiles!" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace & ex.Source)
        End Try
    End Sub
    ''' <summary>
    ''' Builds an empty 12-column string table, five date and time parts followed by the seven
    ''' constituents, which ReadAirFile fills by position from tab fields 1 to 12 of each data row.
    ''' Selecting the first air file as current makes this throw when lstAirFiles is empty.
    ''' </summary>
    Private Sub SetAirFileTable()
        AirFileTable = New DataTable
        AirFileTable.Columns.Add("Year", GetType(String))
        AirFileTable.Columns.Add("Month", GetType(String))
        AirFileTable.Columns.Add("Day", GetType(String))
        AirFileTable.Columns.Add("Hour", GetType(String))
        AirFileTable.Columns.Add("Min", GetType(String))
        AirFileTable.Columns.Add("PREC", GetType(String))
        AirFileTable.Columns.Add("PEVT", GetType(String))
        AirFileTable.Columns.Add("ATEM", GetType(String))
        AirFileTable.Columns.Add("SOLR", GetType(String))
        AirFileTable.Columns.Add("WIND", GetType(String))
        AirFileTable.Columns.Add("DEWP", GetType(String))
        AirFileTable.Columns.Add("CLOU", GetType(String))
        CurAirFile = lstAirFiles(0).ToString
    End Sub
    'Fills the air file names to the combo box
    Private Sub FillAirFilesComboBox()
        If lstAirFiles.Count > 0 Then
        End If
    End Sub
    ''' <summary>
    ''' Writes dsn.wea with one header line and one line per air file, then starts LSPCWriteAir.exe
    ''' from the WeatherProc folder under the application's startup folder to produce the air files.
    ''' It returns True and sets IsAirfileProcessed as soon as the process has started; the process
    ''' is not awaited, so True means the request was issued, not that air files exist yet. Any
    ''' exception inside the Try, including a name with fewer than seven pieces, shows an error box,
    ''' clears the flag and returns False.
    ''' </summary>
    Private Function ReadDatasetsFromWDM() As Boolean
        Cursor.Current = Cursors.WaitCursor
        Dim bok As Boolean = False
        Dim StartYear As Integer = FrmMain.PeriodFrom
        Dim EndYear As Integer = FrmMain.PeriodTo

        Dim dateFile As String 'This string stores the .wea filename which will be parsed for "_" to extract the constant name and station name 
        Dim appPath As String = Application.StartupPath
        Dim LSPCAirPath As String = String.Empty

        LSPCAirPath = appPath & "\WeatherProc\LSPCWriteAir.exe"
        Debug.WriteLine("LSPCAir = " & LSPCAirPath & " appPath=" & appPath)

        Try
            ' Splitting on both delimiters with empty entries removed turns a name such as
            ' A_B_C_D_E_F_G.air into A, B, C, D, E, F, G and air, so pieces 0 to 6 are the station
            ' IDs and the extension is ignored.
            Dim delim() As String = {"_", "."}
            Dim WeaPath As String
            WeaPath = WeatherFolder & "\dsn.wea"

            ' Creating the writer overwrites any existing dsn.wea in the weather folder.
            Dim outFile As New IO.StreamWriter(WeaPath)
            outFile.AutoFlush = True

            For i = 0 To lstAirFiles.Count - 1

                ' Collects seven DSNs per air file in the order PREC, PEVT, ATEM, WIND, SOLR,
                ' DEWP, CLOU, which matches the air-file header's curve order; a station with no
                ' matching gage yields 0, and that 0 is written as is.
                Dim lineData As New List(Of Integer)
                dateFile = lstAirFiles(i)

                'Read the constant name and staID
                Dim ConstantsInfo() As String = dateFile.Split(delim, StringSplitOptions.RemoveEmptyEntries)

                'read/write all the constants
                lineData.Add(GetDSN("PREC", ConstantsInfo(0)))
                lineData.Add(GetDSN("PEVT", ConstantsInfo(1)))
                lineData.Add(GetDSN("ATEM", ConstantsInfo(2)))
                lineData.Add(GetDSN("WIND", ConstantsInfo(3)))
                lineData.Add(GetDSN("SOLR", ConstantsInfo(4)))
                lineData.Add(GetDSN("DEWP", ConstantsInfo(5)))
                lineData.Add(GetDSN("CLOU", ConstantsInfo(6)))

                ' The period always covers whole calendar years, from January 1 of PeriodFrom to
                ' December 31 of PeriodTo, written as month/day/year text.
                Dim SDate As String = "01/01/" & StartYear.ToString
                Dim EDate As String = "12/31/" & EndYear.ToString

                'if the EDate goes beyond the current year, set the Edate to the end of the previous year
                If Convert.ToDateTime(EDate, Globalization.CultureInfo.InvariantCulture) > Date.Now Then
                    EDate = "12/31/" & (Date.Now.Year - 1).ToString
                End If

                ' The header line is written only while handling the first file and holds the
                ' database path, the number of air files and the start and end dates. With an
                ' empty list no line is written at all, yet the writer is still launched on the
                ' empty dsn.wea.
                If i = 0 Then
                    outFile.WriteLine(FrmMain.WeatherDatabase & "," & lstAirFiles.Count.ToString & "," & SDate.ToString & "," & EDate.ToString)
                End If

                ' Each data line is the full air-file path followed by its seven comma-separated
                ' DSNs, in the order gathered above.
                Dim ss As String = WeatherFolder & "\" & dateFile
                For j = 0 To lineData.Count - 1
                    ss &= "," & lineData(j).ToString
                Next

                outFile.WriteLine(ss)
            Next
            ' The file is closed, releasing its handle, before the writer process is started.
            outFile.Close()
            outFile.Dispose()
            ' dsn.wea's path, quoted, is the only command-line argument passed to the writer.
            RunAirFileWritter(LSPCAirPath, WeaPath)
            FrmMain.IsAirfileProcessed = True
        Catch ex As Exception
            FrmMain.IsAirfileProcessed = False
            Dim sMsg As String = "Error in writing airfiles!" & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(sMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            sMsg = Nothing
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Starts aExeName without waiting for it to finish and returns True once it has started. Only
    ''' ApplicationException is caught here; other exceptions from Process.Start, such as a missing
    ''' executable, propagate to the caller, where ReadDatasetsFromWDM's handler clears
    ''' IsAirfileProcessed.
    ''' </summary>
    Private Function RunAirFileWritter(ByVal aExeName As String, ByVal sargs As String) As Boolean
        Debug.WriteLine("Exe = " & aExeName & "Args =" & sargs)
        Dim p As New Process()
        Try
            p.StartInfo.FileName = aExeName
            If Not String.IsNullOrEmpty(sargs) Then
                ' Wrapping the argument in quotes keeps a path containing spaces as one argument.
                p.StartInfo.Arguments = """" & sargs & """"
            End If
            p.Start()
        Catch ex As ApplicationException
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Writes dsn.wea like ReadDatasetsFromWDM but does not start the writer and uses plain years
    ''' in the header. Because nothing here adds to lstPassedFiles or lstFailedFiles, the summary
    ''' reports every air file as generated, lists each name, and the success branch sets
    ''' IsAirfileProcessed to True.
    ''' </summary>
    Public Function ReadDatasetsFromWDM_OLD04092010() As Boolean
        Cursor.Current = Cursors.WaitCursor
        Dim bok As Boolean = False
        Dim StartYear As Integer = FrmMain.PeriodFrom
        Dim EndYear As Integer = FrmMain.PeriodTo
        Dim lstFailedFiles As New List(Of String)
        Dim lstPassedFiles As New List(Of String)
        lstPassedFiles.Clear()
        lstFailedFiles.Clear()

        Try
            Dim ConstantsInfo() As String 'Constant name and station name from the WeaName(i)
            Dim dateFile As String 'This string stores the .wea filename which will be parsed for "_" to extract the constant name and station name 
            Dim delim() As String = {"_", "."}
            Dim WeaPath As String
            WeaPath = WeatherFolder & "\dsn.wea"

            Dim outFile As New IO.StreamWriter(WeaPath)
            outFile.AutoFlush = True

            For i = 0 To lstAirFiles.Count - 1

                Dim lineData As New List(Of Integer)
                dateFile = lstAirFiles(i)

                'Read the constant name and staID
                ConstantsInfo = dateFile.Split(delim, StringSplitOptions.RemoveEmptyEntries)

                'read/write all the constants
                lineData.Add(GetDSN("PREC", ConstantsInfo(0)))
                lineData.Add(GetDSN("PEVT", ConstantsInfo(1)))
                lineData.Add(GetDSN("ATEM", ConstantsInfo(2)))
                lineData.Add(GetDSN("WIND", ConstantsInfo(3)))
                lineData.Add(GetDSN("SOLR", ConstantsInfo(4)))
                lineData.Add(GetDSN("DEWP", ConstantsInfo(5)))
                lineData.Add(GetDSN("CLOU", ConstantsInfo(6)))

                If i = 0 Then
                    ' This header carries PeriodFrom and PeriodTo as plain years, with no
                    ' adjustment for the current date.
                    outFile.WriteLine(FrmMain.WeatherDatabase & "," & lstAirFiles.Count.ToString & "," & StartYear.ToString & "," & EndYear.ToString)
                End If

                Dim ss As String = WeatherFolder & "\" & dateFile
                For j = 0 To lineData.Count - 1
                    ss &= "," & lineData(j).ToString
                Next

                outFile.WriteLine(ss)
            Next
            outFile.Close()
            outFile.Dispose()

            ' The generated count is the total minus failures; entries in lstPassedFiles are not
            ' subtracted.
            Dim s As String = "Generated " & (lstAirFiles.Count - lstFailedFiles.Count).ToString & " AirFiles." & vbCrLf & vbCrLf
            Dim sf As String = "Number of Airfile not written = " & (lstFailedFiles.Count).ToString & vbCrLf & vbCrLf
            Dim af As String = ""

            For i = 0 To lstAirFiles.Count - 1
                af = lstAirFiles(i)
                ' A name is listed here only if it is in neither tracking list, so names recorded
                ' as passed appear in neither section of the summary.
                If Not lstPassedFiles.Contains(af) AndAlso Not lstFailedFiles.Contains(af) Then
                    s &= af & vbCrLf
                End If
            Next

            s &= vbCrLf
            If lstFailedFiles.Count > 0 Then
                s &= sf
                For i = 0 To lstFailedFiles.Count - 1
                    af = lstFailedFiles(i)
                    s &= af & vbCrLf
                Next
            End If
            MessageBox.Show(s, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            s = Nothing
            af = Nothing

            If lstFailedFiles.Count > 0 Then
                FrmMain.IsAirfileProcessed = False
                Cursor.Current = Cursors.Default
                Logger.Status("")
                lstPassedFiles = Nothing
                lstFailedFiles = Nothing
                Return False

            Else
                FrmMain.IsAirfileProcessed = True
                Cursor.Current = Cursors.Default
                Logger.Status("")
                lstPassedFiles = Nothing
                lstFailedFiles = Nothing
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show("Error generating airfiles ...." & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            FrmMain.IsAirfileProcessed = False
            Cursor.Current = Cursors.Default
            Logger.Status("")
            lstPassedFiles = Nothing
            lstFailedFiles = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes dsn.wea with a header of just the database path and file count. For each air file it
    ''' builds the DSN line, asks ReadWDMDataTemplate for the series and, on success, copies the
    ''' LSPC.air template into place with WriteAirFileTemplateAir. A file whose series read fails
    ''' goes into lstPassedFiles, which drops it from the summary list but not from the generated
    ''' count; a copy failure goes into lstFailedFiles and makes the method return False.
    ''' </summary>
    Public Function ReadDatasetsFromWDM_OLD() As Boolean
        If FrmMain.isDebug Then
        End If

        Cursor.Current = Cursors.WaitCursor
        Dim bok As Boolean = False

        Dim lstAirTemplate As List(Of List(Of String))
        Dim lstFailedFiles As New List(Of String)
        Dim lstPassedFiles As New List(Of String)
        lstPassedFiles.Clear()
        lstFailedFiles.Clear()

        Try
            Dim ConstantsInfo() As String 'Constant name and station name from the WeaName(i)
            Dim dateFile As String 'This string stores the .wea filename which will be parsed for "_" to extract the constant name and station name 
            Dim delim() As String = {"_", "."}
            Dim WeaPath As String
            WeaPath = WeatherFolder & "\dsn.wea"

            Dim outFile As New IO.StreamWriter(WeaPath)
            outFile.AutoFlush = True

            For i = 0 To lstAirFiles.Count - 1

                Dim lineData As New List(Of Integer)
                dateFile = lstAirFiles(i)

                'Read the constant name and staID
                ConstantsInfo = dateFile.Split(delim, StringSplitOptions.RemoveEmptyEntries)

                'read/write all the constants
                lineData.Add(GetDSN("PREC", ConstantsInfo(0)))
                lineData.Add(GetDSN("PEVT", ConstantsInfo(1)))
                lineData.Add(GetDSN("ATEM", ConstantsInfo(2)))
                lineData.Add(GetDSN("WIND", ConstantsInfo(3)))
                lineData.Add(GetDSN("SOLR", ConstantsInfo(4)))
                lineData.Add(GetDSN("DEWP", ConstantsInfo(5)))
                lineData.Add(GetDSN("CLOU", ConstantsInfo(6)))

                If i = 0 Then
                    outFile.WriteLine(FrmMain.WeatherDatabase & "," & lstAirFiles.Count.ToString)
                End If

                Dim ss As String = WeatherFolder & "\" & dateFile
                For j = 0 To lineData.Count - 1
                    ss &= "," & lineData(j).ToString
                Next
                outFile.WriteLine(ss)

                ' A fresh list per file is filled by ReadWDMDataTemplate, handed to the writer and
                ' then dropped.
                lstAirTemplate = New List(Of List(Of String))

                If ReadWDMDataTemplate(i, lineData, lstAirTemplate) Then
                    Dim sAirFileStatus As String = "Writing airfile " & dateFile & "(" & (i + 1).ToString & " of " & lstAirFiles.Count.ToString & ")"
                    Logger.Progress(sAirFileStatus, i + 1, lstAirFiles.Count)
                    Logger.Status(sAirFileStatus)
                    If Not WriteAirFileTemplateAir(dateFile, lstAirTemplate) Then
                        lstFailedFiles.Add(dateFile)
                    End If
                    lineData = Nothing
                Else
                    lstPassedFiles.Add(dateFile)
                End If
                lstAirTemplate = Nothing
            Next
            outFile.Close()
            outFile.Dispose()

            Dim s As String = "Generated " & (lstAirFiles.Count - lstFailedFiles.Count).ToString & " AirFiles." & vbCrLf & vbCrLf
            Dim sf As String = "Number of Airfile not written = " & (lstFailedFiles.Count).ToString & vbCrLf & vbCrLf
            Dim af As String = ""

            For i = 0 To lstAirFiles.Count - 1
                af = lstAirFiles(i)
                If Not lstPassedFiles.Contains(af) AndAlso Not lstFailedFiles.Contains(af) Then
                    s &= af & vbCrLf
                End If
            Next

            s &= vbCrLf
            If lstFailedFiles.Count > 0 Then
                s &= sf
                For i = 0 To lstFailedFiles.Count - 1
                    af = lstFailedFiles(i)
                    s &= af & vbCrLf
                Next
            End If
            MsgBox(s)
            s = Nothing
            af = Nothing

            If lstFailedFiles.Count > 0 Then
                FrmMain.IsAirfileProcessed = False
                Cursor.Current = Cursors.Default
                Logger.Status("")
                lstPassedFiles = Nothing
                lstFailedFiles = Nothing
                Return False

            Else
                FrmMain.IsAirfileProcessed = True
                Cursor.Current = Cursors.Default
                Logger.Status("")
                lstPassedFiles = Nothing
                lstFailedFiles = Nothing
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show("Error generating airfiles ...." & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            FrmMain.IsAirfileProcessed = False
            Cursor.Current = Cursors.Default
            Logger.Status("")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Narrows a year range to the span that every checked DSN covers. The first call seeds
    ''' dMinYear and dMaxYear from this DSN's start and end years, and each later call raises the
    ''' minimum and lowers the maximum. For example, DSNs covering 1990 to 2010 and then 1995 to
    ''' 2015 leave 1995 to 2010; ranges that do not overlap leave dMinYear above dMaxYear.
    ''' </summary>
    Private Sub CheckDSNDates(ByVal first As Boolean, ByVal dsn As Integer, ByRef dMinYear As Integer, ByRef dMaxYear As Integer)
        Dim tser As atcTimeseries = Nothing

        'read the data for the DSN from the WDM file
        tser = FrmMain.MetWDMData.ReadGageData(dsn)

        Dim year As Integer = DateTime.FromOADate(tser.Dates.Value(0)).Year
        ' The end year is read from the date at index numValues - 2 rather than the final index.
        Dim year2 As Integer = DateTime.FromOADate(tser.Dates.Value(CInt(tser.numValues - 2))).Year

        If first = True Then
            dMinYear = year
            dMaxYear = year2
        Else
            dMinYear = Math.Max(year, dMinYear)
            dMaxYear = Math.Min(year2, dMaxYear)
        End If
        year = Nothing
        year2 = Nothing
        tser = Nothing
    End Sub
    ''' <summary>
    ''' Creates a clsExcelEPP for a file named after the air file plus .xlsx and adds a worksheet
    ''' named after the air file. The WeatherFolder parameter shadows the field of the same name, so
    ''' the caller chooses the folder.
    ''' </summary>
    Private Sub CreateExcelAirfile(ByVal WeatherFolder As String, ByVal airFile As String)
        Dim excelAirfile As String = airFile & ".xlsx"
        ExcelWea = New clsExcelEPP(WeatherFolder, excelAirfile)
        ExcelWea.CreateWorksheet(airFile)

    End Sub
    ''' <summary>
    ''' Clears lstWeaSeries and resets the status text and cursor without reading any data, so
    ''' callers get back an empty series list. It returns False, after an error box, only when
    ''' something inside the Try throws, such as iAirFile lying outside lstAirFiles; a Nothing
    ''' lstDSN or lstWeaSeries throws before the Try and reaches the caller.
    ''' </summary>
    Private Function ReadWDMDataTemplate(iAirFile As Integer, lstDSN As List(Of Integer), ByRef lstWeaSeries As List(Of List(Of String))) As Boolean
        Dim n As Integer = lstDSN.Count
        lstWeaSeries.Clear()
        Dim tDates As New List(Of String)
        Try
            Dim Status As String = "Processing " & lstAirFiles(iAirFile) & " (" & (iAirFile + 1).ToString & " of " & lstAirFiles.Count.ToString & ")"
            Dim cArr As String() = {"0.#####", "0.#####", "0.##", "0.###", "0.##", "0.##", "0.##"}

            Logger.Status("")
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MessageBox.Show("Error reading weather WDM file!" & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Reads each DSN's series from the form's WDM data and keeps only points whose year lies
    ''' within PeriodFrom through PeriodTo inclusive. The result's element 0 holds sortable
    ''' "s"-format timestamps taken from the first DSN only, followed by one list of value strings
    ''' per DSN in lstDSN order; seven DSNs give the eight lists WriteAirFileRevOLD062317 expects.
    ''' Rows are later matched by position, so every DSN must have the same timestamps within the
    ''' period.
    ''' </summary>
    Private Function ReadWDMDataRev(iAirFile As Integer, lstDSN As List(Of Integer), ByRef lstWeaSeries As List(Of List(Of String))) As Boolean
        Dim n As Integer = lstDSN.Count
        lstWeaSeries.Clear()
        Dim tDates As New List(Of String)
        Try
            Dim tser As atcTimeseries = Nothing
            Dim Status As String = "Processing " & lstAirFiles(iAirFile) & " (" & (iAirFile + 1).ToString & " of " & lstAirFiles.Count.ToString & ")"
            Dim cArr As String() = {"0.#####", "0.#####", "0.##", "0.###", "0.##", "0.##", "0.##"}
            For cnt As Integer = 0 To n - 1
                Dim tList2 As New List(Of String)
                Dim retEdate As Integer = lstDSN(cnt)
                tser = FrmMain.MetWDMData.ReadGageData(retEdate)
                For r As Integer = 0 To CInt(tser.numValues - 1)
                    Dim d As Date = Date.FromOADate(tser.Dates.Value(r))
                    ' Values pass through Single before CStr, so they carry single precision and
                    ' the current culture's decimal separator.
                    Dim v As Single = CSng(tser.Value(r))
                    ' Only the year is compared, so when PeriodFrom and PeriodTo are the same
                    ' year, a point stamped at the midnight that opens the next year is dropped.
                    Dim chk As Boolean = (d.Year >= FrmMain.PeriodFrom And d.Year <= FrmMain.PeriodTo)
                    If chk Then
                        tList2.Add(CStr(v))
                        If cnt = 0 Then
                            tDates.Add(d.ToString("s"))
                        End If
                    End If
                Next
                tser = Nothing
                ' The date list is added once, ahead of the first DSN's values, which puts it at
                ' index 0.
                If cnt = 0 Then
                    lstWeaSeries.Add(tDates)
                End If
                lstWeaSeries.Add(tList2)
                tList2 = Nothing
                ' Only the cnt = 0 branches use tDates, so setting it to Nothing after the first
                ' pass leaves the date list already added to lstWeaSeries in place.
                tDates = Nothing
            Next

            Logger.Status("")
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MessageBox.Show("Error reading weather WDM file!" & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns the key of the first gage whose Pcode and staID both equal the arguments, walking
    ''' dictGages in ascending DSN order. With duplicate matches the lowest DSN wins, and with no
    ''' match the result is 0.
    ''' </summary>
    Public Function GetDSN(ByVal PCode As String, ByVal sta As String) As Integer
        Dim DSN As Integer = 0
        For Each kvp As KeyValuePair(Of Integer, clsMetGages) In dictGages
            If kvp.Value.Pcode = PCode AndAlso kvp.Value.staID = sta Then
                DSN = kvp.Key
                Exit For
            End If
        Next
        Return DSN
    End Function
    ''' <summary>
    ''' Produces the air file by copying the LSPC.air template, found in the Plugins\LSPC folder
    ''' beside the entry assembly, line by line into WeatherFolder, overwriting any existing file of
    ''' that name. A failure such as a missing template is reported through modLSPC.ErrorMsg and
    ''' returns False.
    ''' </summary>
    Private Function WriteAirFileTemplateAir(ByVal aWeatherFile As String,
                                      ByRef lstWeaSeries As List(Of List(Of String))) As Boolean
        Try

            Dim tmpFile As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC\LSPC.air"
            Dim aBlankFile As String = WeatherFolder & "\" & aWeatherFile
            Dim inFile As New StreamReader(tmpFile)
            Using sw As StreamWriter = New StreamWriter(aBlankFile)
                sw.AutoFlush = True
                ' The loop reads before it tests EndOfStream, so an empty template still produces
                ' one blank line in the output.
                Do
                    Dim s As String = inFile.ReadLine()
                    sw.WriteLine(s)
                    sw.Flush()
                Loop Until inFile.EndOfStream
            End Using
            inFile.Close()
        Catch ex As Exception
            modLSPC.ErrorMsg("Unable to write  data file: " & aWeatherFile, ex)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Writes an air file made of the 23-line header and two placeholder hourly rows for January 1
    ''' of PeriodFrom, at hours 1 and 24, each filled with the seven values from D_Code. Each row is
    ''' tab-separated: a leading 1, year, month, day, hour, minute 0 and then seven values, 13
    ''' fields in all, which is the layout ReadAirFile maps into its 12 table columns.
    ''' </summary>
    Private Function WriteAirFileTemplate(ByVal aWeatherFile As String,
                                      ByRef lstWeaSeries As List(Of List(Of String))) As Boolean
        'this function writes out the E_9990.19910101.air file
        Dim DefArr As String() = {"/", ":", "T", "-", " "} 'Date time split delimiters
        ' One default value per constituent, in header curve order, used for both placeholder
        ' rows.
        Dim D_Code As String() = {"0.01", "0.0025", "50", "0.0", "15.0000", "50", "5.0"} 'Default codes
        Dim aBlankFile As String = WeatherFolder & "\" & aWeatherFile
        Try
            Using sw As StreamWriter = New StreamWriter(aBlankFile)
                'Add the header to the file
                sw.WriteLine("1    LSPC METEOROLOGICAL DATA FILE FOR DRIVING WATERSHED MODEL")
                sw.WriteLine("1    Time interval:  60 mins          Last month in printout year: 12")
                sw.WriteLine("1    No. of curves plotted:  Point-valued:  0   Mean-valued:  7   Total  7")
                sw.WriteLine("1    Label flag:  0          Pivl:    1          Idelt:  60")
                sw.WriteLine("1    Plot title: " & aBlankFile)
                sw.WriteLine("1    Scale info:  Ymin:  0.00000               Threshold:-0.10000E+31")
                sw.WriteLine("1                 Ymax:   1000.0")
                sw.WriteLine("1                 Time:   20.000     intervals/inch")
                sw.WriteLine("1    Data for each curve (Point-valued first, then mean-valued):")
                sw.WriteLine("1    Label                   LINTYP     INTEQ    COLCOD      TRAN   TRANCOD")
                ' The seven curve labels follow the same order as the DSN lists and value columns:
                ' precipitation, potential ET, air temperature, wind, solar radiation, dew point,
                ' cloud cover.
                sw.WriteLine("1    PRECIPI IN/TIMESTEP          0         5         1      AVER         2")
                sw.WriteLine("1    POT ET, IN/TIMESTEP          0         5         1      AVER         2")
                sw.WriteLine("1    AIR TEMP, DEG F              0         5         1      AVER         2")
                sw.WriteLine("1    WIND SPEED,MI/TIMESTEP       0         5         1      AVER         2")
                sw.WriteLine("1    SOLAR RAD,LY/TIMESTEP        0         5         1      AVER         2")
                sw.WriteLine("1    DEW POINT, DEG F             0         5         1      AVER         2")
                sw.WriteLine("1    CLOUD COVER, TENTHS          0         5         1      AVER         2")
                sw.WriteLine("1   ")
                sw.WriteLine("1   ")
                sw.WriteLine("1    Time series (pt-valued, then mean-valued):")
                sw.WriteLine("1   ")
                sw.WriteLine("1    Date/time                      Values")
                sw.WriteLine("1   ")
                'Year() -> Month() -> Day() ->  Hour() 
                Dim Year As Integer = CInt(CStr(FrmMain.PeriodFrom))
                Dim Month As Integer = 1
                Dim Day As Integer = 1
                Dim Hr As Integer = 1

                Dim sLine As New StringBuilder
                sLine.Append("1")
                sLine.Append(vbTab & Year.ToString)
                sLine.Append(vbTab & Month.ToString)
                sLine.Append(vbTab & Day.ToString)
                sLine.Append(vbTab & Hr.ToString)
                sLine.Append(vbTab & "0")
                For i As Integer = 0 To 6
                    sLine.Append(vbTab & D_Code(i))
                Next
                sw.WriteLine(sLine.ToString)
                sw.Flush()

                Year = CInt(CStr(FrmMain.PeriodFrom))
                Month = 1
                Day = 1
                Hr = 24
                sLine = Nothing
                sLine = New StringBuilder
                sLine.Append("1")
                sLine.Append(vbTab & Year.ToString)
                sLine.Append(vbTab & Month.ToString)
                sLine.Append(vbTab & Day.ToString)
                sLine.Append(vbTab & Hr.ToString)
                sLine.Append(vbTab & "0")
                For i As Integer = 0 To 6
                    sLine.Append(vbTab & D_Code(i))
                Next
                sw.WriteLine(sLine.ToString)
                sw.Flush()

                sLine = Nothing
            End Using
            Return True
        Catch ex As Exception
            modLSPC.ErrorMsg("Unable to write  data file: " & aWeatherFile, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes a full air file from the layout ReadWDMDataRev builds: list 0 gives each row's
    ''' timestamp and lists 1 to 7 give the seven constituent values in header order, so
    ''' lstWeaSeries needs at least eight lists, each as long as list 0. A shorter list throws
    ''' inside the Try, is reported through modLSPC.ErrorMsg and returns False, leaving a partly
    ''' written file; an empty lstWeaSeries throws at the count line, before the Try, to the caller.
    ''' </summary>
    Private Function WriteAirFileRevOLD062317(ByVal aWeatherFile As String,
                                      ByRef lstWeaSeries As List(Of List(Of String))) As Boolean
        'this function writes out the E_9990.19910101.air file
        Dim aBlankFile As String = WeatherFolder & "\" & aWeatherFile
        Dim DefArr As String() = {"/", ":", "T", "-", " "} 'Date time split delimiters
        Dim cnt As Integer = lstWeaSeries(0).Count
        Dim arr As New List(Of String)

        Try
            Using sw As StreamWriter = New StreamWriter(aBlankFile)
                'Add the header to the file
                sw.WriteLine("1    LSPC METEOROLOGICAL DATA FILE FOR DRIVING WATERSHED MODEL")
                sw.WriteLine("1    Time interval:  60 mins          Last month in printout year: 12")
                sw.WriteLine("1    No. of curves plotted:  Point-valued:  0   Mean-valued:  7   Total  7")
                sw.WriteLine("1    Label flag:  0          Pivl:    1          Idelt:  60")
                sw.WriteLine("1    Plot title: " & aBlankFile)
                sw.WriteLine("1    Scale info:  Ymin:  0.00000               Threshold:-0.10000E+31")
                sw.WriteLine("1                 Ymax:   1000.0")
                sw.WriteLine("1                 Time:   20.000     intervals/inch")
                sw.WriteLine("1    Data for each curve (Point-valued first, then mean-valued):")
                sw.WriteLine("1    Label                   LINTYP     INTEQ    COLCOD      TRAN   TRANCOD")
                sw.WriteLine("1    PRECIPI IN/TIMESTEP          0         5         1      AVER         2")
                sw.WriteLine("1    POT ET, IN/TIMESTEP          0         5         1      AVER         2")
                sw.WriteLine("1    AIR TEMP, DEG F              0         5         1      AVER         2")
                sw.WriteLine("1    WIND SPEED,MI/TIMESTEP       0         5         1      AVER         2")
                sw.WriteLine("1    SOLAR RAD,LY/TIMESTEP        0         5         1      AVER         2")
                sw.WriteLine("1    DEW POINT, DEG F             0         5         1      AVER         2")
                sw.WriteLine("1    CLOUD COVER, TENTHS          0         5         1      AVER         2")
                sw.WriteLine("1   ")
                sw.WriteLine("1   ")
                sw.WriteLine("1    Time series (pt-valued, then mean-valued):")
                sw.WriteLine("1   ")
                sw.WriteLine("1    Date/time                      Values")
                sw.WriteLine("1   ")
                'Year() -> Month() -> Day() ->  Hour() 
                Dim Year As Integer = 0
                Dim Month As Integer = 0
                Dim Day As Integer = 0
                Dim Hr As Integer = 0

                ' One output row is written per timestamp in list 0; an empty list 0 leaves only
                ' the header.
                For ln As Integer = 0 To cnt - 1
                    Dim AirDate As String = lstWeaSeries(0)(ln).ToString
                    Dim d As Date = CDate(AirDate)
                    Year = d.Year
                    Month = d.Month
                    Day = d.Day
                    Hr = d.Hour
                    Dim nDate As Date = New Date(Year, Month, Day)
                    ' Hours are written from 1 to 24 rather than 0 to 23. A midnight timestamp
                    ' becomes hour 24 of the previous day, so midnight opening the 1st of a month
                    ' is written as hour 24 of the last day of the prior month, and midnight on
                    ' January 1 moves back into the previous year.
                    If Hr = 0 Then 'start time
                        Hr = 24
                        nDate = DateAdd(DateInterval.Day, -1, nDate)
                    End If
                    ' Year, month and day are read again from nDate so that the rollback above is
                    ' reflected in the row.
                    Year = CInt(CStr(nDate.Year))
                    Month = CInt(CStr(nDate.Month))
                    Day = CInt(CStr(nDate.Day))

                    Dim sLine As New StringBuilder
                    sLine.Append("1")
                    sLine.Append(vbTab & Year.ToString)
                    sLine.Append(vbTab & Month.ToString)
                    sLine.Append(vbTab & Day.ToString)
                    sLine.Append(vbTab & Hr.ToString)
                    sLine.Append(vbTab & "0")
                    For i As Integer = 1 To 7
                        arr = lstWeaSeries.ElementAt(i)
                        Dim val As String = arr(ln)
                        sLine.Append(vbTab & val)
                        val = Nothing
                    Next
                    sw.WriteLine(sLine.ToString)
                    sLine = Nothing
                    sw.Flush()
                Next
            End Using
            arr = Nothing
            Return True
        Catch ex As Exception
            modLSPC.ErrorMsg("Unable to write  data file: " & aWeatherFile, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads the data rows of WeatherFolder\lAirFile into AirTable, replacing its rows; AirTable
    ''' needs at least 12 columns, as built by SetAirFileTable. The file is opened before the Try,
    ''' so a missing file throws to the caller, while errors during reading go to modLSPC.ErrorMsg
    ''' and leave the rows read so far in the table.
    ''' </summary>
    Private Sub ReadAirFile(ByVal lAirFile As String, ByRef AirTable As DataTable)
        Dim SeldBSFile As String = WeatherFolder & "\" & lAirFile
        Dim objReader As StreamReader
        objReader = New StreamReader(SeldBSFile)
        AirTable.Clear()
        Try
            ' This count must match the number of header lines written by the air-file writers in
            ' this class.
            For i = 1 To 23    'first 23 lines are comments
                objReader.ReadLine()
            Next
            'Reads each line from the airfile SeldBSFile
            Do
                ' If nothing follows the header, ReadLine returns Nothing and the Split call
                ' throws, which lands in the handler with an empty table.
                Dim sInputLine As String = objReader.ReadLine()
                Dim data() As String = sInputLine.Split(CChar(vbTab))

                ' Lines with fewer than two tab fields, such as blank lines, are skipped, while
                ' any other line needs all 13 fields and a shorter one throws and ends the read.
                ' Field 0, the leading 1, is dropped, so fields 1 to 12 fill columns 0 to 11.
                If data.Length >= 2 Then
                    Dim drRow As DataRow = AirTable.NewRow
                    For cols As Integer = 0 To 11
                        drRow(cols) = data(cols + 1).ToString
                    Next
                    AirTable.Rows.Add(drRow)
                    drRow = Nothing
                End If
                data = Nothing
            Loop Until objReader.EndOfStream = True
        Catch ex As Exception
            modLSPC.ErrorMsg("Unable to read air file: " & SeldBSFile, ex)
        Finally
            objReader.Close()
            objReader.Dispose()
        End Try
    End Sub
End Class
