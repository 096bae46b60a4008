' Lets the user pick an LSPC .mdb database, copy it to a new file, list the subbasins read from
' that copy, and choose which subbasins the submodel keeps. The intended order is Open, then
' Submodel, then Add, then Save; buttons are enabled step by step to follow it. Submodel copies
' the file and calls QueryDatabase, which builds a clsSubDB over the copy and fills the basin grid
' through dtSub. Add collects selected grid rows into lstNewBasins and mirrors them in dtNewSub.
' Save hands lstNewBasins to clsDB.UpdateNewDatabase. The log writer opened at startup is shared
' with clsSubDB.
Imports System.Data.OleDb
Imports System.IO

Public Class frmModel

    Private LSPCdb As String = String.Empty
    Private LSPCtmpDB As String = String.Empty
    Private LSPCnewDB As String = String.Empty
    ''' <summary>
    ''' Replaced wholesale by each QuerySubbasins result; dtSub is rebuilt from it.
    ''' </summary>
    Private lstBasins As New List(Of Integer)
    ''' <summary>
    ''' Holds unique subbasin ids in the order they were added; dtNewSub is always rebuilt from this
    ''' list, so the list is what gets saved.
    ''' </summary>
    Private lstNewBasins As New List(Of Integer)
    Private LSPCexe As String
    Private AppFolder As String
    Private logFile As String = String.Empty
    Private wrlog As StreamWriter
    Private sr As StreamReader
    Private dtSub As DataTable
    Private dtNewSub As DataTable
    Private clsDB As clsSubDB

    ''' <summary>
    ''' Needs wrlog, so it can only be called after InitControls has opened the log.
    ''' </summary>
    Private Sub WriteLog(ByVal msg As String)
        'Write an entry to log file
        wrlog.WriteLine(msg)
        Debug.WriteLine(msg)
    End Sub

    Private Sub WriteStatus(ByVal msg As String)
        'Display a status message and refresh the status bar
        statusLabel.Text = msg
        ' Refresh repaints the strip at once instead of waiting for the next paint cycle.
        statusStrip.Refresh()
    End Sub

    Private Sub InitControls()

        'Get application folder
        AppFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)

        'Get LSPC executable
        LSPCexe = Path.Combine(AppFolder, "LSPCModel41.exe")

        'Allocate DataTable for subbasins
        dtSub = New DataTable
        dtSub.Columns.Add("SUBBASIN", GetType(Integer))

        'Create another datatable for new subbasins
        dtNewSub = New DataTable
        dtNewSub.Columns.Add("SUBBASIN", GetType(Integer))

        ' Each button is enabled later by the step that makes it usable: btnSubmodel by Open,
        ' btnAdd and btnClear by a grid click, btnDelAll and btnSave by Add.
        btnAdd.Enabled = False
        btnClear.Enabled = False
        btnDelAll.Enabled = False
        btnSave.Enabled = False
        btnSubmodel.Enabled = False

        'Initialize LOG file
        logFile = Path.Combine(AppFolder, "LSPCSubModel.log")
        ' This constructor overwrites any log left by an earlier run.
        wrlog = New StreamWriter(logFile)
        wrlog.AutoFlush = True

        'Generate log entries
        WriteLog(Date.Now.ToLongDateString)
        WriteLog("AppFolder=" + AppFolder)
        WriteLog("Logfile=" + logFile)

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitControls()

    End Sub

    Private Sub SubsetDatabase()
        'Subset the database
        If clsDB.UpdateNewDatabase(lstNewBasins) = True Then
            MessageBox.Show("Created submodel " & LSPCnewDB.ToString, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Me.Close()
            Me.Dispose()
        Else
            MessageBox.Show("Error in generating submodel database!")
        End If
    End Sub

    Private Sub QueryDatabase(ByVal aNewDB As String)

        clsDB = New clsSubDB(aNewDB, statusStrip, statusLabel, wrlog)
        ' If opening fails, the grids and the chosen subbasins from any earlier copy stay as they
        ' were, though clsDB now points at the new copy.
        If (clsDB.OpenDatabase() = False) Then
            Exit Sub
        End If

        lstBasins = clsDB.QuerySubbasins()
        WriteStatus("Queried " & lstBasins.Count.ToString & " subbasins from database")

        dtSub.Rows.Clear()

        'Add list of basins to the data table
        For Each sub_basin As Integer In lstBasins
            Dim row As DataRow = dtSub.NewRow
            row(0) = sub_basin
            dtSub.Rows.Add(row)
        Next
        ' The sort affects display only. For example, a query returning 5, 2, 9 is shown as 2, 5,
        ' 9 while dtSub keeps 5, 2, 9.
        Dim dv As New DataView(dtSub)
        dv.Sort = "SUBBASIN ASC"

        ' Clearing the source first forces the grid to rebind to the new view.
        dgvBasins.DataSource = Nothing
        dgvBasins.DataSource = dv
        dgvBasins.ClearSelection()
        ' The submodel list starts empty for each newly queried copy, so earlier picks do not
        ' carry over, on screen either.
        lstNewBasins.Clear()
        dtNewSub.Rows.Clear()
        btnSave.Enabled = False

    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click

        Dim btn As Button = CType(sender, Button)
        Dim OpenFileDialog1 As OpenFileDialog
        Dim tmpDB As String = String.Empty

        OpenFileDialog1 = New OpenFileDialog()
        OpenFileDialog1.Filter = "LSPC Database File (*.mdb)|*.mdb|All files (*.*)|*.*"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        OpenFileDialog1.ValidateNames = True
        OpenFileDialog1.CheckFileExists = True

        If OpenFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            LSPCdb = OpenFileDialog1.FileName
            lblDB.Text = LSPCdb
            btnSubmodel.Enabled = True
        Else
            OpenFileDialog1.Dispose()
            Exit Sub
        End If

        OpenFileDialog1.Dispose()
        OpenFileDialog1 = Nothing

    End Sub

    Private Sub btnSubmodel_Click(sender As Object, e As EventArgs) Handles btnSubmodel.Click

        Try
            Dim SaveFileDialog1 As SaveFileDialog

            SaveFileDialog1 = New SaveFileDialog()
            SaveFileDialog1.Filter = "LSPC Database File (*.mdb)|*.mdb|All files (*.*)|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True
            SaveFileDialog1.ValidateNames = True

            'Set dialog title
            SaveFileDialog1.Title = "Specify a new database for LSPC submodel ..."

            If SaveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                LSPCnewDB = SaveFileDialog1.FileName
                lblSubmodel.Text = LSPCnewDB
                If (System.IO.File.Exists(LSPCnewDB)) AndAlso Not String.Equals(Path.GetFullPath(LSPCnewDB), Path.GetFullPath(LSPCdb), StringComparison.OrdinalIgnoreCase) Then
                    ' File.Copy without overwrite fails when the target exists, so an existing
                    ' file at the chosen path is deleted first. The source database itself is kept,
                    ' and copying it onto itself fails.
                    System.IO.File.Delete(LSPCnewDB)
                End If

                ' Choosing the source file itself as the target makes Copy throw, and the catch
                ' below reports it.
                System.IO.File.Copy(LSPCdb, LSPCnewDB)

            Else
                SaveFileDialog1.Dispose()
                Exit Sub
            End If

            SaveFileDialog1.Dispose()
            SaveFileDialog1 = Nothing

        Catch ex As Exception
            MessageBox.Show("Error in creating submodel database!" & vbCrLf & ex.Message)
            Exit Sub
        End Try

        ' Reached only after a successful copy, because a cancel or an error exits earlier.
        WriteLog("Submodel Database is " & LSPCnewDB)
        QueryDatabase(LSPCnewDB)

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        If dgvBasins.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In dgvBasins.SelectedRows
                ' Cells(0) is the SUBBASIN column. The Contains check keeps ids unique, so adding
                ' 3 and 7 twice still leaves [3, 7].
                Dim sub_basin As Integer = row.Cells(0).Value
                If (Not lstNewBasins.Contains(sub_basin)) Then
                    lstNewBasins.Add(sub_basin)
                End If
            Next

            ' The table is rebuilt from the list rather than appended to, so the grid never shows
            ' duplicates.
            dtNewSub.Rows.Clear()

            'Add list of basins to the data table
            For Each sub_basin As Integer In lstNewBasins
                Dim row As DataRow = dtNewSub.NewRow
                row(0) = sub_basin
                dtNewSub.Rows.Add(row)
            Next

            dgvNewBasins.DataSource = Nothing
            dgvNewBasins.DataSource = dtNewSub
            dgvNewBasins.ClearSelection()

            btnDelAll.Enabled = True
            btnSave.Enabled = True

        End If

        ' The status is updated even when nothing was selected, reflecting whatever the submodel
        ' grid already holds.
        Dim rows As Integer = dgvNewBasins.Rows.Count
        If (rows > 0) Then
            WriteStatus(rows.ToString & " subbasins selected for submodel.")
        Else
            WriteStatus("Ready ...")
        End If

    End Sub

    ''' <summary>
    ''' Only the basin grid's selection is cleared; subbasins already added to the submodel are
    ''' kept.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        dgvBasins.ClearSelection()
        btnClear.Enabled = False
    End Sub

    ''' <summary>
    ''' Both the list and its table are emptied, so the next Add starts from nothing.
    ''' </summary>
    Private Sub btnDelAll_Click(sender As Object, e As EventArgs) Handles btnDelAll.Click

        dtNewSub.Rows.Clear()
        lstNewBasins.Clear()
        dgvNewBasins.DataSource = Nothing
        dgvNewBasins.DataSource = dtNewSub
        WriteStatus("Ready ...")
        btnSave.Enabled = False

    End Sub

    Private Sub lblSubmodel_Click(sender As Object, e As EventArgs) Handles lblSubmodel.Click

    End Sub

    ''' <summary>
    ''' Reachable only after Add has put at least one subbasin in the list.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        'Update submodel database
        SubsetDatabase()
    End Sub

    ''' <summary>
    ''' Add and Clear are usable only while the basin grid has selected rows at the time of the
    ''' click.
    ''' </summary>
    Private Sub dgvBasins_Click(sender As Object, e As EventArgs) Handles dgvBasins.Click

        If dgvBasins.SelectedRows.Count > 0 Then
            btnAdd.Enabled = True
            btnClear.Enabled = True
        Else
            btnAdd.Enabled = False
            btnClear.Enabled = False
        End If

    End Sub
End Class
