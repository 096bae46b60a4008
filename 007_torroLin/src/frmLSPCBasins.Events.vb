' Keeps the form's shared fields in step with its controls and reads the imported GIS text file
' for the project. The fields cover simulation years, channel coefficients, weather and
' point-source choices and the imported file path. Flags such as isGISProcessDone and
' isTablesUploaded control the order of steps: tables must be uploaded to ProjectDatabase before
' the write menu will start the external executable on that database. The GIS file is read in
' sections by three readers. Landuse rows run until an @ELEV_BASIN line, elevation rows until
' @SOILS_BASIN, and soil rows to the end of the file, each tabulated into SortedDictionary maps
' keyed by subbasin id as a string. The year pickers build the begSim and endSim date literals
' that InsertRecordsToOtherTables writes into the time tables.
Imports System.IO
Imports atcUtility
Imports atcData
Imports atcWdmVb
Imports atcMwGisUtility
Imports MapWinGeoProc
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb.OleDbDataAdapter
Imports MapWinUtility
Imports System.Text
Imports System.Data.SQLite
Imports MathNet.Numerics.Statistics
Imports System.Drawing.Color
Imports LSPC
Imports MapWinGIS
Imports atcUtility.modTimeseriesMath

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

#Region "Global Variables"

#End Region

    ''' <summary>
    ''' Writes one row into each listed table inside a single transaction and returns the summed
    ''' ExecuteNonQuery counts, normally 3 on success. BeginTransaction's result is put in an
    ''' OleDbTransaction, so the caller must pass an open OleDb connection. If any insert fails,
    ''' every insert is rolled back and the exception is rethrown to the caller.
    ''' </summary>
    Private Function InsertRecordsToOtherTables(ByRef dbconn As DbConnection) As Integer
        Dim lstTables As New List(Of String)

        ' Only the tables added here are visited by the loop below, in this order; a Select branch
        ' runs only if its table name is in this list.
        lstTables.Add("[Input-Output File Paths]")
        lstTables.Add("[Output Time]")
        lstTables.Add("[Simulation Time]")

        Dim lNumRowsChanged As Integer = 0 'the function returns the number of rows changed 
        'see Data.OleDb.OleDbCommand.ExecuteNonQuery() Method () - Remarks (MSDN)

        Dim transaction As OleDb.OleDbTransaction = dbconn.BeginTransaction() 'create a transaction
        Dim cmd As New OleDb.OleDbCommand

        With cmd
            .Connection = dbconn
            ' The command must join the transaction explicitly; OleDb refuses to run a command on
            ' a connection that has a pending transaction unless the command is enlisted in it.
            .Transaction = transaction
        End With

        Try
            For j As Integer = 0 To lstTables.Count - 1
                Dim strTableName As String = lstTables.Item(j).ToString
                Select Case strTableName
                    Case "[Input-Output File Paths]"
                        Dim strOutputPath As String = ProjectFolder & "\output"
                        ' OleDb binds "?" placeholders by position, not by name, so the two
                        ' AddWithValue calls must stay in column order.
                        Dim strInputOutputPath As String = "INSERT INTO [Input-Output File Paths](OUTPUT_PATH, WEATHER_PATH) VALUES (?, ?)"
                        cmd.CommandText = strInputOutputPath.ToString
                        cmd.Parameters.AddWithValue("OUTPUT_PATH", strOutputPath)
                        ' A Nothing WeatherFolder is stored as an empty string, because
                        ' AddWithValue with Nothing would leave the parameter without a value.
                        cmd.Parameters.AddWithValue("WEATHER_PATH", If(WeatherFolder, String.Empty))
                        Dim num As Integer = cmd.ExecuteNonQuery()
                        ' The parameters are cleared so that the later literal-only commands,
                        ' which reuse this same command object, do not carry leftover parameters.
                        cmd.Parameters.Clear()
                        lNumRowsChanged += num
                        strInputOutputPath = Nothing
                    Case "[Output Time]"
                        Dim outputTime As New System.Text.StringBuilder
                        outputTime.Append("INSERT INTO [Output Time] ")
                        outputTime.Append("(OUTSTART, OUTEND, OUTOPTION) ")
                        outputTime.Append("VALUES (")
                        ' begSim and endSim already hold Access date literals with their #
                        ' delimiters. For years 2000 to 2005 the text becomes "VALUES
                        ' (#01/01/2000#,#12/31/2005#,1)".
                        outputTime.Append(begSim & ",")
                        outputTime.Append(endSim & ",")
                        outputTime.Append("1)")
                        cmd.CommandText = outputTime.ToString
                        Dim num As Integer = cmd.ExecuteNonQuery()
                        lNumRowsChanged += num
                        outputTime = Nothing
                    Case "[Simulation Time]"
                        Dim simTime As New System.Text.StringBuilder
                        simTime.Append("INSERT INTO [Simulation Time]  ")
                        simTime.Append("(RUNSTART, RUNEND, [DELT_MIN]) ")
                        simTime.Append("VALUES (")
                        simTime.Append(begSim & ",")
                        simTime.Append(endSim & ",")
                        ' The run period matches the output period, with a fixed DELT_MIN of 60.
                        simTime.Append("60)")
                        cmd.CommandText = simTime.ToString
                        Dim num As Integer = cmd.ExecuteNonQuery()
                        lNumRowsChanged += num
                        simTime = Nothing
                    Case "[TMDLTable]"
                        Dim dtTMDL As DataTable = LSPCDataSet.Tables.Item(19)
                        For Each dr As DataRow In dtTMDL.Rows
                            Dim sbTMDL As New System.Text.StringBuilder
                            sbTMDL.Append("INSERT INTO [TMDLTable]  ")
                            sbTMDL.Append("(SUBBASIN, DELUID, DWQID, REDUCE) ")
                            sbTMDL.Append("VALUES (")
                            sbTMDL.Append(CInt(dr.Item(0)) & ",")
                            sbTMDL.Append(CInt(dr.Item(1)) & ",")
                            sbTMDL.Append(CInt(dr.Item(2)) & ",")
                            sbTMDL.Append(CSng(dr.Item(3)) & ")")
                            cmd.CommandText = sbTMDL.ToString
                            Dim num As Integer = cmd.ExecuteNonQuery()
                            lNumRowsChanged += num
                            sbTMDL = Nothing
                        Next
                End Select
            Next
            ' Commit runs only after every listed table has been inserted; Finally disposes the
            ' transaction and command on both the success and failure paths.
            transaction.Commit()
        Catch
            transaction.Rollback()
            Throw
        Finally
            transaction.Dispose()
            cmd.Dispose()
        End Try

        Return lNumRowsChanged
    End Function
    Private Function ReadDMRDatabase(ByVal aDMRdatabase As String) As Integer
        Dim sqlitecon As SQLiteConnection = Nothing
        Dim connString As String = "Data Source=" & aDMRdatabase

        Dim dbconnect As SQLiteConnection = New SQLiteConnection(connString)

        dbconnect.Open()
        Dim dtSchema As DataTable = dbconnect.GetSchema("tables")
        dbconnect.Dispose()

        Dim dseDMR As New List(Of String)

        Return 0

    End Function
    Private Sub optWRDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optWDM.CheckedChanged
        If optWDM.Checked = True Then
            lblWeather.Text = "Weather Database(*.wdm)"
        End If

    End Sub

    ''' <summary>
    ''' Uploads the tables either for the first time or again. On a repeat upload, existing records
    ''' are deleted from ProjectDatabase before the GIS check, so they are cleared even when
    ''' isGISProcessDone is False. On a first upload nothing is deleted unless GIS processing is
    ''' done.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Upload simulation tables to the database file
        Cursor.Current = Cursors.WaitCursor
        Try
            If (isTablesUploaded = False) Then
                If (isGISProcessDone = True) Then
                    SetWCSTableTab()
                    DeleteRecordsFromLSPCDB(ProjectDatabase)
                    UploadTablesToDatabase(ProjectDatabase)
                    MsgBox("Uploaded Tables to " & vbCrLf & ProjectDatabase.ToString)
                    isTablesUploaded = True
                    mnuWriteInp.Enabled = True
                End If
            Else
                DeleteRecordsFromLSPCDB(ProjectDatabase)
                If (isGISProcessDone = True) Then
                    SetWCSTableTab()
                    UploadTablesToDatabase(ProjectDatabase)
                    MsgBox("Uploaded Tables to " & vbCrLf & ProjectDatabase.ToString)
                    isTablesUploaded = True
                    mnuWriteInp.Enabled = True
                End If
            End If
            ' This line runs whenever neither branch threw, so the write menu is enabled even when
            ' isGISProcessDone was False and no upload happened. Any exception disables the menu
            ' instead.
            mnuWriteInp.Enabled = True
        Catch ex As Exception
            MsgBox("Error uploading tables!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            mnuWriteInp.Enabled = False
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub mnuHydrology_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHydrology.Click
        SetWCSHydroTabs()
    End Sub

    Private Sub mnuProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProject.Click
        Cursor.Current = Cursors.WaitCursor
        CreateProject()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnReadTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetDMRData(DMRDatabase)
    End Sub

    ''' <summary>
    ''' The database path is wrapped in quotes so that a path containing spaces reaches the
    ''' executable as a single argument.
    ''' </summary>
    Private Sub ShowLSPCGUI()
        Dim lspcexe As String = System.IO.Path.Combine(CStr(AppFolder), LSPCExeModel)
        Dim p As New System.Diagnostics.Process()
        p.StartInfo.FileName = lspcexe
        p.StartInfo.Arguments = """" & ProjectDatabase & """"
        p.Start()
    End Sub
    ''' <summary>
    ''' Starts the external program on the uploaded database and then closes this form. The click
    ''' does nothing until an upload has set isTablesUploaded.
    ''' </summary>
    Private Sub mnuWriteInp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWriteInp.Click
        If (isTablesUploaded = True) Then
            ShowLSPCGUI()
            Me.Close()
            Me.Dispose()


        End If

    End Sub

    Private Sub chkPS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPS.CheckedChanged
        If chkPS.CheckState = CheckState.Checked Then
            txtDMRFile.Enabled = True
            btnPSDMR.Enabled = True
            ' isPointSource is kept as the strings "YES" and "NO" rather than a Boolean.
            Project.isPointSource = "YES"
        Else
            txtDMRFile.Enabled = False
            btnPSDMR.Enabled = False
            Project.isPointSource = "NO"
        End If

    End Sub

    Private Sub mnuWQParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWQParam.Click
        SetWCSWQTabs()
        ' The grids are bound by fixed table positions in LSPCDataSet, so the dataset must keep
        ' these tables at indices 16, 17 and 20.
        dgvWQParam.DataSource = LSPCDataSet.Tables.Item(16)
        dgvSelParm.DataSource = LSPCDataSet.Tables.Item(17)
        dgvOtherParam.DataSource = LSPCDataSet.Tables.Item(20)

    End Sub

    Private Sub dgvWQDefParms_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvWQDefParms.RowHeaderMouseClick
        btnAdd.Enabled = True
    End Sub

    Private Sub dgvSelParm_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvSelParm.RowHeaderMouseClick
        btnDelete.Enabled = True
    End Sub

    ''' <summary>
    ''' Lets the user pick a point-source file and records it as the project's DMR file.
    ''' </summary>
    Private Sub btnPSDMR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPSDMR.Click
        Dim button As Button = DirectCast(sender, Button)
        Dim txtBox As TextBox = txtDMRFile

        Dim openFileDialog1 As New OpenFileDialog()

        openFileDialog1.Title = "Open point source file"

        openFileDialog1.Filter = "Text files (*.csv)|*.csv|All files (*.*)|*.*"
        ' FilterIndex is 1-based, so 2 opens the dialog with "All files" selected.
        openFileDialog1.FilterIndex = 2

        openFileDialog1.InitialDirectory = ProjectFolder
        openFileDialog1.RestoreDirectory = True
        openFileDialog1.ValidateNames = True
        openFileDialog1.CheckFileExists = True

        Dim result As DialogResult = openFileDialog1.ShowDialog(Me)

        If result = Windows.Forms.DialogResult.OK Then
            txtBox.Text = openFileDialog1.FileName
        End If

        ' These assignments run even when the dialog is cancelled. The current text box value,
        ' possibly empty, is stored and point sources are switched on.
        Project.DMRFile = txtBox.Text
        Project.isPointSource = "YES"
        DMRFile = Project.DMRFile
        WithPointSources = True

        openFileDialog1.Dispose()
        openFileDialog1 = Nothing
    End Sub

    Private Sub numYearFrom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numYearFrom.ValueChanged
        ' A From year later than the To year is reset to the control's Minimum rather than clamped
        ' to To. With To = 2005 and From set to 2008, From drops to Minimum. That assignment
        ' raises ValueChanged again, and the second pass stores the minimum year.
        If (Convert.ToInt32(numYearFrom.Value) > Convert.ToInt32(numYearTo.Value)) Then
            numYearFrom.Value = numYearFrom.Minimum
        End If
        PeriodFrom = Convert.ToInt32(numYearFrom.Value)

        ' Builds an Access date literal, e.g. "#01/01/2008#", which InsertRecordsToOtherTables
        ' pastes directly into its SQL.
        begSim = "#01/01/" & PeriodFrom & "#"
    End Sub

    Private Sub numYearTo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numYearTo.ValueChanged
        ' The same rule applies in reverse: a To year earlier than From jumps to Maximum, and the
        ' reassignment re-raises this handler.
        If (Convert.ToInt32(numYearTo.Value) < Convert.ToInt32(numYearFrom.Value)) Then
            numYearTo.Value = numYearTo.Maximum
        End If
        PeriodTo = Convert.ToInt32(numYearTo.Value)
        ' The period ends on the last day of the To year, e.g. "#12/31/2005#".
        endSim = "#12/31/" & PeriodTo & "#"
    End Sub

    Private Sub txtDepA_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDepA.TextChanged
        ' Only positive numbers are accepted. Any other text, including an empty box or a lone
        ' "-", is replaced by the last accepted value. VB names are case-insensitive, so
        ' depthAlpha below is the same member as DepthAlpha. Writing Text re-raises this handler
        ' once, with valid text.
        if IsNumeric(txtDepA.Text) AndAlso CSng(txtDepA.Text) > 0 then
            DepthAlpha = CSng(txtDepA.Text)
        Else
            txtDepA.Text = depthAlpha
        End If
    End Sub

    Private Sub txtDepB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDepB.TextChanged
        ' Same rule as the alpha depth box: any non-positive or non-numeric entry reverts to the
        ' stored DepthBeta.
        if IsNumeric(txtDepB.Text) AndAlso csng(txtDepB.Text) > 0 then
            DepthBeta = CSng(txtDepB.Text)
        Else
            txtDepB.Text = depthBeta
        End If

    End Sub

    Private Sub txtWidA_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWidA.TextChanged
        ' Same validation for the width alpha coefficient; invalid text is replaced by the current
        ' WidthAlpha.
        If  IsNumeric(txtWidA.Text) AndAlso CSng(txtWidA.Text) > 0 then
            WidthAlpha = CSng(txtWidA.Text)
        Else
            txtWidA.Text = WidthAlpha
        End If

    End Sub

    Private Sub txtWidB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWidB.TextChanged
        ' Same validation for the width beta coefficient; invalid text is replaced by the current
        ' WidthBeta.
        If IsNumeric(txtWidB.Text) AndAlso CSng(txtWidB.Text) > 0 Then
            WidthBeta = CSng(txtWidB.Text)
        Else
            txtWidB.Text = WidthBeta
        End If


    End Sub

    ''' <summary>
    ''' Copies the weather database path into the shared field and Project, and mirrors it in
    ''' txtMetDB so both boxes show the same path.
    ''' </summary>
    Private Sub txtWeaDB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWeaDB.TextChanged
        WeatherDatabase = txtWeaDB.Text
        Project.WeatherDatabase = WeatherDatabase
        txtMetDB.Text = WeatherDatabase
    End Sub

    Private Sub mnuManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuManual.Click
        ' This local AppFolder is built from the application's startup folder and hides the
        ' class-level AppFolder that ShowLSPCGUI uses.
        Dim AppFolder As String = Application.StartupPath.ToString
        Dim ManualFile As String = AppFolder & "\Plugins\LSPC\LSPCUserManual.pdf"
        ShowManual(ManualFile)

    End Sub
    Private Sub mnuHowTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHowTo.Click
        Dim AppFolder As String = Application.StartupPath.ToString
        Dim ManualFile As String = AppFolder & "\Plugins\LSPC\LSPCPlugin.pdf"
        ShowManual(ManualFile)

    End Sub

    ''' <summary>
    ''' Process.Start opens the PDF with whatever program is associated with the file type. Any
    ''' failure, not only a missing file, is reported as "Cannot find".
    ''' </summary>
    Private Sub ShowManual(ByVal aManual As String)
        Try
            Process.Start(aManual)
        Catch ex As Exception
            MessageBox.Show("Cannot find " & aManual & "!")
        End Try
    End Sub

    ''' <summary>
    ''' Each option handler sets optionWea to the other source when its own box is unchecked. When
    ''' the selection switches, both handlers fire and both arrive at the same value, so their order
    ''' does not matter.
    ''' </summary>
    Private Sub optNCDC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNCDC.CheckedChanged
        If optNCDC.Checked = True Then
            optionWea = "NCDC"
        Else
            optionWea = "NLDAS"
        End If
    End Sub

    Private Sub optNLDAS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNLDAS.CheckedChanged
        If optNLDAS.Checked = True Then
            optionWea = "NLDAS"
        Else
            optionWea = "NCDC"
        End If

    End Sub

    Private Sub dgvSoils_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSoils.CellValueChanged

    End Sub

    ''' <summary>
    ''' isImportGIS set here decides whether TabulateProcessedSoils checks that the imported file
    ''' exists before opening it.
    ''' </summary>
    Private Sub chkImportGIS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkImportGIS.CheckedChanged
        Select Case chkImportGIS.Checked
            Case True
                btnImportGIS.Enabled = True
                txtImportGIS.Enabled = True
                isImportGIS = True
            Case False
                btnImportGIS.Enabled = False
                txtImportGIS.Enabled = False
                isImportGIS = False
        End Select
    End Sub

    ''' <summary>
    ''' Reads the first line of the chosen GIS file and takes its second comma-separated field as
    ''' the landuse type name.
    ''' </summary>
    Private Sub btnImportGIS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportGIS.Click
        Dim button As Button = DirectCast(sender, Button)
        Dim txtBox As TextBox = txtImportGIS

        Dim openFileDialog1 As New OpenFileDialog()

        openFileDialog1.Title = "Open LSPC GIS processed file (.txt)"

        openFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
        openFileDialog1.FilterIndex = 2

        openFileDialog1.InitialDirectory = Path.GetDirectoryName(atcMwGisUtility.GisUtil.ProjectFileName)
        openFileDialog1.RestoreDirectory = True
        openFileDialog1.ValidateNames = True
        openFileDialog1.CheckFileExists = True


        Dim result As DialogResult = openFileDialog1.ShowDialog(Me)

        ' On Cancel, ImportedGISFile keeps its earlier value, which txtImportGIS_TextChanged may
        ' also have set, so the previously chosen file is read again.
        If result = Windows.Forms.DialogResult.OK Then
            txtBox.Text = openFileDialog1.FileName
            ImportedGISFile = txtBox.Text
            Project.GISFile = ImportedGISFile
        End If

        If String.IsNullOrEmpty(ImportedGISFile) Then
            openFileDialog1.Dispose()
            Exit Sub
        End If

        Dim ReadGISFile As New StreamReader(ImportedGISFile)
        Try

            Dim str() As String = ReadGISFile.ReadLine.Split(CChar(","))
            Dim Landuse As String = str(1)

            ReadGISFile.Close()
            ReadGISFile.Dispose()

            lblLanduse.Visible = True
            lblLanduseType.Visible = True
            ' If the name is not in lstLandType, IndexOf gives -1. The combo selection is cleared,
            ' then Item(-1) throws, and the Catch shows the error message.
            cboLanduse.SelectedIndex = lstLandType.IndexOf(Landuse)
            lblLanduse.Text = lstLandType.Item(cboLanduse.SelectedIndex)
            LandLayerType = cboLanduse.SelectedIndex
            ' LandLayerType ends up as the list index of the landuse name; the value from the
            ' combo on the line above is overwritten.
            LandLayerType = lstLandType.IndexOf(Landuse)

        Catch
            ReadGISFile.Dispose()
            MessageBox.Show("Error reading GIS processed file!")
        End Try

        openFileDialog1.Dispose()
        openFileDialog1 = Nothing


    End Sub

    Private Sub txtImportGIS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtImportGIS.TextChanged
        ImportedGISFile = txtImportGIS.Text

    End Sub

    Private Sub mnuCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculate.Click
        If CalculateGIS() = True Then

            mnuCalculate.Visible = False
        Else
            mnuCalculate.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the landuse section of the imported file. Only the dictionary built from field 2 is
    ''' returned. Field 3 is written into the caller's dictBasinImper. Field 4 is summed into a
    ''' local map, and every valid row is also added to dtProclulc. Keys are strings, so basins sort
    ''' by text order: "10" comes before "9".
    ''' </summary>
    Private Function TabulateProcessedNLCDFile(ByVal SubbasinLayer As String, ByRef dictBasinImper As SortedDictionary(Of String, SortedDictionary(Of String, Single))) As SortedDictionary(Of String, SortedDictionary(Of String, Single))
        Debug.WriteLine("Entering TabulateProcessedNLCDFile ...")
        Dim dictImportLU As New SortedDictionary(Of String, SortedDictionary(Of String, Single))
        Dim sdictBasinLU As New SortedDictionary(Of String, SortedDictionary(Of String, Single))

        If Not My.Computer.FileSystem.FileExists(ImportedGISFile) Then
            WarningMsg("Unable to find required file: {0}.", ImportedGISFile)
            Return Nothing
        End If

        ' dtProclulc is cleared on each call, so it holds only the rows from this read. A
        ' conversion error partway through still leaves the rows added before the failure.
        dtProclulc.Clear()

        Dim reader As New StreamReader(ImportedGISFile)

        Try
            Dim n As Integer = 0
            Dim str As String = reader.ReadLine
            ' The first two lines are skipped; btnImportGIS_Click reads the landuse name from the
            ' first of them.
            str = reader.ReadLine

            Do
                ' If the file ends before any data line, ReadLine returns Nothing and Split
                ' throws. The Catch then reports the error and the function returns Nothing.
                Dim str2() = reader.ReadLine.Split(CChar(","))

                If str2(0).Contains("@ELEV_BASIN") Then
                    Exit Do
                End If

                n += 1
                ' Lines that do not have exactly five fields are skipped, but they still count
                ' toward n.
                If str2.Length = 5 Then
                    Dim Drprocessed As DataRow = dtProclulc.NewRow

                    Drprocessed.Item(0) = CInt(str2(0))
                    Drprocessed.Item(1) = CInt(str2(1))
                    Drprocessed.Item(2) = CSng(str2(2))
                    Drprocessed.Item(3) = CSng(str2(3))
                    Drprocessed.Item(4) = CSng(str2(4))
                    dtProclulc.Rows.Add(Drprocessed)
                    Drprocessed = Nothing

                    ' Only adding records for each basin && lookup id
                    Dim subId As String = str2(0).ToString
                    Dim luId As String = str2(1)

                    If Not dictImportLU.ContainsKey(subId) Then
                        dictImportLU.Add(subId, New SortedDictionary(Of String, Single))
                    End If

                    With dictImportLU.Item(subId)
                        If Not .ContainsKey(luId) Then
                            .Add(luId, 0.0)
                        End If
                        ' Repeated basin and landuse pairs overwrite here; the last line wins. For
                        ' lines "12,41,3.5,0.2,1.1" then "12,41,2.0,0.1,0.9", this map holds 2.0
                        ' for basin 12, landuse 41.
                        .Item(luId) = CSng(str2(2))
                    End With

                    ' Add to the impervious dictionary: dictBasinImper
                    If Not dictBasinImper.ContainsKey(subId) Then
                        dictBasinImper.Add(subId, New SortedDictionary(Of String, Single))
                    End If
                    With dictBasinImper.Item(subId)
                        If Not .ContainsKey(luId) Then
                            .Add(luId, 0.0)
                        End If
                        ' Impervious values also overwrite, so the example pair leaves 0.1.
                        .Item(luId) = CSng(str2(3))
                    End With

                    If Not sdictBasinLU.ContainsKey(subId) Then
                        sdictBasinLU.Add(subId, New SortedDictionary(Of String, Single))
                    End If
                    With sdictBasinLU.Item(subId)
                        If Not .ContainsKey(luId) Then
                            .Add(luId, 0.0)
                        End If
                        ' Field 4 is accumulated rather than overwritten, so the example pair sums
                        ' to 1.1 + 0.9 = 2.0.
                        .Item(luId) += CSng(str2(4))
                    End With

                    Dim status As String = "Tabulating landuse and impervious areas : Basin " & subId & " ..."
                    ' Progress gets n as both current and total, because the row count is not
                    ' known ahead.
                    RaiseEvent Progress(status, n, n)
                End If

            Loop Until reader.EndOfStream
        Catch ex As Exception
            ErrorMsg("Unable to read GIS processed data file: " & ImportedGISFile, ex)
            Return Nothing
        Finally
            reader.Close()
            reader.Dispose()
        End Try

        Return dictImportLU
    End Function

    Private Function TabulateProcessedElevation() As SortedDictionary(Of String, Single)
        Debug.WriteLine("Entering TabulateProcessedElevation ...")
        Dim imported As New SortedDictionary(Of String, Single)

        If Not My.Computer.FileSystem.FileExists(ImportedGISFile) Then
            WarningMsg("Unable to find required file: {0}.", ImportedGISFile)
            Return Nothing
        End If

        Dim eleString As String = "@ELEV_BASIN"
        Dim foundElev As Boolean = False

        Dim reader As New StreamReader(ImportedGISFile)

        Try
            Dim str2() As String
            ' If the marker is missing, ReadLine eventually returns Nothing and Split throws. The
            ' Catch then returns Nothing.
            Do While Not foundElev
                str2 = reader.ReadLine.Split(CChar(","))
                If str2(0).Contains(eleString) Then
                    foundElev = True
                    Exit Do
                End If
            Loop

            Dim n As Integer = 0
            Do
                str2 = reader.ReadLine.Split(CChar(","))

                If str2(0).Contains("@SOILS_BASIN") Then
                    Exit Do
                End If

                n += 1
                ' Only two-field lines count as elevation rows. For a duplicated basin id the
                ' first value is kept, unlike the landuse reader, which keeps the last.
                If str2.Length = 2 Then
                    Dim key As String = str2(0).ToString
                    Dim val As Single = CSng(str2(1))
                    If Not imported.ContainsKey(key) Then
                        imported.Add(key, val)
                    End If
                    Dim status As String = "Tabulating mean elevation : Basin " & key & " ..."
                    Logger.Progress(status, n, n)
                    RaiseEvent Progress(status, n, n)
                End If

            Loop Until reader.EndOfStream
        Catch ex As Exception
            ErrorMsg("Unable to read processed elevation data : " & ImportedGISFile, ex)
            ' Finally still runs after this Return, so the reader is closed again there. Closing
            ' and disposing a StreamReader twice is harmless.
            reader.Close()
            reader.Dispose()
            Return Nothing
        Finally
            reader.Close()
            reader.Dispose()
        End Try


        Return imported

    End Function

    Private Function TabulateProcessedSoils(ByVal SubbasinLayer As String) As SortedDictionary(Of String, SortedDictionary(Of String, Single))
        Debug.WriteLine("Entering TabulateProcessedSoils ...")
        Dim imported As New SortedDictionary(Of String, SortedDictionary(Of String, Single))
        ' The existence check runs only when isImportGIS is set. Otherwise a missing file makes
        ' the StreamReader constructor below throw, and because it is outside the Try, the
        ' exception reaches the caller.
        If isImportGIS = True Then
            If Not My.Computer.FileSystem.FileExists(ImportedGISFile) Then
                WarningMsg("Unable to find required file: {0}.", ImportedGISFile)
                Return Nothing
            End If
        End If

        Dim soilString As String = "@SOILS_BASIN"
        Dim foundSoil As Boolean = False

        Dim n As Integer = 0
        Dim reader As New StreamReader(ImportedGISFile)

        Try
            Dim str2() As String
            Do While Not foundSoil
                str2 = reader.ReadLine.Split(CChar(","))
                If str2(0).Contains(soilString) Then
                    foundSoil = True
                    Exit Do
                End If
            Loop


            ' The loop tests for end of file only after reading. If the marker is the last line,
            ' this ReadLine returns Nothing and the function returns Nothing through the Catch.
            Do
                str2 = reader.ReadLine.Split(CChar(","))

                n += 1
                ' Lines without exactly three fields are skipped, yet still advance n.
                If str2.Length = 3 Then
                    Dim key As String = str2(0).ToString
                    Dim sol As String = str2(1)
                    If Not imported.ContainsKey(key) Then
                        imported.Add(key, New SortedDictionary(Of String, Single))
                    End If

                    With imported.Item(key)
                        If Not .ContainsKey(sol) Then
                            .Add(sol, 0.0)
                        End If
                        .Item(sol) += CSng(str2(2))
                    End With

                    Dim status As String = "Tabulating soils : Basin " & key & " ..."
                    RaiseEvent Progress(status, n, n)
                End If
            Loop Until reader.EndOfStream

        Catch ex As Exception
            ErrorMsg("Unable to read GIS processed data file: " & ImportedGISFile, ex)
            Return Nothing
        Finally
            reader.Close()
            reader.Dispose()
        End Try
        Return imported

    End Function

    Private Sub TableLayoutPanel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TableLayoutPanel2.Paint

    End Sub

    Private Sub dtStartDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtStartDate.ValueChanged
        ' The date pickers only warn when the range is inverted; the chosen value is not reset,
        ' unlike the year spinners.
        If ((dtStartDate.Value > dtEndDate.Value)) Then
            MessageBox.Show("Starting date should be earlier than ending date of simulation!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub dtEndDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtEndDate.ValueChanged
        If ((dtEndDate.Value < dtStartDate.Value)) Then
            MessageBox.Show("Ending date should be later than beginning date of simulation!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub


End Class
