' Draws the charts and builds the tables that compare observed and simulated water-quality values
' and daily loads on the calibration form. A menu click builds the load comparison table, runs the
' load analysis and computes summary statistics per column. It then fills the variable list and
' calls GenerateLoadestPlots, which reads paired columns from that table, computes empirical
' probabilities and passes the lists to the plotting routines. Each plot routine reuses form-level
' PointPairList fields and GraphPane fields, so each one clears them before adding points. The
' probability and scatter routines hide their graph control when there is no observed data.
Imports atcData
Imports atcUtility
Imports MapWinUtility
Imports MapWinGeoProc
Imports atcWDM
Imports atcMwGisUtility
Imports System.Data
Imports System.Data.SqlClient

Imports System.Runtime.InteropServices
Imports OfficeOpenXml
Imports System.Linq
Imports ZedGraph
Imports System.Drawing.Drawing2D
Imports System.Drawing

Partial Public Class frmCalibWQ
    Inherits System.Windows.Forms.Form

#Region ":: Graph Code"

    ''' <summary>
    ''' Plots observed (red) and simulated (blue) values against x positions given by the caller on
    ''' zgvWQP2. Each y list is indexed with the same counter as its x list, so xsim needs at least
    ''' ysim.Count entries and xobs needs at least yobs.Count. A shorter x list throws inside the
    ''' Try and ends in the message box.
    ''' </summary>
    Private Sub CreateProbabilityPlot(sVar As String, yobs As List(Of Double), ysim As List(Of Double), xobs As List(Of Double), xsim As List(Of Double))
        zgvWQP2.Invalidate()
        zgvWQP2.Refresh()
        ' Resetting the pane field first means it stays Nothing when the hidden branch is taken.
        sPane2 = Nothing

        Try
            'if no observed data, just pass simulated and not generate probabilities
            If xobs.Count > 0 Then
                zgvWQP2.Invalidate()
                zgvWQP2.Show()

                sPane2 = zgvWQP2.GraphPane
                ' The control's pane is reused between calls, so the curves from the previous
                ' variable are removed here.
                sPane2.CurveList.Clear()

                sPane2.Title.Text = ""
                sPane2.YAxis.Title.Text = sVar
                sPane2.XAxis.Title.Text = "Probability"
                sPane2.XAxis.Type = AxisType.Linear

                sPane2.XAxis.Scale.FontSpec.Size = 15
                sPane2.YAxis.Scale.FontSpec.Size = 15

                ' These series are form fields shared across calls; without Clear the new points
                ' would be appended to the old ones.
                pobsSeries.Clear()
                psimSeries.Clear()
                'psimSeries and pobsSeries are PointPairList, on Sim and Obs
                For cntr As Integer = 0 To ysim.Count - 1
                    psimSeries.Add(xsim(cntr), ysim(cntr))
                Next

                For cnt As Integer = 0 To yobs.Count - 1
                    pobsSeries.Add(xobs(cnt), yobs(cnt))
                Next
                'points
                pobscurve = sPane2.AddCurve("", pobsSeries, Color.Red, SymbolType.Circle)
                pobscurve.Symbol.Fill = New Fill(Color.Red)
                pobscurve.Symbol.Size = 12
                pobscurve.Line.IsVisible = False
                pobscurve.Symbol.IsVisible = True
                pobscurve.Line.Width = 1.5

                'points
                psimcurve = sPane2.AddCurve("", psimSeries, Color.Blue, SymbolType.Circle)
                psimcurve.Symbol.Fill = New Fill(Color.Blue)
                psimcurve.Symbol.Size = 12
                psimcurve.Line.IsVisible = False
                psimcurve.Symbol.IsVisible = True
                psimcurve.Line.Width = 1.5

                sPane2.Legend.IsVisible = False
                sPane2.Legend.Position = LegendPos.TopCenter
            Else
                zgvWQP2.Hide()
            End If

            ' Runs in both branches so the axis ranges are recomputed from whatever curves the
            ' pane now holds.
            zgvWQP2.AxisChange()
            zgvWQP2.Refresh()
        Catch ex As Exception
            MessageBox.Show("Error in generating scatter plot! " & vbCrLf _
                            & ex.Message & vbCrLf _
                            & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Time series load plot comparing observed and simulated onto same graph
    ''' </summary>
    ''' <param name="sVar">Landuse/Constituent name </param>
    ''' <param name="yobs">Observed data</param>
    ''' <param name="ysim">Simulated data</param>
    Private Sub CreateWQTimeSeriesLoadPlot(sVar As String, yobs As List(Of Double), ysim As List(Of Double), xobs As List(Of Double), xsim As List(Of Double))
        ' sVar is split on "_" and only the first part goes into the Y title, e.g. "TSS_2" gives
        ' "TSS(lbs/day)".
        Debug.WriteLine("CreateWQTimeSeriesLoadPlot ... " & sVar.ToString)
        Try
            zgvWQPLoad.GraphPane.CurveList.Clear()
            zgvWQPLoad.GraphPane.GraphObjList.Clear()
            ' Resets any zoom or pan left on the control so the fixed date range set below takes
            ' effect.
            zgvWQPLoad.RestoreScale(zgvWQPLoad.GraphPane)
            zgvWQPLoad.AxisChange()
            zgvWQPLoad.Invalidate()
            zgvWQPLoad.Refresh()

            Dim sPane As GraphPane = zgvWQPLoad.GraphPane

            ' CurveList was cleared above, so curvecnt is zero here and the loop body does not
            ' run.
            Dim curvecnt = zgvWQPLoad.GraphPane.CurveList.Count
            For i As Integer = 0 To curvecnt - 1
                zgvWQPLoad.GraphPane.CurveList.RemoveAt(i)
            Next
            Dim sArr = sVar.Split("_"c)

            sPane.Title.Text = "Observed and Simulated Daily Loads (lbs/day)"
            sPane.YAxis.Title.Text = sArr(0) & "(lbs/day)"
            sPane.XAxis.Type = AxisType.Date
            sPane.XAxis.Title.Text = ""
            ' On a Date axis ZedGraph reads X values as OLE Automation dates. The range is pinned
            ' to LSPCBegDate..LSPCEndDate, so xobs and xsim must be OA dates, and points outside
            ' that period fall off the chart.
            sPane.XAxis.Scale.Min = Convert.ToDouble(LSPCBegDate.ToOADate)
            sPane.XAxis.Scale.Max = Convert.ToDouble(LSPCEndDate.ToOADate)

            sPane.XAxis.Scale.FontSpec.Size = 15
            sPane.YAxis.Scale.FontSpec.Size = 15

            ldobsSeries.Clear()
            ldsimSeries.Clear()

            For cntr As Integer = 0 To ysim.Count - 1
                ldsimSeries.Add(xsim(cntr), ysim(cntr))
            Next

            For cnt As Integer = 0 To yobs.Count - 1
                ldobsSeries.Add(xobs(cnt), yobs(cnt))
            Next
            'points
            Dim pobscurve = sPane.AddCurve("Observed", ldobsSeries, Color.Red, SymbolType.Circle)
            pobscurve.Symbol.Fill = New Fill(Color.Red)
            pobscurve.Symbol.Size = 12
            pobscurve.Line.IsVisible = False
            pobscurve.Symbol.IsVisible = True
            pobscurve.Line.Width = 1.5

            'points
            Dim psimcurve = sPane.AddCurve("Simulated", ldsimSeries, Color.Blue, SymbolType.Circle)
            psimcurve.Symbol.Fill = New Fill(Color.Blue)
            psimcurve.Line.IsVisible = False
            psimcurve.Symbol.IsVisible = True
            psimcurve.Symbol.Size = 8
            psimcurve.Line.Width = 1.5

            zgvWQPLoad.AxisChange()
            zgvWQPLoad.Refresh()

        Catch ex As Exception
            MessageBox.Show("Error in generating time series load plot! " & vbCrLf _
                            & ex.Message & vbCrLf _
                            & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs yobs(i) with ysim(i) by index over ysim's count, so yobs must be at least as long as
    ''' ysim. Both axes share one range, from the smaller minimum to the larger maximum of the two
    ''' lists. For example, obs 2..50 and sim 1..40 give 1..50 on both axes, with the 1:1 line from
    ''' (1,1) to (50,50). The gate checks only yobs, so an empty ysim makes ysim.Min throw into the
    ''' catch.
    ''' </summary>
    Private Sub CreateWQScatterLoadPlot(sVar As String, yobs As List(Of Double), ysim As List(Of Double))
        zgvWQPLoad1.Invalidate()
        zgvWQPLoad1.Refresh()
        ldsPane1 = Nothing

        Try
            If yobs.Count > 0 Then
                zgvWQPLoad1.Show()
                Dim ointmin = yobs.Min
                Dim ointmax = yobs.Max
                Dim simmin = ysim.Min
                Dim simmax = ysim.Max
                Dim intmin = Math.Min(ointmin, simmin)
                Dim intmax = Math.Max(ointmax, simmax)

                ldsPane1 = zgvWQPLoad1.GraphPane
                ldsPane1.CurveList.Clear()
                ldsPane1.Title.Text = ""
                ldsPane1.YAxis.Title.Text = "Simulated Load (lbs/day)"
                ldsPane1.XAxis.Title.Text = "Observed Load (lbs/day)"

                ldsPane1.XAxis.Scale.Min = intmin
                ldsPane1.XAxis.Scale.Max = intmax
                ' Copying the X limits to Y keeps the 1:1 line running corner to corner.
                ldsPane1.YAxis.Scale.Min = ldsPane1.XAxis.Scale.Min
                ldsPane1.YAxis.Scale.Max = ldsPane1.XAxis.Scale.Max

                ' Both axes are logarithmic, so zero or negative loads cannot be placed on this
                ' chart.
                ldsPane1.XAxis.Type = AxisType.Log
                ldsPane1.YAxis.Type = AxisType.Log

                ldsPane1.XAxis.Scale.FontSpec.Size = 15
                ldsPane1.YAxis.Scale.FontSpec.Size = 15

                'clear out data
                ldscatSeries.Clear()
                For cntr As Integer = 0 To ysim.Count - 1
                    ldscatSeries.Add(yobs(cntr), ysim(cntr))
                Next
                ' Two points are enough to draw the 1:1 reference line.
                Dim lst = New PointPairList
                lst.Add(intmin, intmin)
                lst.Add(intmax, intmax)

                'points
                Dim lsscatter = ldsPane1.AddCurve("", ldscatSeries, Color.Red, SymbolType.Circle)
                lsscatter.Symbol.Fill = New Fill(Color.Red)
                lsscatter.Symbol.Size = 12
                lsscatter.Line.IsVisible = False
                lsscatter.Symbol.IsVisible = True

                '1 to 1 line
                Dim lsregr = ldsPane1.AddCurve("", lst, Color.Blue, SymbolType.Circle)
                lsregr.Symbol.Fill = New Fill(Color.Blue)
                lsregr.Line.IsVisible = True
                lsregr.Symbol.IsVisible = False
                lsregr.Line.Width = 1.5

                ldsPane1.Legend.IsVisible = False
                ldsPane1.Legend.Position = LegendPos.TopCenter
            Else
                zgvWQPLoad1.Hide()
            End If

            zgvWQPLoad1.AxisChange()
            zgvWQPLoad1.Refresh()
        Catch ex As Exception
            MessageBox.Show("Error in generating scatter plot! " & vbCrLf _
                            & ex.Message & vbCrLf _
                            & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as CreateProbabilityPlot, but it draws on zgvWQPLoad2 with its own series fields
    ''' and a log Y axis. The Y title takes the part of sVar before the first "_" plus "(lbs/day)".
    ''' </summary>
    Private Sub CreateProbabilityLoadPlot(sVar As String, yobs As List(Of Double), ysim As List(Of Double), xobs As List(Of Double), xsim As List(Of Double))
        zgvWQPLoad2.Invalidate()
        zgvWQPLoad2.Refresh()
        ldsPane2 = Nothing

        Try
            'if no observed data, just pass simulated and not generate probabilities
            If xobs.Count > 0 Then
                zgvWQPLoad2.Show()

                ldsPane2 = zgvWQPLoad2.GraphPane
                ldsPane2.CurveList.Clear()

                Dim arr = sVar.Split("_"c)
                ldsPane2.Title.Text = ""
                ldsPane2.YAxis.Title.Text = arr(0) & "(lbs/day)"
                ldsPane2.XAxis.Title.Text = "Probability"
                ldsPane2.XAxis.Type = AxisType.Linear
                ' With a log Y axis, zero or negative loads are not drawn.
                ldsPane2.YAxis.Type = AxisType.Log

                ldsPane2.XAxis.Scale.FontSpec.Size = 15
                ldsPane2.YAxis.Scale.FontSpec.Size = 15

                ldpobsSeries.Clear()
                ldpsimSeries.Clear()
                For cntr As Integer = 0 To ysim.Count - 1
                    ldpsimSeries.Add(xsim(cntr), ysim(cntr))
                Next

                For cnt As Integer = 0 To yobs.Count - 1
                    ldpobsSeries.Add(xobs(cnt), yobs(cnt))
                Next

                'points
                ldpobscurve = ldsPane2.AddCurve("", ldpobsSeries, Color.Red, SymbolType.Circle)
                ldpobscurve.Symbol.Fill = New Fill(Color.Red)
                ldpobscurve.Symbol.Size = 12
                ldpobscurve.Line.IsVisible = False
                ldpobscurve.Symbol.IsVisible = True
                ldpobscurve.Line.Width = 1.5

                'points
                ldpsimcurve = ldsPane2.AddCurve("", ldpsimSeries, Color.Blue, SymbolType.Circle)
                ldpsimcurve.Symbol.Fill = New Fill(Color.Blue)
                ldpsimcurve.Symbol.Size = 12
                ldpsimcurve.Line.IsVisible = False
                ldpsimcurve.Symbol.IsVisible = True
                ldpsimcurve.Line.Width = 1.5

                ldsPane2.Legend.IsVisible = False
                ldsPane2.Legend.Position = LegendPos.TopCenter
            Else
                zgvWQPLoad2.Hide()
            End If

            zgvWQPLoad2.AxisChange()
            zgvWQPLoad2.Refresh()
        Catch ex As Exception
            MessageBox.Show("Error in generating scatter plot! " & vbCrLf _
                            & ex.Message & vbCrLf _
                            & ex.StackTrace)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' OutputDir is joined to the basin name by plain concatenation, so it must already end with a
    ''' separator. For example, "out\" and basin "B1" give "out\B1.out".
    ''' </summary>
    Private Sub cboBasins_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBasins.SelectedIndexChanged
        SelectedBasin = CStr(cboBasins.SelectedItem)
        LSPCOutFile = OutputDir & SelectedBasin & ".out"
        lblOutFile.Text = LSPCOutFile
    End Sub

    ''' <summary>
    ''' IDCalib follows the text box on every keystroke.
    ''' </summary>
    Private Sub txtCalibID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCalibID.TextChanged
        IDCalib = txtCalibID.Text
    End Sub


    ''' <summary>
    ''' Builds the comparison table before binding it. Setting DataSource to Nothing first makes the
    ''' grid rebind to the rebuilt table. LoadAnalysis and the statistics each have their own Try,
    ''' so a failure in one does not stop the other or the plots.
    ''' </summary>
    Private Sub mnuLoad_Click(sender As System.Object, e As System.EventArgs) Handles mnuLoad.Click
        GenerateLoadestTable()
        If Not (tabWQ.Contains(tabPageLoadest)) Then tabWQ.TabPages.Add(tabPageLoadest)
        dgvLoadest.DataSource = Nothing
        dgvLoadest.DataSource = tblCompLoadest
        Try
            LoadAnalysis()
        Catch exLoadest As Exception
            MessageBox.Show("Error running loadest!" & vbCrLf & exLoadest.Message & vbCrLf & exLoadest.StackTrace)
        End Try

        Try
            GenerateLoadestCompareStats()
        Catch exLoadStats As Exception
            MessageBox.Show("Error generating loadest statistics comparison!" & vbCrLf & exLoadStats.Message & vbCrLf & exLoadStats.StackTrace)
        End Try

        Dim lstvars = New List(Of String)
        ' Collects the mapped names (values) for keys containing "CONC"; GenerateLoadestPlots
        ' later looks these names up in dictObsSim.
        For Each kpair As KeyValuePair(Of String, String) In dictWQMap
            Dim kstr = kpair.Key
            If kstr.Contains("CONC") Then
                Dim val As String = ""
                dictWQMap.TryGetValue(kstr, val)
                lstvars.Add(val)
            End If
        Next
        cboLoadestVar.DataSource = lstvars
        lstvars = Nothing
        ' Setting index 0 needs at least one CONC entry in dictWQMap. It also selects the variable
        ' that GenerateLoadestPlots reads next.
        cboLoadestVar.SelectedIndex = 0

        'showing graphs
        GenerateLoadestPlots()
        tabWQ.SelectedTab = tabPageLoadest
    End Sub

    ''' <summary>
    ''' Rebuilds twelve statistic rows. Column 0 holds the statistic name, and column i summarizes
    ''' column i of tblCompLoadest, formatted to one decimal. The stats table must have as many
    ''' columns as tblCompLoadest. Each row rereads the whole source column.
    ''' </summary>
    Private Sub GenerateLoadestCompareStats()
        tblCompLoadestStats.Rows.Clear()
        Dim bGotColumns As Boolean = True
        For rowNum As Integer = 1 To 12 '12 rows (different stats)
            ' Choose is 1-based: rowNum 1 gives "NObs" and rowNum 12 gives "90%".
            Dim rowName As String = CStr(Choose(rowNum, "NObs", "Mean", "StDev", "GeoMean", "Median",
                                       "Minimum", "Maximum", "10%", "25%", "50%", "75%", "90%"))
            Dim newRow As DataRow = tblCompLoadestStats.NewRow()
            newRow.Item(0) = rowName
            For i As Integer = 1 To tblCompLoadest.Columns.Count - 1
                Dim colName As String = tblCompLoadest.Columns(i).ColumnName
                Dim valuesList As List(Of Double) = New List(Of Double)
                For Each row As DataRow In tblCompLoadest.Rows
                    ' Null cells give an empty string, so missing values are left out of every
                    ' statistic. Any other text must convert with CDbl.
                    If Not String.IsNullOrEmpty(row(i).ToString) Then
                        valuesList.Add(CDbl(row(i)))
                    End If
                Next 'row

                Select Case rowName
                    Case "NObs"
                        newRow.Item(i) = valuesList.Count.ToString
                    Case "Mean"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.Mean(valuesList).ToString("0.0")
                    Case "GeoMean"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.GeometricMean(valuesList).ToString("0.0")
                    Case "Median"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.Median(valuesList).ToString("0.0")
                    Case "StDev"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.StandardDeviation(valuesList).ToString("0.0")
                    Case "Minimum"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.Minimum(valuesList).ToString("0.0")
                    Case "Maximum"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.Maximum(valuesList).ToString("0.0")
                    Case "10%"
                        ' The percent rows take the empirical quantile at tau 0.1, 0.25, 0.5, 0.75
                        ' and 0.9 of the non-empty values.
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.EmpiricalInvCDF(valuesList, 0.1).ToString("0.0")
                    Case "25%"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.EmpiricalInvCDF(valuesList, 0.25).ToString("0.0")
                    Case "50%"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.EmpiricalInvCDF(valuesList, 0.5).ToString("0.0")
                    Case "75%"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.EmpiricalInvCDF(valuesList, 0.75).ToString("0.0")
                    Case "90%"
                        newRow.Item(i) = MathNet.Numerics.Statistics.Statistics.EmpiricalInvCDF(valuesList, 0.9).ToString("0.0")
                End Select
                valuesList = Nothing
            Next 'column

            tblCompLoadestStats.Rows.Add(newRow)
            newRow = Nothing
        Next 'rowNum

        dgvLoadestStats.DataSource = tblCompLoadestStats
    End Sub

    ''' <summary>
    ''' Finds the simulated name for the selected variable, then uses its fifth character to build
    ''' the column keys. For example, a name whose fifth character is "2" gives columns "POQUAL2"
    ''' and "POQUAL2_LE". The name must be at least five characters long, or Substring throws; an
    ''' unmatched lookup leaves it empty and fails the same way.
    ''' </summary>
    Private Sub GenerateLoadestPlots()
        Dim sVarName = cboLoadestVar.SelectedItem.ToString
        Dim simvar As String = ""
        dictObsSim.TryGetValue(sVarName, simvar)
        Dim ilu = simvar.Substring(4, 1)
        Dim obsloadkey As String = "POQUAL" & ilu
        Dim simloadkey As String = obsloadkey & "_LE"

        Debug.WriteLine("Var to plot = " & sVarName & ", sim=" & simvar)

        Dim lstprobsim = New List(Of Double)
        Dim lstprobobs = New List(Of Double)
        Dim lstvalsim = New List(Of Double)
        Dim lstvalobs = New List(Of Double)

        Dim obsval As Double
        Dim simval As Double
        Dim prbval As Double
        For Each row As DataRow In tblCompLoadest.Rows
            ' Rows are kept only where the _LE column has a value. Observed and simulated values
            ' are added together, so index i in both lists comes from the same row.
            If Not String.IsNullOrEmpty(row(simloadkey).ToString) Then
                simval = Convert.ToDouble(row(simloadkey))
                obsval = Convert.ToDouble(row(obsloadkey))
                lstvalobs.Add(obsval)
                lstvalsim.Add(simval)
            End If
        Next 'row

        ' The scatter plot is drawn before sorting, because sorting the lists separately breaks
        ' the row pairing.
        CreateLoadestScatterPlot(sVarName, lstvalsim, lstvalobs)

        ' Each list is sorted on its own. EmpiricalCDF then gives the fraction of values less than
        ' or equal to each value, so [1,2,2,5] yields 0.25, 0.75, 0.75, 1.0, with ties sharing a
        ' probability.
        lstvalsim.Sort()
        lstvalobs.Sort()

        For i As Integer = 0 To lstvalsim.Count - 1
            ' obsval holds a simulated value in this loop; it is only a temporary.
            obsval = lstvalsim(i)

            prbval = MathNet.Numerics.Statistics.Statistics.EmpiricalCDF(lstvalsim, obsval)
            lstprobsim.Add(prbval)
        Next

        For i As Integer = 0 To lstvalobs.Count - 1
            obsval = lstvalobs(i)

            prbval = MathNet.Numerics.Statistics.Statistics.EmpiricalCDF(lstvalobs, obsval)
            lstprobobs.Add(prbval)
        Next

        prbval = 0
        obsval = 0

        ' Passes the sorted values with their probabilities, simulated lists before observed in
        ' each pair.
        CreateLoadestProbabilityPlot(sVarName, lstvalsim, lstvalobs, lstprobsim, lstprobobs)

        lstprobsim = Nothing
        lstprobobs = Nothing
        lstvalsim = Nothing
        lstvalobs = Nothing
    End Sub

End Class
