' Converts weather data sets held in a WDM file into fixed-width text files, one per entry in a
' comma-separated list file, by running the executable at HSPFPath once per entry. The constructor
' copies the WDM into a cache folder under the startup path. ReadDSNFile then fills dictAir and
' the year range. ProcessAirFiles, for each output file, writes a UCI deck, runs the executable
' through a batch file and waits, and rewrites the resulting PLTGEN output with reformatted value
' columns into the target file. Because these steps share the cache paths, the years and dictAir
' as fields, ReadDSNFile must run before ProcessAirFiles, and keys whose conversion throws are
' reported back in the caller's error list.
Option Explicit On
Imports System.IO
Imports Microsoft.Win32

Public Class clsWDMAir

    Private WeaDir As String
    Private WDMFile As String
    Private appPath As String
    Private cachePath As String
    Private airFile As String
    Private weaFile As String
    Private batchFile As String
    Private uciFile As String
    Private begDate As Date
    Private endDate As Date
    Private BegYear As String
    Private EndYear As String
    Private dsn As String
    Private HSPFPath As String
    Private tmpWDM As String
    Private HSPFexe As String
    ''' <summary>
    ''' Maps each output file path to its data set numbers as text, in the order given on its line
    ''' of the list file; being sorted, the files are processed in key order, not file order.
    ''' </summary>
    Private dictAir As SortedDictionary(Of String, List(Of String))
    Private lstDSN As List(Of String)
    Private dsnFile As String
    Private numAir As Integer
    ''' <summary>
    ''' Replaced in the constructor by the caller's own list object, so keys added in
    ''' ProcessAirFiles reach the caller without a return value.
    ''' </summary>
    Private lstErrWriteAir As New List(Of String)

    Public Sub New(ByVal _dsnFile As String, ByRef _weaDir As String, ByRef _WDMFile As String, _
                   ByRef _lstErrWriteAir As List(Of String))

        WeaDir = _weaDir
        WDMFile = _WDMFile
        dsnFile = _dsnFile
        ' The caller's list object itself is kept, so the Clear in ProcessAirFiles also empties
        ' the caller's list before failures are added.
        lstErrWriteAir = _lstErrWriteAir

        ' All intermediate files live below the application's startup folder, which must therefore
        ' be writable; the folder is created on first use.
        cachePath = System.Windows.Forms.Application.StartupPath & "\Plugins\LSPC\cache"
        If Not My.Computer.FileSystem.DirectoryExists(cachePath) Then
            My.Computer.FileSystem.CreateDirectory(cachePath)
        End If

        Debug.WriteLine("Cache path  = " & cachePath)

        tmpWDM = System.IO.Path.Combine(cachePath, "tmp.wdm")
        ' The old copy is deleted first because CopyFile without overwrite throws when the target
        ' exists; the deck points the run at this copy, not at the source WDM.
        If My.Computer.FileSystem.FileExists(tmpWDM) Then
            System.IO.File.Delete(tmpWDM)
        End If
        ' The copy comes from the constructor argument and is taken before ReadDSNFile replaces
        ' WDMFile with the first field of the list file.
        My.Computer.FileSystem.CopyFile(WDMFile, tmpWDM)

        batchFile = System.IO.Path.Combine(cachePath, "wdm.bat")
        uciFile = System.IO.Path.Combine(cachePath, "wdm.uci")
        airFile = System.IO.Path.Combine(cachePath, "wdm.air")

        HSPFPath = String.Empty

        Dim appPath = System.Windows.Forms.Application.StartupPath
        HSPFPath = System.IO.Path.Combine(appPath, "Plugins\LSPC\WinHspfLt.exe")

        Debug.WriteLine("hspfpath=" & HSPFPath)

        HSPFexe = HSPFPath

        ' ReadDSNFile has to come first because it fills dictAir and the years that the later
        ' steps read. On the early exit below, tmp.wdm stays in the cache until the next instance
        ' deletes it before copying.
        If System.IO.File.Exists(HSPFPath) Then
            ReadDSNFile(dsnFile)
            ProcessAirFiles()
        Else
            System.Windows.Forms.MessageBox.Show("Can't find WinHSPFlt!")
            Exit Sub
        End If

        ' Exceptions from ReadDSNFile (missing file, bad count, repeated name) are not caught
        ' here, so they leave the constructor and skip this cleanup.
        If My.Computer.FileSystem.FileExists(tmpWDM) Then
            System.IO.File.Delete(tmpWDM)
        End If

    End Sub

    Public Sub ProcessAirFiles()

        ' Clearing first means the list holds only the failures of this run.
        lstErrWriteAir.Clear()

        For Each kvp As KeyValuePair(Of String, List(Of String)) In dictAir
            Dim key As String = kvp.Key
            Dim lst As New List(Of String)
            ' TryGetValue replaces lst with the dictionary's own list, equal to kvp.Value, so the
            ' new list made above is discarded.
            dictAir.TryGetValue(key, lst)
            Try
                WriteUCIFile(key, lst)
                ' The previous output is removed before the run so that, if the executable writes
                ' nothing, ReadAllLines in ReWriteAirFile throws FileNotFoundException instead of
                ' converting the last key's data.
                If System.IO.File.Exists(airFile) Then
                    System.IO.File.Delete(airFile)
                End If
                RunProcess()
                ' The existing target is deleted before it is rewritten; if ReWriteAirFile then
                ' throws, the target is left missing or partly written.
                If System.IO.File.Exists(key) Then
                    System.IO.File.Delete(key)
                End If
                ' ReWriteAirFile writes to this field, so it must be set right before that call.
                weaFile = key
                ReWriteAirFile()
            Catch ex As Exception
                lstErrWriteAir.Add(key)
                System.Windows.Forms.MessageBox.Show("Error writing " & key & ". Please check dates of weather series!" & vbCrLf & vbCrLf & ex.Message)
            End Try
            lst = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Copies airFile into weaFile: the first 25 lines pass through unchanged as the header, and
    ''' each later line keeps its first 22 characters while its seven 14-character value fields are
    ''' reparsed and reformatted.
    ''' </summary>
    Private Sub ReWriteAirFile()

        Dim lines() As String = System.IO.File.ReadAllLines(airFile)
        Dim app As String = String.Empty
        Dim line As String = String.Empty
        Dim num As Single = 0.0

        Using sw As New IO.StreamWriter(weaFile)
            Dim numLines As Integer = lines.Count
            For i As Integer = 1 To numLines
                If i < 26 Then
                    sw.WriteLine(lines.ElementAt(i - 1))
                End If
                If i > 25 Then
                    Dim airLine As New System.Text.StringBuilder
                    line = lines.ElementAt(i - 1)
                    ' The six pieces of widths 6, 4, 3, 3, 3 and 3 are appended unchanged, so
                    ' together they reproduce characters 0 to 21; a line shorter than 120
                    ' characters makes a later Substring throw, which ProcessAirFiles catches.
                    app = line.Substring(0, 6)
                    airLine.Append(app)
                    app = line.Substring(6, 4)
                    airLine.Append(app)
                    app = line.Substring(10, 3)
                    airLine.Append(app)
                    app = line.Substring(13, 3)
                    airLine.Append(app)
                    app = line.Substring(16, 3)
                    airLine.Append(app)
                    app = line.Substring(19, 3)
                    airLine.Append(app)

                    ' Each field becomes a Single by implicit conversion under the current
                    ' culture, so blank or non-numeric text throws InvalidCastException. Fields
                    ' start at 22 and step by 14 up to 106, in the order of PLTGEN inputs 1 to 7
                    ' in the deck: PREC, PEVT, ATEM, WIND, SOLR, DEWP, CLOU.
                    num = line.Substring(22, 14)
                    ' Each value is preceded by two spaces and gets a fixed number of decimals per
                    ' column; for example 0.1 prints here as "0.10000" and in the next column as
                    ' "0.100000".
                    airLine.Append("  " & num.ToString("0.00000"))
                    num = line.Substring(36, 14)
                    airLine.Append("  " & num.ToString("0.000000"))
                    num = line.Substring(50, 14)
                    airLine.Append("  " & num.ToString("##0.00"))
                    num = line.Substring(64, 14)
                    airLine.Append("  " & num.ToString("##0.00"))
                    num = line.Substring(78, 14)
                    airLine.Append("  " & num.ToString("##0.00000"))
                    num = line.Substring(92, 14)
                    airLine.Append("  " & num.ToString("##0.00"))
                    num = line.Substring(106, 14)
                    ' "###.00" has no zero placeholder before the point, so 0.5 prints as ".50"
                    ' here but as "0.50" with "##0.00" above, while 75 prints as "75.00" in both.
                    airLine.Append("  " & num.ToString("###.00"))
                    sw.WriteLine(airLine.ToString)
                    airLine = Nothing
                End If
            Next
        End Using

    End Sub

    ''' <summary>
    ''' Writes a fixed deck to uciFile: seven COPY operations read the listed data sets from
    ''' tmp.wdm, and PLTGEN writes their means as seven columns into airFile on unit 30; lstDSN here
    ''' is the parameter, which hides the field of the same name.
    ''' </summary>
    Private Sub WriteUCIFile(ByVal airf As String, ByRef lstDSN As List(Of String))

        Dim app As String = String.Empty
        Dim line As String = String.Empty
        Dim num As Integer = 0

        Using sw As New IO.StreamWriter(uciFile)
            sw.WriteLine("RUN")
            sw.WriteLine(" ")
            sw.WriteLine("GLOBAL")
            sw.WriteLine("  test run")
            ' Only the years of the DSN file's begin and end dates are written, so the simulation
            ' runs from the start of the begin year to the end of the end year.
            app = "  START       " & BegYear.Trim & "              END    " & EndYear.Trim
            sw.WriteLine(app)
            sw.WriteLine("  RUN INTERP OUTPUT LEVEL    4")
            sw.WriteLine("  RESUME     0 RUN     1                   UNIT SYSTEM     1")
            sw.WriteLine("END GLOBAL")
            sw.WriteLine(" ")
            sw.WriteLine("FILES")
            sw.WriteLine("<FILE>  <UN#>***<----FILE NAME------------------------------------------------->")
            ' tmpWDM and airFile are written as absolute paths, while wdm.ech is relative and so
            ' lands in the working directory of the run, which RunProcess does not set.
            sw.WriteLine("WDM        21   " & tmpWDM)
            sw.WriteLine("MESSU      22   wdm.ech")
            sw.WriteLine("           30   " & airFile)
            sw.WriteLine("END FILES")
            sw.WriteLine(" ")
            sw.WriteLine("OPN SEQUENCE")
            ' The whole group runs at a one-hour step, the interval at which the COPY operations
            ' pass values on to PLTGEN.
            sw.WriteLine("    INGRP              INDELT 01: 00")
            sw.WriteLine("      COPY         1")
            sw.WriteLine("      COPY         2")
            sw.WriteLine("      COPY         3")
            sw.WriteLine("      COPY         4")
            sw.WriteLine("      COPY         5")
            sw.WriteLine("      COPY         6")
            sw.WriteLine("      COPY         7")
            sw.WriteLine("      PLTGEN       1")
            sw.WriteLine("    END INGRP")
            sw.WriteLine("END OPN SEQUENCE")
            sw.WriteLine(" ")
            sw.WriteLine("COPY")
            sw.WriteLine("  TIMESERIES")
            sw.WriteLine("    # -  #  NPT  NMN ***")
            sw.WriteLine("    1              1")
            sw.WriteLine("    2              1")
            sw.WriteLine("    3              1")
            sw.WriteLine("    4              1")
            sw.WriteLine("    5              1")
            sw.WriteLine("    6              1")
            sw.WriteLine("    7              1")
            sw.WriteLine("  END TIMESERIES")
            sw.WriteLine("END COPY")
            sw.WriteLine(" ")
            sw.WriteLine("PLTGEN")
            sw.WriteLine("  PLOTINFO")
            sw.WriteLine("    # -  # FILE  NPT  NMN LABL  PYR PIVL ***")
            ' Unit 30 must match the unit given to airFile under FILES, and 7 is the number of
            ' mean inputs, one per COPY operation.
            sw.WriteLine("    1        30         7              1")
            sw.WriteLine("  END PLOTINFO")
            sw.WriteLine(" ")
            sw.WriteLine("  GEN-LABELS")
            sw.WriteLine("    # -  #<----------------Title----------------->   ***")
            sw.WriteLine("    1     1")
            sw.WriteLine("  END GEN-LABELS")
            sw.WriteLine(" ")
            sw.WriteLine("  SCALING")
            sw.WriteLine("    # -  #      YMIN      YMAX     IVLIN ***")
            sw.WriteLine("    1             0.     1000.       20.")
            sw.WriteLine("  END SCALING")
            sw.WriteLine(" ")
            sw.WriteLine("  CURV-DATA         (first curve)")
            sw.WriteLine("              <-Curve label--> Line Intg  Col Tran ***")
            sw.WriteLine("    # -  #                     type  eqv code code ***")
            ' The seven curves follow the same order as EXT SOURCES and NETWORK below, because
            ' PLTGEN input n becomes column n of airFile and ReWriteAirFile formats by column
            ' position.
            sw.WriteLine("    1         PRECIPI IN               4    1 AVER")
            sw.WriteLine("  END CURV-DATA")
            sw.WriteLine(" ")
            sw.WriteLine("  CURV-DATA         (second curve)")
            sw.WriteLine("              <-Curve label--> Line Intg  Col Tran ***")
            sw.WriteLine("    # -  #                     type  eqv code code ***")
            sw.WriteLine("    1         POT ET, IN               4    1 AVER")
            sw.WriteLine("  END CURV-DATA")
            sw.WriteLine(" ")
            sw.WriteLine("  CURV-DATA         (third curve)")
            sw.WriteLine("              <-Curve label--> Line Intg  Col Tran ***")
            sw.WriteLine("    # -  #                     type  eqv code code ***")
            sw.WriteLine("    1         AIR TEMP, DEG F          4    1 AVER")
            sw.WriteLine("  END CURV-DATA")
            sw.WriteLine(" ")
            sw.WriteLine("  CURV-DATA         (fourth curve)")
            sw.WriteLine("              <-Curve label--> Line Intg  Col Tran ***")
            sw.WriteLine("    # -  #                     type  eqv code code ***")
            sw.WriteLine("    1         WIND SPEED,MI            4    1 AVER")
            sw.WriteLine("  END CURV-DATA")
            sw.WriteLine(" ")
            sw.WriteLine("  CURV-DATA         (fifth curve)")
            sw.WriteLine("              <-Curve label--> Line Intg  Col Tran ***")
            sw.WriteLine("    # -  #                     type  eqv code code ***")
            sw.WriteLine("    1         SOLAR RAD,LY             4    1 AVER")
            sw.WriteLine("  END CURV-DATA")
            sw.WriteLine(" ")
            sw.WriteLine("  CURV-DATA         (sixth curve)")
            sw.WriteLine("              <-Curve label--> Line Intg  Col Tran ***")
            sw.WriteLine("    # -  #                     type  eqv code code ***")
            sw.WriteLine("    1         DEW POINT, DEG F         4    1 AVER")
            sw.WriteLine("  END CURV-DATA")
            sw.WriteLine(" ")
            sw.WriteLine("  CURV-DATA         (seventh curve)")
            sw.WriteLine("              <-Curve label--> Line Intg  Col Tran ***")
            sw.WriteLine("    # -  #                     type  eqv code code ***")
            sw.WriteLine("    1         CLOUD COVER              4    1 AVER")
            sw.WriteLine("  END CURV-DATA")
            sw.WriteLine(" ")
            sw.WriteLine("END PLTGEN")
            sw.WriteLine(" ")
            sw.WriteLine("EXT SOURCES")
            sw.WriteLine("<-Volume-> <Member> SsysSgap<--Mult-->Tran <-Target vols> <-Grp> <-Member->  ***")
            sw.WriteLine("<Name>   # <Name> # tem strg<-factor->strg <Name>   #   #        <Name> # #  ***")


            ' Data set numbers are padded to three digits, so 7 becomes "007" and 45 becomes
            ' "045", while 100 and above are right-aligned in the four-column number field, so
            ' 1000 fills it. lstDSN needs at least seven entries that CInt can read, in the order
            ' PREC, PEVT, ATEM, WIND, SOLR, DEWP, CLOU, which matches COPY operations 1 to 7.
            If CInt(lstDSN(0).ToString) < 10 Then
                ' The two low branches append the entry's own text, so it must be bare digits: "7"
                ' gives "WDM    007", while " 7" would give "WDM    00 7". Text CInt cannot read
                ' throws InvalidCastException and a short list throws ArgumentOutOfRangeException,
                ' both caught in ProcessAirFiles.
                app = "WDM    " & "00" & lstDSN(0).ToString
            ElseIf CInt(lstDSN(0).ToString) < 100 Then
                app = "WDM    " & "0" & lstDSN(0).ToString
            Else
                app = "WDM   " & CInt(lstDSN(0).ToString).ToString.PadLeft(4)
            End If
            sw.WriteLine(app & " PREC     ENGLZERO          SAME COPY     1     INPUT  MEAN")

            If CInt(lstDSN(1).ToString) < 10 Then
                app = "WDM    " & "00" & lstDSN(1).ToString
            ElseIf CInt(lstDSN(1).ToString) < 100 Then
                app = "WDM    " & "0" & lstDSN(1).ToString
            Else
                app = "WDM   " & CInt(lstDSN(1).ToString).ToString.PadLeft(4)
            End If
            sw.WriteLine(app & " PEVT     ENGLZERO          SAME COPY     2     INPUT  MEAN")

            If CInt(lstDSN(2).ToString) < 10 Then
                app = "WDM    " & "00" & lstDSN(2).ToString
            ElseIf CInt(lstDSN(2).ToString) < 100 Then
                app = "WDM    " & "0" & lstDSN(2).ToString
            Else
                app = "WDM   " & CInt(lstDSN(2).ToString).ToString.PadLeft(4)
            End If
            sw.WriteLine(app & " ATEM     ENGLZERO          SAME COPY     3     INPUT  MEAN")

            If CInt(lstDSN(3).ToString) < 10 Then
                app = "WDM    " & "00" & lstDSN(3).ToString
            ElseIf CInt(lstDSN(3).ToString) < 100 Then
                app = "WDM    " & "0" & lstDSN(3).ToString
            Else
                app = "WDM   " & CInt(lstDSN(3).ToString).ToString.PadLeft(4)
            End If
            sw.WriteLine(app & " WIND     ENGLZERO          SAME COPY     4     INPUT  MEAN")

            If CInt(lstDSN(4).ToString) < 10 Then
                app = "WDM    " & "00" & lstDSN(4).ToString
            ElseIf CInt(lstDSN(4).ToString) < 100 Then
                app = "WDM    " & "0" & lstDSN(4).ToString
            Else
                app = "WDM   " & CInt(lstDSN(4).ToString).ToString.PadLeft(4)
            End If
            sw.WriteLine(app & " SOLR     ENGLZERO          SAME COPY     5     INPUT  MEAN")

            If CInt(lstDSN(5).ToString) < 10 Then
                app = "WDM    " & "00" & lstDSN(5).ToString
            ElseIf CInt(lstDSN(5).ToString) < 100 Then
                app = "WDM    " & "0" & lstDSN(5).ToString
            Else
                app = "WDM   " & CInt(lstDSN(5).ToString).ToString.PadLeft(4)
            End If
            sw.WriteLine(app & " DEWP     ENGLZERO          SAME COPY     6     INPUT  MEAN")

            If CInt(lstDSN(6).ToString) < 10 Then
                app = "WDM    " & "00" & lstDSN(6).ToString
            ElseIf CInt(lstDSN(6).ToString) < 100 Then
                app = "WDM    " & "0" & lstDSN(6).ToString
            Else
                app = "WDM   " & CInt(lstDSN(6).ToString).ToString.PadLeft(4)
            End If
            sw.WriteLine(app & " CLOU     ENGLZERO          SAME COPY     7     INPUT  MEAN")

            sw.WriteLine("END EXT SOURCES")
            sw.WriteLine(" ")
            sw.WriteLine("NETWORK")
            sw.WriteLine("<-Volume-> <-Grp> <-Member-><--Mult-->Tran <-Target vols> <-Grp> <-Member->  ***")
            sw.WriteLine("<Name>   #        <Name> # #<-factor->strg <Name>   #   #        <Name> # #  ***")
            ' COPY n OUTPUT MEAN feeds PLTGEN INPUT MEAN n with a factor of 1, so values reach
            ' airFile unscaled and in data set order.
            sw.WriteLine("COPY     1 OUTPUT MEAN   1         1.      PLTGEN   1     INPUT  MEAN   1")
            sw.WriteLine("COPY     2 OUTPUT MEAN   1         1.      PLTGEN   1     INPUT  MEAN   2")
            sw.WriteLine("COPY     3 OUTPUT MEAN   1         1.      PLTGEN   1     INPUT  MEAN   3")
            sw.WriteLine("COPY     4 OUTPUT MEAN   1         1.      PLTGEN   1     INPUT  MEAN   4")
            sw.WriteLine("COPY     5 OUTPUT MEAN   1         1.      PLTGEN   1     INPUT  MEAN   5")
            sw.WriteLine("COPY     6 OUTPUT MEAN   1         1.      PLTGEN   1     INPUT  MEAN   6")
            sw.WriteLine("COPY     7 OUTPUT MEAN   1         1.      PLTGEN   1     INPUT  MEAN   7")
            sw.WriteLine("END NETWORK")
            sw.WriteLine(" ")
            sw.WriteLine("END RUN")
        End Using

    End Sub

    ''' <summary>
    ''' Writes a one-line batch file that calls the executable on the deck, starts it and blocks
    ''' until it exits, so ReWriteAirFile reads airFile only after the run has finished. The exit
    ''' code is not read, so a failed run shows up only as a missing or short airFile.
    ''' </summary>
    Private Sub RunProcess()

        ' The executable and deck paths are each quoted and joined with one space.
        Using sw As New StreamWriter(batchFile)
            ' Each path is wrapped in quotes so that paths with spaces, such as a startup folder
            ' under "Program Files", stay single arguments.
            sw.WriteLine("""" & HSPFexe & """ """ & uciFile & """")
        End Using

        Dim myProcess As New Process
        myProcess.StartInfo.FileName = batchFile
        ' Only Windows runs a batch file; elsewhere the one line it holds is started directly.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then myProcess.StartInfo.FileName = HSPFexe : myProcess.StartInfo.Arguments = """" & uciFile & """"
        ' With UseShellExecute set, CreateNoWindow has no effect, so the minimized style is what
        ' keeps the window small; a failed start throws, and ProcessAirFiles catches it for the
        ' current key.
        myProcess.StartInfo.UseShellExecute = True
        myProcess.StartInfo.CreateNoWindow = True
        myProcess.StartInfo.ErrorDialog = True
        myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized

        myProcess.Start()
        myProcess.WaitForExit()
        myProcess.Dispose()

    End Sub

    ''' <summary>
    ''' Looks under the current user's SOFTWARE key for a subkey whose name contains "VB and VBA
    ''' Program Settings", then under its HSPF subkey for one whose name contains "MessageMDB", and
    ''' hands back through BasinPath the folder part of that key's Path value. False comes back when
    ''' the HSPF subkey is absent or any registry step throws.
    ''' </summary>
    Private Function PathToBASIN(ByRef BasinPath As String) As Boolean

        Debug.WriteLine("Entering PathToBASIN!")

        Dim found As Boolean = False
        Try
            ' This local hides the appPath field; the key is opened read-only.
            Dim appPath As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", False)
            Dim appSubKeys As String() = appPath.GetSubKeyNames
            For Each s As String In appSubKeys
                If s.Contains("VB and VBA Program Settings") Then
                    found = True
                    Debug.WriteLine("VB and VBA Program Settings!")
                    Dim userProgramRoot As RegistryKey
                    userProgramRoot = appPath.OpenSubKey(s)
                    Dim userSubKeys As String()
                    userSubKeys = userProgramRoot.GetSubKeyNames
                    Dim HspfRoot As RegistryKey
                    HspfRoot = userProgramRoot.OpenSubKey("HSPF")
                    If HspfRoot IsNot Nothing Then
                        Dim HspfSubKey As String()
                        HspfSubKey = HspfRoot.GetSubKeyNames
                        Dim us As String
                        For Each us In HspfSubKey
                            Debug.WriteLine("user subkey =" & us)
                            If us.Contains("MessageMDB") Then
                                Dim KeyPath As RegistryKey
                                KeyPath = HspfRoot.OpenSubKey(us)
                                Dim myKeyPath As String
                                myKeyPath = KeyPath.GetValue("Path")
                                Debug.WriteLine("Path =" & myKeyPath)
                                Dim lc As Integer
                                ' Everything from "HspfMsg.mdb" on is cut, so X:\dir\HspfMsg.mdb
                                ' becomes X:\dir\ with its trailing separator. Without that name
                                ' IndexOf gives -1 and Substring throws, as does a missing Path
                                ' value, and the Catch turns either into a message and False.
                                lc = myKeyPath.IndexOf("HspfMsg.mdb")
                                myKeyPath = myKeyPath.Substring(0, lc)
                                BasinPath = myKeyPath
                                Debug.WriteLine("BasinPath =" & myKeyPath)
                                found = True
                                Return True
                            End If
                        Next
                    Else
                        found = False
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            Dim msg As String
            msg = "Error in checking Registry for path of BASINS!" & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            System.Windows.Forms.MessageBox.Show(msg)
            Return False
        End Try
        Return found
    End Function


    ''' <summary>
    ''' The first line must hold, comma-separated, the WDM file, the station count, the begin date
    ''' and the end date (MM/dd/yyyy, or bare years). The next numAir lines each hold an output
    ''' file name followed by its data set numbers.
    ''' </summary>
    Private Sub ReadDSNFile(ByVal dsnFile As String)

        Dim del As String() = {","}
        Dim lineread As String
        dictAir = New SortedDictionary(Of String, List(Of String))()

        Using sr As New IO.StreamReader(dsnFile)
            lineread = sr.ReadLine
            ' Empty fields are dropped, so "a.wdm,,3,..." shifts every later field down one index;
            ' fields are not trimmed.
            Dim readDSN As String() = lineread.Split(del, StringSplitOptions.RemoveEmptyEntries)
            ' The count is converted from text implicitly; a non-numeric value throws, and the
            ' exception leaves the constructor.
            numAir = readDSN(1)
            ' Right keeps the last four characters, so "01/01/1990" and "1990" both give "1990";
            ' the field must end in the year, since "1990 " would give "990 ".
            BegYear = Right(readDSN(2).ToString, 4)
            EndYear = Right(readDSN(3).ToString, 4)
            WDMFile = readDSN(0).ToString

            ' If fewer than numAir lines follow, ReadLine returns Nothing and Split throws
            ' NullReferenceException; a count of zero leaves dictAir empty, so ProcessAirFiles
            ' does nothing.
            For i = 1 To numAir
                lstDSN = New List(Of String)
                lineread = sr.ReadLine
                readDSN = lineread.Split(del, StringSplitOptions.RemoveEmptyEntries)
                ' j starts at 1 to skip the file name; a line holding only a name gives an empty
                ' list, which makes the deck step throw when it reads lstDSN(0).
                For j = 1 To readDSN.Length - 1
                    lstDSN.Add(readDSN(j))
                Next

                'the key is the file name and the list contains the time series to be converted
                dictAir.Add(readDSN(0), lstDSN)
                ' Add above throws ArgumentException when a file name repeats. Only the field
                ' reference is cleared here; the dictionary keeps the list it was given.
                lstDSN = Nothing

            Next
        End Using


    End Sub

End Class
