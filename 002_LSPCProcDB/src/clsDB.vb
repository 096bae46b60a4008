Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.Globalization


''' <summary>
''' Runs a whole upload in its constructor: it opens an Access .mdb file and empties each table
''' named in dictTblName. It then inserts the comma-separated records held in dictTblRecs, rebuilds
''' the derived TMDL, point-source and weather-multiplier tables, and starts the model executable on
''' the database. The result goes into fMain.isUploadDB. Every method shares the single connection
''' in dbconn, and each step opens its own transaction on it.
''' </summary>
Public Class clsDB
    ''' <summary>
    ''' Path of the .mdb file. It is used to build the connection string, is shown in the success
    ''' message, and is passed in quotes as the only argument to the model executable.
    ''' </summary>
    Private ProjectDatabase As String
    ''' <summary>
    ''' Shared by every method. It is opened in OpenDatabase and closed in CloseDatabase after
    ''' ProcessDatabase returns. It is Nothing when opening fails.
    ''' </summary>
    Private dbconn As OleDbConnection
    ''' <summary>
    ''' Maps a table name to its records, each one comma-separated line. UploadTablesToDatabase
    ''' picks the insert statement from the key, and a key that matches no Case is skipped after its
    ''' status and log lines.
    ''' </summary>
    Private dictTblRecs As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Only the keys are read here. Each key names a table whose rows are all deleted before the
    ''' upload.
    ''' </summary>
    Private dictTblName As Dictionary(Of String, String)
    ''' <summary>
    ''' Cast from an Object argument in the constructor. WriteStatus writes progress text to it.
    ''' </summary>
    Private lblStatus As ToolStripStatusLabel
    Private lblStrip As StatusStrip
    Private PSFile As String = String.Empty
    ''' <summary>
    ''' Set to True only when the constructor gets a file name that is not blank after trimming.
    ''' PSFile then holds the trimmed name.
    ''' </summary>
    Private withPS As Boolean = False
    ''' <summary>
    ''' Owned by the caller. This class writes lines to it but never flushes or closes it.
    ''' </summary>
    Private wrlog As StreamWriter
    ''' <summary>
    ''' Receives the outcome through isUploadDB. It is closed when deleting or uploading fails.
    ''' </summary>
    Private fMain As frmMain
    ''' <summary>
    ''' File name only. ShowLSPCGUI resolves it against the folder of the entry assembly, so the
    ''' executable must sit beside the running program.
    ''' </summary>
    Private LSPCExeModel As String = "LSPCModel50.exe"

    ''' <summary>
    ''' All work happens here, so creating the object runs the full upload on the calling thread
    ''' before New returns. _strip and _label must really be a StatusStrip and a
    ''' ToolStripStatusLabel, or DirectCast throws InvalidCastException. _psfile must not be
    ''' Nothing, because Trim is called on it.
    ''' </summary>
    Public Sub New(ByVal _fmain As frmMain, ByVal _aDatabase As String, ByVal _psfile As String, ByVal _aDictTblRecs As Dictionary(Of String, List(Of String)), ByVal _aDictTblName As Dictionary(Of String, String), ByVal _strip As Object, ByVal _label As Object, ByVal _wrlog As StreamWriter)
        'dbconn exists to connect to specific database
        fMain = _fmain
        ProjectDatabase = _aDatabase
        dictTblRecs = _aDictTblRecs
        dictTblName = _aDictTblName
        lblStatus = DirectCast(_label, ToolStripStatusLabel)
        lblStrip = DirectCast(_strip, StatusStrip)
        ' Trimming first means a name made only of spaces counts as no file, so withPS stays
        ' False.
        If Not String.IsNullOrEmpty(_psfile.Trim()) Then
            withPS = True
            PSFile = _psfile.Trim()
        End If
        ' Must be assigned before the first WriteLog call on the next line, which writes through
        ' this writer.
        wrlog = _wrlog
        WriteLog("Initilizing DB class ...")
        ' OpenDatabase returns False only after it has shown an error and asked the application to
        ' exit. In that case isUploadDB is set to False and no table is touched. On success, the
        ' connection is closed only after ProcessDatabase returns, which is after the model
        ' executable has been started. Closing an OleDbConnection that ProcessDatabase already
        ' closed in its Catch does not throw.
        If OpenDatabase() Then
            fMain.isUploadDB = ProcessDatabase()
            CloseDatabase()
        Else
            fMain.isUploadDB = False
        End If
    End Sub

    ''' <summary>
    ''' Each message goes to both the caller's log file and the debugger output. Nothing is flushed
    ''' here, so log text may sit in the writer's buffer until the caller flushes it.
    ''' </summary>
    Private Sub WriteLog(ByVal msg As String)
        wrlog.WriteLine(msg)
        Debug.WriteLine(msg)
    End Sub

    ''' <summary>A decimal of the setup file, which is written with a point, as a Jet SQL literal in any culture.</summary>
    Private Shared Function InvariantSingle(ByVal value As String) As String
        ' Parsing and printing with the invariant culture keeps the point as the separator. For
        ' example, "12.5" comes back as "12.5" even when the current culture would print "12,5",
        ' which would add an extra value to an INSERT list. The value passes through Single, so
        ' precision is limited to about seven significant digits. An empty or non-numeric field
        ' throws FormatException, which ends the whole upload in its Catch.
        Return Single.Parse(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    Private Sub WriteStatus(ByVal msg As String)
        ' Refresh forces an immediate repaint, because the upload runs on the UI thread without
        ' pumping messages and the label would otherwise not update until the end.
        lblStatus.Text = msg
        lblStrip.Refresh()
    End Sub

    ''' <summary>
    ''' Open a database connection to an Access MDB
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks>
    ''' Assume access database is a valid Access file
    ''' </remarks>
    Private Function OpenDatabase() As Boolean
        ' The wait cursor set here is restored only when ProcessDatabase reaches its last lines.
        ' Failure paths leave it as it is.
        WriteLog("Opening Database ...")
        Cursor.Current = Cursors.WaitCursor
        Try
            dbconn = New OleDbConnection()
            ' OpenMDBDatabase only builds the connection object. If the extension is not exactly
            ' ".mdb" (the comparison is case-sensitive, so ".MDB" also fails), it returns Nothing
            ' without a message, and Open below then throws, landing in the general Catch.
            dbconn = OpenMDBDatabase(ProjectDatabase)
            dbconn.Open()
            Return True
        Catch ex As OleDbException
            Dim msg As String = "Error opening database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dbconn = Nothing
            ' Application.Exit only asks the message loops to close and returns. Execution
            ' continues, so False is still returned and the constructor records isUploadDB =
            ' False.
            Application.Exit()
            Return False
        Catch ex As Exception
            Dim msg As String = "Error opening database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dbconn = Nothing
            Application.Exit()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Close the main database
    ''' </summary>
    Private Sub CloseDatabase()
        ' Closes the shared connection. Every transaction begun on it must already be committed or
        ' abandoned by this point.
        dbconn.Close()
    End Sub

    ''' <summary>
    ''' Opens an Access mdb database
    ''' </summary>
    ''' <param name="aDataBaseName">FileName of the database</param>
    ''' <returns>an OleDbConnection</returns>
    Private Function OpenMDBDatabase(ByVal aDataBaseName As String) As OleDbConnection
        ' Builds a Jet 4.0 OLE DB connection string but does not open it. For example,
        ' "C:\proj\model.mdb" gives "Provider=Microsoft.Jet.OLEDB.4.0; Data
        ' Source=C:\proj\model.mdb". Any other extension returns Nothing.
        Dim DBConn As OleDbConnection = Nothing
        Try
            Dim strConnection As String = ""
            Dim ext As String = Path.GetExtension(aDataBaseName)
            If ext = ".mdb" Then
                strConnection = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & aDataBaseName
                ' The existence check comes after the string is built but before the connection is
                ' created. A missing file raises ApplicationException, which the general Catch
                ' shows before asking the application to exit and returning Nothing.
                If Not File.Exists(aDataBaseName) Then
                    'database not found
                    Throw New ApplicationException("Database " & aDataBaseName & " Not found")
                End If
                DBConn = New OleDbConnection(strConnection)
            End If

            Return DBConn
        Catch ex As OleDbException
            Dim msg As String = "Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
            Return Nothing
        Catch ex As Exception
            Dim msg As String = "Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the steps in a fixed order: delete old rows, insert new records, rebuild derived
    ''' tables, report, launch the model. Each of these steps returns False on failure, and the
    ''' chain stops at the first False. The derived-table queries read the freshly uploaded tables,
    ''' so they cannot run before the upload. The result becomes fMain.isUploadDB.
    ''' </summary>
    Private Function ProcessDatabase() As Boolean
        Try
            Dim deletedSuccessfully As Boolean = DeleteRecordsFromLSPCDB()
            ' When deletion fails, the tables emptied before the failing one stay empty, because
            ' each table's delete was committed on its own.
            If Not deletedSuccessfully Then
                Return False
            End If

            '======================================
            'upload tables into database
            'pass on project database file name 
            'pass on tblrecs dictionary
            Dim uploadedSuccessfully As Boolean = UploadTablesToDatabase()
            '======================================

            '=================================================================================
            ' Run a LSPC routine to initialize the TMDL and Weather Multipler tables
            '=================================================================================
            If Not uploadedSuccessfully OrElse Not InitializeTMDLTables() Then
                ' OrElse short-circuits, so InitializeTMDLTables runs only after a successful
                ' upload. Either failure returns here without the success message or the model
                ' launch.
                Return False
            Else

                Dim msg As String = "Uploaded Tables To " & vbCrLf & vbCrLf & ProjectDatabase.ToString
                MessageBox.Show(msg, "", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Runs while the connection is still open. The constructor closes it only after
                ' this method returns.
                ShowLSPCGUI()
            End If

        Catch ex As OleDb.OleDbException
            Dim msg As String = "Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Closes the connection here. Control returns to the constructor, whose later
            ' CloseDatabase call then does nothing.
            dbconn.Close()
            Return False
        Catch ex As Exception
            Dim msg As String = "Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dbconn.Close()
            Return False
        End Try
        ' Reached only on full success, the only path that restores the normal cursor.
        Cursor.Current = Cursors.Default
        Return True
    End Function

    Private Sub ShowLSPCGUI()
        ' The executable is looked up beside the entry assembly, not in the current directory.
        ' GetEntryAssembly can be Nothing when the code is not started from a managed executable.
        Dim appFolder As String = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)
        Debug.WriteLine("App Folder=" & appFolder)
        Dim ex_path As String = Path.Combine(appFolder, LSPCExeModel)
        Dim myProcess As New Process()
        myProcess.StartInfo.FileName = ex_path
        ' Wrapping the path in double quotes keeps a database path containing spaces as one
        ' argument.
        myProcess.StartInfo.Arguments = """" & ProjectDatabase & """"
        ' Start does not wait for the model to exit. If the executable is missing, Start throws,
        ' and ProcessDatabase's general Catch turns that into a False result after the success
        ' message has already been shown.
        myProcess.Start()
    End Sub

    ''' <summary>
    ''' Empties every table named in dictTblName, each in its own committed transaction. It stops at
    ''' the first table that reports -1 and returns False. A run with no keys succeeds without
    ''' touching the database.
    ''' </summary>
    Private Function DeleteRecordsFromLSPCDB() As Boolean
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim recsDeleted As Integer = 0
            Dim tableCount As Integer = 0
            'sequence through the dictionary - delete the records from each table
            For Each tbl As String In dictTblName.Keys
                ' A value of -1 marks failure, separate from 0, which is a valid count for a table
                ' that was already empty.
                recsDeleted = DeleteRecordsFromTable(tbl)
                If recsDeleted < 0 Then
                    Return False
                End If
                ' Produces a line such as "Deleted 42 records from Landuse", sent to both the log
                ' and the status label.
                Dim msg As String = "Deleted " & recsDeleted.ToString & " records from " & tbl
                WriteLog(msg)
                WriteStatus(msg)
                tableCount += 1
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.Source & vbCrLf & ex.StackTrace)
            fMain.Close()
            Return False
        End Try
        Cursor.Current = Cursors.Default
        Return True
    End Function

    ''' <summary>
    ''' Deletes all rows of one table and returns how many were removed, or -1 after showing the
    ''' error and closing the main form. Brackets let names with spaces or hyphens work. For
    ''' example, "Input-Output File Paths" gives "Delete * From [Input-Output File Paths]", Jet's
    ''' form of an unconditional delete.
    ''' </summary>
    Private Function DeleteRecordsFromTable(ByVal aTable As String) As Integer
        Dim recsAffected As Integer = 0
        Dim tblName As String = "[" & aTable & "]"
        Try
            Dim sql As New StringBuilder()
            sql = New StringBuilder()
            sql.Append("Delete * From ")
            sql.Append(tblName.ToString)
            ' A separate transaction per table means each delete is committed before the next
            ' table is processed.
            Dim tran As OleDbTransaction = dbconn.BeginTransaction()
            Dim cmd As New OleDbCommand()
            cmd.Connection = dbconn
            cmd.Transaction = tran
            cmd.CommandText = sql.ToString()
            Try
                ' ExecuteNonQuery returns the number of rows the DELETE removed. That number is
                ' what the caller logs.
                recsAffected = cmd.ExecuteNonQuery()
                tran.Commit()
                tran.Dispose()
                cmd.Dispose()
                sql = Nothing
            Catch ex As Exception
                ' Only the current table's delete is rolled back. Earlier tables were already
                ' committed.
                tran.Rollback()
                MsgBox(ex.Message & vbCrLf & ex.Source & vbCrLf & ex.StackTrace)
                fMain.Close()
                Return -1
            End Try
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.Source & vbCrLf & ex.StackTrace)
            fMain.Close()
            Return -1
        End Try
        Return recsAffected
    End Function

    ''' <summary>
    ''' Inserts every record of every key in dictTblRecs inside one transaction, committed only
    ''' after all tables succeed. Any exception (a bad number, a record with too few fields, or an
    ''' SQL error) jumps to the Catch before the Commit, so none of the inserts are committed.
    ''' Records are split on commas with no quoting rules, so a field value may not contain a comma.
    ''' Fields appended without CInt or InvariantSingle go into the SQL text exactly as written, so
    ''' a text field must already be in SQL literal form in the record. CInt rounds halves to even,
    ''' so "2.5" becomes 2 and "3.5" becomes 4, and it throws on text that is not numeric.
    ''' </summary>
    Private Function UploadTablesToDatabase() As Boolean
        Cursor.Current = Cursors.WaitCursor
        Dim recs_uploaded As Integer = 0
        Dim aListOfRecords As New List(Of String)
        Try
            ' The single command and transaction are reused for every statement. Only CommandText
            ' and, in two Cases, Parameters change between executions.
            Dim tran As OleDbTransaction = dbconn.BeginTransaction()
            Dim cmd As New OleDbCommand()
            cmd.Connection = dbconn
            cmd.Transaction = tran
            For Each tbl As String In dictTblRecs.Keys
                ' The key was just read from the same dictionary, so the lookup finds it and
                ' replaces aListOfRecords with that table's list.
                dictTblRecs.TryGetValue(tbl, aListOfRecords)
                WriteStatus("Appending records into table: " & tbl)
                WriteLog("Appending records into table: " & tbl)
                Select Case tbl
                    ' A record such as "101,21,'Urban',350.5" becomes INSERT INTO [Landuse]
                    ' (SUBBASIN, LUCODE, LUDESC, AREA_AC) VALUES (101,21,'Urban',350.5). The
                    ' description goes in as written.
                    Case "Landuse"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into LandUse
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(SUBBASIN, LUCODE, LUDESC, AREA_AC) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",")
                            sql.Append(CInt(fields(1)) & ",")
                            sql.Append(fields(2).ToString + ",")
                            sql.Append(InvariantSingle(fields(3)) & ")")
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' Only the first field is used. Any further fields in the record are ignored.
                    Case "SelWatershed"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into selected watersheds
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(SUBBASIN) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ")")
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' Needs six fields. Fields 1 and 3 are text and go in as written, while fields
                    ' 4 and 5 are normalised through InvariantSingle.
                    Case "LandUseReclass"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into land use reclass
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(DELUID,DELUNAME,LUCODE,LUDESC,LU_PCT,PERIMP) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'DELUID
                            sql.Append(fields(1).ToString + ",") 'description
                            sql.Append(CInt(fields(2)) & ",") 'LUCODE
                            sql.Append(fields(3).ToString + ",") 'LUDESC
                            sql.Append(InvariantSingle(fields(4)) & ",") 'LU_PCT
                            sql.Append(InvariantSingle(fields(5)) & ")") 'PERIMP
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' These SUBBASIN/DEFID pairs are joined to LandUseMap by InitializeTMDLTables,
                    ' so they decide which TMDLTable rows are generated.
                    Case "ModelMapping"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into model mapping
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(SUBBASIN, DEFID, COMMENT) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",")
                            sql.Append(CInt(fields(1)) & ",")
                            sql.Append(fields(2).ToString + ")")
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' The target table name is fixed in the statement rather than taken from the
                    ' key. The same six-field layout applies: two integers followed by four
                    ' decimals.
                    Case "Watershed_Physical"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into watershed physical
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO WATERSHED_PHYSICAL")
                            sql.Append("(SUBBASIN,DELUID,SLSUR,LSUR,MELEV,RMELEV) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'Subbasin ID
                            sql.Append(CInt(fields(1)) & ",") 'Watershed ID
                            sql.Append(InvariantSingle(fields(2)) & ",") 'Slsur
                            sql.Append(InvariantSingle(fields(3)) & ",") 'Lsur
                            sql.Append(InvariantSingle(fields(4)) & ",") 'MELEV 
                            sql.Append(InvariantSingle(fields(5)) & ")") 'RMELEV 
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' Reads fields 0 through 16, so a record with fewer than 17 fields throws
                    ' IndexOutOfRangeException and abandons the upload. The two irrigation columns
                    ' are always written as 0.0, whatever the record holds.
                    Case "ReachModel"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into reach model
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(SUBBASIN, RCHID, RGID, TRGID, CONTROL, LAKEFG, ")
                            sql.Append("DEPINIT_M, LEN_M, SLOPE, WID_M, DEP_M, R1, R2, W1, ")
                            sql.Append("MANNING_N, CRRAT, KS, IrrigWD, IrrigDEP)")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'Subbasin
                            sql.Append(CInt(fields(1)) & ",") 'RCHID
                            sql.Append(CInt(fields(2)) & ",") 'RGID
                            sql.Append(CInt(fields(3)) & ",") 'TRGID
                            sql.Append(CInt(fields(4)) & ",") 'CONTROL
                            sql.Append(CInt(fields(5)) & ",") 'LAKEFG
                            sql.Append(InvariantSingle(fields(6)) & ",") 'DEPINIT_M
                            sql.Append(InvariantSingle(fields(7)) & ",") 'LEN_M
                            sql.Append(InvariantSingle(fields(8)) & ",") 'SLOPE
                            sql.Append(InvariantSingle(fields(9)) & ",") 'WID_M
                            sql.Append(InvariantSingle(fields(10)) & ",") 'DEP_M
                            sql.Append(InvariantSingle(fields(11)) & ",") 'R1
                            sql.Append(InvariantSingle(fields(12)) & ",") 'R2
                            sql.Append(InvariantSingle(fields(13)) & ",") 'W1
                            sql.Append(InvariantSingle(fields(14)) & ",") 'Manning's n
                            sql.Append(InvariantSingle(fields(15)) & ",") 'Crrat
                            sql.Append(InvariantSingle(fields(16)) & ",") 'ks
                            sql.Append("0.0,") 'IrrigWD
                            sql.Append("0.0)") 'IrrigDEP
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' Three integer fields per record: reach, outlet and target reach.
                    Case "ReachNetwork"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into RchRes Network
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(RCHID, OUTLET,TARGETRCH) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'Reach ID 
                            sql.Append(CInt(fields(1)) & ",") 'Outlet 
                            sql.Append(CInt(fields(2)) & ")") 'Target Reach
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' PERMIT and PIPE go in as written. They must match DMR's values exactly,
                    ' because InitializeTMDLTables joins the two tables on both columns.
                    Case "SelDischarge"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(PERMIT, PIPE, SUBBASIN) ")
                            sql.Append("VALUES (")
                            sql.Append(fields(0).ToString + ",") 'Permit #
                            sql.Append(fields(1).ToString + ",") 'Pipe ID
                            sql.Append(CInt(fields(2)) & ")") 'SubBasin ID
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' None of the four fields is converted, so all of them, including the numeric
                    ' WD_Target, reach the SQL exactly as written in the record.
                    Case "PS_Withdrawal_Target"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into withdrawal targets
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(SUBBASIN, PERMIT, PIPE, WD_Target) ")
                            sql.Append("VALUES (")
                            sql.Append(fields(0) + ",") 'Subbasin ID
                            sql.Append(fields(1).ToString + ",") 'Permit ID
                            sql.Append(fields(2).ToString + ",") 'PipeID
                            sql.Append(fields(3) + ")") 'WD_target
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' PARM goes in as written. InitializeTMDLTables later joins it to
                    ' ModelParm.PARM to pick the water-quality parameters.
                    Case "SelParm"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into table Selected Parm
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(PARM) ")
                            sql.Append("VALUES (")
                            sql.Append(fields(0).ToString + ")")
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' WSTNUM and WFILEID link stations to weather files for the WeatherMultipliers
                    ' rebuild.
                    Case "WeatherCombinations"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into table Weather
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(WSTNUM, WFILENUM, WFILEID) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'WSTNUM
                            sql.Append(CInt(fields(1)) & ",") 'WFILENUM
                            sql.Append(CInt(fields(2)) & ")") 'WFILEID
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' WFILETYPE links a file type to its parameter columns in the
                    ' WeatherMultipliers rebuild.
                    Case "WeatherFileStructure"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into table Weather
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(WFILETYPE, WCOLUMN, WPARMID) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'WFILETYPE
                            sql.Append(CInt(fields(1)) & ",") 'WCOLUMN
                            sql.Append(CInt(fields(2)) & ")") 'WPARMID
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' FILENAME goes in as written. WFILETYPE joins this table to
                    ' WeatherFileStructure.
                    Case "WeatherFileNames"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into table Weather
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(WFILEID, FILENAME, WFILETYPE) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'WFILEID
                            sql.Append(fields(1).ToString + ",") 'FILENAME
                            sql.Append(CInt(fields(2)) & ")") 'WFILETYPE
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' FRACTION is the only decimal. The other three fields must be integers for
                    ' CInt.
                    Case "WeatherMapping"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into weather mapping
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(SUBBASIN, WSTNUM, FRACTION, WSRANK) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'Subbasin ID 
                            sql.Append(CInt(fields(1)) & ",") 'WSTNUM
                            sql.Append(InvariantSingle(fields(2)) & ",") 'Fraction
                            sql.Append(CInt(fields(3)) & ")") 'WSRank
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    Case "WeatherElevation"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into table Weather
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(WSTNUM, Elevation_FT) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'WSTNUM
                            ' An empty elevation would make InvariantSingle throw. Instead, 0.0 is
                            ' written when fields(1) is the String.Empty instance, since Is
                            ' compares references, not text.
                            If Not fields(1) Is String.Empty Then
                                sql.Append(InvariantSingle(fields(1)) & ")") 'Elevation
                            Else
                                sql.Append("0.0)") 'Elevation
                            End If
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' One DELUID per record, followed by its precipitation and evapotranspiration
                    ' multipliers as decimals.
                    Case "WeatherMultipliers_DELUID"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into table Weather
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(DELUID, PREMULT, PETMULT) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(fields(0)) & ",") 'DELUID
                            sql.Append(InvariantSingle(fields(1)) & ",") 'PREMULT
                            sql.Append(InvariantSingle(fields(2)) & ")") 'PETMULT
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' PERMIT, PIPE, PARM and NAME are sent as OLE DB parameters rather than text.
                    ' OLE DB binds "?" markers by position and ignores the names, so the
                    ' AddWithValue calls must stay in column order. The date field is wrapped in #
                    ' as a Jet date literal, for example "2010-01-31" becomes #2010-01-31#.
                    ' FLOW_CFS and CONC go in as written. DATE is bracketed because it is a
                    ' reserved word.
                    Case "DMR"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into Loads 
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append(" (PERMIT, PIPE, PARM, NAME, [DATE], FLOW_CFS, CONC) ")
                            sql.Append("VALUES (")
                            sql.Append("?, ") 'Permit #
                            sql.Append("?, ") 'Pipe 
                            sql.Append("?, ") ' PARM
                            sql.Append("?, ") ' DMR Name
                            sql.Append("#" + fields(4).ToString + "#, ") 'Date
                            sql.Append(fields(5) + ",") 'Flow_CFS
                            sql.Append(fields(6) + ")") 'CONC
                            cmd.CommandText = sql.ToString()
                            ' Clearing before and after keeps this record's values from being sent
                            ' with the next statement, because the shared command is reused by
                            ' Cases that add no parameters.
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@PERMIT", fields(0).ToString)
                            cmd.Parameters.AddWithValue("@PIPE", fields(1).ToString)
                            cmd.Parameters.AddWithValue("@PARM", fields(2).ToString)
                            cmd.Parameters.AddWithValue("@NAME", fields(3).ToString)
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            cmd.Parameters.Clear()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' Each record is one integer, so it is converted whole without splitting. Text
                    ' that is not an integer throws and abandons the upload.
                    Case "USERLIST-DEFID"
                        recs_uploaded = 0
                        'upload list of def ids (landuse on pervious and reaches)
                        For Each reCord As String In aListOfRecords
                            Dim sql As New StringBuilder()
                            'insert list of def ids
                            sql.Append("INSERT INTO [USERLIST-DEFID] ")
                            sql.Append("(DEFID) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(reCord) & ")")
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            sql = Nothing
                        Next

                    ' Each record is a single DELUID integer. It goes through CInt with no split.
                    Case "USERLIST-Landuse"
                        recs_uploaded = 0
                        'upload list of land use ids
                        For Each reCord As String In aListOfRecords
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO [USERLIST-Landuse] ")
                            sql.Append("(DELUID) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(reCord) & ")") 'DELUID
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                        Next

                    ' Each record is a single RGID integer.
                    Case "USERLIST-RGID"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO [USERLIST-RGID] ")
                            sql.Append("(RGID) ")
                            sql.Append("VALUES (")
                            sql.Append(CInt(reCord) & ")") 'RGID
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' The record list is ignored. Values 1, 2 and 3 are always inserted, giving
                    ' three rows, but only when the key is present in dictTblRecs.
                    Case "USERLIST-SedClass"
                        recs_uploaded = 0
                        For sclas As Integer = 1 To 3
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO [USERLIST-SedClass] ")
                            sql.Append("(SedClass) ")
                            sql.Append("VALUES (")
                            sql.Append(sclas & ")") 'SedClass
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' Both paths are sent as positional parameters, so backslashes and quotes need
                    ' no SQL escaping. The record is still split on commas, so neither path may
                    ' contain a comma.
                    Case "Input-Output File Paths"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into file paths
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append("(OUTPUT_PATH,WEATHER_PATH) ")
                            sql.Append("VALUES (")
                            sql.Append("?, ") 'output
                            sql.Append("?)") 'Weather
                            cmd.CommandText = sql.ToString()
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@OUTPUT_PATH", fields(0).ToString)
                            cmd.Parameters.AddWithValue("@WEATHER_PATH", fields(1).ToString)
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            cmd.Parameters.Clear()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' The start and end fields become Jet # date literals. DELT_MIN goes in as
                    ' written, for example "1/1/2000,12/31/2005,60" gives #1/1/2000#,
                    ' #12/31/2005#, 60.
                    Case "Simulation Time"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into simulation time
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append(" (RUNSTART,RUNEND,DELT_MIN) ")
                            sql.Append("VALUES (")
                            sql.Append("#" + fields(0) + "#, ") 'RUNSTART
                            sql.Append("#" + fields(1) + "#, ") 'RUNEND
                            sql.Append(fields(2) + ")") 'DELT_MIN
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                    ' Same layout as Simulation Time: two # date literals followed by OUTOPTION as
                    ' written.
                    Case "Output Time"
                        recs_uploaded = 0
                        For Each reCord As String In aListOfRecords
                            'insert into output time
                            Dim fields() As String = reCord.Split(","c)
                            Dim sql As New StringBuilder()
                            sql.Append("INSERT INTO ")
                            sql.Append("[" + tbl.ToString + "] ")
                            sql.Append(" (OUTSTART,OUTEND,OUTOPTION) ")
                            sql.Append("VALUES (")
                            sql.Append("#" + fields(0) + "#, ") 'OUTSTART
                            sql.Append("#" + fields(1) + "#, ") 'OUTEND
                            sql.Append(fields(2) + ")") 'OUTOPTION
                            cmd.CommandText = sql.ToString()
                            Dim recdsAffected As Integer = cmd.ExecuteNonQuery()
                            recs_uploaded += recdsAffected
                            sql = Nothing
                            fields = Nothing
                        Next
                        WriteLog("Inserted " & recs_uploaded.ToString & " records in table " & tbl)

                End Select
            Next
            ' The only commit. Every insert from every table becomes visible together, and only
            ' when no record failed.
            tran.Commit()
            tran.Dispose()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            ' Reached before the Commit, so this method's inserts are not committed. The main form
            ' is closed and False stops ProcessDatabase's chain.
            MessageBox.Show("Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            fMain.Close()
            Return False
        End Try
    End Function

    Private Function InitializeTMDLTables() As Boolean
        'Initialize LSPC Model TMDL/Weather tables 
        '  This process is to eliminate 1000 of LSPC weather, land use and other LSPC prep work
        Dim tran As OleDbTransaction = dbconn.BeginTransaction()
        ' Rebuilds TMDLTable, PS_Timeseries, WeatherMultipliers and TMDLTablePS from the uploaded
        ' tables in one transaction. Each DELETE runs before that table's INSERTs, so a rerun
        ' replaces rather than adds rows. BeginTransaction sits outside the Try, so a failure
        ' there reaches ProcessDatabase's Catch instead of the one below.
        Dim cmd As New OleDbCommand()
        cmd.Connection = dbconn
        cmd.Transaction = tran
        Dim recs_uploaded As Integer = 0
        Try
            WriteStatus("Initializing database ...")
            WriteLog("Initializing database ...")
            ' Empties TMDLTable before its three INSERTs refill it.
            Dim sql As String = "DELETE TMDLTable.* FROM TMDLTable "
            cmd.CommandText = sql.ToString()
            recs_uploaded = cmd.ExecuteNonQuery()
            '--Nonpoint Source Loads
            sql = "INSERT INTO TMDLTable ( SUBBASIN, DELUID, DWQID, reduce ) " &
                    "Select Modelmapping.SUBBASIN, LandUseMap.DELUID, 0 As DWQID, 0 As REDUCE " &
                    "FROM Modelmapping INNER JOIN LandUseMap On Modelmapping.DEFID = LandUseMap.DEFID " &
                    " GROUP BY Modelmapping.SUBBASIN, LandUseMap.DELUID, 0, 0 " &
                    " ORDER BY Modelmapping.SUBBASIN"
            ' The statement above adds one row per distinct SUBBASIN and DELUID pair reached
            ' through ModelMapping.DEFID = LandUseMap.DEFID. DWQID and reduce are both 0, marking
            ' the non-point load without a constituent.
            cmd.CommandText = sql.ToString()
            recs_uploaded = cmd.ExecuteNonQuery()

            '=== Adding all needed land uses for Non-point Sources Load ======================
            '--Water Quality Constituent Load
            sql = "INSERT INTO TMDLtable ( SUBBASIN, DELUID, DWQID, reduce ) " &
                 "Select Modelmapping.SUBBASIN, LandUseMap.DELUID, ModelParm.DWQID, 0 As reduce " &
                 "From SelParm INNER Join ModelParm On SelParm.PARM = ModelParm.PARM, " &
                 "Modelmapping INNER Join LandUseMap On Modelmapping.DEFID = LandUseMap.DEFID " &
                 "Group By Modelmapping.SUBBASIN, LandUseMap.DELUID, ModelParm.DWQID " &
                 "Order By Modelmapping.SUBBASIN, LandUseMap.DELUID, ModelParm.DWQID "
            ' The comma between the two join groups is a cross join. Every SUBBASIN/DELUID pair
            ' gets one row for each DWQID of the selected parameters. For example, 2 pairs and 3
            ' SelParm entries matching ModelParm give 6 rows.
            cmd.CommandText = sql.ToString()
            recs_uploaded = cmd.ExecuteNonQuery()

            '--Non-Water Quality Load
            sql = "INSERT INTO TMDLtable ( SUBBASIN, DELUID, DWQID, reduce ) " &
               "Select Modelmapping.SUBBASIN, LandUseMap.DELUID, OTHERPointSourcePARM.PSQID, 0 As reduce " &
               "From OTHERPointSourcePARM, Modelmapping INNER Join LandUseMap On Modelmapping.DEFID = LandUseMap.DEFID " &
               "Group By Modelmapping.SUBBASIN, LandUseMap.DELUID, OTHERPointSourcePARM.PSQID " &
               "HAVING(((OTHERPointSourcePARM.PSQID) < 104)) " &
               "ORDER BY Modelmapping.SUBBASIN, LandUseMap.DELUID"
            ' This pairs every SUBBASIN/DELUID with every OTHERPointSourcePARM PSQID below 104.
            ' The HAVING clause applies the limit after grouping removes duplicate pairs.
            cmd.CommandText = sql.ToString()
            recs_uploaded = cmd.ExecuteNonQuery()

            '--Initialize LSPC/TMDL tables
            sql = "Delete PS_Timeseries.* FROM PS_Timeseries"
            cmd.CommandText = sql.ToString()
            ' PS_Timeseries is emptied before the join with DMR refills it.
            recs_uploaded = cmd.ExecuteNonQuery()
            sql = "INSERT INTO PS_Timeseries ( SUBBASIN, PERMIT, PIPE, PARM, Name, FLOW, LOAD, [Date]) " &
                    "Select SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, DMR.PARM, DMR.NAME, DMR.FLOW_CFS As FLOW," &
                    " IIf([CONC] Is Null,0,[FLOW_CFS]*[CONC]) As LOAD, DMR.Date " &
                    "From SelDischarge INNER Join DMR On (SelDischarge.[PERMIT] = DMR.[PERMIT]) And (SelDischarge.[PIPE] = DMR.[PIPE])"
            cmd.CommandText = sql.ToString()
            ' Each DMR row whose PERMIT and PIPE both match a SelDischarge row gives one
            ' time-series row for that subbasin. LOAD is FLOW_CFS times CONC, for example 2.5
            ' times 4 gives 10, or 0 when CONC is null.
            recs_uploaded = cmd.ExecuteNonQuery()

            sql = "Delete WeatherMultipliers.* FROM WeatherMultipliers"
            cmd.CommandText = sql.ToString()
            ' WeatherMultipliers is emptied before the rebuild below.
            recs_uploaded = cmd.ExecuteNonQuery()

            '--For Surface metorological data station
            sql = "INSERT INTO WeatherMultipliers ( WSTNUM, WPARMID, WMULT ) " &
                "Select WeatherCombinations.WSTNUM, WeatherFileStructure.WPARMID, 1 As WMULT " &
                "From WeatherFileStructure INNER Join (WeatherCombinations INNER Join WeatherFileNames " &
                "On WeatherCombinations.WFILEID = WeatherFileNames.WFILEID) On WeatherFileStructure.WFILETYPE = WeatherFileNames.WFILETYPE " &
                "GROUP BY WeatherCombinations.WSTNUM, WeatherFileStructure.WPARMID"
            cmd.CommandText = sql.ToString()
            ' The statement above gives every station one row per weather parameter carried by its
            ' file types, each with multiplier 1. Grouping removes duplicates when several files
            ' of one station share a parameter.
            recs_uploaded = cmd.ExecuteNonQuery()

            '--TMDL Point Source Parms
            sql = "Delete TMDLTablePS.* FROM TMDLTablePS"
            cmd.CommandText = sql.ToString()
            ' TMDLTablePS is emptied before the three point-source INSERTs.
            recs_uploaded = cmd.ExecuteNonQuery()

            'point source - loads
            sql = "INSERT INTO tmdltableps ( SUBBASIN, PERMIT, PIPE, PSQID ) " &
                "Select DISTINCT SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, 0 As PSQID " &
                "From SelDischarge Order By SelDischarge.SUBBASIN"
            cmd.CommandText = sql.ToString()
            ' Adds one row per distinct discharge with PSQID 0, the base flow row.
            recs_uploaded = cmd.ExecuteNonQuery()

            sql = "INSERT INTO tmdltableps ( SUBBASIN, PERMIT, PIPE, PSQID ) " &
               "Select DISTINCT SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, ModelParm.DWQID " &
               "FROM SelDischarge, ListOfPOINT_GQUAL INNER JOIN ModelParm On ListOfPOINT_GQUAL.PARM = ModelParm.PARM " &
               "ORDER BY SelDischarge.SUBBASIN"
            cmd.CommandText = sql.ToString()
            ' The statement above cross joins every discharge with each parameter in
            ' ListOfPOINT_GQUAL that ModelParm maps to a DWQID. For example, 4 discharges and 2
            ' parameters give 8 rows, and DISTINCT removes repeats.
            recs_uploaded = cmd.ExecuteNonQuery()

            'point source generic parms
            sql = "INSERT INTO tmdltableps ( SUBBASIN, PERMIT, PIPE, PSQID ) " &
                    "Select DISTINCT SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, OTHERPointSourcePARM.PSQID " &
                   "FROM SelDischarge, ListOfPOINT_OTHER INNER JOIN OTHERPointSourcePARM On ListOfPOINT_OTHER.PSQID = OTHERPointSourcePARM.PSQID " &
                    "GROUP BY SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, OTHERPointSourcePARM.PSQID"
            cmd.CommandText = sql.ToString()
            ' The statement above cross joins every discharge with each PSQID listed in
            ' ListOfPOINT_OTHER. GROUP BY keeps one row per discharge and PSQID.
            recs_uploaded = cmd.ExecuteNonQuery()

            WriteStatus("Uploaded tables into database ...")
            WriteLog("Uploaded tables into database ...")
        Catch ex As Exception
            MsgBox("Error In Initializing TMDL/Weather Multiplier tables!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            ' Returns before the Commit below, so this method's deletes and inserts are not
            ' committed. The uploaded source tables were already committed by
            ' UploadTablesToDatabase.
            Return False
        End Try
        ' Reached only when every statement succeeded. All the derived tables change together
        ' here.
        tran.Commit()
        tran.Dispose()
        cmd.Dispose()
        Return True
    End Function
End Class
