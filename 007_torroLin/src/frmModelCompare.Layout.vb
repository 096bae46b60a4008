Partial Public Class frmModelCompare
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Call InitializeModels()
        InitializeComponent()
        ' Hydrology is compared at first; the water quality and model output tabs wait for their boxes.
        tabModel.TabPages.Remove(tabPageWQ)
        tabModel.TabPages.Remove(tabPageOut)
        cboWQ.Enabled = False
        cboWQPlot.Enabled = False
        ' Setting these raises their handlers: optHyd binds the still-empty hydrology tables, and
        ' chkHydro enables cboFlow while leaving the already present Hydrology tab in place.
        optHyd.Checked = True
        optHyd.Enabled = False
        optWQ.Enabled = False
        chkHydro.Checked = True
        ' isHydroDone is still False, so nothing is plotted yet; CompareHydrology later finds this
        ' index set and plots directly.
        cboFlow.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The form's layout: a menu and a status line; above, the two model runs (input file, subbasin,
    ''' years) and what to compare; below, the hydrology, water quality and model output tabs.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.mnuCompare = New System.Windows.Forms.MenuStrip()
        Me.mnuCompHyd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtModName1 = New System.Windows.Forms.TextBox()
        Me.brwsModel1 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboBasin1 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BegYr1 = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.EndYr1 = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtModName2 = New System.Windows.Forms.TextBox()
        Me.brwsModel2 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboBasin2 = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BegYr2 = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.EndYr2 = New System.Windows.Forms.NumericUpDown()
        Me.chkHydro = New System.Windows.Forms.CheckBox()
        Me.chkWQ = New System.Windows.Forms.CheckBox()
        Me.chkOutput = New System.Windows.Forms.CheckBox()
        Me.optHyd = New System.Windows.Forms.RadioButton()
        Me.optWQ = New System.Windows.Forms.RadioButton()
        Me.tabModel = New System.Windows.Forms.TabControl()
        Me.tabPageHydro = New System.Windows.Forms.TabPage()
        Me.splitHydPlt = New System.Windows.Forms.SplitContainer()
        Me.splHydroStats = New System.Windows.Forms.SplitContainer()
        Me.dgvCompIHC = New System.Windows.Forms.DataGridView()
        Me.dgvCompStats = New System.Windows.Forms.DataGridView()
        Me.pnlPlot = New System.Windows.Forms.Panel()
        Me.loutHydPlot = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cboFlow = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.zGraph = New ZedGraph.ZedGraphControl()
        Me.tabPageWQ = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.layVarSelect = New System.Windows.Forms.TableLayoutPanel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cboWQ = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cboWQPlot = New System.Windows.Forms.ComboBox()
        Me.splitWQstats = New System.Windows.Forms.SplitContainer()
        Me.dgvWQstats = New System.Windows.Forms.DataGridView()
        Me.splitWQPlt = New System.Windows.Forms.SplitContainer()
        Me.dgvWQCompStats = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.loutWQPlot = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.zGraphWQ = New ZedGraph.ZedGraphControl()
        Me.tabPageOut = New System.Windows.Forms.TabPage()
        Me.splOutput = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMod1 = New System.Windows.Forms.Label()
        Me.dgvModel1 = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMod2 = New System.Windows.Forms.Label()
        Me.dgvModel2 = New System.Windows.Forms.DataGridView()

        Me.SuspendLayout()

        ' Menu and status line
        Me.mnuCompHyd.Text = "&Compare"
        Me.mnuReport.Text = "&Report"
        Me.mnuAbout.Text = "&Help"
        Me.mnuCompare.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCompHyd, Me.mnuReport, Me.mnuAbout})
        Me.lblStatus.Text = "Ready ..."
        Me.StatusStrip.Items.Add(Me.lblStatus)

        ' The two runs: input file, subbasin and years of each, then what to compare
        Dim lay As TableLayoutPanel = Me.TableLayoutPanel1
        lay.Dock = DockStyle.Fill
        lay.ColumnCount = 9
        lay.RowCount = 3
        For c As Integer = 0 To 8
            lay.ColumnStyles.Add(If(c = 1, New ColumnStyle(SizeType.Percent, 100), New ColumnStyle(SizeType.AutoSize)))
        Next
        Dim row As Integer = 0
        For Each ctls As Control() In New Control()() {
                New Control() {Me.Label1, Me.txtModName1, Me.brwsModel1, Me.Label3, Me.cboBasin1, Me.Label5, Me.BegYr1, Me.Label7, Me.EndYr1},
                New Control() {Me.Label2, Me.txtModName2, Me.brwsModel2, Me.Label4, Me.cboBasin2, Me.Label6, Me.BegYr2, Me.Label8, Me.EndYr2}}
            lay.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            For c As Integer = 0 To 8
                If TypeOf ctls(c) Is Label Then
                    ctls(c).AutoSize = True
                    ctls(c).Anchor = AnchorStyles.Left
                End If
                lay.Controls.Add(ctls(c), c, row)
            Next
            row += 1
        Next
        Me.Label1.Text = "Model 1 input (*.inp):"
        Me.Label2.Text = "Model 2 input (*.inp):"
        Me.txtModName1.Dock = DockStyle.Fill
        Me.txtModName1.ReadOnly = True
        Me.txtModName2.Dock = DockStyle.Fill
        Me.txtModName2.ReadOnly = True
        Me.brwsModel1.Text = "Browse..."
        Me.brwsModel2.Text = "Browse..."
        Me.Label3.Text = "Subbasin:"
        Me.Label4.Text = "Subbasin:"
        Me.cboBasin1.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboBasin2.DropDownStyle = ComboBoxStyle.DropDownList
        Me.Label5.Text = "Years:"
        Me.Label6.Text = "Years:"
        Me.Label7.Text = "to"
        Me.Label8.Text = "to"
        ' All maxima first: raising a minimum moves the value, and the year handlers then move the other picker.
        For Each yr As NumericUpDown In New NumericUpDown() {Me.BegYr1, Me.EndYr1, Me.BegYr2, Me.EndYr2}
            yr.Maximum = 2100
            yr.Width = 70
        Next
        For Each yr As NumericUpDown In New NumericUpDown() {Me.BegYr1, Me.EndYr1, Me.BegYr2, Me.EndYr2}
            yr.Minimum = 1900
            yr.Value = 2000
        Next
        Dim flow As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill}
        Me.chkHydro.Text = "Hydrology"
        Me.chkWQ.Text = "Water quality"
        Me.chkOutput.Text = "Model outputs:"
        Me.optHyd.Text = "hydrology"
        Me.optWQ.Text = "water quality"
        For Each c As Control In New Control() {Me.chkHydro, Me.chkWQ, Me.chkOutput, Me.optHyd, Me.optWQ}
            c.AutoSize = True
            flow.Controls.Add(c)
        Next
        lay.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        lay.Controls.Add(flow, 0, 2)
        lay.SetColumnSpan(flow, 9)
        lay.Dock = DockStyle.Top
        lay.AutoSize = True
        Me.pnlMain.Dock = DockStyle.Top
        Me.pnlMain.AutoSize = True
        Me.pnlMain.Controls.Add(lay)

        ' Hydrology tab: flow indices above the comparison statistics | the flow CDFs
        Me.splitHydPlt.Dock = DockStyle.Fill
        Me.splHydroStats.Dock = DockStyle.Fill
        Me.splHydroStats.Orientation = Orientation.Horizontal
        Me.splHydroStats.Panel1.Controls.Add(Grid(Me.dgvCompIHC))
        Me.splHydroStats.Panel2.Controls.Add(Grid(Me.dgvCompStats))
        Me.splitHydPlt.Panel1.Controls.Add(Me.splHydroStats)
        Me.Label15.Text = "Flow:"
        Me.cboFlow.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboFlow.Items.AddRange(New Object() {"Streamflow", "Surface runoff", "Base flow"})
        Me.Label10.Text = "Model 1"
        Me.Label10.ForeColor = Color.Blue
        Me.Label9.Text = "Model 2"
        Me.Label9.ForeColor = Color.Red
        PlotLayout(Me.loutHydPlot, Me.TableLayoutPanel3, New Control() {Me.Label15, Me.cboFlow, Me.Label10, Me.Label9}, Me.zGraph)
        Me.pnlPlot.Dock = DockStyle.Fill
        Me.pnlPlot.Controls.Add(Me.loutHydPlot)
        Me.splitHydPlt.Panel2.Controls.Add(Me.pnlPlot)
        Me.tabPageHydro.Text = "Hydrology"
        Me.tabPageHydro.Controls.Add(Me.splitHydPlt)

        ' Water quality tab: constituent pickers above; statistics | comparison tests over the CDFs
        Me.Label14.Text = "Statistics of:"
        Me.Label11.Text = "Plot:"
        Me.cboWQ.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboWQPlot.DropDownStyle = ComboBoxStyle.DropDownList
        Me.layVarSelect.AutoSize = True
        Me.layVarSelect.Dock = DockStyle.Fill
        Me.layVarSelect.ColumnCount = 4
        Me.layVarSelect.RowCount = 1
        Dim col As Integer = 0
        For Each c As Control In New Control() {Me.Label14, Me.cboWQ, Me.Label11, Me.cboWQPlot}
            If TypeOf c Is Label Then
                c.AutoSize = True
                c.Anchor = AnchorStyles.Left
            Else
                c.Width = 180
            End If
            Me.layVarSelect.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            Me.layVarSelect.Controls.Add(c, col, 0)
            col += 1
        Next
        Me.splitWQstats.Dock = DockStyle.Fill
        Me.splitWQstats.Panel1.Controls.Add(Grid(Me.dgvWQstats))
        Me.splitWQPlt.Dock = DockStyle.Fill
        Me.splitWQPlt.Orientation = Orientation.Horizontal
        Me.splitWQPlt.Panel1.Controls.Add(Grid(Me.dgvWQCompStats))
        Me.Label12.Text = "Model 1"
        Me.Label12.ForeColor = Color.Blue
        Me.Label13.Text = "Model 2"
        Me.Label13.ForeColor = Color.Red
        PlotLayout(Me.loutWQPlot, Me.TableLayoutPanel5, New Control() {Me.Label12, Me.Label13}, Me.zGraphWQ)
        Me.Panel1.Dock = DockStyle.Fill
        Me.Panel1.Controls.Add(Me.loutWQPlot)
        Me.splitWQPlt.Panel2.Controls.Add(Me.Panel1)
        Me.splitWQstats.Panel2.Controls.Add(Me.splitWQPlt)
        Me.TableLayoutPanel6.Dock = DockStyle.Fill
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Me.TableLayoutPanel6.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.TableLayoutPanel6.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Me.TableLayoutPanel6.Controls.Add(Me.layVarSelect, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.splitWQstats, 0, 1)
        Me.tabPageWQ.Text = "Water Quality"
        Me.tabPageWQ.Controls.Add(Me.TableLayoutPanel6)

        ' Model output tab: the daily outputs of each run side by side
        Me.splOutput.Dock = DockStyle.Fill
        PlotLayout(Me.TableLayoutPanel2, Nothing, New Control() {Me.lblMod1}, Grid(Me.dgvModel1))
        PlotLayout(Me.TableLayoutPanel4, Nothing, New Control() {Me.lblMod2}, Grid(Me.dgvModel2))
        Me.lblMod1.AutoSize = True
        Me.lblMod1.Text = "Model 1"
        Me.lblMod2.AutoSize = True
        Me.lblMod2.Text = "Model 2"
        Me.splOutput.Panel1.Controls.Add(Me.TableLayoutPanel2)
        Me.splOutput.Panel2.Controls.Add(Me.TableLayoutPanel4)
        Me.tabPageOut.Text = "Model Outputs"
        Me.tabPageOut.Controls.Add(Me.splOutput)

        Me.tabModel.Dock = DockStyle.Fill
        Me.tabModel.TabPages.AddRange(New TabPage() {Me.tabPageHydro, Me.tabPageWQ, Me.tabPageOut})

        ' Form
        Me.Controls.Add(Me.tabModel)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.mnuCompare)
        Me.MainMenuStrip = Me.mnuCompare
        Me.ClientSize = New Size(1100, 720)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "LSPC Model Comparison"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Each result grid is docked to fill and made read-only; returning it lets the call sit inside
    ''' Controls.Add.
    ''' </summary>
    Private Shared Function Grid(ByVal dgv As DataGridView) As DataGridView
        dgv.Dock = DockStyle.Fill
        dgv.ReadOnly = True
        dgv.AllowUserToAddRows = False
        dgv.AllowUserToDeleteRows = False
        Return dgv
    End Function

    ''' <summary>A header row (its controls in a row of their own, or straight in the layout when
    ''' head is Nothing) above one control that fills the rest.</summary>
    Private Shared Sub PlotLayout(ByVal lay As TableLayoutPanel, ByVal head As TableLayoutPanel, ByVal headCtls As Control(), ByVal body As Control)
        lay.Dock = DockStyle.Fill
        lay.ColumnCount = 1
        lay.RowCount = 2
        lay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        lay.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        lay.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        ' Without a header panel only the first control is placed above the body, as with the
        ' single model labels.
        If head Is Nothing Then
            lay.Controls.Add(headCtls(0), 0, 0)
        Else
            head.AutoSize = True
            head.Dock = DockStyle.Fill
            head.ColumnCount = headCtls.Length
            head.RowCount = 1
            For c As Integer = 0 To headCtls.Length - 1
                head.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                If TypeOf headCtls(c) Is Label Then
                    headCtls(c).AutoSize = True
                    headCtls(c).Anchor = AnchorStyles.Left
                End If
                head.Controls.Add(headCtls(c), c, 0)
            Next
            lay.Controls.Add(head, 0, 0)
        End If
        ' The body fills the percent-sized second row.
        body.Dock = DockStyle.Fill
        lay.Controls.Add(body, 0, 1)
    End Sub

End Class
