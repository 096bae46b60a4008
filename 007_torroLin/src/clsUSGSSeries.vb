' Loads a daily flow series from one of four sources and exposes it as a date-sorted dictionary of
' flow strings with two decimals. The constructor chosen picks the source. It can be an NWIS
' download through a generated R script, a delimited text file, an atcData timeseries, or a
' database table read by clsDataBase. Every reader divides each raw flow by AreaRatio, keeps the
' first value for a repeated date, and sets USGSBegDate and USGSEndDate from the first and last
' keys. Only the text-file and R-output readers fill the drainage area; the other sources leave
' AreaGage at zero.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Math

Public Class clsUSGSSeries

    Friend Gage As String
    ''' <summary>
    ''' Keys sort ascending, so First and Last give the series span; values are scaled flows as
    ''' text, e.g. a raw 250 with AreaRatio 2 is stored as '125.00'.
    ''' </summary>
    Friend dlyQ As SortedDictionary(Of Date, String)
    Private LSPCOutFile As String
    Private USGSGageFile As String
    ''' <summary>
    ''' Late-bound under Option Strict Off; QueryNWIS reads its USGSBegDate member, so the NWIS
    ''' constructor needs an object that exposes it.
    ''' </summary>
    Private fCalib As Object
    Friend USGSBegDate As Date
    Friend USGSEndDate As Date
    Private AppFolder As String
    Private RScript As String
    Private ROutFile As String
    ''' <summary>
    ''' Success flag of the chosen load path; on the NWIS path RunRScript sets it first, and
    ''' ReadGageData overwrites it only if R ran.
    ''' </summary>
    Private isGageDataDownloaded As Boolean = False
    Private RPath As String
    Private AreaSqmi As Double
    ''' <summary>
    ''' Divisor applied to every raw flow before it is stored.
    ''' </summary>
    Private AreaRatio As Double

    Private flowSeries As atcData.atcTimeseries
    Private selTable As String
    Private selPCODE As String
    Private sdbFile As String

    ''' <summary>
    ''' get flow data from USGS NWIS using an R script
    ''' </summary>
    ''' <param name="_rpath"></param>
    ''' <param name="_Gage"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal _rpath As String, ByVal _Gage As String, ByVal _AreaRatio As Double, ByRef _fCalib As Object)
        Gage = _Gage
        fCalib = _fCalib
        RPath = _rpath
        AreaRatio = _AreaRatio
        ' QueryNWIS sets RScript and ROutFile, which RunRScript and ReadGageData depend on, so
        ' these three calls must run in this order.
        Call QueryNWIS(Gage)
        Call RunRScript()
        If isGageDataDownloaded = True Then isGageDataDownloaded = ReadGageData()
    End Sub

    ''' <summary>
    ''' Create new instance from USGS Gage data file
    ''' </summary>
    ''' <param name="_USGSGageFile"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal _USGSGageFile As String, ByVal _AreaRatio As Double, ByRef _fCalib As Object)
        fCalib = _fCalib
        USGSGageFile = _USGSGageFile
        AreaRatio = _AreaRatio
        isGageDataDownloaded = ReadUSGSDataTextFile()
    End Sub

    ''' <summary>
    ''' Takes an already loaded series, so no file or R process is involved.
    ''' </summary>
    Friend Sub New(ByRef _tseries As atcData.atcTimeseries, ByVal _AreaRatio As Double)
        flowSeries = _tseries
        AreaRatio = _AreaRatio
        isGageDataDownloaded = ReadWDMSeries()
    End Sub

    ''' <summary>
    ''' Table, parameter code and gage select the series inside the database file.
    ''' </summary>
    Friend Sub New(ByVal _sdbFile As String, ByVal _table As String, ByVal _pcode As String, ByVal _gage As String, ByVal _AreaRatio As Double)
        Gage = _gage
        selPCODE = _pcode
        selTable = _table
        sdbFile = _sdbFile
        AreaRatio = _AreaRatio
        isGageDataDownloaded = ReadWRDBSeries()
    End Sub

    ''' <summary>
    ''' Call R to generate a text file containing gage data
    ''' </summary>
    ''' <remarks></remarks>
    ''' <remarks>
    '''Retrieves the data from usgs through R for a selected period.
    '''Instead of reading in all the available data for selected gage, queries after the given start period.
    ''' </remarks>
    Friend Sub QueryNWIS(ByVal gage As String)
        Cursor.Current = Cursors.WaitCursor

        'set begin date to the jan 1 of the start year of simulation period
        Dim begyear As Integer = fCalib.USGSBegDate.Year()
        Dim USGSBegYear As String = System.Convert.ToString(begyear) & "-01-01"

        Try


            Dim AppFolder As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location), "Plugins", "LSPC", "tsproc")
            RScript = Path.Combine(AppFolder, "nwis.R")
            ' The output file is named after the gage, while the script nwis.R is shared and
            ' rewritten on each query.
            ROutFile = Path.Combine(AppFolder, gage & ".txt")

            Dim swout As New IO.StreamWriter(RScript)
            swout.WriteLine("library(dataRetrieval)")
            swout.WriteLine("library(EGRET)")
            swout.WriteLine("setwd('" + AppFolder.Replace("\", "\\").Replace("'", "\'") + "')")

            swout.WriteLine("sink('" & ROutFile.Replace("\", "\\").Replace("'", "\'") & "')")

            ' The gage is escaped like the paths so it fits in a single-quoted R string; the info
            ' table printed first carries drain_area_va, which ReadGageData parses before the
            ' daily table.
            swout.WriteLine("InfoQ <- readNWISInfo('" & gage.Replace("\", "\\").Replace("'", "\'") & "','00060',interactive=FALSE)")
            swout.WriteLine("print(InfoQ)")
            swout.WriteLine("DailyQ <-readNWISdv('" & gage.Replace("\", "\\").Replace("'", "\'") & "','00060','" & USGSBegYear & "','')")
            swout.WriteLine("print(DailyQ)")

            swout.WriteLine("sink()")
            swout.WriteLine("")
            swout.Close()
            swout.Dispose()
        Catch ex As Exception
            MessageBox.Show("Error retrieving data for USGS" & gage & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try


    End Sub

    Private Sub RunRScript()
        Try
            Dim RExe As String = RPath
            Dim RScriptProcess As New System.Diagnostics.Process
            RScriptProcess.StartInfo.FileName = RExe
            RScriptProcess.StartInfo.Arguments = """" & RScript & """"
            RScriptProcess.StartInfo.UseShellExecute = True
            RScriptProcess.StartInfo.CreateNoWindow = True
            RScriptProcess.StartInfo.ErrorDialog = True
            RScriptProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
            RScriptProcess.Start()
            ' Waiting makes the sink file complete before parsing; success here only means R ran,
            ' not that NWIS returned data.
            RScriptProcess.WaitForExit()
            isGageDataDownloaded = True
        Catch ex As Exception
            MessageBox.Show("Error retrieving data for USGS" & Gage & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            isGageDataDownloaded = False
        End Try
    End Sub
    Private Function ReadWDMSeries() As Boolean
        Dim tmpval As Double = 0
        Dim flowValue As Double = 0.0
        Dim evalDate As Date = Date.Now()
        Dim qvalue As String = String.Empty

        dlyQ = New SortedDictionary(Of Date, String)

        Try
            For index As Integer = 0 To flowSeries.numValues - 1
                evalDate = Date.FromOADate(flowSeries.Dates.Value(index))
                ' Dates are read at index and values at index + 1, so each flow is keyed by the
                ' date one slot earlier in the Dates array.
                flowValue = flowSeries.Value(index + 1)

                ' NaN and infinite flows are skipped, leaving no entry for that date.
                If (Double.IsNaN(flowValue) Or Double.IsInfinity(flowValue)) Then

                Else
                    ' A repeated date keeps the first flow seen.
                    If Not (dlyQ.ContainsKey(evalDate)) Then
                        tmpval = flowValue / AreaRatio
                        qvalue = tmpval.ToString("#.00")
                        dlyQ.Add(evalDate, qvalue)
                    End If


                End If
            Next

            Dim numrecs As Integer = dlyQ.LongCount

            ' An empty series returns False and leaves the begin and end dates unchanged.
            If numrecs > 0 Then
                Dim firstPair As KeyValuePair(Of Date, String) = dlyQ.First
                Dim lastPair As KeyValuePair(Of Date, String) = dlyQ.Last

                USGSBegDate = firstPair.Key
                USGSEndDate = lastPair.Key

                Return True
            Else
                Return False
            End If

        Catch e As Exception
            MessageBox.Show("Error reading wdm flow series!" & vbCrLf & vbCrLf & e.Message & vbCrLf & vbCrLf & e.StackTrace)
            Return False
        Finally
        End Try

    End Function

    Private Function ReadWRDBSeries() As Boolean
        Try
            Dim tmpval As Double = 0
            Dim flowValue As Double = 0.0
            dlyQ = New SortedDictionary(Of Date, String)
            Dim db As clsDataBase = New clsDataBase(sdbFile)
            ' Scaling by AreaRatio is handed to ReadSeries; its return is logged as the number of
            ' records read and tested below.
            Dim resval As Integer = db.ReadSeries(selTable, selPCODE, Gage, AreaRatio)
            dlyQ = db.USGSSeries
            Debug.WriteLine("Records read = " & resval.ToString)

            db.CloseDatabase()
            db = Nothing

            ' With no records the dates stay unset, yet the function still returns True; only an
            ' exception yields False.
            If resval > 0 Then


                Dim firstPair As KeyValuePair(Of Date, String) = dlyQ.First
                Dim lastPair As KeyValuePair(Of Date, String) = dlyQ.Last

                USGSBegDate = firstPair.Key
                USGSEndDate = lastPair.Key
            End If

            Return True
        Catch e As Exception
            MessageBox.Show("Error reading wrdb flow series!" & vbCrLf & vbCrLf & e.Message & vbCrLf & vbCrLf & e.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Read a USGS Data file containing only data
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadUSGSDataTextFile() As Boolean
        dlyQ = New SortedDictionary(Of Date, String)
        Dim delim() As String = {",", vbTab}
        Dim strTmp As String
        Dim dteKey As Date
        Dim fVal As Double
        Dim fKey As String
        Dim str() As String
        Dim firstPair As KeyValuePair(Of Date, String)
        Dim lastPair As KeyValuePair(Of Date, String)
        Dim srGageData As New StreamReader(USGSGageFile)
        Dim tmpstr As String = ""

        Try
            'Read from the first line Area of the Gage

            tmpstr = srGageData.ReadLine
            ' The first line carries the drainage area as its first comma- or tab-separated field,
            ' converted with the current culture.
            str = tmpstr.Split(delim, StringSplitOptions.RemoveEmptyEntries)
            AreaSqmi = Convert.ToDouble(str(0))
            Debug.WriteLine("in Read gage Data , area=" & str(0))

            Do
                tmpstr = srGageData.ReadLine
                Debug.WriteLine(tmpstr)
                str = tmpstr.Split(delim, StringSplitOptions.RemoveEmptyEntries)
                ' Each later line is date then flow; the date text converts implicitly, e.g.
                ' '2010-01-05,300' with AreaRatio 1.5 stores '200.00' under 5 January 2010.
                dteKey = str(0)
                Debug.WriteLine(str(0).ToString & ", " & str(1).ToString)

                If Not dlyQ.ContainsKey(dteKey) Then
                    fVal = Convert.ToDouble(str(1)) / AreaRatio
                    fKey = fVal.ToString("#.00")
                    dlyQ.Add(dteKey, fKey)

                    str = Nothing
                    dteKey = Nothing
                    fKey = Nothing
                End If
            Loop Until srGageData.EndOfStream

            ' A file without usable data rows ends in an exception, which the Catch reports and
            ' turns into False.
            firstPair = dlyQ.First
            lastPair = dlyQ.Last

            USGSBegDate = firstPair.Key
            USGSEndDate = lastPair.Key

            Debug.WriteLine("In ReadGageDataTextFile.....")
            Debug.WriteLine("USGSBegDate=" & USGSBegDate.ToString)
            Debug.WriteLine("USGSEndDate=" & USGSEndDate.ToString)

            For Each kvp As KeyValuePair(Of Date, String) In dlyQ
                strTmp = kvp.Key.ToString & "," & kvp.Value
            Next

            Return True
        Catch ex As Exception
            MessageBox.Show("Error reading USGS Gage DataFile! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Read results from R output 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadGageData() As Boolean

        Dim areaindx As Int16
        dlyQ = New SortedDictionary(Of Date, String)
        Dim delim() As String = {" ", ":"}
        Dim strTmp As String
        Dim fKey As String
        Dim firstPair As KeyValuePair(Of Date, String)
        Dim lastPair As KeyValuePair(Of Date, String)
        Dim tmpstr As String = ""
        Dim areastr As String = ""
        Dim words() As String


        Dim srRunResults As New StreamReader(ROutFile)

        Try

            'Read the first part of the R output file

            areastr = "drain_area_va"

            Do
                tmpstr = srRunResults.ReadLine
                ' The info block is matched case-insensitively on the drain_area_va header, and
                ' the value is read from the next line.
                If (tmpstr.ToUpper.Contains(areastr.ToUpper)) Then
                    words = tmpstr.Split(delim, StringSplitOptions.RemoveEmptyEntries)
                    For wordindx As Int16 = 0 To words.Length - 1
                        If (words(wordindx).Contains("drain_area_va")) Then
                            areaindx = wordindx
                            Exit For
                        End If
                    Next
                    tmpstr = srRunResults.ReadLine
                    words = tmpstr.Split(delim, StringSplitOptions.RemoveEmptyEntries)
                    ' R prints each data row with a leading row label, so a value sits one word to
                    ' the right of its header, hence areaindx + 1.
                    AreaSqmi = Convert.ToDouble(words(areaindx + 1))
                    Debug.WriteLine("in Read gage Data , area=" & AreaSqmi.ToString)
                    words = Nothing
                    Exit Do

                End If
            Loop Until srRunResults.EndOfStream

            'now read all the daily flow data until EOF()
            areastr = "agency_cd site_no Date"

            ' Skip at most 20 lines looking for the header of the daily table (its words, however
            ' R pads them to the width of the site number). If it is not found, reading continues
            ' from where the search stopped.
            For indx As Int16 = 1 To 20
                Dim hdrstr As String = srRunResults.ReadLine
                ' Rejoining the words with single spaces lets the header match whatever column
                ' padding R used.
                If (String.Join(" ", hdrstr.Split(delim, StringSplitOptions.RemoveEmptyEntries)).ToUpper.Contains(areastr.ToUpper)) Then
                    hdrstr = Nothing
                    Exit For
                End If
            Next

            Do

                tmpstr = srRunResults.ReadLine
                ' A daily row splits into row label, agency, site number, date and flow, e.g. '1
                ' USGS 01491000 2003-01-01 125 A' gives words(3) = '2003-01-01' and words(4) =
                ' '125'.
                words = tmpstr.Split(delim, StringSplitOptions.RemoveEmptyEntries)
                strTmp = words(3) & " " & words(4)

                ' The date is built from fixed yyyy-MM-dd positions, so a different date layout
                ' breaks the conversion and ends in the Catch.
                Dim tmpDate As New Date(words(3).Substring(0, 4), words(3).Substring(5, 2), words(3).Substring(8, 2))
                If Not dlyQ.ContainsKey(tmpDate) Then

                    ' Rows whose flow is NA are dropped, leaving a gap for that date instead of a
                    ' value.
                    If Not words(4).Contains("NA") Then

                        Dim tmpval As Double = Convert.ToDouble(words(4)) / AreaRatio
                        fKey = tmpval.ToString("#.00")
                        dlyQ.Add(tmpDate, fKey)
                        words = Nothing
                        tmpDate = Nothing
                        fKey = Nothing
                    End If
                End If
            Loop Until srRunResults.EndOfStream

            Dim numrecs As Integer = dlyQ.LongCount

            ' If no daily row survived, the function returns False and the begin and end dates
            ' stay as they were.
            If numrecs > 0 Then
                firstPair = dlyQ.First
                lastPair = dlyQ.Last

                USGSBegDate = firstPair.Key
                USGSEndDate = lastPair.Key

                Debug.WriteLine("In ReadGageData")
                Debug.WriteLine("USGSBegDate=" & USGSBegDate.ToString)
                Debug.WriteLine("USGSEndDate=" & USGSEndDate.ToString)

                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            MessageBox.Show("Error reading R output! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
        End Try
    End Function

#Region "Properties"
    ''' <summary>
    ''' Returns the internal dictionary, so the caller shares it.
    ''' </summary>
    Public ReadOnly Property DailyQ() As SortedDictionary(Of Date, String)
        Get
            Return Me.dlyQ
        End Get
    End Property

    ''' <summary>
    ''' Zero unless the text-file or R-output reader set it.
    ''' </summary>
    Public ReadOnly Property AreaGage() As Double
        Get
            Return Me.AreaSqmi
        End Get
    End Property


#End Region

End Class
