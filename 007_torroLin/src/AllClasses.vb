''' <summary>
''' Runs an external LOADEST regression for one water-quality variable and reads its daily estimates
''' back, parses an LSPC input file into settings and lookup tables, and holds one day's
''' water-quality record. clsLOADEST does all its work in its constructor: SetupLOADEST writes four
''' input files into a "loadest" subfolder, RunProcess starts loadest.exe there and blocks until it
''' exits, and ReadLOADESTOutput parses the resulting .ind file into the dictionary that DlyLoadest
''' exposes. clsLSPCInput reads its input file in a single forward pass, keyed on known comment
''' headers. Some sections of that file depend on counts read from earlier sections. clsLSPCWQ is a
''' plain holder of strings.
''' </summary>
Public Class clsLOADEST
    ''' <summary>
    ''' Daily flow keyed by date, with values held as strings. The values are converted to Double
    ''' only when SetupLOADEST writes them. The sorted keys make the estimation file come out in
    ''' ascending date order.
    ''' </summary>
    Private dlyQ As SortedDictionary(Of DateTime, String)
    ''' <summary>
    ''' Filled by ReadLOADESTOutput, one entry per output line. It is never cleared, so entries
    ''' added before a read failure stay in it.
    ''' </summary>
    Private dlyWQ As SortedDictionary(Of DateTime, Double) = New SortedDictionary(Of DateTime, Double)
    Public dataDir As String
    Public loadestDir As String
    Public appDir As String
    Private headFile As String
    Private calibFile As String
    Private ctrFile As String
    Private estFile As String
    Private batchFile As String
    Private loadestExe As String
    Private OutputDir As String
    Private fCalibWQ As frmCalibWQ
    Private begDate As DateTime
    Private endDate As DateTime
    Private gtable As String
    ''' <summary>
    ''' Expected to hold "Date" and "USGSFlow" columns, plus a column named ModelVar with its
    ''' observed values in the column just before it.
    ''' </summary>
    Private LSPCTable As DataTable
    Private ModelVar As String
    Private OutFile As String

    ''' <summary>
    ''' Runs the whole pipeline in order: setup, process, read. _isValid is written only when setup
    ''' succeeds. If SetupLOADEST returns False, the caller's value is left as it was. Exceptions
    ''' from RunProcess are not caught here.
    ''' </summary>
    Public Sub New(ByVal _outDir As String, ByVal _modelVar As String, ByRef _tblsim As DataTable, ByVal _dlyQ As SortedDictionary(Of DateTime, String), _
                   ByVal _begDate As Date, ByVal _endDate As Date, ByRef _fCalibWQ As frmCalibWQ, ByRef _isValid As Boolean)
        fCalibWQ = _fCalibWQ
        LSPCTable = _tblsim
        ModelVar = _modelVar
        begDate = _begDate
        endDate = _endDate
        dlyQ = _dlyQ
        OutputDir = _outDir
        If SetupLOADEST() Then
            RunProcess()
            If Not ReadLOADESTOutput() Then
                _isValid = False
            Else
                _isValid = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derives all file paths, then writes control, header, calibration and estimation files. Any
    ''' exception shows a message box and returns False, so the constructor skips the run.
    ''' </summary>
    Public Function SetupLOADEST() As Boolean
        Try
            appDir = OutputDir
            loadestDir = OutputDir & "\loadest"
            If Not My.Computer.FileSystem.DirectoryExists(loadestDir) Then
                My.Computer.FileSystem.CreateDirectory(loadestDir)
            End If
            batchFile = loadestDir & "\loadest.bat"
            ' loadest.exe is looked up under Plugins\LSPC, next to the entry assembly, not inside
            ' the output folder.
            loadestExe = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC\loadest.exe"
            ctrFile = loadestDir & "\control.inp"
            headFile = loadestDir & "\LEheader.inp"
            calibFile = loadestDir & "\LEcalib.inp"
            estFile = loadestDir & "\LEest.inp"
            OutFile = loadestDir & "\" & ModelVar & ".ind"
            ' Deleting the previous result means that if LOADEST produces nothing,
            ' ReadLOADESTOutput finds no file and reports failure instead of reading stale values.
            If IO.File.Exists(OutFile) Then IO.File.Delete(OutFile)

            'WRITES CONTROL.INP FILE
            Dim swCtrFile As IO.StreamWriter = New IO.StreamWriter(ctrFile)
            swCtrFile.AutoFlush = True
            'headerfile name
            swCtrFile.WriteLine("LEheader.inp")
            'calibration file name
            swCtrFile.WriteLine("LEcalib.inp")
            'estimation file name
            swCtrFile.WriteLine("LEest.inp")
            swCtrFile.Flush()
            swCtrFile.Close()

            'WRITES HEADER FILE
            Dim swHead As IO.StreamWriter = New IO.StreamWriter(headFile)
            ' Title line, then the option records with their values in the first columns. The text
            ' after "|" is annotation.
            swHead.WriteLine("LOADEST For " & ModelVar)
            swHead.WriteLine("1             |     PRTOPT (col.1-5)")
            swHead.WriteLine("3             |     SEOPT (col.1-5)")
            swHead.WriteLine("3             |     LDOPT (col. 1-5)")
            swHead.WriteLine("")
            'model number
            swHead.WriteLine("###########################################################")
            swHead.WriteLine("#")
            swHead.WriteLine("# model number, MODNO(col.1-5)")
            swHead.WriteLine("#")
            swHead.WriteLine("##################Record 07################################")
            swHead.WriteLine("0")
            'number of constituents
            swHead.WriteLine("###########################################################")
            swHead.WriteLine("#")
            swHead.WriteLine("# number Of constituents, NCONST(col.1-5)")
            swHead.WriteLine("#")
            swHead.WriteLine("##################Record 12################################")
            swHead.WriteLine("1")
            'unit flag and constituent names
            swHead.WriteLine("###########################################################")
            swHead.WriteLine("#")
            swHead.WriteLine("#  Unit flags And constituent names")
            swHead.WriteLine("#")
            swHead.WriteLine("#  For I = 1, NCONST, UnitCOnc=1(mg/l),2(ug/l)")
            swHead.WriteLine("#  loadflag = 1(kg/d), 2(g/d), 3(lb/d)")
            swHead.WriteLine("#                                            Unit Flags")
            swHead.WriteLine("#CNAME                                       Conc Load")
            swHead.WriteLine("#                                            |    |")
            swHead.WriteLine("###########################################################")
            ' Constituent name followed by the unit flags. Going by the legend written just above,
            ' 1 selects mg/l concentration and 3 selects lb/d load.
            swHead.WriteLine(ModelVar & "                                        1    3")
            swHead.Flush()
            swHead.Close()
            'WRITES CALIBRATION FILE
            Dim swCalib As IO.StreamWriter = New IO.StreamWriter(calibFile)
            swCalib.WriteLine("#LOADEST Calibration File (free format)")
            swCalib.WriteLine("#CDate          CTIME   CFLOW   tn")
            swCalib.WriteLine("########################################################")
            Dim thisdate As Date
            Dim yr As String = "1900"
            Dim mn As String = "01"
            Dim dy As String = "01"
            Dim fval As Double = 0.0
            Dim wqval As Double = 0.0
            ' One calibration row per table row that has both an observed value and a gage flow.
            ' For example, a row dated 2005-03-07 with flow 12.5 and observed 0.8 becomes
            ' "20050307<tab>1200<tab>12.5<tab>0.8", with every sample set to 1200. If ModelVar is
            ' not a column, IndexOf gives -1 and index -2 throws, which ends in the Catch with
            ' False.
            For Each dr As DataRow In LSPCTable.Rows
                ' The observed column sits just before its model column (CreateWQMapping). A day
                ' without gage flow is left out.
                If Not String.IsNullOrEmpty(dr(LSPCTable.Columns.IndexOf(ModelVar) - 1).ToString) AndAlso Not String.IsNullOrEmpty(dr("USGSFlow").ToString) Then
                    ' Date and USGSFlow are assigned from Object through implicit conversion; a
                    ' value that doesn't convert throws into the Catch.
                    thisdate = dr("Date")
                    yr = thisdate.Year.ToString("0000")
                    mn = thisdate.Month.ToString("00")
                    dy = thisdate.Day.ToString("00")
                    fval = dr("USGSFlow")
                    wqval = dr(LSPCTable.Columns.IndexOf(ModelVar) - 1)
                    swCalib.WriteLine(yr & mn & dy & Chr(9) & "1200" & Chr(9) & fval.ToString & Chr(9) & wqval.ToString)
                End If
            Next
            swCalib.Flush()
            swCalib.Close()

            'WRITES ESTIMATION FILE
            Dim swEst As IO.StreamWriter = New IO.StreamWriter(estFile)
            swEst.WriteLine("#LOADEST Calibration File (free format)")
            swEst.WriteLine("#CDate          CTIME   CFLOW   tn")
            swEst.WriteLine("########################################################")
            swEst.WriteLine("#  LOADEST Estimation File")
            swEst.WriteLine("#  Number Of observations per day, NOBSPD(col. 1-5)")
            swEst.WriteLine("1      ")
            swEst.WriteLine("# EDATE         ETIME   EFLOW")
            'dlyQ must be sorted in date ascending order
            For Each kvp As KeyValuePair(Of DateTime, String) In dlyQ
                thisdate = kvp.Key
                ' Both ends are inclusive. Days in dlyQ outside begDate..endDate are left out, so
                ' the estimation period can be shorter than the flow record.
                If thisdate >= begDate AndAlso thisdate <= endDate Then
                    yr = thisdate.Year.ToString("0000")
                    mn = thisdate.Month.ToString("00")
                    dy = thisdate.Day.ToString("00")
                    ' The string value converts implicitly to Double; a non-numeric flow throws
                    ' into the Catch and setup returns False.
                    fval = kvp.Value
                    swEst.WriteLine(yr & mn & dy & Chr(9) & "1200" & Chr(9) & fval.ToString)
                End If
            Next
            swEst.Flush()
            swEst.Close()
            swEst.Dispose()
            Return True

        Catch ex As Exception
            MessageBox.Show("Error In setting up LOADEST run!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the .ind file is missing. Otherwise it skips eight header lines and reads
    ''' each later line as a date in the first field and the estimate in the fourth. For example,
    ''' "20050307 1200 12.5 3.41 ..." adds 2005-03-07 → 3.41.
    ''' </summary>
    Public Function ReadLOADESTOutput() As Boolean
        Dim loadestFile As String = OutFile
        If Not IO.File.Exists(loadestFile) Then
            Return False
        End If

        Dim srOutput As IO.StreamReader = New IO.StreamReader(loadestFile)
        Dim strLine As String = ""
        Dim datestr As String = ""
        Dim tnLoad As Double = 0.0
        Dim header As Short
        Dim splitline As String()

        Dim year As String = ""
        Dim month As String = ""
        Dim day As String = ""
        Dim fulldate As DateTime

        Dim delim1(0) As String

        Try
            delim1(0) = " "

            ' The first eight lines are taken as header, whatever they hold.
            For header = 1 To 8
                strLine = srOutput.ReadLine
            Next header
            ' The body runs before the EndOfStream test. If the file ends right after the header,
            ' ReadLine returns Nothing, Split throws, and the method returns False.
            Do
                strLine = srOutput.ReadLine
                ' Splitting on single spaces with RemoveEmptyEntries treats runs of padding as one
                ' separator. The limit of 6 leaves everything after the fifth field in the last
                ' element.
                splitline = strLine.Split(delim1, 6, StringSplitOptions.RemoveEmptyEntries)
                year = splitline(0).Substring(0, 4)
                month = splitline(0).Substring(4, 2)
                day = splitline(0).Substring(6, 2)
                ' The first field must be yyyymmdd. A shorter token makes Substring throw, and a
                ' bad month or day makes the Date constructor throw.
                fulldate = New Date(Convert.ToInt32(year), Convert.ToInt32(month), Convert.ToInt32(day))
                'dlyWQ takes the estimated value as the day's value
                dlyWQ.Add(fulldate, splitline(3))
            Loop Until srOutput.EndOfStream

            srOutput.Close()
            srOutput.Dispose()
        Catch e As Exception
            MessageBox.Show("Error reading LOADEST output file " & OutFile & "!" & vbCrLf & vbCrLf & e.Message & vbCrLf & vbCrLf & e.StackTrace)
            srOutput.Close()
            srOutput.Dispose()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Writes a one-line batch file naming the executable, then starts loadest.exe itself through
    ''' the shell, minimized, in loadestDir.
    ''' </summary>
    Public Sub RunProcess()
        Dim batwriter As IO.StreamWriter = New IO.StreamWriter(batchFile)
        batwriter.WriteLine(Chr(34) & loadestExe & Chr(34))
        batwriter.Close()
        batwriter.Dispose()

        ' Run the program the BAT file names (a .bat runs only on Windows)
        Dim thisProcess As Process = New Process()
        thisProcess.StartInfo.WorkingDirectory = loadestDir
        thisProcess.StartInfo.FileName = loadestExe
        ' Shell execute lets WindowStyle and ErrorDialog take effect.
        thisProcess.StartInfo.UseShellExecute = True
        thisProcess.StartInfo.CreateNoWindow = False
        ' With shell execute and ErrorDialog set, a failure to start shows the system error dialog
        ' before Start throws. Nothing here catches that exception, so it leaves the constructor.
        thisProcess.StartInfo.ErrorDialog = True
        thisProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized

        thisProcess.Start()
        ' Blocks the calling thread until LOADEST exits, so the .ind file is complete before the
        ' constructor reads it.
        thisProcess.WaitForExit()
        thisProcess.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the live dictionary, not a copy. It is empty when the read failed before its first
    ''' data line.
    ''' </summary>
    Public ReadOnly Property DlyLoadest() As SortedDictionary(Of DateTime, Double)
        Get
            Return dlyWQ
        End Get
    End Property
End Class

''' <summary>
''' Holds settings and tables taken from an LSPC input file. Its fields are read back only through
''' the properties below.
''' </summary>
Public Class clsLSPCInput
    Private LSPCInputFile As String
    Private fCalib As Object
    Private LSPCBegDate As Date
    Private LSPCEndDate As Date
    Private LSPCOutDir As String
    Private LSPCMetDir As String
    Private NumBasins As Integer
    Private NumLanduse As Integer
    Private OutputType As String
    Private DOBODmodule As Integer = 0
    Private LanduseOutput As Integer = 0
    Private StreamOutput As Integer = 0
    Private lstBasins As New List(Of String)
    ''' <summary>
    ''' One dictionary per subbasin in file order, mapping land-use id to area.
    ''' </summary>
    Private lstLandAreas As New List(Of Dictionary(Of Integer, Single))
    Private dictLandArea As Dictionary(Of Integer, Single)
    Private dictWeather As New Dictionary(Of String, String)
    Private dictBasinAir As New Dictionary(Of String, String)
    Private dictLanduse As New Dictionary(Of Integer, String)
    Private isWithPS As Boolean
    ''' <summary>
    ''' _isValid is set to True only when parsing succeeds; a failed read leaves the caller's value
    ''' unchanged.
    ''' </summary>
    Friend Sub New(ByVal _LSPCInputFile As String, ByRef _fCalib As Object, ByRef _isValid As Boolean)
        LSPCInputFile = _LSPCInputFile
        fCalib = _fCalib
        If ReadLSPCInputFile() Then _isValid = True
    End Sub

    ''' <summary>
    ''' Each line is checked against the section headers; a match consumes the following line or
    ''' lines itself. The order in the file matters: the "nsws" section sets NumBasins and
    ''' NumLanduse. The subbasin, land-use and "c90" loops run zero times if those counts are still
    ''' 0. Tokens are split on spaces and tabs, and empty entries are dropped.
    ''' </summary>
    Private Function ReadLSPCInputFile() As Boolean
        Dim delimiter1(1) As Char
        delimiter1(0) = " "
        delimiter1(1) = Chr(9)
        Dim srLSPC As IO.StreamReader = New IO.StreamReader(LSPCInputFile)
        Dim strLine As String = ""

        Try
            Do
                strLine = srLSPC.ReadLine
                ' Reads weather rows up to the dashed separator, mapping the first token (file id)
                ' to the second (file name). A repeated id makes Add throw, and the method returns
                ' False.
                If strLine.Contains("c wfileid   wfilename   wparamnum   wparamid") Then
                    dictWeather.Clear()
                    Do
                        strLine = srLSPC.ReadLine
                        If Not strLine.Contains("c------------------------------------------------------") Then
                            Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                            dictWeather.Add(arrStr(0).Trim, arrStr(1).Trim)
                            arrStr = Nothing
                        End If
                    Loop Until strLine.Contains("c------------------------------------------------------")

                ElseIf strLine.Contains("c30 output file path") Then
                    ' The line after the header gives the output folder as its first token and the
                    ' weather folder as its second.
                    strLine = srLSPC.ReadLine
                    Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                    LSPCOutDir = arrStr(0)
                    LSPCMetDir = arrStr(1)
                    arrStr = Nothing

                ElseIf strLine.Contains("c nsws   nrch    nrgroup    nlgroup    nlandp") Then
                    strLine = srLSPC.ReadLine
                    Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                    ' The first and fifth tokens are converted implicitly to Integer. They become
                    ' the row counts for the later subbasin, land-use and land-area sections.
                    NumBasins = arrStr(0) 'maxreaches in lspc.inp
                    NumLanduse = arrStr(4) 'maxlanduse in lspc.inp
                    arrStr = Nothing

                ElseIf strLine.Contains("c snowfg  pwatfg  sedfg  pqalfg  tempfg") Then
                    strLine = srLSPC.ReadLine
                    Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                    ' Only a sixth token equal to 1 turns DOBODmodule on; otherwise it stays 0.
                    If CInt(arrStr(5)) = 1 Then DOBODmodule = 1

                ElseIf strLine.Contains("c Standard  Snow  Hydrology  Sediment") Then
                    strLine = srLSPC.ReadLine
                    Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                    ' OutputType is set only when the first token is 1; otherwise it stays
                    ' Nothing. The eighth and ninth tokens give the land-use and stream output
                    ' types.
                    If CInt(arrStr(0)) = 1 Then
                        OutputType = "Standard"
                    End If
                    LanduseOutput = arrStr(7)
                    StreamOutput = arrStr(8)
                    arrStr = Nothing

                ElseIf strLine.Contains("c mstart   mend    deltm mostart    moend   optlevel") Then
                    strLine = srLSPC.ReadLine
                    Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                    ' The fourth and fifth tokens are parsed with CDate. Going through
                    ' ToShortDateString keeps only the calendar date and drops any time part.
                    LSPCBegDate = CDate(arrStr(3)).ToShortDateString
                    LSPCEndDate = CDate(arrStr(4)).ToShortDateString
                    arrStr = Nothing

                ElseIf strLine.Contains("c subbasin   defid   nwst  wst1   wt1   wst2   wt2") Then
                    lstBasins.Clear()
                    dictBasinAir.Clear()
                    ' Reads exactly NumBasins rows after the header, with no check for a separator
                    ' line. Each subbasin id maps to its fourth token, the wst1 column.
                    For i As Integer = 1 To NumBasins
                        strLine = srLSPC.ReadLine
                        Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                        lstBasins.Add(arrStr(0))
                        dictBasinAir.Add(arrStr(0).Trim, arrStr(3).Trim)
                        arrStr = Nothing
                    Next

                ElseIf strLine.Contains("c deluid  deluname  premult  petmult") Then
                    dictLanduse.Clear()
                    For i As Integer = 1 To NumLanduse
                        strLine = srLSPC.ReadLine
                        Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                        ' The first token becomes the Integer key through implicit conversion; the
                        ' second is the land-use name.
                        dictLanduse.Add(arrStr(0), arrStr(1).Trim)
                        arrStr = Nothing
                    Next

                ElseIf strLine.Contains("c90  land use") Then
                    ' Skips 11 lines after the header. It then reads NumBasins × NumLanduse rows,
                    ' basin by basin. Each basin gets its own dictionary of land-use id (second
                    ' token) to area (fifth token). lstLandAreas is not cleared, so a second such
                    ' section would append to it.
                    For i As Integer = 1 To 11
                        strLine = srLSPC.ReadLine
                    Next
                    For i As Integer = 1 To NumBasins
                        dictLandArea = New Dictionary(Of Integer, Single)
                        For j As Integer = 1 To NumLanduse
                            strLine = srLSPC.ReadLine
                            Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                            dictLandArea.Add(arrStr(1), arrStr(4).Trim)
                            arrStr = Nothing
                        Next
                        lstLandAreas.Add(dictLandArea)
                        dictLandArea = Nothing
                    Next

                ElseIf strLine.Contains("c420 general point source") Then
                    ' Skips five lines after the header. A positive count in the first token of
                    ' the sixth line marks the model as having point sources.
                    For i As Integer = 1 To 5
                        strLine = srLSPC.ReadLine
                    Next
                    strLine = srLSPC.ReadLine
                    Dim arrStr() As String = strLine.Split(delimiter1, StringSplitOptions.RemoveEmptyEntries)
                    If CInt(arrStr(0)) > 0 Then
                        isWithPS = True
                    Else
                        isWithPS = False
                    End If
                    Debug.WriteLine("WithPS in readinput file " & arrStr(0) & ", " & isWithPS.ToString)

                End If

            Loop Until srLSPC.EndOfStream

            ' Reached only when every section parsed; the Catch path returns False without closing
            ' the reader.
            srLSPC.Close()
            srLSPC.Dispose()
            Return True
        Catch e As Exception
            MessageBox.Show("Error reading LSPC inputfile..." & vbCrLf & e.Message & vbCrLf & e.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The collection properties below return the live objects, so changes made by callers show up
    ''' in this instance.
    ''' </summary>
    Public ReadOnly Property WithPS() As Boolean
        Get
            Return isWithPS
        End Get
    End Property
    Public ReadOnly Property LSPCFromDate() As Date
        Get
            Return LSPCBegDate
        End Get
    End Property
    Public ReadOnly Property LSPCToDate() As Date
        Get
            Return LSPCEndDate
        End Get
    End Property
    Public ReadOnly Property LSPCOutFolder() As String
        Get
            Return LSPCOutDir
        End Get
    End Property
    Public ReadOnly Property LSPCMetFolder() As String
        Get
            Return LSPCMetDir
        End Get
    End Property
    Public ReadOnly Property LSPCBasins() As List(Of String)
        Get
            Return lstBasins
        End Get
    End Property
    Public ReadOnly Property LSPCOutput() As String
        Get
            Return OutputType
        End Get
    End Property
    Public ReadOnly Property DOBODOption() As Integer
        Get
            Return DOBODmodule
        End Get
    End Property
    Public ReadOnly Property LanduseOutType() As Integer
        Get
            Return LanduseOutput
        End Get
    End Property
    Public ReadOnly Property StreamOutType() As Integer
        Get
            Return StreamOutput
        End Get
    End Property
    Public ReadOnly Property DictAirFile() As Dictionary(Of String, String)
        Get
            Return dictWeather
        End Get
    End Property
    Public ReadOnly Property DictSubbasinAir() As Dictionary(Of String, String)
        Get
            Return dictBasinAir
        End Get
    End Property
    Public ReadOnly Property DictLanduseMap() As Dictionary(Of Integer, String)
        Get
            Return dictLanduse
        End Get
    End Property
    Public ReadOnly Property LanduseAreas() As List(Of Dictionary(Of Integer, Single))
        Get
            Return lstLandAreas
        End Get
    End Property
End Class
''' <summary>
''' One day's record with three concentrations, three loads, temperature and dissolved oxygen, all
''' kept as strings.
''' </summary>
Friend Class clsLSPCWQ
    Friend WQDate As DateTime
    Friend CONC1 As String
    Friend CONC2 As String
    Friend CONC3 As String
    Friend POQUAL1 As String
    Friend POQUAL2 As String
    Friend POQUAL3 As String
    Friend TEMP As String
    Friend DOX As String

    ''' <summary>
    ''' The arguments come in load, concentration, TMP, DOX order. CONC1..3 receive the
    ''' concentrations (_BOD, _TN, _TP) and POQUAL1..3 the matching loads, so swapping arguments
    ''' swaps the fields silently.
    ''' </summary>
    Public Sub New(ByVal _Date As DateTime, ByVal _BODLOAD As String, ByVal _TNLOAD As String, ByVal _TPLOAD As String, _
                   ByVal _BOD As String, ByVal _TN As String, ByVal _TP As String, ByVal _TMP As String, ByVal _DOX As String)
        WQDate = _Date
        CONC1 = _BOD
        CONC2 = _TN
        CONC3 = _TP
        POQUAL1 = _BODLOAD
        POQUAL2 = _TNLOAD
        POQUAL3 = _TPLOAD
        TEMP = _TMP
        DOX = _DOX
    End Sub
End Class
