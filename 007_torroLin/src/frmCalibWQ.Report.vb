' Backs the water quality calibration form with its plots, option toggles, grid column switches,
' HTML report and settings persistence. The two Loadest plot methods redraw the form's ZedGraph
' controls from paired lists, refilling point lists kept on the form so that each call replaces
' the previous drawing. The gage-source radio buttons and the WDM browse button decide which
' controls are live and set USGSDataSource and USGSGage. CreateReport writes three tables from
' tblCompare, tblStats and tblCompareLoad, whose layouts must match dictWQMap. IniLoad fills
' fields before text boxes so that their TextChanged handlers find the values they read.
Imports MapWindow.Interfaces
Imports MapWinUtility
Imports atcMwGisUtility
Imports System.IO
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports ZedGraph
Imports atcWdmVb
Imports HTMLBuilder
Imports HTMLBuilder.clsHTMLBuilder

Partial Public Class frmCalibWQ
    Inherits System.Windows.Forms.Form

#Region " Generat Layout "

    ''' <summary>
    ''' Draws observed against simulated daily loads on log axes, with a one-to-one line for
    ''' reference; yobs and ysim are paired by index, and yobs must hold at least as many items as
    ''' ysim. Only the text before the first underscore of sVar is shown, so "A_B" is titled "A".
    ''' </summary>
    Private Sub CreateLoadestScatterPlot(ByVal sVar As String, ByVal yobs As List(Of Double), ByVal ysim As List(Of Double))

        Dim parse() As String = sVar.Split("_"c)
        Dim sVarName As String = parse(0)

        Try
            ' An empty observed list hides the plot, but AxisChange and Refresh below still run.
            If yobs.Count > 0 Then
                zgvScat.Show()
                Dim mn As Double = yobs.Min
                Dim mx As Double = yobs.Max
                Dim sm As Double = ysim.Min
                Dim sx As Double = ysim.Max
                ' The reference line spans both series, so observed 2 to 50 and simulated 5 to 80
                ' give a line from (2,2) to (80,80).
                Dim dmin As Double = Math.Min(mn, sm)
                Dim dmax As Double = Math.Max(mx, sx)
                With zgvScat.GraphPane
                    ' Clearing the curves first keeps repeated calls from stacking old curves
                    ' under the new ones.
                    .CurveList.Clear()
                    .Title.Text = "Scatter Plot of LSPC vs USGS Loadest, " & sVarName & "(lbs/day) "
                    .YAxis.Title.Text = "LSPC, lbs/day"
                    .XAxis.Title.Text = "USGS Loadest, lbs/day"
                    .XAxis.Type = AxisType.Log
                    .YAxis.Type = AxisType.Log
                    ' update tick scales for 9.6
                    .XAxis.Scale.FontSpec.Size = 15
                    .YAxis.Scale.FontSpec.Size = 15
                    'update existing curve data
                    loadestScat.Clear()
                    For i As Integer = 0 To ysim.Count - 1
                        loadestScat.Add(yobs(i), ysim(i))
                    Next

                    Dim lineList As New PointPairList
                    lineList.Add(dmin, dmin)
                    lineList.Add(dmax, dmax)

                    Dim myCurve As LineItem = .AddCurve("", loadestScat, Color.Red, SymbolType.Circle)
                    myCurve.Symbol.Fill = New Fill(Color.Red)
                    myCurve.Symbol.Size = 6
                    myCurve.Line.IsVisible = False
                    myCurve.Symbol.IsVisible = True

                    Dim myCurve1 As LineItem = .AddCurve("", lineList, Color.Blue, SymbolType.Circle)
                    myCurve1.Symbol.Fill = New Fill(Color.Blue)
                    myCurve1.Line.IsVisible = True
                    myCurve1.Symbol.IsVisible = False
                    myCurve1.Line.Width = 2
                    .Legend.IsVisible = False
                    .Legend.Position = LegendPos.TopCenter
                End With
            Else
                zgvScat.Hide()
            End If
            ' AxisChange recomputes the axis ranges from the new points before Refresh repaints
            ' the graph.
            zgvScat.AxisChange()
            zgvScat.Refresh()
        Catch ex As Exception
            MessageBox.Show("Error in generating scatter plot! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Plots two probability curves on a linear 0 to 1 axis against log loads, pairing xobs with
    ''' yobs and xsim with ysim by index. Visibility depends only on the observed probabilities, so
    ''' empty xobs hides the graph even when simulated data exists.
    ''' </summary>
    Private Sub CreateLoadestProbabilityPlot(ByVal sVar As String, ByVal yobs As List(Of Double), ByVal ysim As List(Of Double), _
                                        ByVal xobs As List(Of Double), ByVal xsim As List(Of Double))

        Dim parse() As String = sVar.Split("_"c)

        Dim sVarName As String = parse(0)

        Try
            If xobs.Count > 0 Then

                zgvLDC.Show()

                With zgvLDC.GraphPane
                    .CurveList.Clear()
                    .Title.Text = ""
                    .YAxis.Title.Text = sVarName & " (" & "lbs/day" & ")"
                    .XAxis.Title.Text = "Probability"

                    .XAxis.Scale.Min = 0
                    .XAxis.Scale.Max = 1
                    .XAxis.Type = AxisType.Linear
                    .YAxis.Type = AxisType.Log
                    ' update tick scales for 9.6
                    .XAxis.Scale.FontSpec.Size = 15
                    .YAxis.Scale.FontSpec.Size = 15
                    'update existing curve data
                    loadestSeries.Clear()
                    ' Both form-level series are reused across calls and must be emptied before
                    ' refilling.
                    lspcsimSeries.Clear()

                    For i As Integer = 0 To ysim.Count - 1
                        lspcsimSeries.Add(xsim(i), ysim(i))
                    Next

                    For j As Integer = 0 To yobs.Count - 1
                        loadestSeries.Add(xobs(j), yobs(j))
                    Next

                    Dim loadestCurve As LineItem = .AddCurve("", loadestSeries, Color.Red, SymbolType.Circle)
                    loadestCurve.Symbol.Fill = New Fill(Color.Red)
                    loadestCurve.Symbol.Size = 8
                    loadestCurve.Line.IsVisible = True
                    loadestCurve.Symbol.IsVisible = False
                    loadestCurve.Line.Width = 2

                    Dim lspcsimCurve As LineItem = .AddCurve("", lspcsimSeries, Color.Blue, SymbolType.Circle)
                    lspcsimCurve.Symbol.Fill = New Fill(Color.Blue)
                    lspcsimCurve.Symbol.Size = 8
                    lspcsimCurve.Line.IsVisible = True
                    lspcsimCurve.Symbol.IsVisible = False
                    lspcsimCurve.Line.Width = 2

                    .Legend.IsVisible = False
                    .Legend.Position = LegendPos.TopCenter
                End With
            Else
                zgvLDC.Hide()
            End If

            zgvLDC.AxisChange()
            zgvLDC.Refresh()
        Catch ex As Exception
            MessageBox.Show("Error in generating scatter plot! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' sVar feeds only the status text here; the plots themselves are produced by
    ''' GenerateLoadestPlots.
    ''' </summary>
    Private Sub cboLoadestVar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLoadestVar.SelectedIndexChanged
        Cursor.Current = Cursors.WaitCursor

        If (cboLoadestVar.SelectedIndex > -1) Then

            Dim sVar As String = cboLoadestVar.SelectedItem.ToString
            UpdateLabel("Generating Plots for " & sVar & " ... ")
            GenerateLoadestPlots()
            UpdateLabel("Ready ...")

        End If

        Cursor.Current = Cursors.Default
    End Sub
#End Region

#Region " Check USGS Gauge Data Source "
    ''' <summary>
    ''' The three source options act as a group: each handler enables its own inputs and records
    ''' USGSDataSource when checked, and disables them again when another option takes over.
    ''' </summary>
    Private Sub optWDM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optWDM.CheckedChanged
        If optWDM.Checked Then
            'Use WDM Flow File
            cboGage.Enabled = True
            btnWDM.Enabled = True
            lblWDMGage.Enabled = True
            'disable reading text file
            txtGage.Enabled = False
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False

            USGSDataSource = enumUSGSDataSource.WDMFile
        Else
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Only the gage text box stays usable; the WDM and text-file import controls are turned off.
    ''' </summary>
    Private Sub optNWIS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNWIS.CheckedChanged
        If optNWIS.Checked Then
            txtGage.Enabled = True
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False

            USGSDataSource = enumUSGSDataSource.Internet
        Else
            txtGage.Enabled = False
        End If
    End Sub
    Private Sub optText_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optText.CheckedChanged
        If optText.Checked Then
            btnImportNWIS.Enabled = True
            lblTextGage.Enabled = True
            cboGage.Enabled = False
            btnWDM.Enabled = False
            lblWDMGage.Enabled = False

            txtGage.Enabled = False

            USGSDataSource = enumUSGSDataSource.NWISTextFile
        Else
            btnImportNWIS.Enabled = False
            lblTextGage.Enabled = False
        End If
    End Sub
#End Region

#Region "Help "
    ''' <summary>
    ''' Opens the help PDF from the plugin folder under the startup path through the shell's file
    ''' association; any failure shows the same not-found message.
    ''' </summary>
    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Dim sApplicationStartupPath As String = System.Windows.Forms.Application.StartupPath.ToString
        Dim sFilePath As String = sApplicationStartupPath & "\Plugins\LSPC\LSPCPlugin.pdf"

        Try
            Process.Start(sFilePath)
        Catch
            MessageBox.Show("Cannot find LSPCPlugin.pdf!")
        End Try
    End Sub

#End Region 'Help
    ''' <summary>
    ''' Not bound with Handles, so it is wired to its senders elsewhere. The text after the last
    ''' colon of the sender's string is taken, so "abc: X" writes "X" into column 1 of row dgvRow.
    ''' </summary>
    Private Sub SelectObsParameter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'LSPC Constituent
        Dim senderstr() As String = sender.ToString.Split(":"c)
        Dim variable As String = senderstr(senderstr.Count - 1).Trim
        Debug.WriteLine("sender name = " & sender.ToString)
        Debug.WriteLine("variable  = " & variable)
        dgvView.Rows(dgvRow).Cells(1).Value = variable.Trim
    End Sub
    ''' <summary>
    ''' Runs on every change of the text, so a path that does not exist yet is wiped at once.
    ''' Clearing the text raises this event again, and the empty check then stops it.
    ''' </summary>
    Private Sub txtInput_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInput.TextChanged
        If String.IsNullOrEmpty(txtInput.Text) = False Then
            If File.Exists(txtInput.Text) Then
                ' The path is stored before ReadLSPCInpFile runs.
                LSPCInpFile = txtInput.Text
                ReadLSPCInpFile()
            Else
                txtInput.Text = ""
            End If
        End If
    End Sub
    Private Sub txtObsWQFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtObsWQFile.TextChanged
        ' Tests the WQObsFile field rather than the box text, so the field must be set before the
        ' text is assigned, as IniLoad does.
        If String.IsNullOrEmpty(WQObsFile) = False Then
            ProcessObservedWQFile()
        End If
    End Sub

    Private Sub chkDiffConc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiffConc.CheckedChanged
        If chkDiffConc.Checked Then
            HideConcDiffColumns(False)
        Else
            HideConcDiffColumns(True)
        End If
    End Sub

    Private Sub chkDiffLoad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiffLoad.CheckedChanged
        If chkDiffLoad.Checked Then
            HideLoadDiffColumns(False)
        Else
            HideLoadDiffColumns(True)
        End If
    End Sub

    ''' <summary>
    ''' CheckState changes along with Checked, so this runs next to chkDiffConc_CheckedChanged with
    ''' the same argument and the same result.
    ''' </summary>
    Private Sub chkDiffConc_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiffConc.CheckStateChanged
        If chkDiffConc.CheckState = CheckState.Checked Then
            HideConcDiffColumns(False)
        Else
            HideConcDiffColumns(True)
        End If
    End Sub

    Private Sub chkShowHyd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowHyd.CheckedChanged
        ' CBool on the state maps Unchecked to False and both Checked and Indeterminate to True;
        ' the value is kept in isShowHydColumns for later use.
        isShowHydColumns = CBool(chkShowHyd.CheckState)
        ' Columns are only toggled once the grid displays columns, since the indexes below require
        ' the summary table to be bound.
        If dgvRCHsum.DisplayedColumnCount(True) > 0 Then ShowHydColumns(isShowHydColumns)
    End Sub
    Private Sub ShowHydColumns(ByVal isChecked As Boolean)
        ' Columns 2 through 10, nine in all, are the ones switched; the grid needs at least eleven
        ' columns.
        For i As Integer = 2 To 10
            dgvRCHsum.Columns(i).Visible = isChecked
        Next
    End Sub
    Private Sub chkShowHydLU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowHydLU.CheckedChanged
        ' Unlike the reach grid, the choice is kept only in a local and not stored on the form.
        Dim isShowHydColumnsLU As Boolean = CBool(chkShowHydLU.CheckState)
        If dgvLUsum.DisplayedColumnCount(True) > 0 Then ShowHydLUColumns(isShowHydColumnsLU)
    End Sub
    Private Sub ShowHydLUColumns(ByVal isChecked As Boolean)
        ' Columns 3 through 5 of the land-use grid, three in all, are switched.
        For i As Integer = 3 To 5
            dgvLUsum.Columns(i).Visible = isChecked
        Next
    End Sub

    ''' <summary>
    ''' Lets the user pick a WDM flow file, shows its path in lblWDMGage and lists its gages in
    ''' cboGage.
    ''' </summary>
    Private Sub btnWDM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWDM.Click
        'Browse button
        Dim btnPressed As Button = CType(sender, Button)
        Dim txtBox As System.Windows.Forms.Label = Me.lblWDMGage

        Dim openFileDialog1 As New OpenFileDialog()
        openFileDialog1.Filter = "WDM Flow File (*.wdm)|*.wdm|All files (*.*)|*.*"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.InitialDirectory = Path.GetDirectoryName(GisUtil.ProjectFileName) & "\LSPC"
        openFileDialog1.RestoreDirectory = True
        openFileDialog1.ValidateNames = True
        openFileDialog1.CheckFileExists = True

        ' Cancelling returns before the gage list is cleared, so the previous gages and selection
        ' stay.
        If openFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtBox.Text = openFileDialog1.FileName
            Me.NWISwdmFile = txtBox.Text
        Else
            openFileDialog1.Dispose()
            Exit Sub
        End If

        openFileDialog1.Dispose()
        Debug.WriteLine("Flow WDM: " & NWISwdmFile)
        openFileDialog1 = Nothing

        cboGage.Enabled = True
        cboGage.Items.Clear()

        If File.Exists(NWISwdmFile) = True Then
            GetWDMFlowAttributes(NWISwdmFile)
        End If
        ' Selecting the first item raises cboGage_SelectedIndexChanged, which sets USGSGage.
        If cboGage.Items.Count > 0 Then cboGage.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' Opens the WDM, reads the flow series attributes and keeps the gage dictionary in
    ''' dictFlowGages before the WDM object is disposed. Each value holds underscore-separated
    ''' fields, the second and third read as dates.
    ''' </summary>
    Private Sub GetWDMFlowAttributes(ByVal aWDMFile As String)
        Cursor.Current = Cursors.WaitCursor
        FlowWDMData = New clsFlowWDM
        FlowWDMData.Initialize(aWDMFile)
        FlowWDMData.GetFlowSeriesAttributes()
        Dim txtDate1 As Date
        Dim txtDate2 As Date
        Dim tdiff As Integer = 0
        Me.dictFlowGages = FlowWDMData.GetNWISGagesAttribute

        For Each kvp As KeyValuePair(Of String, String) In dictFlowGages
            Dim cons() As String = kvp.Value.Split("_"c)
            txtDate1 = CDate("#" & cons(1) & "#")
            txtDate2 = CDate("#" & cons(2) & "#")
            ' tdiff counts days from LSPCBegDate to the series' end date, so a gage is listed only
            ' when its record ends after the model start: ending one day after the start gives 1
            ' and is listed, ending on the start day gives 0 and is skipped.
            tdiff = CInt(DateDiff(DateInterval.Day, LSPCBegDate, txtDate2))
            Debug.WriteLine(kvp.Key & ", " & cons(0) & ", " & txtDate1.ToShortDateString & ", " & txtDate2.ToShortDateString & ", tdiff=" & tdiff.ToString)
            If tdiff > 0 Then 'greater than 1-day data
                cboGage.Items.Add(kvp.Key)
            End If
        Next

        FlowWDMData.Dispose()
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' A negative index, as when the list is cleared, leaves USGSGage unchanged.
    ''' </summary>
    Private Sub cboGage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGage.SelectedIndexChanged
        If cboGage.SelectedIndex < 0 Then Exit Sub
        USGSGage = CStr(cboGage.Items.Item(cboGage.SelectedIndex))
        Debug.WriteLine("Selected Gage: USGSGage = " & USGSGage)
    End Sub

    ''' <summary>
    ''' Paired with chkDiffLoad_CheckedChanged; both react to one toggle with the same argument.
    ''' </summary>
    Private Sub chkDiffLoad_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiffLoad.CheckStateChanged
        If chkDiffLoad.CheckState = CheckState.Checked Then
            HideLoadDiffColumns(False)
        Else
            HideLoadDiffColumns(True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the HTML report in a fixed order (concentration table, summary statistics, load
    ''' table) and saves it next to the LSPC output file.
    ''' </summary>
    Private Sub CreateReport()
        Dim hb As New clsHTMLBuilder

        hb.AppendHeading(enumHeading.Heading2, enumAlign.aCenter, "Model Water Quality Evaluation")
        ' Opens a full-width outer table with a 200-pixel first column and a second that takes the
        ' rest.
        hb.AppendTable(100, enumWidthUnits.Percentage, , 1, enumDividerStyle.Single)
        hb.AppendTableColumn("", , , 200, enumWidthUnits.Pixels, enumColors.Transparent, enumColors.Black)
        hb.AppendTableColumn("", , , , , enumColors.Transparent, enumColors.Black)
        AppendConcStats(hb)
        AppendConcStatsSum(hb)
        AppendLoadStats(hb)
        ' The CalibReports folder is created on the first run.
        Dim reportDir As String = Path.GetDirectoryName(Me.LSPCOutFile) & "\CalibReports"
        If My.Computer.FileSystem.DirectoryExists(reportDir) = False Then
            My.Computer.FileSystem.CreateDirectory(reportDir)
        End If

        ' With an output file "lspc.out" and IDCalib "7" the report is saved as
        ' CalibReports\WQBasinlspc-7.htm in the output file's folder.
        Dim reportOut As String = Path.GetFileNameWithoutExtension(Me.LSPCOutFile) & "-" & Me.IDCalib & ".htm"
        Dim sReportFile As String = reportDir & "\WQBasin" & reportOut
        hb.Save(sReportFile)
    End Sub

    ''' <summary>
    ''' Writes tblCompare as a table whose header has three fixed columns and then, for each
    ''' dictWQMap entry, its value and then its key. The dictionary's order must match the order of
    ''' the column pairs in tblCompare, or headers and data will not line up.
    ''' </summary>
    Private Sub AppendConcStats(ByVal hb As clsHTMLBuilder)
        Dim caption As String = "Concentration Model Summary"
        Try
            hb.AppendHeading(enumHeading.Heading4, enumAlign.aCenter, caption)
            hb.AppendTable(70, enumWidthUnits.Percentage, enumBorderStyle.Double, 1, enumDividerStyle.None)

            hb.AppendTableColumn("Date", enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            hb.AppendTableColumn("USGS Q, cfs", enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            hb.AppendTableColumn("LSPC Q, cfs", enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            For Each kvp As KeyValuePair(Of String, String) In Me.dictWQMap
                Dim s2 As String = kvp.Key
                Dim s3 As String = kvp.Value
                hb.AppendTableColumn(s3, enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
                hb.AppendTableColumn(s2, enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            Next

            Dim aList As New List(Of String)
            ' tncolumns is the number of mapped columns; the row loop reads items up to tncolumns
            ' + 2, so tblCompare needs at least that many plus one columns.
            Dim tncolumns As Integer = 2 * Me.dictWQMap.Count
            For n As Integer = 0 To Me.tblCompare.Rows.Count - 1
                aList.Add(Me.tblCompare.Rows(n).Item(0).ToString) 'date
                aList.Add(Me.tblCompare.Rows(n).Item(1).ToString) 'USGS Q, cfs
                aList.Add(Me.tblCompare.Rows(n).Item(2).ToString) 'LSPC Q, cfs
                aList.Add(Me.tblCompare.Rows(n).Item(3).ToString) 'first observed value
                ' For n dictWQMap entries the header has 3 + 2n columns, and each row gives 4
                ' fixed cells plus items 4 to 2n + 2. With n = 2 that is 3 + 4 = 7 headers and 4 +
                ' 3 = 7 cells, item 3 being the first mapping's observed value, so the last item
                ' read is 2n + 2.
                For c As Integer = 4 To tncolumns + 2
                    aList.Add(Me.tblCompare.Rows(n).Item(c).ToString)
                Next
                hb.AppendTableRow(aList.ToArray)
                aList.Clear()
            Next
            hb.AppendTableEnd()
        Catch ex As Exception
            ' Errors are reported and swallowed, so CreateReport goes on and saves whatever was
            ' appended so far.
            modLSPC.ErrorMsg("An error has occurred in the LSPC tool.", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Same layout and column rule as AppendConcStats, read from tblCompareLoad; the three fixed
    ''' headers are written exactly as in the concentration table.
    ''' </summary>
    Private Sub AppendLoadStats(ByVal hb As clsHTMLBuilder)
        Dim caption As String = "Load Model Summary"
        Try
            hb.AppendHeading(enumHeading.Heading4, enumAlign.aCenter, caption)
            hb.AppendTable(70, enumWidthUnits.Percentage, enumBorderStyle.Double, 1, enumDividerStyle.None)

            hb.AppendTableColumn("Date", enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            hb.AppendTableColumn("USGS Q, cfs", enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            hb.AppendTableColumn("LSPC Q, cfs", enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            For Each kvp As KeyValuePair(Of String, String) In Me.dictWQMap
                Dim s2 As String = kvp.Key
                Dim s3 As String = kvp.Value
                hb.AppendTableColumn(s3, enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
                hb.AppendTableColumn(s2, enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            Next

            Dim aList As New List(Of String)
            Dim tncolumns As Integer = 2 * Me.dictWQMap.Count
            For n As Integer = 0 To Me.tblCompareLoad.Rows.Count - 1
                aList.Add(Me.tblCompareLoad.Rows(n).Item(0).ToString) 'date
                aList.Add(Me.tblCompareLoad.Rows(n).Item(1).ToString) 'USGS Q, cfs
                aList.Add(Me.tblCompareLoad.Rows(n).Item(2).ToString) 'LSPC Q, cfs
                aList.Add(Me.tblCompareLoad.Rows(n).Item(3).ToString) 'first observed value
                For c As Integer = 4 To tncolumns + 2
                    aList.Add(Me.tblCompareLoad.Rows(n).Item(c).ToString)
                Next
                hb.AppendTableRow(aList.ToArray)
                aList.Clear()
            Next
            hb.AppendTableEnd()
        Catch ex As Exception
            modLSPC.ErrorMsg("An error has occurred in the LSPC tool.", ex)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Copies tblStats as it is, with headers taken from its column names and every cell turned
    ''' into text with ToString, so any number of rows and columns is handled.
    ''' </summary>
    Private Sub AppendConcStatsSum(ByVal hb As clsHTMLBuilder)
        Dim caption As String = "Concentration Summary Statistics"
        Dim aList As List(Of String)

        Try
            hb.AppendHeading(enumHeading.Heading4, enumAlign.aCenter, caption)
            hb.AppendTable(70, enumWidthUnits.Percentage, enumBorderStyle.Double, 1, enumDividerStyle.None)

            For Each col As DataColumn In tblStats.Columns
                Dim scol As String = col.ColumnName
                hb.AppendTableColumn(scol, enumAlign.aCenter, enumAlign.aCenter, 0, , enumColors.Transparent, enumColors.Black)
            Next

            aList = New List(Of String)
            aList.Clear()
            For r As Integer = 0 To Me.tblStats.Rows.Count - 1
                For c As Integer = 0 To Me.tblStats.Columns.Count - 1
                    aList.Add(Me.tblStats.Rows(r).Item(c).ToString)
                Next
                hb.AppendTableRow(aList.ToArray)
                aList.Clear()
            Next
            aList.Clear()
            hb.AppendTableEnd()

            aList = Nothing
        Catch ex As Exception
            modLSPC.ErrorMsg("An error has occurred in the LSPC tool.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reads the saved calibration settings from LSPCCalib.ini in the plugin folder under the entry
    ''' assembly's location, falling back to the given defaults; an area ratio of 1 is the default.
    ''' </summary>
    Private Sub IniLoad()
        AppFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        Try
            Dim sPathFile As String = AppFolder & "\LSPCCalib.ini"
            Dim BasinIni As New WRDB.IniFile.clsIniFile(sPathFile, True)

            LSPCInpFile = BasinIni.GetKeyText("WQCalib", "LSPCInputFile", "")
            WQObsFile = BasinIni.GetKeyText("WQCalib", "WQObservedFile", "")
            USGSGage = BasinIni.GetKeyText("WQCalib", "USGSGage", "02328522")
            AreaRatio = CDbl(BasinIni.GetKeyText("WQCalib", "AreaRatio", (1.0).ToString))

        Catch
            ' Any error while reading leaves the form's text boxes untouched.
            Exit Sub
        Finally
        End Try
        ' Assigning the box text raises txtInput_TextChanged, which loads the input file when it
        ' exists.
        If String.IsNullOrEmpty(LSPCInpFile) = False Then txtInput.Text = LSPCInpFile
        ' WQObsFile is already set, so txtObsWQFile_TextChanged finds it and processes the
        ' observed file.
        If String.IsNullOrEmpty(WQObsFile) = False Then txtObsWQFile.Text = WQObsFile
        txtGage.Text = USGSGage.ToString
        txtRatio.Text = AreaRatio.ToString

    End Sub

    ''' <summary>
    ''' Stores the input file, observed file, gage and area ratio back into LSPCCalib.ini under the
    ''' WQCalib section.
    ''' </summary>
    Private Sub IniSave()
        AppFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        LSPCInpFile = txtInput.Text
        USGSGage = txtGage.Text
        ' The text is converted before the Try, so a non-numeric ratio raises to the caller before
        ' anything is written.
        AreaRatio = CDbl(txtRatio.Text)
        Try
            Dim spath As String = AppFolder & "\LSPCCalib.ini"
            Dim BasinIni As New WRDB.IniFile.clsIniFile(spath, True)

            BasinIni.SetKeyText("WQCalib", "LSPCInputFile", LSPCInpFile, "")
            ' The observed file comes from the WQObsFile field, not from its text box.
            BasinIni.SetKeyText("WQCalib", "WQObservedFile", WQObsFile, "")
            BasinIni.SetKeyText("WQCalib", "USGSGage", USGSGage, "")
            BasinIni.SetKeyText("WQCalib", "AreaRatio", AreaRatio.ToString, "")
            ' Any error while writing is swallowed without a message.
            BasinIni.Save("")

        Catch
        Finally
        End Try

    End Sub

End Class
