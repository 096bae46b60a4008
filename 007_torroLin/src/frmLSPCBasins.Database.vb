' Database side of the LSPC basin form: selecting a tree node docks the matching panel and binds
' its grid to a fixed table of LSPCDataSet, and the upload menu runs an external uploader program
' against a setup file in the project folder. The other routines work on an open OleDb connection
' to an Access database. They empty fixed groups of tables with Jet "Delete * From" statements,
' copy dataset tables into database tables of the same role, and rebuild the default parameter
' tables from the user lists and template tables. Each delete is committed on its own, while the
' default-parameter rebuild is one transaction. Progress and status go through Logger, and the
' status line is cleared when a batch ends.
Imports System.IO
Imports atcUtility
Imports atcData
Imports MapWinUtility
Imports MapWinGIS
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Text

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Joined to a file name with the &amp; operator in RunLSPC_DBUploader, so it must hold a value
    ''' that converts to a folder path string.
    ''' </summary>
    Private AppFolder As Object

    ''' <summary>
    ''' Each node name is matched without regard to case against a fixed list, and each case ties
    ''' one panel to one position in LSPCDataSet.Tables. A node whose name matches no case leaves
    ''' the current panel and grids unchanged.
    ''' </summary>
    Private Sub treeLSPC_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeLSPC.AfterSelect
        Dim node As TreeNode = e.Node

        Select Case node.Name.ToString.ToUpper
            Case "SUBBASINS"
                pnlBasins.Dock = DockStyle.Fill
                pnlBasins.BringToFront()
                dgvBasins.DataSource = LSPCDataSet.Tables(0)

            Case "REACHES"
                pnlReach.Dock = DockStyle.Fill
                pnlReach.BringToFront()
                dgvReach.DataSource = LSPCDataSet.Tables(1)

            Case "SOILMAPPING"
                pnlSoils.Dock = DockStyle.Fill
                pnlSoils.BringToFront()
                dgvSoils.DataSource = LSPCDataSet.Tables(2)

            ' This case only brings its panel forward and binds no grid, so the grids on that
            ' panel keep whatever source they already had.
            Case "LANDUSE"
                pnlLULC.Dock = DockStyle.Fill
                pnlLULC.BringToFront()

            Case "LANDUSECODEMD"
                pnlLanduseCode.Dock = DockStyle.Fill
                pnlLanduseCode.BringToFront()
                dgvLanduseCode.DataSource = LSPCDataSet.Tables(4)

            Case "WATERSHEDPHYSICAL"
                pnlWatershed.Dock = DockStyle.Fill
                pnlWatershed.BringToFront()
                ' Clearing the source first makes the grid drop its old columns and rebuild them
                ' from the table, even when the same table is bound again.
                dgvWatershed.DataSource = Nothing
                dgvWatershed.DataSource = LSPCDataSet.Tables(5)

            Case "DISCHARGETABLE"
                pnlFtable.Dock = DockStyle.Fill
                pnlFtable.BringToFront()
                dgvFTable.DataSource = Nothing
                dgvFTable.DataSource = LSPCDataSet.Tables(6)

            Case "DMR"
                pnlDMR.Dock = DockStyle.Fill
                pnlDMR.BringToFront()
                dgvDMR.DataSource = Nothing
                dgvDMR.DataSource = LSPCDataSet.Tables(7)

            Case "PCSOUTFALL"
                pnlPCS.Dock = DockStyle.Fill
                pnlPCS.BringToFront()
                dgvPCS.DataSource = Nothing
                dgvPCS.DataSource = LSPCDataSet.Tables(8)

            Case "WEATHERMAPPING"
                pnlWeaMap.Dock = DockStyle.Fill
                pnlWeaMap.BringToFront()
                dgvWeaMap.DataSource = Nothing
                dgvWeaMap.DataSource = LSPCDataSet.Tables(10)

            ' Three grids on one layout share this panel, and each is bound to one of three
            ' consecutive dataset tables, 11 to 13, with columns stretched to fill the width.
            Case "WEATHERTABLES"
                loutWeaTable.Dock = DockStyle.Fill
                pnlWeaTable.Dock = DockStyle.Fill
                pnlWeaTable.BringToFront()
                dgvWeaFile.DataSource = LSPCDataSet.Tables(11)
                dgvWeaStruct.DataSource = LSPCDataSet.Tables(12)
                dgvWeaCombo.DataSource = LSPCDataSet.Tables(13)
                dgvWeaFile.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                dgvWeaStruct.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                dgvWeaCombo.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            Case "MODELPARAM"
                pnlWQ.Dock = DockStyle.Fill
                pnlWQ.BringToFront()
                dgvWQParm.DataSource = Nothing
                dgvWQParm.DataSource = LSPCDataSet.Tables(16)

            Case "MODELEMC"
                pnlEMC.Dock = DockStyle.Fill
                pnlEMC.BringToFront()
                dgvEMC.DataSource = Nothing
                dgvEMC.DataSource = LSPCDataSet.Tables(18)

        End Select
    End Sub

    ''' <summary>
    ''' Every tab change copies the layer chosen in the combo box into SubbasinLayer and resets
    ''' SubbasinField to "SUBBASIN", so later steps always read the current choice.
    ''' </summary>
    Private Sub tabWCS_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tabWCS.SelectedIndexChanged
        SubbasinLayer = cboLayer.Text
        SubbasinField = "SUBBASIN"
    End Sub

    Private Sub mnuUploadDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUploadDB.Click
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The two checks are nested, so the upload is refused only when neither the weather files
        ' nor the point sources have been processed; either one being done is enough to go on.
        If IsAirfileProcessed = False Then
            If IsPCSProcessed = False Then
                MsgBox("Please process weather files and point sources!")
                Exit Sub
            End If
        End If

        Try
            RunLSPC_DBUploader()
            ' The uploaded tables let the model input be written next.
            isTablesUploaded = True
            mnuWriteInp.Enabled = True
        Catch ex As OleDbException
            MessageBox.Show("Error uploading tables to database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Exit Sub
        End Try

        Cursor.Current = Cursors.Default

    End Sub


    Private Sub RunLSPC_DBUploader()
        ' AppFolder is joined with a backslash by hand, while the setup file path uses
        ' Path.Combine, so AppFolder must not end in a separator.
        Dim lspcDBUpPath As String = AppFolder & "\LSPCProcDB.exe"
        Dim TxtSetupFilePath As String = String.Empty
        TxtSetupFilePath = IO.Path.Combine(Project.ProjectFolder, TxtSetupFile)

        System.Diagnostics.Debug.WriteLine("Uploader = " & lspcDBUpPath)
        System.Diagnostics.Debug.WriteLine("SetupFile = " & TxtSetupFilePath)

        ' The uploader's return value is kept in a local and not checked, so success is judged
        ' only by the absence of an exception.
        Dim processUploader As Integer = modExecute.RunProcUploader(lspcDBUpPath, TxtSetupFilePath)

    End Sub

    ''' <summary>
    ''' Clears every table named in lstOfTables through the shared dbconn, reporting progress after
    ''' each one. It then empties the user-list group and the fixed group of other tables. delCount
    ''' is overwritten by each call, so only the per-table status messages show individual counts.
    ''' </summary>
    Private Sub DeleteRecordsFromLSPCDB(ByVal aProjectDatabase As String)
        Dim nTables As Integer
        Dim tableCount As Integer = 0
        Dim delCount As Integer = 0

        nTables = lstOfTables.Count()

        For Each table_name In lstOfTables
            delCount = DeleteRecordsFromTable(dbconn, table_name.ToString())
            tableCount += 1
            Logger.Progress(tableCount, nTables)
            Logger.Status("Deleted " & delCount.ToString() & " records from " & table_name.ToString())
        Next

        delCount = DeleteRecordsFromUserListTable(dbconn)
        delCount = DeleteRecordsFromOtherTables(dbconn)
        Logger.Status("")
    End Sub

    ''' <summary>
    ''' Builds a Jet 4.0 connection but does not open it. Only an extension of exactly ".mdb" is
    ''' handled, since the comparison is case-sensitive. Any other extension returns Nothing with no
    ''' message, so the caller must check the result before use.
    ''' </summary>
    Private Function OpenMDBDatabase(ByVal aDataBaseName As String) As OleDbConnection
        Dim conn As OleDbConnection = Nothing
        Try
            Dim connStr As String = ""
            Dim extension As String
            extension = System.IO.Path.GetExtension(aDataBaseName)
            If extension = ".mdb" Then
                connStr = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & aDataBaseName
                ' A missing file raises an ApplicationException, which the general handler below
                ' turns into a message box, a request to exit the application, and a Nothing
                ' result.
                If Not File.Exists(aDataBaseName) Then
                    Throw New ApplicationException("Database " & aDataBaseName & " Not found")
                End If
                conn = New OleDbConnection(connStr)
            End If

            Return conn
        Catch ex As OleDbException
            MessageBox.Show("Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Application.Exit()
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Application.Exit()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Empties seven fixed tables, chosen by index through Choose, which counts from 1. Names with
    ''' spaces are bracketed for Jet SQL. Each delete is committed before the next begins, so a
    ''' failure at table 4 leaves tables 1 to 3 already empty. The value returned is the row count
    ''' of the last delete that succeeded, not a total.
    ''' </summary>
    Public Function DeleteRecordsFromOtherTables(ByVal aDbCon As DbConnection) As Integer
        Dim cnt As Integer = 0
        Dim transaction As OleDbTransaction = Nothing

        Try
            For table_ID As Integer = 1 To 7
                Dim table_name As String
                table_name = Choose(table_ID, "[Input-Output File Paths]", "[Output Time]", "[PS_Timeseries]", "[PS_Withdrawal_Target]", "[Simulation Time]", "TMDLTable", "TMDLTablePS")
                Dim sqlstring As New StringBuilder
                sqlstring = New StringBuilder
                sqlstring.Append("Delete * From ")
                sqlstring.Append(table_name.ToString())

                ' BeginTransaction and the command's Connection need an open OleDbConnection,
                ' since the result is assigned to OleDb types.
                transaction = aDbCon.BeginTransaction()
                Dim cmd1 As New OleDbCommand

                cmd1.Connection = aDbCon
                cmd1.Transaction = transaction
                cmd1.CommandText = sqlstring.ToString()

                cnt = cmd1.ExecuteNonQuery()
                transaction.Commit()
                transaction.Dispose()
                transaction = Nothing
                cmd1.Dispose()
                sqlstring = Nothing
            Next

            Return cnt
        Catch ex As Exception
            If transaction IsNot Nothing Then
                transaction.Rollback()
                transaction.Dispose()
            End If
            MsgBox("Error deleting userlist tables! " & ex.Message & ", " & ex.Source & ", " & ex.StackTrace)
        Finally

        End Try

        Return cnt
    End Function

    ''' <summary>
    ''' Deletes every row of one table in its own transaction and returns the number of rows
    ''' removed, or 0 if the delete fails. The name is appended as given, so a caller must bracket
    ''' names that contain spaces or hyphens.
    ''' </summary>
    Public Function DeleteRecordsFromTable(ByVal aDbCon As DbConnection, ByVal aTableName As String) As Integer
        Dim cnt As Integer = 0
        Dim transaction As OleDbTransaction = Nothing
        Try
            Dim sqlstring As New StringBuilder
            sqlstring = New StringBuilder
            sqlstring.Append("Delete * From ")
            sqlstring.Append(aTableName.ToString())

            transaction = aDbCon.BeginTransaction()
            Dim cmd1 As New OleDbCommand

            cmd1.Connection = aDbCon
            cmd1.Transaction = transaction
            cmd1.CommandText = sqlstring.ToString()

            cnt = cmd1.ExecuteNonQuery()
            transaction.Commit()
            transaction.Dispose()
            transaction = Nothing
            cmd1.Dispose()
            sqlstring = Nothing

        Catch ex As Exception
            If transaction IsNot Nothing Then
                transaction.Rollback()
                transaction.Dispose()
            End If
            MsgBox(ex.Message & vbCrLf & ex.Source & vbCrLf & ex.StackTrace)
        Finally

        End Try

        Return cnt
    End Function

    ''' <summary>
    ''' Empties the four user-list tables one by one, each in its own committed transaction, and
    ''' returns the row count of the last one. These tables feed the cross joins in
    ''' InitializeDefaultParameters, so they must be refilled before that runs.
    ''' </summary>
    Public Function DeleteRecordsFromUserListTable(ByVal aDbCon As DbConnection) As Integer
        Dim cnt As Integer = 0
        Try
            Dim sqlstring As StringBuilder
            '   Deletes the Default tables in the TMDLTablesMD.mdb
            For table_ID As Integer = 1 To 4
                Dim table_name As String = Choose(table_ID, "[USERLIST-DEFID]", "[USERLIST-Landuse]", "[USERLIST-RGID]", "[USERLIST-SedClass]")
                sqlstring = New StringBuilder

                sqlstring.Append("Delete * From ")
                sqlstring.Append(table_name.ToString())

                ' The transaction is local to the loop body and goes out of scope when the loop
                ' ends, so the handler below cannot roll it back. A failure shows a message and
                ' returns the count of the last table that was cleared.
                Dim transaction As OleDbTransaction
                transaction = aDbCon.BeginTransaction()
                Dim cmd1 As New OleDbCommand

                cmd1.Connection = aDbCon
                cmd1.Transaction = transaction
                cmd1.CommandText = sqlstring.ToString()

                cnt = cmd1.ExecuteNonQuery()
                transaction.Commit()
                transaction.Dispose()
                cmd1.Dispose()
                sqlstring = Nothing

            Next

            Return cnt
        Catch ex As Exception
            MsgBox("Error deleting userlist tables! " & ex.Message & ", " & ex.Source & ", " & ex.StackTrace)
        Finally

        End Try

        Return cnt
    End Function

    ''' <summary>
    ''' Copies the dataset tables into the project database by position, then fills the remaining
    ''' tables and the TMDL tables. The local lstOfTables hides any member of the same name, so only
    ''' the 18 names listed here are uploaded.
    ''' </summary>
    Private Sub UploadTablesToDatabase(ByVal aProjectDatabase As String)
        Dim nTables As Integer
        Dim tableCount As Integer = 0

        Dim lstOfTables As New List(Of String)

        lstOfTables.Add("Landuse")
        lstOfTables.Add("SelWatershed")
        lstOfTables.Add("LandUseCodeMD")
        lstOfTables.Add("ModelMapping")
        lstOfTables.Add("Watershed_Physical")
        lstOfTables.Add("ReachModel")
        lstOfTables.Add("ReachNetwork")
        lstOfTables.Add("DMR")
        lstOfTables.Add("WeatherFileNames")
        lstOfTables.Add("WeatherFileStructure")
        lstOfTables.Add("WeatherCombinations")
        lstOfTables.Add("WeatherElevation")
        lstOfTables.Add("WeatherMapping")
        lstOfTables.Add("SelDischarge")
        lstOfTables.Add("USERLIST-DEFID")
        lstOfTables.Add("USERLIST-RGID")
        lstOfTables.Add("USERLIST-Landuse")
        lstOfTables.Add("USERLIST-SedClass")

        Dim InsertCount As Integer = 0

        nTables = lstOfTables.Count()

        ' Position i in the name list is paired with argument i + 1 of Choose. For example, i = 5
        ' "ReachModel" and i = 6 "ReachNetwork" both read from "dtreach", and i = 13
        ' "SelDischarge" reads from "dtPCSOUTLET".
        For i As Integer = 0 To lstOfTables.Count - 1
            Dim table_name As String = lstOfTables(i).ToString()
            Dim dset_name As String = Choose(i + 1, "dtlulc", "dtbasin", "dtLanduseCode", "dtHydGroup", "dtwatershed", _
                "dtreach", "dtreach", "dtDMR", "dtWEAFILE", "dtWEASTRUCT", "dtWEACOMBO", _
                "dtWEAELEV", "dtWEAMAP", "dtPCSOUTLET", "", "", "", "")


            ' Positions 0 to 13 have a dataset table. Positions 14 to 17, the four USERLIST
            ' tables, have an empty name and get a new empty DataTable instead.
            If i < 14 Then
                ' IndexOf returns -1 for a name that is not in LSPCDataSet, and the lookup on the
                ' next lines then fails. Every name in the Choose list must therefore exist in the
                ' dataset.
                Dim dsetTableIndex As Integer = Me.LSPCDataSet.Tables.IndexOf(dset_name)
                Debug.WriteLine("adsetTable=" & dset_name & ", Index = " & dsetTableIndex.ToString)
                Dim dsetTable As New DataTable
                dsetTable = LSPCDataSet.Tables(dsetTableIndex)
                Debug.WriteLine("dsettable name =" & dsetTable.TableName.ToString())
                InsertCount = InsertRecordsToLSPCTable(dbconn, table_name, dsetTable)
                tableCount += 1
                Logger.Progress(tableCount, nTables)
                Logger.Status("Inserted " & InsertCount.ToString() & " records from " & table_name)
                dsetTable.Dispose()
            Else
                Dim dsetTable As New DataTable
                InsertCount = InsertRecordsToLSPCTable(dbconn, table_name, dsetTable)
                tableCount += 1
                Logger.Progress(tableCount, nTables)
                Logger.Status("Inserted " & InsertCount.ToString() & " records from " & table_name)
                dsetTable.Dispose()
            End If

        Next

        'Upload other tables to DB that are not initialized to datasources in UI
        InsertRecordsToOtherTables(dbconn)

        'Initialize TMDLTables.mdb - delete current tables and fills with [DefaultParm], [DefaultParmWQ], and [ReachTable]
        InitializeTMDLTables(dbconn)

        Logger.Status("")

    End Sub

    ''' <summary>
    ''' Rebuilds DefaultParm and DefaultParmWQ inside one transaction on a single reused command.
    ''' Any failure undoes both deletes and every insert, and the exception is passed on to the
    ''' caller. The ByRef parameter hides the form's dbconn, so the connection that is passed in is
    ''' the one used, and it must already be open.
    ''' </summary>
    Private Sub InitializeDefaultParameters(ByRef dbconn As DbConnection)
        Dim transaction As OleDbTransaction
        transaction = dbconn.BeginTransaction()
        Dim cmd1 As New OleDbCommand

        cmd1.Connection = dbconn
        cmd1.Transaction = transaction
        Dim cnt As Integer = 0
        Dim sqlstring As String = ""

        Try
            '   Delete DefaultParm tables in the TMDLTablesMD.mdb

            sqlstring = "DELETE Defaultparm.* FROM Defaultparm "
            ' The template rows are only cleared here; the inserts below depend on both tables
            ' being empty first, or each run would add a further copy of the same rows.
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            sqlstring = "DELETE DefaultparmWQ.* FROM DefaultparmWQ "
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            '   Initialize DefaultParm tables in the TMDLTablesMD.mdb

            sqlstring = "INSERT INTO DefaultParm ( DEFID, DELUID, PARMID, VALUE1, Name) " & _
            "Select [USERLIST-DEFID].DEFID, IIf([dp_general].[deluid]= 0,0,[userlist-landuse.DELUID]) As DELUID, " & _
            "DP_General.PARMID, DP_General.VALUE1, DP_General.NAME FROM [USERLIST-Landuse], [USERLIST-DEFID], " & _
            "DP_General GROUP BY [USERLIST-DEFID].DEFID, IIf([dp_general].[deluid]=0,0,[userlist-landuse.DELUID]), " & _
            "DP_General.PARMID, DP_General.VALUE1, DP_General.NAME"
            ' Cross join of every DEFID, every land use and every DP_General row; GROUP BY removes
            ' duplicate rows. A template row with DELUID 0 gets 0 for every land use, so with 2
            ' DEFIDs and 5 land uses its 10 joined rows collapse to 2.
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            sqlstring = "INSERT INTO DefaultParm ( DEFID, DELUID, PARMID, VALUE1, NAME ) " & _
            "Select [USERLIST-RGID].RGID, 0 As DELUID, DP_Other.PARMID, DP_Other.VALUE1, " & _
            "DP_Other.NAME FROM DP_Other, [USERLIST-RGID] GROUP BY [USERLIST-RGID].RGID, 0, " & _
            "DP_Other.PARMID, DP_Other.VALUE1, DP_Other.NAME"
            ' Every RGID is paired with each DP_Other row, and DELUID is fixed at 0, so the result
            ' has one row per RGID and template row.
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            sqlstring = "INSERT INTO DefaultParm ( DEFID, DELUID, PARMID, VALUE1, NAME ) " & _
            "Select [USERLIST-RGID].RGID, [USERLIST-SedClass].SedClass As DELUID, " & _
            "DP_SedClass.PARMID, DP_SedClass.VALUE1, DP_SedClass.NAME FROM DP_SedClass, " & _
            "[USERLIST-SedClass], [USERLIST-RGID] GROUP BY [USERLIST-RGID].RGID, [USERLIST-SedClass].SedClass, " & _
            "DP_SedClass.PARMID, DP_SedClass.VALUE1, DP_SedClass.NAME"
            ' The sediment class is stored in the DELUID column. 3 RGIDs, 2 classes and 4
            ' DP_SedClass rows give up to 24 rows.
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            '   Initialize DefaultParmWQ tables (TMDLTables.mdb) - Fill Default WQ Parameters

            sqlstring = "INSERT INTO DefaultParmWQ ( DEFID, DELUID, PARMID, VALUE1, NAME, DWQID ) " & _
            "Select [USERLIST-DEFID].DEFID, IIf([PARMID] Like '2500*',0,[userlist-Landuse.DELUID]) AS DELUID, " & _
            "DPWQ_General.PARMID, DPWQ_General.VALUE1, DPWQ_General.NAME, " & _
            "[USERLIST-DWQID].DWQID FROM [USERLIST-DEFID], [USERLIST-DWQID], [USERLIST-Landuse], " & _
            "DPWQ_General GROUP BY [USERLIST-DEFID].DEFID, IIf([PARMID] Like '2500*',0,[userlist-Landuse.DELUID]), " & _
            "DPWQ_General.PARMID, DPWQ_General.VALUE1, " & _
             "DPWQ_General.NAME, [USERLIST-DWQID].DWQID"
            ' In Jet, Like '2500*' matches any PARMID that starts with 2500, and such parameters
            ' get DELUID 0. All other parameters get one row per land use and per DWQID.
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            sqlstring = "INSERT INTO DefaultParmWQ ( DEFID, DELUID, PARMID, VALUE1, NAME, DWQID ) " & _
            "SELECT [USERLIST-RGID].RGID, 0 AS DELUID, DPWQ_Other.PARMID, " & _
            "DPWQ_Other.VALUE1, DPWQ_Other.NAME, [USERLIST-DWQID].DWQID " & _
            "FROM DPWQ_Other, [USERLIST-RGID], [USERLIST-DWQID] " & _
            "GROUP BY [USERLIST-RGID].RGID, 0, DPWQ_Other.PARMID, " & _
             "DPWQ_Other.VALUE1, DPWQ_Other.NAME, [USERLIST-DWQID].DWQID"
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            sqlstring = "INSERT INTO DefaultParmWQ ( DEFID, DELUID, PARMID, VALUE1, NAME, DWQID ) " & _
            "SELECT [USERLIST-DEFID].DEFID, DPWQ_GQSD.DELUID, DPWQ_GQSD.PARMID, DPWQ_GQSD.VALUE1, " & _
            "DPWQ_GQSD.NAME, [USERLIST-DWQID].DWQID " & _
            "FROM [USERLIST-DWQID], [USERLIST-DEFID], DPWQ_GQSD " & _
            "GROUP BY [USERLIST-DEFID].DEFID, DPWQ_GQSD.DELUID, DPWQ_GQSD.PARMID, " & _
            "DPWQ_GQSD.VALUE1, DPWQ_GQSD.NAME, [USERLIST-DWQID].DWQID HAVING ((([USERLIST-DWQID].DWQID)=2))"
            ' The HAVING filter keeps only DWQID 2, so these GQSD rows are added for that one
            ' water quality set, with the template's own DELUID.
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

            sqlstring = "INSERT INTO DefaultParmWQ ( DEFID, DELUID, PARMID, VALUE1, NAME, DWQID ) " & _
            "SELECT [USERLIST-RGID].RGID, [FIXEDLIST-LandLayers].LAYER, DPWQ_RGID.PARMID, " & _
            "DPWQ_RGID.VALUE1, DPWQ_RGID.NAME, [USERLIST-DWQID].DWQID " & _
            "FROM [USERLIST-RGID], [USERLIST-DWQID], [FIXEDLIST-LandLayers], DPWQ_RGID " & _
            "GROUP BY [USERLIST-RGID].RGID, [FIXEDLIST-LandLayers].LAYER, " & _
             "DPWQ_RGID.PARMID, DPWQ_RGID.VALUE1, DPWQ_RGID.NAME, [USERLIST-DWQID].DWQID"
            ' LAYER from the fixed land-layer list is stored as DELUID, giving one row per RGID,
            ' layer, template row and DWQID.
            cmd1.CommandText = sqlstring.ToString()
            cnt = cmd1.ExecuteNonQuery()

        Catch ex As Exception
            ' The error is shown and the transaction undone before Throw passes it on, so the
            ' commit after the block runs only on success.
            MsgBox("Error In Initialzing Default parameter tables!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            transaction.Rollback()
            transaction.Dispose()
            cmd1.Dispose()
            Throw
        Finally

        End Try

        ' The commit runs after the Try block and is reached only when every statement
        ' succeeded.
        transaction.Commit()
        transaction.Dispose()
        cmd1.Dispose()

    End Sub

End Class
