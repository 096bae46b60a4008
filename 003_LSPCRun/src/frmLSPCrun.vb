' Lets the user queue LSPC input files in a grid, choose an output folder for each, and start the
' model executable once per file. Each added file is scanned for its output path. That path fills
' the grid's second column and is also kept in lstOutFolder as the path currently written in the
' file. Clicking a folder cell changes only the table. btnRun compares the two, rewrites the
' file's path text when they differ, then starts the model, waiting only on the first one. The
' table and lstOutFolder share row indexes, so each add, delete and clear updates both.
Imports System.IO
Imports System.Reflection
Imports WinForms = System.Windows.Forms
Imports Process = System.Diagnostics.Process
Imports ProcessStartInfo = System.Diagnostics.ProcessStartInfo
Public Class frmLSPCrun
    ''' <summary>
    ''' Grid-bound table with two string columns: the input file path, and the output folder the
    ''' user wants for it.
    ''' </summary>
    Dim tblLSPCInp As DataTable
    Dim numInput As Integer = 0
    ''' <summary>
    ''' Paths already added, used to reject adding the same path twice; the match is exact and
    ''' case-sensitive.
    ''' </summary>
    Dim lstInputFile As List(Of String)
    Dim lstFolderChanged As List(Of Boolean)
    ''' <summary>
    ''' Output folder currently written in each input file, indexed like the table's rows. It
    ''' differs from column 1 only after the user picks a new folder and before btnRun rewrites the
    ''' file.
    ''' </summary>
    Dim lstOutFolder As List(Of String)
    Dim curRow As Integer
    Dim curCol As Integer
    Dim nCntRows As Integer
    Dim OutDir As String
    Dim LSPCexe As String
    Dim AppFolder As String
    ''' <summary>
    ''' Name CheckRunningModel matches against running processes; RunModel overwrites it with the
    ''' started process's name.
    ''' </summary>
    Dim ProcName As String = "LSPCModel41"
    ''' <summary>
    ''' Id of the last started model, or 0 when no start succeeded.
    ''' </summary>
    Dim ProcID As Integer = 0

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call InitControls()
        ' The table must exist before it is bound. SetModel must run before btnAdd, which builds
        ' its start folder from AppFolder.
        Call InitTable()
        dgvInput.DataSource = Nothing
        dgvInput.DataSource = tblLSPCInp
        Call SetModel()
    End Sub

    Public Sub InitTable()
        tblLSPCInp = New System.Data.DataTable
        tblLSPCInp.Columns.Add("Input File", GetType(System.String))
        tblLSPCInp.Columns.Add("Output Folder", GetType(System.String))
        tblLSPCInp.Clear()
        lstInputFile = New List(Of String)
        lstOutFolder = New List(Of String)
        lstFolderChanged = New List(Of Boolean)
    End Sub
    ''' <summary>
    ''' With nothing loaded the buttons start disabled; after that, the grid row handlers keep them
    ''' in step.
    ''' </summary>
    Public Sub InitControls()
        If numInput = 0 Then
            btnDel.Enabled = False
            btnClear.Enabled = False
        Else
            btnDel.Enabled = True
            btnClear.Enabled = True
        End If

    End Sub
    Public Sub SetModel()
        ' The executable and the data folder are both located from the running program's folder,
        ' not from the current directory.
        AppFolder = System.IO.Path.GetDirectoryName(Assembly.GetEntryAssembly.Location)
        LSPCexe = System.IO.Path.Combine(AppFolder, "Plugins\LSPC\LSPCModel50.exe")
    End Sub

    ''' <summary>
    ''' Reads line by line until a line contains the marker text, then takes the first space- or
    ''' tab-separated token of the next line as the output path. With no marker line, LSPCOutDir
    ''' keeps its incoming value and the result is still True. An empty file makes the first
    ''' ReadLine return Nothing, so Contains throws and the catch returns False.
    ''' </summary>
    Private Function ReadLSPCInputFile(ByVal LSPCInputFile As String, ByRef LSPCOutDir As String) As Boolean
        Dim LineIn As String = String.Empty
        Dim StrArray As String()
        Dim strSpace() As Char = {" "c, ControlChars.Tab}
        Dim sr As New StreamReader(LSPCInputFile)
        Dim curline As String = String.Empty

        Try
            Do
                curline = sr.ReadLine
                If curline.Contains("c30 output file path") Then
                    LineIn = sr.ReadLine
                    ' For a next line of "  C:\runs\out1   x", RemoveEmptyEntries drops the
                    ' leading blanks, and element 0 is "C:\runs\out1".
                    StrArray = LineIn.Split(strSpace, StringSplitOptions.RemoveEmptyEntries)
                    LSPCOutDir = StrArray(0)
                    Exit Do
                End If
            Loop Until sr.EndOfStream
            sr.Close()
            sr.Dispose()
            Return True
        Catch ex As Exception
            MessageBox.Show("Error reading LSPC inputfile..." + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Replaces every occurrence of the old folder text anywhere in the file, not only on the line
    ''' after the marker, and writes the whole text back. Example: old "D:\out1" and new "D:\out2"
    ''' also turn "D:\out1\flow" into "D:\out2\flow".
    ''' </summary>
    Private Function RewriteInputFile(ByVal LSPCInputFile As String, ByRef NewOutDir As String, ByVal OldOutDir As String) As Boolean
        Dim lineContent As String = String.Empty
        Try
            lineContent = File.ReadAllText(LSPCInputFile)
            lineContent = lineContent.Replace(OldOutDir, NewOutDir)
            File.WriteAllText(LSPCInputFile, lineContent)
        Catch ex As Exception
            MessageBox.Show("Error writing LSPC inputfile..." + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)
            Return False
        End Try
        Return True

    End Function
    
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim sendbtn As Button = DirectCast(sender, Button)
        Dim dirData As String = String.Empty
        Dim inputfile As String = String.Empty
        Dim OutFolder As String = String.Empty
        Dim row As DataRow

        dirData = System.IO.Path.Combine(AppFolder, "data")
        With New OpenFileDialog()
            .Filter = "LSPC Input File (*.inp)|*.inp|All files (*.*)|*.*"
            .FilterIndex = 1 'manually set the file filter to inp when opening the window
            .InitialDirectory = dirData
            .RestoreDirectory = True
            .ValidateNames = True
            .CheckFileExists = True
            ' Cancel returns before anything is recorded or read.
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                inputfile = .FileName
                If lstInputFile.Contains(inputfile) = False Then
                    lstInputFile.Add(inputfile)
                Else
                    MessageBox.Show("Duplicate input file. Please use a different file!")
                    Return
                End If
            Else
                Return
            End If
            .Dispose()
        End With

        'read the LSPC input file
        If ReadLSPCInputFile(inputfile, OutFolder) = False Then
            Return
        End If

        'add to the arrary (table)
        row = tblLSPCInp.NewRow
        ' Column 0 holds the chosen file and column 1 the folder read from it. The same folder
        ' goes into lstOutFolder, so the two start equal and btnRun skips the rewrite until the
        ' user changes the cell.
        row(0) = inputfile
        row(1) = OutFolder
        tblLSPCInp.Rows.Add(row)
        lstOutFolder.Add(OutFolder)
        ' Mono raises no RowsAdded for a row added to the bound table, so the buttons are set here too.
        Call dgvInput_RowsAdded(dgvInput, Nothing)
        row = Nothing

    End Sub
    ''' <summary>
    ''' Runs the model from the plugin folder with the given path as its single argument. The quotes
    ''' keep a path with spaces as one argument.
    ''' </summary>
    Private Sub RunModel(ByVal inputFile As String)
        ' A start that fails leaves no process id for CheckRunningModel to wait on.
        ProcID = 0
        Try
            Dim procLSPC As New Process
            With procLSPC.StartInfo
                .FileName = LSPCexe
                .Arguments = """" & inputFile & """"
                .WorkingDirectory = System.IO.Path.Combine(AppFolder, "Plugins\LSPC")
                .CreateNoWindow = False
                .UseShellExecute = False
            End With

            procLSPC.Start()


            ' ProcName is replaced by the started process's name while it runs (a model that has
            ' already finished has none). CheckRunningModel relies on this instead of the initial value.
            If Not procLSPC.HasExited Then ProcName = procLSPC.ProcessName.ToString
            ' Read after the start so CheckRunningModel can find the process by id; when Start
            ' throws, the catch leaves it at 0.
            ProcID = procLSPC.Id
            Debug.WriteLine("Process Name =" & ProcName)
            Debug.WriteLine("Process Handle =" & procLSPC.Handle.ToString)
            Debug.WriteLine("Process ID =" & ProcID.ToString)
            Debug.WriteLine("WindowStyle = " & procLSPC.StartInfo.WindowStyle.ToString)

        Catch ex As Exception
            MessageBox.Show("Error in running LSPC Model!" + vbCrLf + vbCrLf + ex.Message + ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' This polls the whole process list with no delay or timeout. It returns once a matching
    ''' name is seen, or at once when no model started or the started model is no longer listed.
    ''' </summary>
    Private Sub CheckRunningModel()
        Dim modelRunning As Boolean = False
        Do Until modelRunning
            Dim processlist() As Process = Process.GetProcesses()
            If ProcID = 0 OrElse Not processlist.Any(Function(p) p.Id = ProcID) Then Return
            For Each theprocess As Process In processlist
                Try
                    Debug.WriteLine("Process name = " & theprocess.ProcessName)
                    ' Contains rather than equality, so any listed process whose name includes
                    ' ProcName counts as a match.
                    If theprocess.ProcessName.Contains(ProcName) Then
                        Debug.WriteLine("WindowStyle = " & theprocess.StartInfo.WindowStyle.ToString)
                        modelRunning = True
                        Return
                    End If
                Catch ex As InvalidOperationException ' the process has ended since the list was taken
                End Try
            Next
        Loop
    End Sub

    Private Function SelectOutFolder(ByVal outdir As String) As String
        Dim folderName As String = outdir
        ' A named folder is created first so the dialog can open on it. Cancel returns the original
        ' path.
        If outdir <> String.Empty AndAlso My.Computer.FileSystem.DirectoryExists(outdir) = False Then
            My.Computer.FileSystem.CreateDirectory(outdir)
        End If

        With New WinForms.FolderBrowserDialog
            .SelectedPath = outdir
            .Description = "Select LSPC model output folder:"
            .RootFolder = System.Environment.SpecialFolder.MyComputer
            .ShowNewFolderButton = True
            If .ShowDialog(Me) = WinForms.DialogResult.OK Then folderName = .SelectedPath Else folderName = outdir
            .Dispose()
        End With
        Return folderName
    End Function

    ''' <summary>
    ''' Each selected grid row is mapped through its bound DataRow to a table index, so the indexes
    ''' stay right even when the grid is sorted.
    ''' </summary>
    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        Try
            Dim lstDel As New List(Of Integer)
            For Each item As DataGridViewRow In dgvInput.SelectedRows
                lstDel.Add(tblLSPCInp.Rows.IndexOf(CType(item.DataBoundItem, DataRowView).Row))
            Next
            ' Removing from the highest index down keeps the lower indexes valid in both the table
            ' and lstOutFolder. For selected rows 1 and 3, row 3 goes first; removing 1 first
            ' would shift row 3 to 2.
            lstDel.Sort()
            lstDel.Reverse()
            For Each intItem As Integer In lstDel
                tblLSPCInp.Rows.RemoveAt(intItem)
                lstOutFolder.RemoveAt(intItem)
            Next
            ' Rebuilt from the remaining grid rows so the duplicate check matches what is still
            ' listed.
            lstInputFile.Clear()
            For Each row As DataGridViewRow In dgvInput.Rows
                lstInputFile.Add(CType(row.Cells(0).Value, String))
            Next
        Catch ex As Exception
            MessageBox.Show("Error in removing input file(s)!" + vbCrLf + vbCrLf + ex.Message + ex.StackTrace)
        End Try
        ' Rebinding refreshes the grid after the removals.
        dgvInput.DataSource = Nothing
        dgvInput.DataSource = tblLSPCInp
        ' Mono raises no RowsAdded for the rebound rows, so the buttons are set here too.
        Call dgvInput_RowsAdded(dgvInput, Nothing)
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Try
            ' All three stores are emptied together so their indexes stay aligned.
            tblLSPCInp.Rows.Clear()
            lstInputFile.Clear()
            lstOutFolder.Clear()
        Catch ex As Exception
            MessageBox.Show("Error in removing input file(s)!" + vbCrLf + vbCrLf + ex.Message + ex.StackTrace)
        End Try

        dgvInput.DataSource = Nothing
        dgvInput.DataSource = tblLSPCInp

    End Sub

    ''' <summary>
    ''' Processes every table row in order. The rewrite is skipped when the file's folder text
    ''' already contains the chosen folder; for example, file folder "D:\out\a" with chosen "D:\out"
    ''' counts as a match. Only the first model is waited for; later ones start without waiting.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        Dim LSPCOutDir As String
        Dim LSPCRunFile As String = String.Empty
        Dim inputFile As String = String.Empty
        Dim OutFolder As String
        Dim cntModels As Integer = 0
        Dim intIndex As Integer

        nCntRows = tblLSPCInp.Rows.Count

        If nCntRows > 0 Then
            Cursor.Current = Cursors.WaitCursor
            For Each row As DataRow In (tblLSPCInp.Rows)
                cntModels += 1

                ' The model receives the input path with "_run" appended, so "C:\m\a.inp" becomes
                ' "C:\m\a.inp_run". The rewrite still works on the .inp file itself.
                LSPCRunFile = CStr(row(0) & "_run")
                inputFile = CStr(row(0))
                OutFolder = CStr(row(1))
                intIndex = tblLSPCInp.Rows.IndexOf(row)
                ' lstOutFolder holds the folder now written in the file. Its index
                ' must match the table row, so the two lists and the table are always changed
                ' together.
                LSPCOutDir = lstOutFolder(intIndex)
                If LSPCOutDir.Contains(OutFolder) = False Then
                    ' lstOutFolder changes only after a successful write, so a failed rewrite is
                    ' tried again on the next run.
                    If RewriteInputFile(inputFile, OutFolder, LSPCOutDir) Then lstOutFolder(intIndex) = OutFolder
                End If
                Call RunModel(LSPCRunFile)

                If cntModels = 1 Then
                    Call CheckRunningModel()
                End If
            Next
            Cursor.Current = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' e is never read, which lets the other handlers pass Nothing to reset the buttons from the
    ''' grid's row count.
    ''' </summary>
    Private Sub dgvInput_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgvInput.RowsAdded

        If dgvInput.Rows.Count > 0 Then
            btnRun.Enabled = True
            btnClear.Enabled = True
            btnDel.Enabled = True
        Else
            btnRun.Enabled = False
            btnClear.Enabled = False
            btnDel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule as RowsAdded: the buttons follow whether the grid has any row.
    ''' </summary>
    Private Sub dgvInput_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dgvInput.RowsRemoved
        If dgvInput.Rows.Count > 0 Then
            btnRun.Enabled = True
            btnClear.Enabled = True
            btnDel.Enabled = True
        Else
            btnRun.Enabled = False
            btnClear.Enabled = False
            btnDel.Enabled = False
        End If
    End Sub

    Private Sub dgvInput_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvInput.Sorted
        ' Mono raises no RowsAdded for the sorted rows, so the buttons are set here too.
        Call dgvInput_RowsAdded(dgvInput, Nothing)
    End Sub

    Private Sub dgvInput_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvInput.MouseDown
        If e.Button = MouseButtons.Left Then
            Dim ht As DataGridView.HitTestInfo = dgvInput.HitTest(e.X, e.Y)
            Dim OldOutdir As String
            ' Only a left click on a cell in the folder column opens the picker; the hit-test type
            ' excludes header clicks.
            If ht.Type = DataGridViewHitTestType.Cell And ht.ColumnIndex = 1 Then
                curRow = ht.RowIndex
                ' The new value is written through DataBoundItem, so it reaches the right DataRow
                ' even in a sorted grid. Cancel writes the old value back.
                OldOutdir = CStr(dgvInput.Rows(curRow).Cells(1).Value)

                Debug.WriteLine("datagrid click at row=" & ht.RowIndex.ToString & ", col=" & ht.ColumnIndex.ToString & ", out=" & OldOutdir)
                ' Only the table cell changes here. lstOutFolder keeps the folder in the file until
                ' btnRun compares the two and rewrites the file.
                CType(dgvInput.Rows(curRow).DataBoundItem, DataRowView).Row.Item(1) = SelectOutFolder(OldOutdir)

            End If
        End If
    End Sub
End Class
