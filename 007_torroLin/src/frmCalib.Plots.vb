' Builds the calibration form's comparison charts with ZedGraph and MathNet: a quantile-quantile
' plot of simulated against observed discharge, monthly flow and surface-runoff line charts, and
' an annual scatter with a least-squares line and R-squared. Each plot routine clears class-level
' point lists, refills them from the lists passed in, adds curves to its control's GraphPane, then
' calls AxisChange before Refresh so the scales follow the new points. The form's settings (input
' file, gage, area ratio, alpha) are read from and written to LSPCCalib.ini under the entry
' assembly's Plugins\LSPC folder. Enums name the calibration kinds, flow classes, flow types and
' observed-data sources.
Imports ZedGraph
Imports MathNet.Numerics
Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics.Distributions
Imports MathNet.Numerics.LinearAlgebra.Double

Imports atcUtility
Imports atcData
Imports atcWDM

Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Chart control that CreateQuantilePlot draws onto; its GraphPane is cached in qqPane on each
    ''' call.
    ''' </summary>
    Friend WithEvents zGraphQQ As ZedGraph.ZedGraphControl

    'plot series

    Private qqPane As GraphPane
    ''' <summary>
    ''' These hold the curves added by the most recent monthly plot calls, and each call replaces
    ''' the references.
    ''' </summary>
    Private obsflwcurve As LineItem
    Private simflwcurve As LineItem
    Private obssrocurve As LineItem
    Private simsrocurve As LineItem

    ''' <summary>
    ''' Samples both lists at percentiles 0.01 to 0.99 and pairs the observed quantile (x) with the
    ''' simulated quantile (y) at the same level, so points near the diagonal mean the two
    ''' distributions agree. Each list is sampled on its own, so the two lists may differ in length.
    ''' </summary>
    Private Sub CreateQuantilePlot(ByVal yobs As List(Of Double), ByVal ysim As List(Of Double))
        Dim qsim As New List(Of Double)
        Dim qobs As New List(Of Double)
        Dim qval As Double = 0.0#
        ' Rounding after each 0.01 step keeps floating-point drift from pushing the last step past
        ' 0.99, so the loop produces exactly 99 quantile pairs: 0.01 first, 0.99 last, and exit
        ' once perc reaches 1.00.
        Dim perc As Double = 0.01

        Do
            'get sim and obs values at certain quantile
            qval = MathNet.Numerics.Statistics.Statistics.Quantile(ysim, perc)
            qsim.Add(qval)
            qval = MathNet.Numerics.Statistics.Statistics.Quantile(yobs, perc)
            qobs.Add(qval)

            'next quantile
            perc = Math.Round(perc + 0.01, 2)
        Loop While perc <= 0.99

        'get min and max for scaling
        Dim ymaxsim As Double = qsim.Max
        Dim yminsim As Double = qsim.Min
        Dim ymaxobs As Double = qobs.Max
        Dim yminobs As Double = qobs.Min

        Dim ymax As Double
        Dim ymin As Double

        ' Both axes share one range: the larger of the two maxima and the smaller of the two
        ' minima. For example, sim 5..800 and obs 3..650 give 3..800.
        If ymaxsim > ymaxobs Then
            ymax = ymaxsim
        Else
            ymax = ymaxobs
        End If

        If yminsim > yminobs Then
            ymin = yminobs
        Else
            ymin = yminsim
        End If

        Debug.WriteLine("Minimum = " & ymin.ToString & ", Maximum = " & ymax.ToString)

        'fill the series for plotting
        QQObsSeries.Clear()
        ' qobs holds the same number of items as qsim because both are filled in the same loop.
        Dim count As Integer = qsim.LongCount
        For icnt As Integer = 0 To count - 1
            QQObsSeries.Add(qobs(icnt), qsim(icnt))
        Next

        'fill the fit series
        QQFitSeries.Clear()
        ' Two points at (ymin, ymin) and (ymax, ymax) draw the 1:1 reference line across the
        ' shared range.
        QQFitSeries.Add(ymin, ymin)
        QQFitSeries.Add(ymax, ymax)

        'construct the qq-plot
        zGraphQQ.Invalidate()
        zGraphQQ.Refresh()
        qqPane = zGraphQQ.GraphPane
        qqPane.Title.Text = "Quantile-Quantile Plot"

        'set titles, font sizes
        qqPane.YAxis.Title.Text = "Simulated Discharge, cfs"
        qqPane.XAxis.Title.Text = "Observed Discharge, cfs"
        ' Both axes are logarithmic with identical limits, so the reference line runs corner to
        ' corner at 45 degrees.
        qqPane.YAxis.Type = AxisType.Log
        qqPane.XAxis.Type = AxisType.Log
        qqPane.XAxis.Scale.Min = ymin
        qqPane.XAxis.Scale.Max = ymax
        qqPane.YAxis.Scale.Min = ymin
        qqPane.YAxis.Scale.Max = ymax

        qqPane.XAxis.Scale.FontSpec.Size = 15
        qqPane.YAxis.Scale.FontSpec.Size = 15

        ' remove legend
        qqPane.Legend.IsVisible = False
        qqPane.Legend.Position = LegendPos.TopCenter

        'plot the quantiles and perfect fit
        Dim obsqqCurve As LineItem = qqPane.AddCurve("", QQObsSeries, Drawing.Color.Red, SymbolType.Circle)
        obsqqCurve.Symbol.Size = 8
        obsqqCurve.Line.IsVisible = False
        obsqqCurve.Symbol.IsVisible = True
        Dim fitqqCurve As LineItem = qqPane.AddCurve("", QQFitSeries, Drawing.Color.Blue, SymbolType.Circle)
        fitqqCurve.Line.IsVisible = True
        fitqqCurve.Symbol.IsVisible = False
        fitqqCurve.Line.Width = 1.5
        ' AxisChange recomputes the scale layout for the newly added curves, and the Refresh after
        ' it repaints with that layout.
        zGraphQQ.AxisChange()
        zGraphQQ.Refresh()

    End Sub

    ''' <summary>
    ''' Draws 12 monthly values, with x as the month index 1..12, observed in blue and simulated in
    ''' red as lines only. Both lists need at least 12 items; element i-1 is plotted at month i. The
    ''' type text goes into the title.
    ''' </summary>
    Private Sub CreateMonthlyFlowPlot(ByVal type As String, ByVal yobsflw As List(Of Double), ByVal ysimflw As List(Of Double))

        zgcFlw.Invalidate()
        zgcFlw.Refresh()
        ' The new pane is discarded at once, so the curves go onto the control's own pane.
        Dim zgpFlw As New GraphPane
        zgpFlw = zgcFlw.GraphPane
        zgpFlw.Title.Text = "Observed and Simulated Monthly " & type & " Flows"

        'set titles, font sizes
        zgpFlw.YAxis.Title.Text = "Discharge, cfs"
        zgpFlw.XAxis.Type = ZedGraph.AxisType.Linear
        zgpFlw.XAxis.Title.Text = ""
        zgpFlw.XAxis.Scale.Min = Convert.ToDouble(1)
        zgpFlw.XAxis.Scale.Max = Convert.ToDouble(12)

        zgpFlw.XAxis.Scale.FontSpec.Size = 15
        zgpFlw.YAxis.Scale.FontSpec.Size = 15

        ' Clearing first keeps repeated calls from appending a second year of points to the same
        ' series.
        obsflw.Clear()
        simflw.Clear()

        Dim i As Integer
        For i = 1 To 12
            obsflw.Add(Convert.ToDouble(i), yobsflw(i - 1))
            simflw.Add(Convert.ToDouble(i), ysimflw(i - 1))
        Next i

        obsflwcurve = zgpFlw.AddCurve("", obsflw, Drawing.Color.Blue, SymbolType.Circle)
        obsflwcurve.Symbol.Fill = New Fill(Drawing.Color.Blue)
        obsflwcurve.Line.IsVisible = True
        obsflwcurve.Symbol.IsVisible = False
        obsflwcurve.Line.Width = 1.5

        simflwcurve = zgpFlw.AddCurve("", simflw, Drawing.Color.Red, SymbolType.Circle)
        simflwcurve.Symbol.Fill = New Fill(Drawing.Color.Red)
        simflwcurve.Line.IsVisible = True
        simflwcurve.Symbol.IsVisible = False
        simflwcurve.Line.Width = 1.5

        'get rid of legend
        zgpFlw.Legend.IsVisible = False
        zgpFlw.Legend.Position = LegendPos.TopCenter
        zgcFlw.AxisChange()
        zgcFlw.Refresh()

    End Sub
    ''' <summary>
    ''' Same steps as the monthly flow plot, applied to surface runoff on zgcSRO; this routine
    ''' leaves the legend settings unchanged.
    ''' </summary>
    Private Sub CreateMonthlySROPlot(ByVal type As String, ByVal yobssro As List(Of Double), ByVal ysimsro As List(Of Double))

        zgcSRO.Invalidate()
        zgcSRO.Refresh()
        Dim zgpSRO As New GraphPane
        zgpSRO = zgcSRO.GraphPane
        zgpSRO.Title.Text = "Observed and Simulated Monthly " & type & " Surface Runoff"

        'set titles, font sizes
        zgpSRO.YAxis.Title.Text = "Surface Runoff, cfs"
        zgpSRO.XAxis.Type = ZedGraph.AxisType.Linear
        zgpSRO.XAxis.Title.Text = ""
        zgpSRO.XAxis.Scale.Min = Convert.ToDouble(1)
        zgpSRO.XAxis.Scale.Max = Convert.ToDouble(12)

        zgpSRO.XAxis.Scale.FontSpec.Size = 15
        zgpSRO.YAxis.Scale.FontSpec.Size = 15

        obssro.Clear()
        simsro.Clear()

        Dim i As Integer
        For i = 1 To 12
            obssro.Add(Convert.ToDouble(i), yobssro(i - 1))
            simsro.Add(Convert.ToDouble(i), ysimsro(i - 1))
        Next i

        obssrocurve = zgpSRO.AddCurve("", obssro, Drawing.Color.Blue, SymbolType.Circle)
        obssrocurve.Symbol.Fill = New Fill(Drawing.Color.Blue)
        obssrocurve.Line.IsVisible = True
        obssrocurve.Symbol.IsVisible = False
        obssrocurve.Line.Width = 1.5

        simsrocurve = zgpSRO.AddCurve("", simsro, Drawing.Color.Red, SymbolType.Circle)
        simsrocurve.Symbol.Fill = New Fill(Drawing.Color.Red)
        simsrocurve.Line.IsVisible = True
        simsrocurve.Symbol.IsVisible = False
        simsrocurve.Line.Width = 1.5

        zgcSRO.AxisChange()
        zgcSRO.Refresh()

    End Sub
    ''' <summary>
    ''' Scatter of observed (x) against simulated (y) annual values, paired by index, so ysim needs
    ''' at least as many items as yobs. A least-squares line of simulated on observed is overlaid,
    ''' and R-squared is shown in the title.
    ''' </summary>
    Private Sub CreateAnnualFlowPlot(ByVal yobs As List(Of Double), ByVal ysim As List(Of Double))

        'construct the scatter plot with the fit line
        zgvAnnQ.Invalidate()
        zgvAnnQ.Refresh()
        Dim zgpAnnQ As New GraphPane
        zgpAnnQ = zgvAnnQ.GraphPane

        'set titles, font sizes
        zgpAnnQ.YAxis.Title.Text = "Simulated Flow, cfs"
        zgpAnnQ.YAxis.Type = ZedGraph.AxisType.Linear
        zgpAnnQ.XAxis.Type = ZedGraph.AxisType.Linear
        zgpAnnQ.XAxis.Title.Text = "Observed Flow, cfs"

        zgpAnnQ.XAxis.Scale.FontSpec.Size = 15
        zgpAnnQ.YAxis.Scale.FontSpec.Size = 15

        AnnObsSeries.Clear()
        AnnFitSeries.Clear()

        'fill the series for plotting
        For icnt As Integer = 0 To yobs.Count - 1
            AnnObsSeries.Add(yobs.Item(icnt), ysim(icnt))
        Next icnt
        Dim a1 As Double()
        Dim b1 As Double()
        a1 = yobs.ToArray()
        b1 = ysim.ToArray()

        'calculate R-Squared for observed and simulated
        Dim p As System.Tuple(Of Double, Double) = MathNet.Numerics.Fit.Line(a1, b1)
        Dim intercept As Double = p.Item1
        Dim slope As Double = p.Item2

        Dim ar As Double = MathNet.Numerics.Statistics.Correlation.Pearson(a1, b1)
        ' For a simple linear fit, the squared Pearson r equals the coefficient of determination.
        ' For example, r = 0.9 gives 0.81, which the "#.00" format shows as ".81" without a
        ' leading zero.
        Dim r_sqr As Double = ar * ar

        'calculate y values of fit line
        zgpAnnQ.Title.Text = "Observed and Simulated Annual Flows (R-Sqr = " & r_sqr.ToString("#.00") & ")"
        ' Each fit point lies on the regression line at an observed x, so the drawn line stays
        ' straight even when yobs is unsorted.
        For icnt As Integer = 0 To yobs.Count - 1
            AnnFitSeries.Add(yobs(icnt), intercept + slope * yobs(icnt))
        Next icnt

        'Add the curves to the graph pane
        Dim qwobs As LineItem = zgpAnnQ.AddCurve("", AnnObsSeries, Drawing.Color.Red, SymbolType.Circle)
        qwobs.Symbol.Fill = New Fill(Drawing.Color.Red)
        qwobs.Symbol.Size = 8
        qwobs.Line.IsVisible = False
        qwobs.Symbol.IsVisible = True
        Dim fittd As LineItem = zgpAnnQ.AddCurve("", AnnFitSeries, Drawing.Color.Blue, SymbolType.Circle)
        fittd.Line.IsVisible = True
        fittd.Symbol.IsVisible = False
        fittd.Line.Width = 1.5
        zgpAnnQ.Legend.IsVisible = True
        zgpAnnQ.Legend.Position = LegendPos.TopCenter
        zgvAnnQ.AxisChange()
        zgvAnnQ.Refresh()

    End Sub

    ''' <summary>
    ''' CStr turns the argument into the status text. Refreshing the strip repaints it at once, so
    ''' the message shows even while the UI thread stays busy.
    ''' </summary>
    Private Sub UpdateLabel(ByVal lblmsg As Object)

        lblStatus.Text = CStr(lblmsg)
        statusStrip.Refresh()

    End Sub
    Private Sub IniFileLoad()
        ' Settings live beside the entry executable, in its Plugins\LSPC subfolder.
        AppFolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"

        Try
            Dim filename As String = AppFolder & "\LSPCCalib.ini"
            Dim aFile As New WRDB.IniFile.clsIniFile(filename, True)
            'check the ini file for path ot the project file
            LSPCInpFile = aFile.GetKeyText("HYDCalib", "LSPCInputFile", "")
            USGSGage = aFile.GetKeyText("HYDCalib", "USGSGage", "02328522")
            ' Defaults are formatted with ToString and parsed back with CDbl, both under the
            ' current culture, so they round-trip.
            AreaRatio = CDbl(aFile.GetKeyText("HYDCalib", "AreaRatio", (1.0).ToString))
            Alpha = CDbl(aFile.GetKeyText("HYDCalib", "Alpha", (0.95).ToString))
        Catch
            ' Any failure, including a stored value that CDbl cannot parse, returns before the
            ' text boxes are filled, so they keep their current contents.
            Return
        Finally
        End Try

        'write the project file name to the screen
        If Not String.IsNullOrEmpty(LSPCInpFile) Then
            txtInput.Text = LSPCInpFile
        End If
        txtGage.Text = USGSGage.ToString
        txtRatio.Text = AreaRatio.ToString
        ' Alpha is shown with three decimals, so 0.95 appears as "0.950".
        txtAlpha.Text = Alpha.ToString("0.000")

    End Sub
    Private Sub IniFileSave()
        AppFolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        'first get all data from form
        LSPCInpFile = txtInput.Text
        USGSGage = txtGage.Text
        ' These conversions sit outside the Try, so non-numeric ratio or alpha text raises an
        ' exception to the caller instead of a status message.
        AreaRatio = CDbl(txtRatio.Text)
        Alpha = CDbl(txtAlpha.Text)
        Try
            Dim filename As String = AppFolder & "\LSPCCalib.ini"
            Dim aFile As New WRDB.IniFile.clsIniFile(filename, True)
            'then write them to file
            aFile.SetKeyText("HYDCalib", "LSPCInputFile", LSPCInpFile, "")
            aFile.SetKeyText("HYDCalib", "USGSGage", USGSGage, "")
            aFile.SetKeyText("HYDCalib", "AreaRatio", AreaRatio.ToString, "")
            aFile.SetKeyText("HYDCalib", "Alpha", Alpha.ToString, "")
            ' Values set above are written to disk only when Save runs.
            aFile.Save("")
        Catch ex As Exception
            ' Save errors appear on the status label and are not rethrown.
            UpdateLabel("Settings could not be saved: " & ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Explicit integer values let these enums be stored or compared as plain integers.
    ''' </summary>
    Friend Enum enumCalib As Integer
        Hydrology = 0
        WaterQuality = 1
        Both = 2
    End Enum

    Friend Enum enumFlowClass As Integer
        USGS = 0
        LSPC = 1
    End Enum

    Friend Enum enumFlowType As Integer
        Discharge = 0
        SurfaceRunoff = 1
    End Enum

    Friend Enum enumUSGSData As Integer
        NWIS = 0
        WDM = 1
        WRDB = 2
        Text = 3
        NWM = 4
    End Enum

End Class
