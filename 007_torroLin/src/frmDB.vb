Imports atcMwGisUtility

''' <summary>
''' Picks the observed flow of a WRDB database: the .sdb file, one of its data tables, the flow
''' parameter code, and the stations to offer (all of the code's stations, checked at first).
''' </summary>
Public Class frmDB
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnFile As Button
    Friend WithEvents txtFile As TextBox
    Friend WithEvents cboTable As ComboBox
    Friend WithEvents cboPCODE As ComboBox
    Friend WithEvents lstStations As CheckedListBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Private mSdbFile As String = String.Empty
    ''' <summary>
    ''' Stays open from a successful Browse until the form closes. The table and PCODE handlers
    ''' query it, and it is closed before another database replaces it.
    ''' </summary>
    Private mDB As clsDataBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        btnFile = New Button With {.Text = "Browse...", .AutoSize = True}
        txtFile = New TextBox With {.ReadOnly = True, .Dock = DockStyle.Fill}
        cboTable = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill}
        cboPCODE = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill}
        lstStations = New CheckedListBox With {.CheckOnClick = True, .Dock = DockStyle.Fill}
        btnOK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Enabled = False}
        btnCancel = New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

        Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 5, .Padding = New Padding(6)}
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        For r As Integer = 0 To 2
            layout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        layout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        layout.Controls.Add(New Label With {.Text = "WRDB database (*.sdb):", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        layout.Controls.Add(txtFile, 1, 0)
        layout.Controls.Add(btnFile, 2, 0)
        layout.Controls.Add(New Label With {.Text = "Table:", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
        layout.Controls.Add(cboTable, 1, 1)
        layout.Controls.Add(New Label With {.Text = "Flow PCODE:", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 2)
        layout.Controls.Add(cboPCODE, 1, 2)
        layout.Controls.Add(New Label With {.Text = "Stations:", .AutoSize = True, .Anchor = AnchorStyles.Left Or AnchorStyles.Top}, 0, 3)
        layout.Controls.Add(lstStations, 1, 3)
        Dim buttons As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill, .AutoSize = True}
        buttons.Controls.Add(btnCancel)
        buttons.Controls.Add(btnOK)
        layout.Controls.Add(buttons, 0, 4)
        layout.SetColumnSpan(buttons, 3)

        Me.Controls.Add(layout)
        Me.Text = "Observed Flow from WRDB Database"
        Me.ClientSize = New Size(520, 380)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Private Sub btnFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFile.Click
        Dim ofd As New OpenFileDialog With {
            .Title = "Open a WRDB Database ...",
            .Filter = "WRDB Database (*.sdb)|*.sdb|All files (*.*)|*.*",
            .FilterIndex = 1,
            .RestoreDirectory = True,
            .CheckFileExists = True
        }
        ' Browsing starts in the open project's folder when there is one.
        If Not String.IsNullOrEmpty(GisUtil.ProjectFileName) Then ofd.InitialDirectory = IO.Path.GetDirectoryName(GisUtil.ProjectFileName)
        ' Cancelling leaves the current database, table, PCODE and station lists as they were.
        If ofd.ShowDialog(Me) <> DialogResult.OK Then ofd.Dispose() : Exit Sub
        Try
            If mDB IsNot Nothing Then mDB.CloseDatabase()
            mDB = New clsDataBase(ofd.FileName)
            ' The path is stored only after clsDataBase opens the file without an exception, so a
            ' failed open does not change WRDBsdbFile.
            mSdbFile = ofd.FileName
            txtFile.Text = mSdbFile
            ' Binding the table names selects the first entry. That raises SelectedIndexChanged,
            ' which fills the PCODE list and, through its handler, the stations.
            cboTable.DataSource = mDB.TableNames
        Catch ex As Exception
            MessageBox.Show("Error reading WRDB database " & ofd.FileName & vbCrLf & ex.Message)
        End Try
        ofd.Dispose()
    End Sub

    Private Sub cboTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTable.SelectedIndexChanged
        ' The index is -1 while the list is empty or being rebound, and there is no table to query
        ' then.
        If cboTable.SelectedIndex < 0 Then Exit Sub
        cboPCODE.DataSource = mDB.PCodes(CStr(cboTable.SelectedItem))
        ' A table with no PCODEs has no stations to offer.
        If cboPCODE.Items.Count = 0 Then lstStations.Items.Clear()
    End Sub

    Private Sub cboPCODE_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboPCODE.SelectedIndexChanged
        lstStations.Items.Clear()
        If cboPCODE.SelectedIndex < 0 Then Exit Sub
        For Each sta As String In mDB.Stations(CStr(cboTable.SelectedItem), CStr(cboPCODE.SelectedItem))
            ' Every station is added checked, so all are selected until the user unchecks some.
            lstStations.Items.Add(sta, True)
        Next
        ' With zero stations, OK stays disabled.
        btnOK.Enabled = lstStations.Items.Count > 0
    End Sub

    Private Sub frmDB_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If mDB IsNot Nothing Then mDB.CloseDatabase()
        mDB = Nothing
    End Sub

    ''' <summary>The checked stations.</summary>
    Public ReadOnly Property ListOfGages As List(Of String)
        Get
            ' Returns the checked stations in list order, or an empty list if none are checked.
            Return lstStations.CheckedItems.Cast(Of String).ToList
        End Get
    End Property

    Public ReadOnly Property WRDBsdbFile As String
        Get
            Return mSdbFile
        End Get
    End Property

    Public ReadOnly Property Table As String
        Get
            ' CStr of Nothing gives Nothing when no table is selected.
            Return CStr(cboTable.SelectedItem)
        End Get
    End Property

    Public ReadOnly Property PCODE As String
        Get
            Return CStr(cboPCODE.SelectedItem)
        End Get
    End Property

End Class
