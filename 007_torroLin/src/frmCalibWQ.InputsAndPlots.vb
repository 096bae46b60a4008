' Reads the LSPC model input file into form fields, loads an observed water-quality CSV and lets
' the user map its columns to model variables, then draws ZedGraph charts that compare simulated
' and observed concentrations and loads. ReadLSPCInpFile sets the run period, the basin list and
' the output path; the plot methods later use that run period as the time-series axis limits.
' ProcessObservedWQFile reads the CSV header into lstObsWQVar, fills the dgvView mapping grid and
' the cMenu picker, and then calls ReadObservedWaterQuality. The two combo handlers start
' GenerateWQConcentrationPlots or GenerateWQLoadPlots, which read tblLSPCOut, tblCompare and
' tblCompareLoad by column name. Those tables must therefore be filled before a combo selection
' triggers plotting.
Imports System.IO
Imports atcUtility
Imports MapWinUtility
Imports atcMwGisUtility
Imports System.Data
Imports ZedGraph
Imports MathNet.Numerics.Statistics
Imports System.Runtime.InteropServices

Partial Public Class frmCalibWQ
    Inherits System.Windows.Forms.Form

#Region "Private variables . . ………………………………………………………………………………………………………………….."

#End Region

#Region "Private Methods: FORM, READ INPUTS, OUTPUTS.. ………………………………………………………………………………………………………………….."
    ''' <summary>
    ''' Returns True after copying every setting from clsLSPCInput into form fields and preparing
    ''' the basin combo and the date pickers. Any exception, whether from the reader or from the
    ''' controls below, is swallowed and gives False, so callers see only the flag.
    ''' </summary>
    Private Function ReadLSPCInpFile() As Boolean
        UpdateLabel("Reading LSPC inputfile " & LSPCInpFile & "...")
        Dim bStatus As Boolean = False
        Try
            ' The reader object is used only as a source of values; each property is copied into a
            ' form field, and the local reference is released further down.
            Dim lspcInput As New clsLSPCInput(LSPCInpFile, Me, bStatus)
            LSPCBegDate = lspcInput.LSPCFromDate
            LSPCEndDate = lspcInput.LSPCToDate
            LSPCBasins = lspcInput.LSPCBasins
            OutputType = lspcInput.LSPCOutput
            OutputDir = lspcInput.LSPCOutFolder
            LSPCBegDate = lspcInput.LSPCFromDate
            LSPCEndDate = lspcInput.LSPCToDate
            LSPCBasins = lspcInput.LSPCBasins
            OutputType = lspcInput.LSPCOutput

            LanduseOutput = lspcInput.LanduseOutType
            StreamOutput = lspcInput.StreamOutType
            DictAirFiles = lspcInput.DictAirFile
            DictSubbasinAirFile = lspcInput.DictSubbasinAir
            LSPCLanduseMap = lspcInput.DictLanduseMap
            LSPCBasinAreas = lspcInput.LanduseAreas
            WithPS = lspcInput.WithPS
            DOBODModule = lspcInput.DOBODOption

            lspcInput = Nothing
            Debug.WriteLine("In frmcalibwq: LSPC dates " & LSPCBegDate.ToString & ", " & LSPCEndDate.ToString)
            ' Binding makes the first basin the default; setting SelectedIndex to 0 on an empty
            ' basin list throws, which ends in the Catch with a False result.
            cboBasins.DataSource = LSPCBasins
            cboBasins.SelectedIndex = 0

            ' The pickers are then limited to the run period, so no date outside the simulation
            ' can be chosen; their limits are widened first, as the last input's period may not
            ' hold this one's.
            For Each dtp As DateTimePicker In {begDateLSPC, endDateLSPC}
                dtp.MinDate = DateTimePicker.MinimumDateTime
                dtp.MaxDate = DateTimePicker.MaximumDateTime
            Next
            begDateLSPC.Value = LSPCBegDate
            endDateLSPC.Value = LSPCEndDate

            SelectedBasin = cboBasins.SelectedItem
            ' The folder and basin name are joined with no separator added, so OutputDir must
            ' already end with one; for example "C:\run\" and "B1" give "C:\run\B1.out".
            LSPCOutFile = OutputDir & SelectedBasin & ".out"
            lblOutFile.Text = LSPCOutFile

            ' The pickers are narrowed only after their values are set, because assigning a Value
            ' outside the current MinDate to MaxDate range throws. Since the values equal the new
            ' bounds, they stay valid.
            begDateLSPC.MinDate = LSPCBegDate
            begDateLSPC.MaxDate = LSPCEndDate
            endDateLSPC.MinDate = LSPCBegDate
            endDateLSPC.MaxDate = LSPCEndDate
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Private Methods : READ INPUTS....."

    ''' <summary>
    ''' On OK, stores the chosen gage file path, sets USGSDataSource to 1 and shows the path.
    ''' CheckControlValues runs whether or not a file was chosen.
    ''' </summary>
    Private Sub btnImportNWIS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImportNWIS.Click
        Dim btn As Button
        btn = sender

        Dim ofd As OpenFileDialog = New OpenFileDialog
        ofd.Filter = _
            "USGS Gage Data File (*.txt)|*.txt|All files (*.*)|*.*"
        ' FilterIndex is 1-based, so 2 preselects "All files" and every file in the folder is
        ' listed.
        ofd.FilterIndex = 2
        ' The dialog starts in the "LSPC" folder beside the GIS project file.
        ofd.InitialDirectory = System.IO.Path.GetDirectoryName(GisUtil.ProjectFileName) & "\LSPC"
        ofd.RestoreDirectory = True
        ofd.ValidateNames = True
        ofd.CheckFileExists = True

        If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            USGSDataFile = ofd.FileName
            USGSDataSource = 1
            lblTextGage.Text = USGSDataFile
        End If
        ofd.Dispose()
        ofd = Nothing

        Try
        Catch ex As Exception
            MessageBox.Show("Error reading LSPC outfile ..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Exit Sub
        End Try

        CheckControlValues()
    End Sub

    ''' <summary>
    ''' Uses the same dialog pattern for the observed CSV. Cancel returns without changing
    ''' WQObsFile; OK stores the path and parses the file at once.
    ''' </summary>
    Private Sub btnObsFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnObsFile.Click
        Dim btn As Button
        btn = sender
        Dim txtOWFile As TextBox = txtObsWQFile

        ' Create a new OpenFileDialog
        Dim ofd As OpenFileDialog = New OpenFileDialog
        ofd.Filter = _
            "Observed Water Quality File (*.csv)|*.csv|All files (*.*)|*.*"
        ofd.FilterIndex = 2
        ofd.InitialDirectory = System.IO.Path.GetDirectoryName(GisUtil.ProjectFileName) & "\LSPC"
        ofd.RestoreDirectory = True
        ofd.ValidateNames = True
        ofd.CheckFileExists = True

        If ofd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            txtOWFile.Text = ofd.FileName
            WQObsFile = txtOWFile.Text
        Else
            ofd.Dispose()
            Exit Sub
        End If
        ofd.Dispose()
        ofd = Nothing

        ProcessObservedWQFile()
    End Sub

    ''' <summary>
    ''' Reads only the header line of WQObsFile to learn its variable names, then rebuilds the
    ''' mapping grid and the picker menu. For a header "A,B,CBOD,TN,TP", lstObsWQVar becomes Ignore,
    ''' CBOD, TN, TP. A failure inside the Try disposes the reader, shows a message and sets
    ''' isValidWQObsFile to False.
    ''' </summary>
    Private Sub ProcessObservedWQFile()
        ' The reader is opened before the Try, so an exception from opening the file is not
        ' handled by the Catch below.
        Dim objFileIn As StreamReader = New StreamReader(WQObsFile)
        Dim row As String = ""
        If lstObsWQVar.Count > 0 Then
            lstObsWQVar.Clear()
        End If

        lstObsWQVar.Clear()

        Try
            row = objFileIn.ReadLine() 'get the 1 st line and find the var
            ' This is a plain comma split with no quote handling, so a header name that contains a
            ' comma becomes two names.
            Dim ar() = row.Split(",")
            Debug.WriteLine("ar len=" & ar.Count.ToString)

            lstObsWQVar.Add("Ignore")
            ' Header fields 0 and 1 are skipped; a five-field header runs i from 2 to 4 and adds
            ' three names after "Ignore".
            For i = 2 To ar.Count - 1 'skip the first one and display the var starting from ar index=2
                Debug.WriteLine("in btn browse wq var=" & ar(i).ToString)
                lstObsWQVar.Add(ar(i))
            Next

            objFileIn.Close()
            objFileIn.Dispose()
            ' The flag is set before the grid is built and ReadObservedWaterQuality runs; a later
            ' exception in this Try sets it back to False.
            isValidWQObsFile = True

            ' The grid is rebuilt on every load, with each of the six model variables first mapped
            ' to "Ignore".
            dgvView.ColumnCount = 2
            dgvView.Columns(0).Name = "Model Parameter"
            dgvView.Columns(1).Name = "Observed Parameter"
            dgvView.Rows.Clear()

            For ii As Integer = 1 To 6
                ' Choose is 1-based, so ii = 1 gives "CONC1" and ii = 6 gives "SSEDOUT"; row ii -
                ' 1 is the row just added.
                Dim var As String = Choose(ii, "CONC1", "CONC2", "CONC3", "DOX", "TEMP", "SSEDOUT")
                Dim row0 As Object() = New Object() {var} 'no need for TN, TP
                dgvView.Rows.Add(row0)
                dgvView.Rows(ii - 1).Cells(1).Value = "Ignore"
                row0 = Nothing
            Next
            dgvView.Visible = True

            'up to here there's no TN, TP -- 
            'need to find the column headers that contains "CBOD"

            Dim iConc(2) As Integer
            'create menu for the cell selection
            'this dgv is used for selection of input time series in the form of observed concentration for CBOD, TN and TP
            cMenu.MenuItems.Clear()
            ' The menu is cleared and refilled for each file, so it offers only this header's
            ' names plus "Ignore".
            cMenu.Name = "ObservedParameter"

            'finally found the location of CBOD, TN, TP
            For I = 0 To lstObsWQVar.Count - 1
                ' Each header name gets its own menu item, and all of them share the
                ' SelectObsParameter_Click handler.
                Dim cmi As New MenuItem
                'create menuItm for cmenu
                Dim tmp As String = lstObsWQVar(I).Trim
                ' Matching is by substring, checked in the order CBOD, TN, TP, so a name
                ' containing both "CBOD" and "TN" counts only as CBOD. When several names hold the
                ' same tag, the last one wins. An unmatched tag leaves its iConc entry at 0, which
                ' is "Ignore".
                If tmp.Contains("CBOD") Then
                    iConc(0) = I
                ElseIf tmp.Contains("TN") Then
                    iConc(1) = I
                ElseIf tmp.Contains("TP") Then
                    iConc(2) = I
                End If
                ' Set the name and caption of the new menu item.
                cmi.Name = tmp
                cmi.Text = lstObsWQVar(I).Trim

                ' Add the new menu item to the context menu.
                If cMenu.MenuItems.Contains(cmi) = False Then
                    cMenu.MenuItems.Add(cmi)
                End If

                ' Tie the same event handler to all menu items.
                AddHandler cmi.Click, AddressOf Me.SelectObsParameter_Click
                cmi = Nothing
                tmp = Nothing
            Next

            For I = 0 To 2
                ' Rows 0 to 2 (CONC1, CONC2, CONC3) receive the CBOD, TN and TP names in that
                ' order. With the list Ignore, CBOD, TN, TP, iConc is {1,2,3}; rows 3 to 5 stay
                ' "Ignore".
                dgvView.Rows(I).Cells(1).Value = lstObsWQVar(iConc(I))
            Next

            ' Data reading and the control check run only after the header, grid and menu are
            ' built; an exception from either is reported by the Catch as an invalid file.
            ReadObservedWaterQuality()
            CheckControlValues()
        Catch ex As Exception
            objFileIn.Dispose()
            MessageBox.Show(WQObsFile & " Is Not a valid WQ observed file!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            isValidWQObsFile = False
            Exit Sub
        End Try
    End Sub

    Private Sub dgvView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvView.MouseDown
        ' Only the left button is handled here; clicks on headers or on the model-parameter column
        ' fall through and do nothing.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim hti As DataGridView.HitTestInfo = dgvView.HitTest(e.X, e.Y)
            ' Only a left click on an observed-parameter cell opens the menu. The menu opens at
            ' that cell's top-left corner, and dgvRow keeps the row it was opened on (set first:
            ' under Mono the pick is handled before Show returns).
            If hti.Type = DataGridViewHitTestType.Cell And hti.ColumnIndex = 1 Then
                dgvRow = hti.RowIndex
                cMenu.Show(dgvView, New Point(hti.ColumnX, hti.RowY))
            End If
        End If
    End Sub

#End Region

#Region "Private methods: GENERATE PLOTS........."

    Private Sub cboWQP_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWQP.SelectedIndexChanged
        ' SelectedIndex is -1 while the combo is cleared or rebound, so no replot is attempted
        ' then.
        If cboWQP.SelectedIndex > -1 Then
            VarToPlot = cboWQP.SelectedItem.ToString
            Debug.WriteLine("in selection change: " & VarToPlot.ToString)
            GenerateWQConcentrationPlots()
        End If
    End Sub

    Private Sub cboLoadVar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLoadVar.SelectedIndexChanged
        ' Load plots are skipped under the same -1 rule as the concentration combo.
        If cboLoadVar.SelectedIndex > -1 Then
            LoadVarToPlot = cboLoadVar.SelectedItem.ToString
            GenerateWQLoadPlots()
        End If
    End Sub
    'generate plots for conc based on the selected wq parameter in cboWQP combobox
    Private Sub GenerateWQConcentrationPlots()
        ' Builds three views of one variable: every simulated day against the observed days, an
        ' observed-versus-simulated scatter, and empirical CDFs of both. The model column name
        ' comes from dictObsSim, so the selected observed name must have an entry there.
        Debug.WriteLine("Entering GenerateWQConcentrationPlots....")

        VarToPlot = cboWQP.SelectedItem.ToString
        Dim ModVar As String = String.Empty
        dictObsSim.TryGetValue(VarToPlot, ModVar)
        Debug.WriteLine("Var to plot = " & VarToPlot & ", sim =" & ModVar)
        Dim xQ As New List(Of Double)
        Dim yQ As New List(Of Double)
        Dim xQ1 As New List(Of Double)
        Dim yQ1 As New List(Of Double)

        ' Every tblLSPCOut row is plotted, with dates turned into OLE Automation day numbers so
        ' that ZedGraph can place them on its date axis.
        For Each dr As DataRow In tblLSPCOut.Rows
            Dim dtv As Double = Convert.ToDouble(dr("Date").ToOADate())
            Dim qv As Double = Convert.ToDouble(dr(ModVar))
            yQ.Add(qv)
            xQ.Add(dtv)
        Next

        For Each dr As DataRow In tblCompare.Rows
            ' Empty cells are skipped; DBNull's ToString is empty, so missing samples are dropped
            ' rather than plotted as zero.
            If Not String.IsNullOrEmpty(dr(VarToPlot).ToString) Then
                Dim dtv As Double = Convert.ToDouble(dr("Date").ToOADate())
                Dim qv As Double = Convert.ToDouble(dr(VarToPlot))
                yQ1.Add(qv)
                xQ1.Add(dtv)
            End If
        Next

        CreateWQTimeSeriesPlot(VarToPlot, yQ1, yQ, xQ1, xQ)
        ' The y lists are emptied and reused for the scatter pairs, while xQ and xQ1 keep their
        ' values until the CDF loops overwrite them by index.
        yQ1.Clear()
        yQ.Clear()

        'create scatter data for plotting
        For Each dr As DataRow In tblCompare.Rows
            ' Each pair comes from the same tblCompare row, so the scatter compares values from
            ' the same date; that row must also hold the ModVar column.
            If Not String.IsNullOrEmpty(dr(VarToPlot).ToString) Then
                Debug.WriteLine(dr("Date").ToOADate.ToString & ", " & dr(VarToPlot).ToString)
                Dim qobs As Double = Convert.ToDouble(dr(VarToPlot))
                Dim qsim As Double = Convert.ToDouble(dr(ModVar))
                yQ.Add(qsim)
                yQ1.Add(qobs)
            End If
        Next

        CreateWQScatterPlot(VarToPlot, yQ1, yQ)

        ' Sort Flow data
        yQ1.Sort()
        yQ.Sort()
        ' After sorting, each position receives the fraction of values less than or equal to it.
        ' For example, {1,2,2,5} gives 0.25, 0.75, 0.75 and 1, with ties sharing the higher
        ' fraction. xQ1 has as many entries as yQ1, because both passes keep the same non-empty
        ' rows.
        For i = 0 To yQ1.Count - 1
            Dim q As Double = yQ1(i)
            xQ1(i) = Statistics.EmpiricalCDF(yQ1, q)
        Next

        For i = 0 To yQ.Count - 1
            Dim q As Double = yQ(i)
            xQ(i) = Statistics.EmpiricalCDF(yQ, q)
        Next
        ' Sorted values are passed together with their CDF positions, so the curves can plot value
        ' against cumulative fraction.
        CreateProbabilityPlot(VarToPlot, yQ1, yQ, xQ1, xQ)
        xQ = Nothing
        yQ = Nothing
        xQ1 = Nothing
        yQ1 = Nothing

    End Sub
    'generate plots based on WQ load
    Private Sub GenerateWQLoadPlots()
        ' Simulated daily load is the model concentration times the "RO" column times 5.3866; a
        ' concentration of 2 with RO of 10 gives 107.732. Observed loads come from tblCompareLoad,
        ' and empty cells are skipped as in the concentration plots.
        LoadVarToPlot = cboLoadVar.SelectedItem.ToString
        Debug.WriteLine("Entering GenerateWQLoadPlots ... " + LoadVarToPlot.ToString)
        Dim ModVar As String = ""
        dictObsSim.TryGetValue(LoadVarToPlot, ModVar)
        Debug.WriteLine("Var to plot = " & VarToPlot & ", sim=" & ModVar)
        Dim xQ As New List(Of Double)
        Dim yQ As New List(Of Double)
        Dim xQ1 As New List(Of Double)
        Dim yQ1 As New List(Of Double)
        Dim qsim As Double, qobs As Double

        Debug.WriteLine("Load time series for plotting...sim " + LoadVarToPlot.ToString)

        For Each dr As DataRow In tblLSPCOut.Rows
            Dim dtv As Double = Convert.ToDouble(dr("Date").ToOADate())
            qsim = Convert.ToDouble(dr(ModVar)) * Convert.ToDouble(dr("RO")) * 5.3866
            yQ.Add(qsim)
            xQ.Add(dtv)
        Next
        Debug.WriteLine("Load time series for plotting...obs " + LoadVarToPlot.ToString)
        For Each dr As DataRow In tblCompareLoad.Rows
            If Not String.IsNullOrEmpty(dr(LoadVarToPlot).ToString) Then
                ' This debug line reads the VarToPlot column, so that column must exist in
                ' tblCompareLoad as well.
                Debug.WriteLine(dr("Date").ToOADate.ToString & ", " & dr(VarToPlot).ToString)
                Dim dtv As Double = Convert.ToDouble(dr("Date").ToOADate)
                qobs = Convert.ToDouble(dr(LoadVarToPlot))
                yQ1.Add(qobs)
                xQ1.Add(dtv)
            End If
        Next

        ' The time series shows every simulated day against only the days that have an observed
        ' load.
        CreateWQTimeSeriesLoadPlot(LoadVarToPlot, yQ1, yQ, xQ1, xQ)

        yQ1.Clear()
        yQ.Clear()
        Debug.WriteLine("Load scatter data for plotting... " + LoadVarToPlot.ToString)
        For Each dr As DataRow In tblCompareLoad.Rows
            If Not String.IsNullOrEmpty(dr(LoadVarToPlot).ToString) Then
                Debug.WriteLine(dr("Date").ToOADate.ToString & ", " & dr(LoadVarToPlot).ToString)

                Dim qv As Double = Convert.ToDouble(dr(LoadVarToPlot))
                Dim qs As Double = Convert.ToDouble(dr(ModVar))
                ' The simulated side of the scatter is the ModVar cell of the same tblCompareLoad
                ' row, taken as read with no RO factor.
                Dim qo As Double = qs
                yQ.Add(qo)
                yQ1.Add(qv)
            End If
        Next
        CreateWQScatterLoadPlot(LoadVarToPlot, yQ1, yQ)

        ' Sort Flow data
        yQ1.Sort()
        yQ.Sort()
        Debug.WriteLine("Load probdata data for plotting...obs " + LoadVarToPlot.ToString)
        ' The CDF positions are computed as in the concentration plots, and each observed pair is
        ' written to the debug output.
        For i = 0 To yQ1.Count - 1
            Dim q As Double = yQ1(i)
            xQ1(i) = Statistics.EmpiricalCDF(yQ1, q)
            Debug.WriteLine("xobs = " & xQ1(i).ToString & ", yobs= " & yQ1(i).ToString)
        Next
        Debug.WriteLine("Load probdata data for plotting...sim " + LoadVarToPlot.ToString)
        For i = 0 To yQ.Count - 1
            Dim q As Double = yQ(i)
            xQ(i) = Statistics.EmpiricalCDF(yQ, q)
        Next
        CreateProbabilityLoadPlot(LoadVarToPlot, yQ1, yQ, xQ1, xQ)
        xQ = Nothing
        yQ = Nothing
        xQ1 = Nothing
        yQ1 = Nothing


    End Sub
    'generate time series for a wq parameter
    Private Sub CreateWQTimeSeriesPlot(ByVal sVar As String, ByVal yobs As List(Of Double), ByVal ysim As List(Of Double), ByVal xobs As List(Of Double), ByVal xsim As List(Of Double))
        ' Redraws zgvWQP as markers only, with observed points in red at size 10 and simulated
        ' points in blue at size 8. The x axis is fixed to the run period read by ReadLSPCInpFile,
        ' so points outside it fall off the chart. Each x list must be at least as long as its y
        ' list.
        Debug.WriteLine("Entering CreateWQTimeSeriesPlot ....")

        Try
            ' Curves, text objects and zoom are reset before drawing, so no previous variable or
            ' zoom level carries over to the new plot.
            zgvWQP.GraphPane.CurveList.Clear()
            zgvWQP.GraphPane.GraphObjList.Clear()
            zgvWQP.RestoreScale(zgvWQP.GraphPane)
            zgvWQP.AxisChange()
            zgvWQP.Invalidate()
            zgvWQP.Refresh()

            Dim myPane As GraphPane = zgvWQP.GraphPane
            ' remove all curves
            Dim n As Integer = zgvWQP.GraphPane.CurveList.Count
            Dim ax As Integer
            For ax = 0 To n - 1
                zgvWQP.GraphPane.CurveList.RemoveAt(ax)
            Next

            myPane.Title.Text = "Observed and Simulated Daily Concentrations (mg/l)" & vbCrLf & "Red-Measured Blue-Simulated"
            myPane.YAxis.Title.Text = sVar

            myPane.XAxis.Type = AxisType.Date
            myPane.XAxis.Title.Text = ""
            myPane.XAxis.Scale.Min = LSPCBegDate.ToOADate
            myPane.XAxis.Scale.Max = LSPCEndDate.ToOADate
            myPane.XAxis.Scale.FontSpec.Size = 15
            myPane.YAxis.Scale.FontSpec.Size = 15


            ' obsSeries and simSeries are form-level lists reused on every call; clearing them
            ' keeps points from an earlier variable out of the new curves.
            obsSeries.Clear()
            simSeries.Clear()
            For ic = 0 To ysim.Count - 1
                simSeries.Add(xsim(ic), ysim(ic))
            Next
            For ic = 0 To yobs.Count - 1
                obsSeries.Add(xobs(ic), yobs(ic))
            Next

            Dim curve As LineItem
            Dim curveSim As LineItem

            curve = myPane.AddCurve("Observed", obsSeries, Color.Red, SymbolType.Circle)
            curve.Symbol.Fill = New Fill(Color.Red)
            curve.Symbol.Size = 10
            curve.Line.IsVisible = False
            curve.Symbol.IsVisible = True
            curve.Line.Width = 1.5


            curveSim = myPane.AddCurve("Simulated", simSeries, Color.Blue, SymbolType.Circle)
            curveSim.Symbol.Fill = New Fill(Color.Blue)
            curveSim.Symbol.Size = 8
            curveSim.Line.IsVisible = False
            curveSim.Symbol.IsVisible = True

            curveSim.Line.Width = 2
            ' AxisChange rescales for the new data; X limits that were set explicitly above are
            ' kept.
            zgvWQP.AxisChange()
            zgvWQP.Refresh()
            curve = Nothing
            curveSim = Nothing
        Catch ex As Exception
            Dim errorString As String = "Error generating WQ plot!" & ControlChars.NewLine & ControlChars.NewLine & ex.Message & ex.StackTrace
            MessageBox.Show(errorString, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try

        Catch
        End Try
    End Sub
    'generate scatter plot for flow
    Private Sub CreateWQScatterPlot(ByVal sVar As String, ByVal yobs As List(Of Double), ByVal ysim As List(Of Double))
        ' Shows the chart only when there are observations. Both axes share the combined range, so
        ' obs 1 to 4 with sim 2 to 6 gives axes of 1 to 6 and a 1:1 line from (1,1) to (6,6). An
        ' empty ysim alongside a non-empty yobs makes Min throw, and the Catch reports it.
        zgvWQP1.Invalidate()
        zgvWQP1.Refresh()
        Try
            If yobs.Count > 0 Then
                zgvWQP1.Show()
                Dim ym_min As Double = yobs.Min
                Dim ym_max As Double = yobs.Max
                Dim yc_min As Double = ysim.Min
                Dim yc_max As Double = ysim.Max

                Dim xdatMin As Double = Math.Min(ym_min, yc_min)
                Dim xdatMax As Double = Math.Max(ym_max, yc_max)


                Dim myPane1 As GraphPane = zgvWQP1.GraphPane
                myPane1.CurveList.Clear()
                myPane1.Title.Text = ""
                myPane1.YAxis.Title.Text = "Simulated"
                myPane1.XAxis.Title.Text = "Observed"

                myPane1.XAxis.Scale.Min = xdatMin
                myPane1.XAxis.Scale.Max = xdatMax
                myPane1.YAxis.Scale.Min = myPane1.XAxis.Scale.Min
                myPane1.YAxis.Scale.Max = myPane1.XAxis.Scale.Max
                myPane1.XAxis.Scale.FontSpec.Size = 15
                myPane1.YAxis.Scale.FontSpec.Size = 15


                scatSeries.Clear()

                ' Points are paired by index up to ysim.Count; both callers build yobs and ysim
                ' from the same filtered rows, so the lengths match.
                For ic = 0 To ysim.Count - 1
                    scatSeries.Add(yobs(ic), ysim(ic))
                Next

                '***one-to-one 1:1 line is always drawn regardless of the range of the datasets
                Dim ObsSimDiffLine As New PointPairList
                ' The reference line spans the shared axis range, so points on it mark an exact
                ' observed-simulated match.
                ObsSimDiffLine.Add(xdatMin, xdatMin)
                ObsSimDiffLine.Add(xdatMax, xdatMax)

                Dim curve1 As LineItem = myPane1.AddCurve("", scatSeries, Color.Red, SymbolType.Circle)
                curve1.Symbol.Fill = New Fill(Color.Red)
                curve1.Symbol.Size = 12
                curve1.Line.IsVisible = False
                curve1.Symbol.IsVisible = True

                Dim LineSeries As LineItem = myPane1.AddCurve("", ObsSimDiffLine, Color.Blue, SymbolType.Circle)
                LineSeries.Symbol.Fill = New Fill(Color.Blue)
                LineSeries.Line.IsVisible = True
                LineSeries.Symbol.IsVisible = False
                LineSeries.Line.Width = 1.5

                ' The legend is hidden, and both curves carry empty labels.
                myPane1.Legend.IsVisible = False
                myPane1.Legend.Position = LegendPos.TopCenter

            Else
                ' With no observed values there is nothing to compare, so the scatter chart is
                ' hidden.
                zgvWQP1.Hide()
            End If
            zgvWQP1.AxisChange()
            zgvWQP1.Refresh()
        Catch ex As Exception
            MessageBox.Show("Error in generating scatter plot! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub
#End Region


End Class
