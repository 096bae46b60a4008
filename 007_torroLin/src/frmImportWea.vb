' Builds hourly meteorological air files for the watershed model from seven tab-delimited weather
' time-series files, one per variable. The user accepts or picks the seven source paths, then Read
' loads each source into its own DataTable that holds only the station columns the air file names
' call for. Write or View then joins those tables on their DateTime text and writes one air file
' per name in lstAirFiles. Each air file name carries its seven station ids, and the same
' name-part positions choose both which columns to load and which to pick when writing. Read must
' therefore finish before Write or View.
Imports System.IO
Public Class frmImportWea
    ''' <summary>
    ''' Selects compare against these values. They do not follow the cboStations item order, where
    ''' Potential ET is item 1 and Temperature is item 2.
    ''' </summary>
    Enum enumMetVar
        PREC = 0
        ATEM = 1
        PEVT = 2
        SOLR = 3
        CLOU = 4
        WIND = 5
        DEWP = 6
    End Enum

    ''' <summary>
    ''' Bare air file names. They supply the station ids for every variable and are joined to
    ''' WeatherFolder when written.
    ''' </summary>
    Private lstAirFiles As List(Of String)
    Private WeatherFolder As String
    Private WeatherFile As String
    ''' <summary>
    ''' Station ids from the most recent LOCATION header line. ReadWeatherFile overwrites this
    ''' shared list for each file it reads.
    ''' </summary>
    Private Stations As New List(Of String)

    Private FrmMain As frmLSPCBasins
    ''' <summary>
    ''' Each table is set only when ReadWeatherFile finishes for that variable. GenerateAirFile
    ''' needs all seven set.
    ''' </summary>
    Private tblPREC As DataTable
    Private tblATEM As DataTable
    Private tblPEVT As DataTable
    Private tblSOLR As DataTable

    Private tblCLOU As DataTable
    Private tblWIND As DataTable
    Private tblDEWP As DataTable

    Private lstUniqueSta As List(Of String)
    Private lstUniqueStaIndex As List(Of Integer)

    ''' <summary>
    ''' Source paths come from the constructor defaults or from Button_Click. btnRead_Click reads
    ''' them.
    ''' </summary>
    Private FilePREC As String = Nothing
    Private FileATEM As String = Nothing
    Private FilePEVT As String = Nothing
    Private FileSOLR As String = Nothing
    Private FileWIND As String = Nothing
    Private FileCLOU As String = Nothing
    Private FileDEWP As String = Nothing

    Private dictStations As New SortedDictionary(Of Integer, clsMetGages)
    Dim SelectedVar As enumMetVar

    Public Sub New(ByVal _WeatherDir As String, ByVal _AirFiles As List(Of String), ByRef _dict As Object, ByRef _main As frmLSPCBasins)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lstAirFiles = _AirFiles
        WeatherFolder = _WeatherDir
        FrmMain = _main
        dictStations = _dict

        FillAirFiles()

        ' The default path is stored whether or not the file exists; only the text box depends on
        ' existence. A missing default therefore passes btnRead's check, and ReadWeatherFile then
        ' warns.
        FilePREC = WeatherFolder + "\prec.txt"
        If My.Computer.FileSystem.FileExists(FilePREC) Then
            txtPREC.Text = FilePREC
        End If

        FilePEVT = WeatherFolder + "\pevt.txt"
        If My.Computer.FileSystem.FileExists(FilePEVT) Then
            txtPET.Text = FilePEVT
        End If

        FileATEM = WeatherFolder + "\atem.txt"
        If My.Computer.FileSystem.FileExists(FileATEM) Then
            txtATEM.Text = FileATEM
        End If

        FileSOLR = WeatherFolder + "\solr.txt"
        If My.Computer.FileSystem.FileExists(FileSOLR) Then
            txtSOLR.Text = FileSOLR
        End If

        FileWIND = WeatherFolder + "\wind.txt"
        If My.Computer.FileSystem.FileExists(FileWIND) Then
            txtWIND.Text = FileWIND
        End If

        FileCLOU = WeatherFolder + "\clou.txt"
        If My.Computer.FileSystem.FileExists(FileCLOU) Then
            txtCLOU.Text = FileCLOU
        End If

        FileDEWP = WeatherFolder + "\dewp.txt"
        If My.Computer.FileSystem.FileExists(FileDEWP) Then
            txtDEWP.Text = FileDEWP
        End If
    End Sub

    ''' <summary>
    ''' Binds the air file names and fills the variable list that chooses which loaded table the
    ''' grid shows.
    ''' </summary>
    Public Sub FillAirFiles()
        If lstAirFiles.Count > 0 Then
            cboAirFile.DataSource = lstAirFiles
        End If
        If cboAirFile.Items.Count > 0 Then
            cboAirFile.SelectedIndex = 0
        Else
            cboAirFile.SelectedIndex = -1
        End If

        ' The item order must match the case numbers in cboStations_SelectedIndexChanged.
        cboStations.Items.Add("Rainfall")
        cboStations.Items.Add("Potential ET")
        cboStations.Items.Add("Temperature")
        cboStations.Items.Add("Solar")
        cboStations.Items.Add("Wind")
        cboStations.Items.Add("Cloud")
        cboStations.Items.Add("Dew Point")

        ' No variable is selected, so the grid stays empty until btnRead_Click sets index 0.
        cboStations.SelectedIndex = -1


    End Sub

    ''' <summary>
    ''' One handler serves all seven browse buttons. It stores the chosen path in that variable's
    ''' field and text box.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPREC.Click, btnET.Click, btnATEM.Click, btnSOLR.Click, btnCLOU.Click, btnDEWP.Click, btnWIND.Click

        Dim selectedButton As Button = sender
        Dim _WeatherFile As String = ""

        Dim dialog As New OpenFileDialog()
        dialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
        ' FilterIndex is 1-based, so 2 preselects the "All files" filter.
        dialog.FilterIndex = 2
        dialog.InitialDirectory = WeatherFolder
        dialog.RestoreDirectory = True
        dialog.ValidateNames = True
        dialog.CheckFileExists = True

        ' A cancelled dialog leaves _WeatherFile empty, which clears both the text box and the
        ' stored path for that variable.
        If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            _WeatherFile = dialog.FileName
        End If
        WeatherFile = _WeatherFile
        dialog.Dispose()
        dialog = Nothing

        ' Dispatch is by the control's Name, so renaming a button in the designer drops it from
        ' every case.
        Select Case selectedButton.Name.ToString
            Case "btnPREC"
                SelectedVar = enumMetVar.PREC
                txtPREC.Text = _WeatherFile
                FilePREC = _WeatherFile
            Case "btnATEM"
                SelectedVar = enumMetVar.ATEM
                txtATEM.Text = _WeatherFile
                FileATEM = _WeatherFile
            Case "btnET"
                SelectedVar = enumMetVar.PEVT
                txtPET.Text = _WeatherFile
                FilePEVT = _WeatherFile
            Case "btnSOLR"
                SelectedVar = enumMetVar.SOLR
                txtSOLR.Text = _WeatherFile
                FileSOLR = _WeatherFile
            Case "btnWIND"
                SelectedVar = enumMetVar.WIND
                txtWIND.Text = _WeatherFile
                FileWIND = _WeatherFile
            Case "btnCLOU"
                SelectedVar = enumMetVar.CLOU
                txtCLOU.Text = _WeatherFile
                FileCLOU = _WeatherFile
            Case "btnDEWP"
                SelectedVar = enumMetVar.DEWP
                txtDEWP.Text = _WeatherFile
                FileDEWP = _WeatherFile
        End Select
    End Sub

    ''' <summary>
    ''' Reads one variable's file into a table. It has a DateTime column plus one column per id in
    ''' lstSta, in lstSta order, filled from the matching station columns of the file.
    ''' </summary>
    Private Sub ReadWeatherFile(ByVal aWeatherFile As String, ByVal aSelectedVar As enumMetVar, ByVal lstSta As List(Of String))
        Dim _metFile As String = aWeatherFile
        Dim lstStaIndex As New List(Of Integer)

        If Not My.Computer.FileSystem.FileExists(_metFile) Then
            modLSPC.WarningMsg("Unable To find file: {0}; ", _metFile)
            Exit Sub
        Else
            ' The reader is opened before the Try, so an open failure is not reported by the Catch
            ' below.
            Dim metFile As New IO.StreamReader(_metFile)

            Try
                ' Lets the form repaint before the read blocks the UI thread.
                Application.DoEvents()

                Dim currentline As String
                Dim words() As String
                Dim firstline As String
                Do
                    ' ReadLine returns Nothing at end of file, so a file with no numeric line
                    ' makes Split throw, and the Catch reports it.
                    words = metFile.ReadLine.Split(vbTab) ' read header - two lines with sta ids)
                    ' The header ends at the first line whose first field begins with three
                    ' digits. That line is kept in words as the first data row. A first field
                    ' shorter than three characters, such as a blank line, throws in Substring.
                    firstline = words(0)
                    Select Case firstline.ToUpper
                        Case "CONSTITUENT"
                            'do nothing
                        Case "LOCATION"
                            ' Clearing makes each LOCATION line replace the ids left from the
                            ' previous file.
                            If Stations.Count > 0 Then
                                Stations.Clear()
                            End If
                            For ss As Integer = 1 To words.Count - 1
                                Stations.Add(words(ss).ToString)
                                ' IndexOf returns the first position. With distinct ids,
                                ' lstStaIndex becomes 0, 1, 2 and so on, and a repeated id maps to
                                ' its first column.
                                lstStaIndex.Add(Stations.IndexOf(words(ss)))
                                Debug.WriteLine("Stations = " & words(ss) & ", Index = " & Stations.IndexOf(words(ss)).ToString & " file=" & _metFile)
                            Next
                        Case Else
                            'read header - not important
                    End Select

                Loop Until IsNumeric(firstline.Substring(0, 3))
                ' Make    new DataTable.
                Dim table As New DataTable
                'Make a table and populate with basin columns
                table.Columns.Add("DateTime", GetType(String))
                ' Columns are named by station id, so GenerateAirFile can look values up by the
                ' ids in each air file name.
                For s = 0 To lstSta.Count - 1
                    table.Columns.Add(lstSta(s), GetType(String))
                    Debug.WriteLine("col sta=" & lstSta(s))
                Next
                ' The line that ended the header is the first data row.
                Dim items() As String = words
                Dim row As DataRow
                Do
                    ' The first pass reuses the header-ending line. Later passes read a new line
                    ' until the stream ends. For header "LOCATION A B C" and lstSta {C, A}, column
                    ' C takes items(3) and column A takes items(1).
                    If table.Rows.Count > 0 Then items = metFile.ReadLine.Split(vbTab)
                    row = table.NewRow
                    row("DateTime") = items(0)
                    For s = 0 To lstSta.Count - 1
                        ' Table column lstSta(s) takes the value of that station's column in the
                        ' LOCATION header. A station missing from the header makes the index lookup
                        ' throw, and the Catch below reports it.
                        Dim index As Integer = lstStaIndex(Stations.IndexOf(lstSta(s)))
                        row(s + 1) = items(index + 1) 'to account for the header column
                    Next
                    table.Rows.Add(row)
                    row = Nothing
                Loop Until metFile.EndOfStream = True

                ' Stores the table in the field for the variable requested by the caller.
                Select Case aSelectedVar
                    Case enumMetVar.PREC
                        tblPREC = table
                    Case enumMetVar.ATEM
                        tblATEM = table
                    Case enumMetVar.PEVT
                        tblPEVT = table
                    Case enumMetVar.SOLR
                        tblSOLR = table
                    Case enumMetVar.WIND
                        tblWIND = table
                    Case enumMetVar.DEWP
                        tblDEWP = table
                    Case enumMetVar.CLOU
                        tblCLOU = table
                End Select
                table.Dispose()
            Catch ex As Exception
                ' On any failure the variable's table field keeps its previous value, which is
                ' Nothing if it was never loaded.
                modLSPC.ErrorMsg("Unable to read weather data file:  " + _metFile, ex)
            Finally
                metFile.Close()
                metFile.Dispose()

            End Try

            ' Restores the cursor that btnRead_Click set to wait.
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Lists the distinct station ids one variable needs across all air file names, in first-seen
    ''' order. ReadWeatherFile uses the list as its column list.
    ''' </summary>
    Private Function GetUniqueStations(ByVal SelectedVar As Integer) As List(Of String)
        Dim _LstSta As New List(Of String)
        Dim nam As String() = {"_", "."}
        For Each airfile As String In lstAirFiles
            Debug.WriteLine("airfile = " & airfile)
            ' Air file names carry their station ids as parts split on "_" and ".": part 0 is
            ' rainfall, 1 potential ET, 2 temperature, 3 wind, 4 solar, 5 dew point and 6 cloud.
            ' For "P_E_T_W_S_D_C.air" the PREC station is "P" and the SOLR station is "S". A
            ' name with fewer than seven parts throws here.
            Dim _name As String() = airfile.Split(nam, StringSplitOptions.RemoveEmptyEntries)

            Select Case SelectedVar
                Case enumMetVar.PREC
                    _LstSta.Add(_name(0))
                Case enumMetVar.ATEM
                    _LstSta.Add(_name(2))
                Case enumMetVar.PEVT
                    _LstSta.Add(_name(1))
                Case enumMetVar.SOLR
                    _LstSta.Add(_name(4))
                Case enumMetVar.CLOU
                    _LstSta.Add(_name(6))
                Case enumMetVar.WIND
                    _LstSta.Add(_name(3))
                Case enumMetVar.DEWP
                    _LstSta.Add(_name(5))
            End Select
        Next
        ' Removes repeats and keeps first-seen order. Ids A, B, A give A, B.
        Dim templst As New List(Of String)
        For i = 0 To _LstSta.Count - 1
            If Not templst.Contains(_LstSta(i)) Then
                templst.Add(_LstSta(i))
            End If
        Next
        Debug.WriteLine("..........in getunique station")
        Debug.WriteLine("Var = " & SelectedVar.ToString & ", unique stations=" & templst.Count.ToString)
        For Each sta In templst
            Debug.WriteLine("sta = " & sta)
        Next

        Return templst
    End Function

    ''' <summary>
    ''' Writes every air file in turn. It reports progress and sets the main form's processed flag
    ''' to match the outcome.
    ''' </summary>
    Private Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            For ifile As Integer = 0 To lstAirFiles.Count - 1
                Dim _afile As String = lstAirFiles.ElementAt(ifile).ToString()
                ' Progress is 1-based, so the last file reports n of n.
                MapWinUtility.Logger.Progress(ifile + 1, lstAirFiles.Count)
                MapWinUtility.Logger.Status("Writing airfile " + _afile + "(" + (ifile + 1).ToString + " of " + lstAirFiles.Count.ToString + ")")
                Dim table As New DataTable
                'Make a table and populate with columns
                table.Columns.Add("DateTime", GetType(String))
                ' Rows are added by position in GenerateAirFile, so this column order must match
                ' its Rows.Add argument order.
                table.Columns.Add("PREC", GetType(String))
                table.Columns.Add("PEVT", GetType(String))
                table.Columns.Add("ATEM", GetType(String))
                table.Columns.Add("SOLR", GetType(String))
                table.Columns.Add("WIND", GetType(String))
                table.Columns.Add("DEWP", GetType(String))
                table.Columns.Add("CLOU", GetType(String))

                GenerateAirFile(table, _afile)
                table.Dispose()
            Next

            MsgBox("Generated " & lstAirFiles.Count.ToString() & " AirFiles")
            ' This is set only when no exception escapes the loop. A write error caught inside
            ' WriteAirFile still counts that file as generated.
            FrmMain.IsAirfileProcessed = True
            Cursor.Current = Cursors.Default
            btnView.Enabled = True
        Catch ex As Exception
            MsgBox("Error writing airfiles!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            FrmMain.IsAirfileProcessed = False
        Finally
            MapWinUtility.Logger.Status("")
        End Try

    End Sub

    ''' <summary>
    ''' Joins the seven loaded tables on DateTime. For each matching time it picks the station
    ''' columns named in SelectedFile, fills aTable and writes it to disk.
    ''' </summary>
    Private Sub GenerateAirFile(ByRef aTable As DataTable, ByVal SelectedFile As String)
        Dim nam As String() = {"_", "."}
        Dim _name As String() = SelectedFile.Split(nam, StringSplitOptions.RemoveEmptyEntries)
        ' The name-part positions must match GetUniqueStations: 0 rainfall, 1 ET, 2 temperature, 3
        ' wind, 4 solar, 5 dew point, 6 cloud.
        Dim precname As String = _name(0)
        Dim evtname As String = _name(1)
        Dim atemname As String = _name(2)
        Dim solrname As String = _name(4)
        Dim winname As String = _name(3)
        Dim cloname As String = _name(6)
        Dim dewname As String = _name(5)

        ' first make rows from prec file row
        Dim precRows() As DataRow
        Dim pevtRows() As DataRow
        Dim atemRows() As DataRow
        Dim solrRows() As DataRow
        Dim clouRows() As DataRow
        Dim windRows() As DataRow
        Dim dewpRows() As DataRow

        ' Select with no filter returns every row. It throws if that variable was never loaded, so
        ' Read must succeed for all seven first.
        precRows = tblPREC.Select
        pevtRows = tblPEVT.Select
        atemRows = tblATEM.Select
        solrRows = tblSOLR.Select
        clouRows = tblCLOU.Select
        windRows = tblWIND.Select
        dewpRows = tblDEWP.Select

        ' These are inner joins on the DateTime text, so only times present in all seven tables
        ' appear, in rainfall-table order. A time repeated within one table yields one row per
        ' combination.
        Dim query = From prec In precRows _
                    Join pevt In pevtRows On prec.Item("DateTime") _
                      Equals pevt.Item("DateTime") _
                      Join atem In atemRows On prec.Item("DateTime") _
                      Equals atem.Item("DateTime") _
                      Join solr In solrRows On prec.Item("DateTime") _
                      Equals solr.Item("DateTime") _
                      Join wind In windRows On prec.Item("DateTime") _
                      Equals wind.Item("DateTime") _
                      Join dewp In dewpRows On prec.Item("DateTime") _
                      Equals dewp.Item("DateTime") _
                      Join clou In clouRows On prec.Item("DateTime") _
                      Equals clou.Item("DateTime") _
                      Select prec, pevt, atem, wind, solr, dewp, clou

        ' The caller's table may be reused, so clearing keeps earlier rows from accumulating.
        aTable.Clear()

        For Each res In query

            Dim DateTime As String = res.prec("DateTime")
            ' Each lookup uses the station id from the file name. It throws if that id is not a
            ' column of the table.
            Dim Prec As String = res.prec(precname)
            Dim Pevt As String = res.pevt(evtname)
            Dim Atem As String = res.atem(atemname)
            Dim Solr As String = res.solr(solrname)
            Dim Clou As String = res.clou(cloname)
            Dim Wind As String = res.wind(winname)
            Dim Dewp As String = res.dewp(dewname)
            ' Values are added by position to match the column order set up by the callers.
            aTable.Rows.Add(DateTime, Prec, Pevt, Atem, Solr, Wind, Dewp, Clou)
        Next

        'write to file here
        Dim _file As String = WeatherFolder + "\" + SelectedFile
        ' The file is written into WeatherFolder under its own name, replacing any existing file.
        WriteAirFile(aTable, _file)
        precRows = Nothing
        pevtRows = Nothing
        atemRows = Nothing
        solrRows = Nothing
        clouRows = Nothing
        windRows = Nothing
        dewpRows = Nothing
        query = Nothing
    End Sub

    ''' <summary>
    ''' Builds the selected air file and shows it. It also rewrites that file on disk, because
    ''' GenerateAirFile always writes.
    ''' </summary>
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        If cboAirFile.SelectedIndex > -1 Then
            Cursor.Current = Cursors.WaitCursor
            Dim table As New DataTable
            'Make a table and populate with columns
            table.Columns.Add("DateTime", GetType(String))
            table.Columns.Add("PREC", GetType(String))
            table.Columns.Add("PEVT", GetType(String))
            table.Columns.Add("ATEM", GetType(String))
            table.Columns.Add("SOLR", GetType(String))
            table.Columns.Add("WIND", GetType(String))
            table.Columns.Add("DEWP", GetType(String))
            table.Columns.Add("CLOU", GetType(String))
            ' The combo is bound to a list of strings, so SelectedValue is the file name itself.
            Dim _afile As String = cboAirFile.SelectedValue
            GenerateAirFile(table, _afile)
            Dim tempfrm As New frmAirfile(table, _afile)
            tempfrm.Text = "WeatherFile :   " + _afile
            tempfrm.ShowDialog()
            tempfrm.Dispose()
            table.Dispose()
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Writes a fixed header and then one tab-separated line per row of aTable.
    ''' </summary>
    Private Sub WriteAirFile(ByRef aTable As DataTable, ByVal aWeatherFile As String)
        Dim _descrip As String = System.IO.Path.GetFileName(aWeatherFile)
        ' The writer is created before the Try, so a failure to open the file reaches the caller
        ' instead of the Catch below.
        Dim metFile As New StreamWriter(aWeatherFile)

        Dim seperator() As String = {"/", ":", " "}

        Try
            ' The seven curve labels below list the value columns in the same order as each data
            ' line: rainfall, ET, temperature, wind, solar, dew point, cloud.
            metFile.WriteLine("1    LSPC METEOROLOGICAL DATA FILE FOR DRIVING WATERSHED MODEL")
            metFile.WriteLine("1    Time interval:  60 mins          Last month in printout year: 12")
            metFile.WriteLine("1    No. of curves plotted:  Point-valued:  0   Mean-valued:  7   Total  7")
            metFile.WriteLine("1    Label flag:  0          Pivl:    1          Idelt:  60")
            metFile.WriteLine("1    Plot title: " & _descrip)
            metFile.WriteLine("1    Scale info:  Ymin:  0.00000               Threshold:-0.10000E+31")
            metFile.WriteLine("1                 Ymax:   1000.0")
            metFile.WriteLine("1                 Time:   20.000     intervals/inch")
            metFile.WriteLine("1    Data for each curve (Point-valued first, then mean-valued):")
            metFile.WriteLine("1    Label                   LINTYP     INTEQ    COLCOD      TRAN   TRANCOD")
            metFile.WriteLine("1    PRECIPI IN/TIMESTEP          0         5         1      AVER         2")
            metFile.WriteLine("1    POT ET, IN/TIMESTEP          0         5         1      AVER         2")
            metFile.WriteLine("1    AIR TEMP, DEG F              0         5         1      AVER         2")
            metFile.WriteLine("1    WIND SPEED,MI/TIMESTEP       0         5         1      AVER         2")
            metFile.WriteLine("1    SOLAR RAD,LY/TIMESTEP        0         5         1      AVER         2")
            metFile.WriteLine("1    DEW POINT, DEG F             0         5         1      AVER         2")
            metFile.WriteLine("1    CLOUD COVER, TENTHS          0         5         1      AVER         2")
            metFile.WriteLine("1   ")
            metFile.WriteLine("1   ")
            metFile.WriteLine("1    Time series (pt-valued, then mean-valued):")
            metFile.WriteLine("1   ")
            metFile.WriteLine("1    Date/time                      Values")
            metFile.WriteLine("1   ")

            For Each row As DataRow In aTable.Rows
                ' code to handle row
                Dim _words() As String = row("DateTime").Split(seperator, StringSplitOptions.RemoveEmptyEntries)
                Dim _line As String = ""

                ' Each data line is "1", the first four date parts, "0", then the seven values.
                ' The minute part and any later parts are dropped.
                _line = "1" + vbTab + _words(0) + vbTab + _words(1) + vbTab + _words(2) + vbTab + _words(3) + vbTab + "0"
                _line = _line + vbTab + row("PREC")
                _line = _line + vbTab + row("PEVT")
                _line = _line + vbTab + row("ATEM")
                ' WIND comes before SOLR here, unlike the table order, to match the header labels
                ' and the name-part order.
                _line = _line + vbTab + row("WIND")
                _line = _line + vbTab + row("SOLR")
                _line = _line + vbTab + row("DEWP")
                _line = _line + vbTab + row("CLOU")

                metFile.WriteLine(_line)
                _line = Nothing
            Next
        Catch ex As System.Exception
            ' Errors are reported here and not rethrown, so btnWrite_Click goes on to the next
            ' file.
            modLSPC.ErrorMsg("Unable to write  data file: " + aWeatherFile, ex)
        Finally
            metFile.Close()
            metFile.Dispose()

        End Try


    End Sub


    ''' <summary>
    ''' Loads each variable's source file, limited to the stations the air files need. It then
    ''' enables writing and shows the rainfall table.
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        Cursor.Current = Cursors.WaitCursor
        MapWinUtility.Logger.Status("Reading met files ...")

        ' Only these four paths are checked. The other three go to ReadWeatherFile as they are,
        ' and it warns if the file is missing.
        If FilePREC <> Nothing AndAlso _
            FileATEM <> Nothing AndAlso _
            FilePEVT <> Nothing AndAlso _
            FileSOLR <> Nothing Then

            ' For each variable, the station list must be built before the read, because it sets
            ' the table's columns.
            Dim lstPREC As List(Of String) = GetUniqueStations(enumMetVar.PREC)
            For Each sta In lstPREC
            Next

            ReadWeatherFile(FilePREC, enumMetVar.PREC, lstPREC)

            Dim lstPEVT As List(Of String) = GetUniqueStations(enumMetVar.PEVT)
            For Each sta In lstPEVT
            Next

            ReadWeatherFile(FilePEVT, enumMetVar.PEVT, lstPEVT)

            Dim lstATEM As List(Of String) = GetUniqueStations(enumMetVar.ATEM)
            For Each sta In lstATEM
            Next

            ReadWeatherFile(FileATEM, enumMetVar.ATEM, lstATEM)

            Dim lstSOLR As List(Of String) = GetUniqueStations(enumMetVar.SOLR)
            For Each sta In lstSOLR
            Next
            ReadWeatherFile(FileSOLR, enumMetVar.SOLR, lstSOLR)

            Dim lstDEWP As List(Of String) = GetUniqueStations(enumMetVar.DEWP)
            For Each sta In lstDEWP
            Next
            ReadWeatherFile(FileDEWP, enumMetVar.DEWP, lstDEWP)

            Dim lstCLOU As List(Of String) = GetUniqueStations(enumMetVar.CLOU)
            For Each sta In lstCLOU
            Next
            ReadWeatherFile(FileCLOU, enumMetVar.CLOU, lstCLOU)

            Dim lstWIND As List(Of String) = GetUniqueStations(enumMetVar.WIND)
            For Each sta In lstWIND
            Next
            ReadWeatherFile(FileWIND, enumMetVar.WIND, lstWIND)

            ' Setting the index raises SelectedIndexChanged, which shows the rainfall table in the
            ' grid.
            cboStations.SelectedIndex = 0
            btnWrite.Enabled = True
            ' View stays off until a Write completes, because a fresh Read has replaced the
            ' tables.
            btnView.Enabled = False
            cboAirFile.Enabled = True
            Cursor.Current = Cursors.Default
            MapWinUtility.Logger.Status("")
        End If

    End Sub

    ''' <summary>
    ''' Maps the list position to the matching table. The table is Nothing, and the grid empty, if
    ''' that variable has not been loaded.
    ''' </summary>
    Private Sub cboStations_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboStations.SelectedIndexChanged
        dgvImportWea.DataSource = Nothing
        Select Case cboStations.SelectedIndex
            Case 0
                dgvImportWea.DataSource = tblPREC
            Case 1
                dgvImportWea.DataSource = tblPEVT
            Case 2
                dgvImportWea.DataSource = tblATEM
            Case 3
                dgvImportWea.DataSource = tblSOLR
            Case 4
                dgvImportWea.DataSource = tblWIND
            Case 5
                dgvImportWea.DataSource = tblCLOU
            Case 6
                dgvImportWea.DataSource = tblDEWP
        End Select
    End Sub

    ''' <summary>
    ''' Disposing the form closes it.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        MyBase.Dispose()
    End Sub
End Class
