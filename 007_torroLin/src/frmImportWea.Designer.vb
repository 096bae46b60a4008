<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmImportWea
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub



    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPREC = New System.Windows.Forms.TextBox()
        Me.txtATEM = New System.Windows.Forms.TextBox()
        Me.txtSOLR = New System.Windows.Forms.TextBox()
        Me.txtPET = New System.Windows.Forms.TextBox()
        Me.btnPREC = New System.Windows.Forms.Button()
        Me.btnET = New System.Windows.Forms.Button()
        Me.btnATEM = New System.Windows.Forms.Button()
        Me.btnSOLR = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtWIND = New System.Windows.Forms.TextBox()
        Me.txtCLOU = New System.Windows.Forms.TextBox()
        Me.txtDEWP = New System.Windows.Forms.TextBox()
        Me.btnWIND = New System.Windows.Forms.Button()
        Me.btnCLOU = New System.Windows.Forms.Button()
        Me.btnDEWP = New System.Windows.Forms.Button()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.SplitImportWea = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvImportWea = New System.Windows.Forms.DataGridView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboStations = New System.Windows.Forms.ComboBox()
        Me.btnWrite = New System.Windows.Forms.Button()
        Me.btnView = New System.Windows.Forms.Button()
        Me.cboAirFile = New System.Windows.Forms.ComboBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SplitImportWea.Panel1.SuspendLayout()
        Me.SplitImportWea.Panel2.SuspendLayout()
        Me.SplitImportWea.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.dgvImportWea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 94.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 66.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPREC, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtATEM, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSOLR, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPET, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.btnPREC, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnET, 4, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.btnATEM, 4, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.btnSOLR, 4, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.txtWIND, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtCLOU, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDEWP, 2, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.btnWIND, 4, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCLOU, 4, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.btnDEWP, 4, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.btnRead, 2, 8)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 11
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 11.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(768, 278)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Rainfall"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Potential ET"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Temperature"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 140)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Solar Radiation"
        '
        'txtPREC
        '
        Me.txtPREC.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPREC.Location = New System.Drawing.Point(102, 49)
        Me.txtPREC.Name = "txtPREC"
        Me.txtPREC.Size = New System.Drawing.Size(581, 20)
        Me.txtPREC.TabIndex = 4
        '
        'txtATEM
        '
        Me.txtATEM.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtATEM.Location = New System.Drawing.Point(102, 107)
        Me.txtATEM.Name = "txtATEM"
        Me.txtATEM.Size = New System.Drawing.Size(581, 20)
        Me.txtATEM.TabIndex = 6
        '
        'txtSOLR
        '
        Me.txtSOLR.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSOLR.Location = New System.Drawing.Point(102, 136)
        Me.txtSOLR.Name = "txtSOLR"
        Me.txtSOLR.Size = New System.Drawing.Size(581, 20)
        Me.txtSOLR.TabIndex = 7
        '
        'txtPET
        '
        Me.txtPET.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPET.Location = New System.Drawing.Point(102, 77)
        Me.txtPET.Name = "txtPET"
        Me.txtPET.Size = New System.Drawing.Size(581, 20)
        Me.txtPET.TabIndex = 5
        '
        'btnPREC
        '
        Me.btnPREC.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnPREC.Location = New System.Drawing.Point(697, 49)
        Me.btnPREC.Name = "btnPREC"
        Me.btnPREC.Size = New System.Drawing.Size(60, 19)
        Me.btnPREC.TabIndex = 8
        Me.btnPREC.Text = "Browse"
        Me.btnPREC.UseVisualStyleBackColor = True
        '
        'btnET
        '
        Me.btnET.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnET.Location = New System.Drawing.Point(697, 75)
        Me.btnET.Name = "btnET"
        Me.btnET.Size = New System.Drawing.Size(60, 23)
        Me.btnET.TabIndex = 9
        Me.btnET.Text = "Browse"
        Me.btnET.UseVisualStyleBackColor = True
        '
        'btnATEM
        '
        Me.btnATEM.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnATEM.Location = New System.Drawing.Point(697, 106)
        Me.btnATEM.Name = "btnATEM"
        Me.btnATEM.Size = New System.Drawing.Size(60, 21)
        Me.btnATEM.TabIndex = 10
        Me.btnATEM.Text = "Browse"
        Me.btnATEM.UseVisualStyleBackColor = True
        '
        'btnSOLR
        '
        Me.btnSOLR.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnSOLR.Location = New System.Drawing.Point(697, 135)
        Me.btnSOLR.Name = "btnSOLR"
        Me.btnSOLR.Size = New System.Drawing.Size(60, 23)
        Me.btnSOLR.TabIndex = 11
        Me.btnSOLR.Text = "Browse"
        Me.btnSOLR.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label7, 4)
        Me.Label7.Location = New System.Drawing.Point(8, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(749, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Read weather database and write corresponding airfiles."
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 170)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Wind"
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 198)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(88, 13)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "Cloud"
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 224)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 13)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Dew Point"
        '
        'txtWIND
        '
        Me.txtWIND.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWIND.Location = New System.Drawing.Point(102, 166)
        Me.txtWIND.Name = "txtWIND"
        Me.txtWIND.Size = New System.Drawing.Size(581, 20)
        Me.txtWIND.TabIndex = 21
        '
        'txtCLOU
        '
        Me.txtCLOU.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCLOU.Location = New System.Drawing.Point(102, 194)
        Me.txtCLOU.Name = "txtCLOU"
        Me.txtCLOU.Size = New System.Drawing.Size(581, 20)
        Me.txtCLOU.TabIndex = 22
        '
        'txtDEWP
        '
        Me.txtDEWP.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDEWP.Location = New System.Drawing.Point(102, 221)
        Me.txtDEWP.Name = "txtDEWP"
        Me.txtDEWP.Size = New System.Drawing.Size(581, 20)
        Me.txtDEWP.TabIndex = 23
        '
        'btnWIND
        '
        Me.btnWIND.Location = New System.Drawing.Point(697, 165)
        Me.btnWIND.Name = "btnWIND"
        Me.btnWIND.Size = New System.Drawing.Size(60, 23)
        Me.btnWIND.TabIndex = 24
        Me.btnWIND.Text = "Browse"
        Me.btnWIND.UseVisualStyleBackColor = True
        '
        'btnCLOU
        '
        Me.btnCLOU.Location = New System.Drawing.Point(697, 194)
        Me.btnCLOU.Name = "btnCLOU"
        Me.btnCLOU.Size = New System.Drawing.Size(60, 20)
        Me.btnCLOU.TabIndex = 25
        Me.btnCLOU.Text = "Browse"
        Me.btnCLOU.UseVisualStyleBackColor = True
        '
        'btnDEWP
        '
        Me.btnDEWP.Location = New System.Drawing.Point(697, 221)
        Me.btnDEWP.Name = "btnDEWP"
        Me.btnDEWP.Size = New System.Drawing.Size(60, 19)
        Me.btnDEWP.TabIndex = 26
        Me.btnDEWP.Text = "Browse"
        Me.btnDEWP.UseVisualStyleBackColor = True
        '
        'btnRead
        '
        Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRead.Location = New System.Drawing.Point(102, 246)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(581, 23)
        Me.btnRead.TabIndex = 16
        Me.btnRead.Text = "Read Weather Files"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'SplitImportWea
        '
        Me.SplitImportWea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitImportWea.Location = New System.Drawing.Point(0, 0)
        Me.SplitImportWea.Name = "SplitImportWea"
        Me.SplitImportWea.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitImportWea.Panel1
        '
        Me.SplitImportWea.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'SplitImportWea.Panel2
        '
        Me.SplitImportWea.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitImportWea.Size = New System.Drawing.Size(768, 618)
        Me.SplitImportWea.SplitterDistance = 278
        Me.SplitImportWea.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 6
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 166.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 118.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 398.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 91.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.dgvImportWea, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label6, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cboStations, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnWrite, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.btnView, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.cboAirFile, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.btnClose, 5, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(768, 336)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'dgvImportWea
        '
        Me.dgvImportWea.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvImportWea.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableLayoutPanel2.SetColumnSpan(Me.dgvImportWea, 6)
        Me.dgvImportWea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvImportWea.Location = New System.Drawing.Point(3, 31)
        Me.dgvImportWea.Name = "dgvImportWea"
        Me.dgvImportWea.Size = New System.Drawing.Size(762, 269)
        Me.dgvImportWea.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Browse Stations"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboStations
        '
        Me.cboStations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.cboStations, 3)
        Me.cboStations.FormattingEnabled = True
        Me.cboStations.Location = New System.Drawing.Point(169, 3)
        Me.cboStations.Name = "cboStations"
        Me.cboStations.Size = New System.Drawing.Size(199, 21)
        Me.cboStations.TabIndex = 2
        '
        'btnWrite
        '
        Me.btnWrite.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnWrite.Enabled = False
        Me.btnWrite.Location = New System.Drawing.Point(3, 308)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(115, 23)
        Me.btnWrite.TabIndex = 12
        Me.btnWrite.Text = "Write All AirFiles"
        Me.btnWrite.UseVisualStyleBackColor = True
        '
        'btnView
        '
        Me.btnView.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnView.Enabled = False
        Me.btnView.Location = New System.Drawing.Point(134, 308)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(112, 23)
        Me.btnView.TabIndex = 16
        Me.btnView.Text = "View AirFile Data"
        Me.btnView.UseVisualStyleBackColor = True
        '
        'cboAirFile
        '
        Me.cboAirFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAirFile.Enabled = False
        Me.cboAirFile.FormattingEnabled = True
        Me.cboAirFile.Location = New System.Drawing.Point(252, 309)
        Me.cboAirFile.Name = "cboAirFile"
        Me.cboAirFile.Size = New System.Drawing.Size(392, 21)
        Me.cboAirFile.TabIndex = 15
        '
        'btnClose
        '
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnClose.Location = New System.Drawing.Point(680, 308)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 17
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmImportWea
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(768, 618)
        Me.ControlBox = False
        Me.Controls.Add(Me.SplitImportWea)
        Me.Name = "frmImportWea"
        Me.Text = "Weather Files"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.SplitImportWea.Panel1.ResumeLayout(False)
        Me.SplitImportWea.Panel2.ResumeLayout(False)
        Me.SplitImportWea.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.dgvImportWea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents SplitImportWea As SplitContainer
    Friend WithEvents dgvImportWea As DataGridView
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtPREC As TextBox
    Friend WithEvents txtATEM As TextBox
    Friend WithEvents txtSOLR As TextBox
    Friend WithEvents txtPET As TextBox
    Friend WithEvents btnPREC As Button
    Friend WithEvents btnET As Button
    Friend WithEvents btnATEM As Button
    Friend WithEvents btnSOLR As Button
    Friend WithEvents btnWrite As Button
    Friend WithEvents cboAirFile As ComboBox
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Label6 As Label
    Friend WithEvents cboStations As ComboBox
    Friend WithEvents btnRead As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents txtWIND As TextBox
    Friend WithEvents txtCLOU As TextBox
    Friend WithEvents txtDEWP As TextBox
    Friend WithEvents btnWIND As Button
    Friend WithEvents btnCLOU As Button
    Friend WithEvents btnDEWP As Button
    Friend WithEvents btnView As Button
    Friend WithEvents btnClose As Button
End Class
