' Loads an LSPC setup file into per-table dictionaries, builds clsDB from them, and then closes
' the form. If the program gets any command-line argument, Load reads the file named by that
' argument without user input; otherwise btnSetup lets the user pick one. The first line of the
' setup file names the database and an optional point-source file. ReadLSPCSetupFile reads that
' line from the shared reader sr, then ProcessTables passes the same reader to ReadTables and may
' call ReadDMRFile. The log writer opened in the constructor stays open until FormClosing.
Imports System.IO

Public Class frmMain
    Dim LSPCexe As String
    Dim AppFolder As String
    Dim ProcID As Integer = 0
    Dim LSPCSetupFile As String = String.Empty
    Dim LSPCDatabase As String = String.Empty
    ''' <summary>
    ''' Maps each table name to its record lines, which are kept exactly as read and not split into
    ''' fields.
    ''' </summary>
    Dim dictTblRecs As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Maps each table name to its column description line, with the first character of that line
    ''' dropped.
    ''' </summary>
    Dim dictTblName As New Dictionary(Of String, String)
    Dim withPS As Boolean = False
    Dim PSFile As String = String.Empty
    Dim logFile As String = String.Empty
    Dim wrlog As StreamWriter
    ''' <summary>
    ''' Opened in ReadLSPCSetupFile and read past the first line, then continued and closed by
    ''' ReadTables.
    ''' </summary>
    Dim sr As StreamReader
    ''' <summary>
    ''' GetCommandLineArgs puts the program path at index 0, so Count &gt; 1 means at least one real
    ''' argument was passed.
    ''' </summary>
    Dim isStandAlone As Boolean = True

    Dim cmdArgs As String()
    ''' <summary>
    ''' ProcessTables reads this after constructing clsDB, which receives this form; nothing in this
    ''' class sets it.
    ''' </summary>
    Public isUploadDB As Boolean = False
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        cmdArgs = Environment.GetCommandLineArgs
        Debug.WriteLine("N Args=" & cmdArgs.Count.ToString)
        If cmdArgs.Count > 1 Then
            isStandAlone = False
        End If
        ' Runs before Load, so the log writer exists before any WriteLog call.
        SetModel()
    End Sub
    Private Sub SetModel()
        AppFolder = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
        LSPCexe = Path.Combine(AppFolder, "LSPCModel50.exe")
        logFile = Path.Combine(AppFolder, "LSPCProcdb.log")

        ' This StreamWriter overload overwrites the previous run's log. AutoFlush keeps lines on
        ' disk even if Environment.Exit ends the process.
        wrlog = New StreamWriter(logFile)
        wrlog.AutoFlush = True
        WriteLog(DateTime.Now.ToLongDateString)
        WriteLog("AppFolder=" & AppFolder)
        WriteLog("Logfile=" & logFile)
    End Sub
    ''' <summary>
    ''' Needs wrlog open; once FormClosing has closed it, any further call throws.
    ''' </summary>
    Private Sub WriteLog(ByVal msg As String)
        wrlog.WriteLine(msg)
        Debug.WriteLine(msg)
    End Sub

    Private Sub frmMain_Activated(sender As Object, e As EventArgs) Handles Me.Activated

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Application.DoEvents()
        ' Showing the form before processing lets the status label updates be seen while tables
        ' are read.
        Me.Show()
        If Not isStandAlone Then
            splitMain.Panel1Collapsed = True
            ' Index 1 is the first real argument, and it is taken as the setup file path.
            LSPCSetupFile = cmdArgs(1).Trim
            txtSetupFile.Text = LSPCSetupFile

            btnSetup.Visible = False
            If Not ReadLSPCSetupFile(LSPCSetupFile) Then
                ' A failed upload has closed the form already, and under Mono the quit message that
                ' its close or Application.Exit sends is lost with it: the program ends here.
                If Me.IsDisposed Then Environment.Exit(1)
                Exit Sub
            End If
        End If
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        wrlog.Close()
        wrlog.Dispose()
    End Sub



    Private Sub btnSetup_Click(sender As Object, e As EventArgs) Handles btnSetup.Click
        Dim b As Button = CType(sender, Button)
        Dim dirInitial As String = String.Empty
        Dim actualFile As String = String.Empty
        Application.DoEvents()

        Dim strFile As New OpenFileDialog

        strFile.Filter = "LSPC Setup File (*.lspc)|*.lspc|All files (*.*)|*.*"
        strFile.FilterIndex = 1
        strFile.RestoreDirectory = True
        strFile.ValidateNames = True
        strFile.CheckFileExists = True
        If strFile.ShowDialog(Me) = DialogResult.OK Then
            actualFile = strFile.FileName
            txtSetupFile.Text = actualFile
            LSPCSetupFile = actualFile
        Else
            strFile.Dispose()
            Exit Sub
        End If

        strFile.Dispose()
        strFile = Nothing

        If Not ReadLSPCSetupFile(actualFile) Then
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' For example, a first line "model.db, ps.csv" sets LSPCDatabase to "model.db", PSFile to
    ''' "ps.csv" and withPS to True. Any fields after the second are ignored.
    ''' </summary>
    Private Function ReadLSPCSetupFile(ByVal Infile As String) As Boolean
        Dim NewFiles() As String
        sr = New StreamReader(Infile)
        Try
            'Get database name and PS file
            NewFiles = sr.ReadLine.Split(","c)
            LSPCDatabase = NewFiles(0).Trim
            ' This appends on every call, so picking a second setup file adds a second suffix to
            ' the title.
            Me.Text += "-" & LSPCDatabase
            If NewFiles.Length > 1 Then
                withPS = True
                PSFile = NewFiles(1).Trim
                Debug.WriteLine(PSFile)
            End If

        Catch ex As Exception
            sr.Close()
            Dim msg As String = "Error reading LSPC setup file ..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ReadLSPCSetupFile = False
            Exit Function
        End Try

        Try
            ' A ReadDMRFile exception lands in the catch below. A True result means the form has
            ' already been closed and disposed.
            If Not ProcessTables() Then
                ReadLSPCSetupFile = False
                Exit Function
            End If

        Catch ex As Exception
            Dim msg As String = "Error processing LSPC setup file ..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ReadLSPCSetupFile = False
            Exit Function

        End Try
        ReadLSPCSetupFile = True
    End Function
    Private Function ProcessTables() As Boolean
        If Not ReadTables(sr) Then
            Return False
        End If

        If withPS Then ReadDMRFile()

        ' All of the work happens in the constructor; the object is not used afterwards.
        Dim TheDB As New clsDB(Me, LSPCDatabase, PSFile, dictTblRecs, dictTblName, statusStrip, lblStatus, wrlog)
        If Not isUploadDB Then
            lblStatus.Text = "Error uploading tables into database ..."
            WriteLog("Error uploading tables into database ...")

        Else
            lblStatus.Text = "Data tables uploaded into database ..."
            WriteLog("Finished uploading tables into database ...")
        End If
        statusStrip.Refresh()
        TheDB = Nothing

        ' This runs whether or not the upload succeeded.
        Me.Close()

        Me.Dispose()

        Return True
    End Function
    ''' <summary>
    ''' A line containing "=" starts a table, named by the text between its first and second "=".
    ''' For example, "T=Reach" followed by ";id,name", "1,A", "2,B" stores " id,name" minus its
    ''' first character ("id,name") as the description and ["1,A","2,B"] as the records. Lines
    ''' before the first "=" line are skipped. A duplicate name, or a missing line where ReadLine
    ''' returns Nothing, throws; the exception is caught and the function returns False.
    ''' </summary>
    Private Function ReadTables(ByRef sr As StreamReader) As Boolean


        Dim TblName As String = String.Empty
        Dim TblDesc As String = String.Empty
        Dim tmp As String = String.Empty
        Dim cmp() As String
        Try
            tmp = sr.ReadLine()

            'read through file 
            Do

                If tmp.Contains("=") Then
                    cmp = tmp.Split("="c)
                    TblName = cmp(1)
                    tmp = sr.ReadLine()
                    TblDesc = tmp.Substring(1)

                    lblStatus.Text = "Reading table " & TblName & " ..."
                    statusStrip.Refresh()
                    WriteLog("Reading table " & TblName)
                    WriteLog("Table Columns : " & TblDesc)
                    'add table and description
                    dictTblName.Add(TblName, TblDesc)
                    ' create new table records list
                    Dim Recs As New List(Of String)

                    'read table records
                    Do Until sr.EndOfStream
                        tmp = sr.ReadLine
                        ' The "=" line stays in tmp, so the outer loop starts the next table from
                        ' it without reading again.
                        If tmp.Contains("=") Then
                            Exit Do
                        Else
                            Recs.Add(tmp)
                        End If
                    Loop
                    'add table records to  dictTblRecs
                    dictTblRecs.Add(TblName, Recs)
                    Recs = Nothing
                Else
                    tmp = sr.ReadLine()
                End If
            Loop While Not sr.EndOfStream

            lblStatus.Text = "Done Reading LSPC tables from setup file ... "
            statusStrip.Refresh()

            sr.Close()
            sr.Dispose()

        Catch ex As Exception
            sr.Close()
            Dim msg As String = "Error processing LSPC setup file ..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ReadTables = False
            Exit Function

        End Try

        ReadTables = True

    End Function

    ''' <summary>
    ''' Skips one header row and stores every remaining line unparsed under "DMR" with the fixed
    ''' column list. If the setup file already defined a table named "DMR", Add throws. The count it
    ''' returns is not used by ProcessTables.
    ''' </summary>
    Private Function ReadDMRFile() As Integer
        Cursor.Current = Cursors.WaitCursor
        WriteLog("Reading table DMR")
        Const PSFields As String = "PERMIT,PIPE,PARM,NAME,DATE,FLOW_CFS,CONC"
        WriteLog("Table Columns : " & PSFields)
        Dim tmp As String
        Dim TblRecs As New List(Of String)

        Dim RecCount As Integer = 0

        Dim ofile As StreamReader
        ofile = New StreamReader(PSFile)

        Try
            ofile.ReadLine()  'Skip the header row
            Do Until ofile.EndOfStream
                tmp = ofile.ReadLine
                TblRecs.Add(tmp)
                RecCount += 1
            Loop

            If RecCount > 0 Then
                dictTblName.Add("DMR", PSFields)
                dictTblRecs.Add("DMR", TblRecs)
                'check for data in DMR table
                withPS = True
                WriteLog("Read " & RecCount.ToString & " records in table DMR")
            Else
                ' A file holding only a header adds no DMR entry and turns withPS off.
                withPS = False

            End If
            ofile.Close()
            ofile.Dispose()
        Catch ex As Exception
            ofile.Close()
            WriteLog("Error reading table DMR: " & ex.Message)
            ' The error is rethrown to ReadLSPCSetupFile, and the wait cursor set above is not
            ' reset on this path.
            Throw
        End Try

        Cursor.Current = Cursors.Default
        Return RecCount
    End Function

End Class
