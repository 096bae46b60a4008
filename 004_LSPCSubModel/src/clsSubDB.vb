Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports System.Text

''' <summary>
''' The submodel database: a copy of a model database, whose subbasins it lists and which it cuts
''' down to the subbasins chosen for the submodel.
''' </summary>
Public Class clsSubDB
    Private ProjectDatabase As String
    ''' <summary>
    ''' Set only by OpenDatabase and left as Nothing after a failed open, so QuerySubbasins and
    ''' UpdateNewDatabase need a successful OpenDatabase first.
    ''' </summary>
    Private dbconn As OleDbConnection
    Private lblStatus As ToolStripStatusLabel
    Private lblStrip As StatusStrip
    ''' <summary>
    ''' The caller's log writer; this class writes to it but never closes it.
    ''' </summary>
    Private wrlog As StreamWriter

    ' The tables with rows keyed by SUBBASIN. ReachNetwork is keyed by the reaches of ReachModel.
    Private lstSubbasinTables As New List(Of String) From {"Landuse", "SelWatershed", "ModelMapping", "WATERSHED_PHYSICAL", "ReachModel",
                                                           "SelDischarge", "PS_Withdrawal_Target", "WeatherMapping", "TMDLTable",
                                                           "TMDLTablePS", "PS_Timeseries"}

    ''' <summary>
    ''' Only stores its arguments; the database is not touched until OpenDatabase.
    ''' </summary>
    Public Sub New(ByVal aDatabase As String, ByVal strip As StatusStrip, ByVal label As ToolStripStatusLabel, ByVal _wrlog As StreamWriter)
        ProjectDatabase = aDatabase
        lblStrip = strip
        lblStatus = label
        wrlog = _wrlog
        WriteLog("Initilizing DB class ...")
    End Sub

    ''' <summary>
    ''' Each message goes both to the caller's log and to the debug output.
    ''' </summary>
    Private Sub WriteLog(ByVal msg As String)
        wrlog.WriteLine(msg)
        Debug.WriteLine(msg)
    End Sub

    ''' <summary>
    ''' Refresh repaints the strip at once, so each status shows while the deletes are still
    ''' running.
    ''' </summary>
    Private Sub WriteStatus(ByVal msg As String)
        lblStatus.Text = msg
        lblStrip.Refresh()
    End Sub

    ''' <summary>
    ''' Open a connection to the Access MDB
    ''' </summary>
    Public Function OpenDatabase() As Boolean
        WriteLog("Opening Database " & ProjectDatabase)
        Try
            ' A missing file is turned into an exception, so it takes the same log, message box
            ' and False path as a failed open.
            If Not File.Exists(ProjectDatabase) Then
                Throw New ApplicationException("Database " & ProjectDatabase & " Not found")
            End If
            dbconn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & ProjectDatabase)
            dbconn.Open()
            Return True
        Catch ex As Exception
            Dim msg As String = "Error opening database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            WriteLog(msg)
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Callers must check the returned Boolean, because dbconn is Nothing after a failure.
            dbconn = Nothing
            Return False
        End Try
    End Function

    Private Sub CloseDatabase()
        dbconn.Close()
    End Sub

    ''' <summary>
    ''' The subbasins of the model, in ascending order
    ''' </summary>
    Public Function QuerySubbasins() As List(Of Integer)
        Dim lstBasins As New List(Of Integer)
        Try
            Dim dt As New DataTable
            ' DISTINCT and ORDER BY give one ascending entry per subbasin; for example, rows 3, 1,
            ' 3 become 1, 3.
            Dim aDataAdapter As New OleDbDataAdapter("Select DISTINCT SUBBASIN From SelWatershed Order By SUBBASIN", dbconn)
            aDataAdapter.Fill(dt)
            aDataAdapter.Dispose()
            For Each row As DataRow In dt.Rows
                ' If a value cannot be converted, the Catch below ends the loop, and the subbasins
                ' read so far are returned.
                lstBasins.Add(CInt(row(0)))
            Next
            WriteLog("Queried " & lstBasins.Count.ToString & " subbasins from " & ProjectDatabase)
        Catch ex As Exception
            Dim msg As String = "Error querying subbasins..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            WriteLog(msg)
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' On any error the list is still returned, possibly empty, but not Nothing.
        Return lstBasins
    End Function

    ''' <summary>
    ''' Delete the rows of every subbasin not in basins, and the reach network rows of the reaches
    ''' left without a subbasin; all in one transaction
    ''' </summary>
    Public Function UpdateNewDatabase(ByVal basins As List(Of Integer)) As Boolean
        Cursor.Current = Cursors.WaitCursor
        ' One transaction covers every delete, so either all tables are cut down or, after a
        ' rollback, none are.
        Dim tran As OleDbTransaction = dbconn.BeginTransaction()
        Dim cmd As New OleDbCommand()
        cmd.Connection = dbconn
        cmd.Transaction = tran
        Try
            'one ? marker per subbasin kept
            Dim markers As New StringBuilder()
            ' For basins 4, 7, 9 this builds "?, ?, ?", which is one marker per kept subbasin.
            For i As Integer = 0 To basins.Count - 1
                markers.Append(If(i = 0, "?", ", ?"))
            Next
            For Each tbl As String In lstSubbasinTables
                ' OleDb binds ? markers by position, so the shared parameter name is irrelevant
                ' and the adding order must match the markers.
                cmd.CommandText = "DELETE * FROM [" & tbl & "] WHERE SUBBASIN NOT IN (" & markers.ToString & ")"
                ' The command is reused for every table, so the previous table's parameters are
                ' cleared first to keep the count equal to the markers.
                cmd.Parameters.Clear()
                For Each basin As Integer In basins
                    cmd.Parameters.AddWithValue("@SUBBASIN", basin)
                Next
                Dim recsDeleted As Integer = cmd.ExecuteNonQuery()
                WriteStatus("Deleted " & recsDeleted.ToString & " records from " & tbl)
                WriteLog("Deleted " & recsDeleted.ToString & " records from " & tbl)
            Next
            ' The ReachNetwork statement has no markers, so no parameters may remain.
            cmd.Parameters.Clear()

            ' This must follow the loop, because it keeps only reaches still present in the
            ' already cut-down ReachModel.
            cmd.CommandText = "DELETE * FROM ReachNetwork WHERE RCHID NOT IN (SELECT RCHID FROM ReachModel)"
            Dim rchDeleted As Integer = cmd.ExecuteNonQuery()
            WriteLog("Deleted " & rchDeleted.ToString & " records from ReachNetwork")

            tran.Commit()
            tran.Dispose()
            cmd.Dispose()
            ' The connection is closed on both success and failure, so another query needs a new
            ' OpenDatabase.
            CloseDatabase()
            WriteStatus("Created submodel with " & basins.Count.ToString & " subbasins")
            WriteLog("Created submodel with " & basins.Count.ToString & " subbasins")
        Catch ex As Exception
            ' Undoes every delete made so far in any table.
            tran.Rollback()
            cmd.Dispose()
            CloseDatabase()
            Dim msg As String = "Error accessing database..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            WriteLog(msg)
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The cursor is reset here as well, because this path returns early.
            Cursor.Current = Cursors.Default
            Return False
        End Try
        Cursor.Current = Cursors.Default
        Return True
    End Function
End Class
