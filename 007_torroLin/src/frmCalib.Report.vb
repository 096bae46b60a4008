' Handles the calibration form's inputs, the monthly metric lists it plots and the HTML report it
' writes. Picking an input file with btnInput_Click runs ReadLSPCInpFile, which copies the parsed
' settings into form fields and binds the basin list. cboBasins_SelectedIndexChanged then derives
' the output file path and the air file path for the chosen basin. Generate adds any missing
' result tabs and runs HydroAnalysis, which enables and writes the report only when
' ModelComparison returns True. CreateReport reads tblStats, tblAnnStatsQ and tblIHC, so those
' tables must be filled before it runs; LSPCOutFile and IDCalib set where the file goes.
Imports atcUtility
Imports MapWinUtility
Imports atcData
Imports atcMwGisUtility
Imports System.IO

Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills twelve-entry monthly lists of mean, minimum and maximum values for the observed (USGS)
    ''' and simulated (LSPC) sides. Index 0 of each dictionary array gives streamflow and index 1
    ''' gives surface runoff. Position k in every list is month k+1, which is the order the monthly
    ''' plot routines receive them in.
    ''' </summary>
    Private Sub GetMonthlyMetrics()
        ' Every list is replaced by a new empty one, so calling this again does not append a
        ' second set of twelve values.
        obsavgflw = New List(Of Double)()
        obsminflw = New List(Of Double)()
        obsmaxflw = New List(Of Double)()
        simavgflw = New List(Of Double)()
        simminflw = New List(Of Double)()
        simmaxflw = New List(Of Double)()
        obsavgsro = New List(Of Double)()
        obsminsro = New List(Of Double)()
        obsmaxsro = New List(Of Double)()
        simavgsro = New List(Of Double)()
        simminsro = New List(Of Double)()
        simmaxsro = New List(Of Double)()

        obswinflow = New List(Of Double)()
        obssprflow = New List(Of Double)()
        obssumflow = New List(Of Double)()
        obsfallflow = New List(Of Double)()

        simwinflow = New List(Of Double)()
        simsprflow = New List(Of Double)()
        simsumflow = New List(Of Double)()
        simfallflow = New List(Of Double)()

        ' These four values are reused by every lookup below. Add runs whether or not TryGetValue
        ' finds the key, so each list always ends with exactly 12 entries, one for each pass of
        ' the loop.
        Dim obsflow As Double = 0.0
        Dim obssro As Double = 0.0
        Dim simflow As Double = 0.0
        Dim simsro As Double = 0.0
        ' Choose is 1-based, so i = 1 selects the first key in each list and i = 12 selects the
        ' last.
        For i = 1 To 12
            'get 2 data types (flow & surface runoff) here
            Dim mthOI As String = Choose(i, "MA12", "MA13", "MA14", "MA15", "MA16", "MA17", "MA18", "MA19", "MA20", "MA21", "MA22", "MA23")
            USGSihc(0).TryGetValue(mthOI, obsflow)
            obsavgflw.Add(obsflow)
            USGSihc(1).TryGetValue(mthOI, obssro)
            obsavgsro.Add(obssro)
            LSPCihc(0).TryGetValue(mthOI, simflow)
            simavgflw.Add(simflow)
            LSPCihc(1).TryGetValue(mthOI, simsro)
            simavgsro.Add(simsro)

            ' The minimum keys follow the same month order, so the minimum lists stay aligned with
            ' the mean lists.
            mthOI = Choose(i, "ML1", "ML2", "ML3", "ML4", "ML5", "ML6", "ML7", "ML8", "ML9", "ML10", "ML11", _
                      "ML12")
            USGSihc(0).TryGetValue(mthOI, obsflow)
            obsminflw.Add(obsflow)
            USGSihc(1).TryGetValue(mthOI, obssro)
            obsminsro.Add(obssro)
            LSPCihc(0).TryGetValue(mthOI, simflow)
            simminflw.Add(simflow)
            LSPCihc(1).TryGetValue(mthOI, simsro)
            simminsro.Add(simsro)

            ' The maximum keys use the same pattern, giving a third aligned set.
            mthOI = Choose(i, "MH1", "MH2", "MH3", "MH4", "MH5", "MH6", "MH7", "MH8", "MH9", "MH10", "MH11", _
                      "MH12")
            USGSihc(0).TryGetValue(mthOI, obsflow)
            obsmaxflw.Add(obsflow)
            USGSihc(1).TryGetValue(mthOI, obssro)
            obsmaxsro.Add(obssro)
            LSPCihc(0).TryGetValue(mthOI, simflow)
            simmaxflw.Add(simflow)
            LSPCihc(1).TryGetValue(mthOI, simsro)
            simmaxsro.Add(simsro)
        Next

    End Sub

    ''' <summary>
    ''' Sends the observed and simulated lists for the chosen statistic to both monthly plots. The
    ''' lists are only created in GetMonthlyMetrics, so it must run before a selection is made. Any
    ''' index other than 0, 1 or 2 redraws nothing.
    ''' </summary>
    Private Sub cboMetric_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMetric.SelectedIndexChanged
        Select Case cboMetric.SelectedIndex
            Case 0 'average
                Call CreateMonthlyFlowPlot("Mean", obsavgflw, simavgflw)
                Call CreateMonthlySROPlot("Mean", obsavgsro, simavgsro)
            Case 1 ' minimum
                Call CreateMonthlyFlowPlot("Minimum", obsminflw, simminflw)
                Call CreateMonthlySROPlot("Minimum", obsminsro, simminsro)
            Case 2 'maximum
                Call CreateMonthlyFlowPlot("Maximum", obsmaxflw, simmaxflw)
                Call CreateMonthlySROPlot("Maximum", obsmaxsro, simmaxsro)
        End Select
    End Sub

    ''' <summary>
    ''' Sets BegDate and EndDate to the overlap of the USGS record and the LSPC simulation, using
    ''' the later start and the earlier end. For example, USGS 1990–2005 and LSPC 1995–2010 give
    ''' 1995–2005. When the two periods do not overlap, the start ends up after the end, so the user
    ''' is told and False is returned.
    ''' </summary>
    Private Function ValidAnalysisDates() As Boolean
        ' When both start dates are equal the second branch runs and takes the USGS date, which is
        ' the same value.
        If USGSBegDate < LSPCBegDate Then
            BegDate = LSPCBegDate
        ElseIf USGSBegDate >= LSPCBegDate Then
            BegDate = USGSBegDate
        End If

        If USGSEndDate < LSPCEndDate Then
            EndDate = USGSEndDate
        ElseIf USGSEndDate >= LSPCEndDate Then
            EndDate = LSPCEndDate
        End If

        Debug.WriteLine("In Valid Dates : BegDate = " & BegDate.ToString)
        Debug.WriteLine("In Valid Dates : EndDate = " & EndDate.ToString)

        ' An overlap of a single day, where BegDate equals EndDate, still passes this check.
        If BegDate > EndDate Then
            MessageBox.Show("USGS period of record does not coincide with the LSPC simulation period!")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The button's enabled state follows CheckControls, but the analysis below runs on this click
    ''' either way.
    ''' </summary>
    Private Sub mnuGenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGenerate.Click
        If Not CheckControls() Then
            mnuGenerate.Enabled = False
        Else
            mnuGenerate.Enabled = True
        End If
        ' Resets the series selector to its first entry so the series tab opens on flow.
        cboSeriesType.SelectedIndex = 0 'flow
        ' Each Contains check keeps a tab page from being added twice when Generate is clicked
        ' more than once.
        If Not tabCtl.Contains(tabPageSeries) Then tabCtl.TabPages.Add(tabPageSeries)

        If Not tabCtl.Contains(tabPageAnal) Then tabCtl.TabPages.Add(tabPageAnal)

        If Not tabCtl.Contains(tabPageGraph) Then tabCtl.TabPages.Add(tabPageGraph)

        If Not tabCtl.Contains(tabPageAFDC) Then tabCtl.TabPages.Add(tabPageAFDC)

        Call HydroAnalysis()
    End Sub

    ''' <summary>
    ''' The report menu stays disabled unless ModelComparison reports its data as ready. In that
    ''' case the report is written straight away, and the menu lets the user write it again later.
    ''' </summary>
    Private Sub HydroAnalysis()
        mnuReport.Enabled = False

        Dim DataIsReady As Boolean = ModelComparison

        If DataIsReady Then
            mnuReport.Enabled = True
            Call CreateReport()
        End If
    End Sub

    ''' <summary>
    ''' Opens the help PDF from the Plugins\LSPC folder under the application's startup folder,
    ''' using the system's default handler for the file. Any failure, including a missing PDF
    ''' viewer, is shown as the file not being found.
    ''' </summary>
    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHelp.Click
        Dim appRoot As String = System.Windows.Forms.Application.StartupPath.ToString
        Dim path As String = appRoot & "\Plugins\LSPC\LSPCPlugin.pdf"

        Try
            System.Diagnostics.Process.Start(path)
        Catch ex As Exception
            MessageBox.Show("Cannot find LSPCPlugin.pdf!")
        End Try
    End Sub

    Private Sub txtAir_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CheckControls() Then
        Else
        End If
    End Sub

    ''' <summary>
    ''' When focus leaves the box, Alpha is kept strictly between 0 and 1, and anything else falls
    ''' back to 0.95. For example, "abc", "1", "1.2" and "-0.1" all become 0.95, while "0.9" stays
    ''' 0.9. The box text is then rewritten from Alpha so the two agree.
    ''' </summary>
    Private Sub txtAlpha_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAlpha.Validating
        If Not IsNumeric(txtAlpha.Text) Then
            txtAlpha.Text = (0.95).ToString
            Alpha = Convert.ToDouble(txtAlpha.Text)
        Else
            If Convert.ToDouble(txtAlpha.Text) >= 1 Then
                Alpha = 0.95
                txtAlpha.Text = Alpha.ToString
            ElseIf Convert.ToDouble(txtAlpha.Text) <= 0 Then
                Alpha = 0.95
                txtAlpha.Text = Alpha.ToString
            Else
                Alpha = Convert.ToDouble(txtAlpha.Text)
                txtAlpha.Text = Alpha.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces non-numeric text with "1.0" and sets AreaRatio to match. Numeric text is left for
    ''' the TextChanged handler to apply.
    ''' </summary>
    Private Sub txtRatio_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRatio.Validating
        If Not IsNumeric(txtRatio.Text) Then
            txtRatio.Text = (1.0).ToString("0.0")
            AreaRatio = Convert.ToDouble(txtRatio.Text)
        End If
    End Sub

    ''' <summary>
    ''' Writing "1.0" into the box raises this handler again, and that second pass sets AreaRatio to
    ''' 1.0 and updates the Generate button. Because of this, clearing the box immediately puts
    ''' "1.0" back.
    ''' </summary>
    Private Sub txtRatio_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRatio.TextChanged
        If IsNumeric(txtRatio.Text) Then
            AreaRatio = Convert.ToDouble(txtRatio.Text)
        Else
            txtRatio.Text = (1.0).ToString("0.0")
        End If
        If CheckControls() Then
            mnuGenerate.Enabled = True
        Else
            mnuGenerate.Enabled = False
        End If
    End Sub

    Private Sub mnuReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuReport.Click
        'make report
        Call CreateReport()
    End Sub

    ''' <summary>
    ''' Builds the report as a centred title, a two-column outer table, and then three sections in
    ''' this order: summary statistics, annual water balance and flow metrics. Each section catches
    ''' its own errors, so a failure in one still lets the later sections run and the file be saved.
    ''' </summary>
    Private Sub CreateReport()
        Dim hb As New HTMLBuilder.clsHTMLBuilder
        hb.AppendHeading(HTMLBuilder.clsHTMLBuilder.enumHeading.eHeading2, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, "Model Hydrology Evaluation")
        hb.AppendTable(100, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePercentage, HTMLBuilder.clsHTMLBuilder.enumBorderStyle.eBorder1, 1, HTMLBuilder.clsHTMLBuilder.enumDividerStyle.eHorizontalDivider)
        hb.AppendTableColumn("", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignRight, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignLeft, 200, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePoints, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
        hb.AppendTableColumn("", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignRight, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignLeft, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
        Call AppendStats(hb)
        Call AppendAnnStats(hb)
        Call AppendIHAMetrics(hb)

        'Save Report to File
        Dim calibDir As String = Path.GetDirectoryName(LSPCOutFile) & "\CalibReports"
        If Not My.Computer.FileSystem.DirectoryExists(calibDir) Then My.Computer.FileSystem.CreateDirectory(calibDir)
        ' For example, an output file B1.out with run ID "A" is saved as
        ' CalibReports\HydroBasinB1-A.htm. An empty run ID gives "HydroBasinB1-.htm", and a second
        ' report with the same ID goes to the same path.
        Dim calibID As String = Path.GetFileNameWithoutExtension(LSPCOutFile) & "-" & IDCalib & ".htm"
        Dim filename As String = calibDir & "\HydroBasin" & calibID
        hb.Save(filename)

    End Sub

    ''' <summary>
    ''' Copies each row of tblStats, columns 0 through 3, into a four-column table of statistic
    ''' name, streamflow, surface runoff and base flow, with every cell written as text.
    ''' </summary>
    Private Sub AppendStats(ByVal hb As HTMLBuilder.clsHTMLBuilder)
        'add summary statistics table
        Dim label As String = "Summary Statistics"
        Dim Stat As String = ""
        Dim flowstr As String = ""
        Dim sroOut As String = ""
        Dim bfOut As String = ""

        Try

            'Stat table
            hb.AppendHeading(HTMLBuilder.clsHTMLBuilder.enumHeading.eHeading4, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, label)
            hb.AppendTable(70, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePercentage, HTMLBuilder.clsHTMLBuilder.enumBorderStyle.eBorder0, 1, HTMLBuilder.clsHTMLBuilder.enumDividerStyle.eNoDivider)
            hb.AppendTableColumn("Statistics", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("Streamflow", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("Surface Runoff", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("Base Flow", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)

            For i As Integer = 0 To tblStats.Rows.Count - 1

                Stat = tblStats.Rows(i).Item(0).ToString
                flowstr = tblStats.Rows(i).Item(1).ToString
                sroOut = tblStats.Rows(i).Item(2).ToString
                bfOut = tblStats.Rows(i).Item(3).ToString

                hb.AppendTableRow(Stat, flowstr, sroOut, bfOut)
            Next
            hb.AppendTableEnd()

            Stat = Nothing
            flowstr = Nothing
            sroOut = Nothing
            bfOut = Nothing

        Catch ex As Exception
            Call ErrorMsg("", ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Writes one row per year from tblAnnStatsQ. Its first five columns are used in order: year,
    ''' observed flow, simulated flow, rainfall and PET.
    ''' </summary>
    Private Sub AppendAnnStats(ByVal hb As HTMLBuilder.clsHTMLBuilder)
        'add annual water balance table
        Dim label As String = "Annual Water Balance"
        Dim Year As String = ""
        Dim obsout As String = ""
        Dim simout As String = ""
        Dim rainfall As String = ""
        Dim pet As String = ""

        Try

            'Stat table
            hb.AppendHeading(HTMLBuilder.clsHTMLBuilder.enumHeading.eHeading4, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, label)
            hb.AppendTable(70, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePercentage, HTMLBuilder.clsHTMLBuilder.enumBorderStyle.eBorder0, 1, HTMLBuilder.clsHTMLBuilder.enumDividerStyle.eNoDivider)
            hb.AppendTableColumn("Year", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("USGS, cfs", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("LSPC, cfs", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("Rainfall, In", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("PET, In", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)

            For i As Integer = 0 To tblAnnStatsQ.Rows.Count - 1
                Year = tblAnnStatsQ.Rows(i).Item(0).ToString 'year
                obsout = tblAnnStatsQ.Rows(i).Item(1).ToString
                simout = tblAnnStatsQ.Rows(i).Item(2).ToString
                rainfall = tblAnnStatsQ.Rows(i).Item(3).ToString
                pet = tblAnnStatsQ.Rows(i).Item(4).ToString
                hb.AppendTableRow(Year, obsout, simout, rainfall, pet)
            Next
            hb.AppendTableEnd()

            label = Nothing
            Year = Nothing
            obsout = Nothing
            simout = Nothing
            rainfall = Nothing
            pet = Nothing

        Catch ex As Exception
            Call ErrorMsg("", ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Writes the flow-metrics table from tblIHC. Column 0 is skipped and columns 1 through 7
    ''' supply the label, the flow values and their percent difference, and the runoff values and
    ''' their percent difference.
    ''' </summary>
    Private Sub AppendIHAMetrics(ByVal hb As HTMLBuilder.clsHTMLBuilder)
        'add flow metrics table
        Dim label As String = "Flow Metrics"
        Dim Comment As String = ""
        Dim obsFlow As String = ""
        Dim simFLow As String = ""
        Dim diffFLow As String = ""
        Dim obsRunOff As String = ""
        Dim simRunOff As String = ""
        Dim diffRunOff As String = ""

        Try

            'Stat table
            hb.AppendHeading(HTMLBuilder.clsHTMLBuilder.enumHeading.eHeading4, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, label)
            hb.AppendTable(70, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePercentage, HTMLBuilder.clsHTMLBuilder.enumBorderStyle.eBorder0, 1, HTMLBuilder.clsHTMLBuilder.enumDividerStyle.eNoDivider)
            hb.AppendTableColumn("Statistics", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("USGS Flow,cfs", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("LSPC Flow,cfs", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("%Diff Flow", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("USGS Runoff", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("LSPC Runoff", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)
            hb.AppendTableColumn("%Diff Runoff", HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, HTMLBuilder.clsHTMLBuilder.enumAlign.eAlignCenter, 0, HTMLBuilder.clsHTMLBuilder.enumWidthUnits.ePixels, HTMLBuilder.clsHTMLBuilder.enumColors.eColorNavy, HTMLBuilder.clsHTMLBuilder.enumColors.eColorWhite)

            For i As Integer = 0 To tblIHC.Rows.Count - 1
                Comment = tblIHC.Rows(i).Item(1).ToString
                obsFlow = tblIHC.Rows(i).Item(2).ToString
                simFLow = tblIHC.Rows(i).Item(3).ToString
                diffFLow = tblIHC.Rows(i).Item(4).ToString
                obsRunOff = tblIHC.Rows(i).Item(5).ToString
                simRunOff = tblIHC.Rows(i).Item(6).ToString
                diffRunOff = tblIHC.Rows(i).Item(7).ToString
                hb.AppendTableRow(Comment, obsFlow, simFLow, diffFLow, obsRunOff, simRunOff, diffRunOff)
            Next
            hb.AppendTableEnd()

            Comment = Nothing
            obsFlow = Nothing
            simFLow = Nothing
            diffFLow = Nothing
            obsRunOff = Nothing
            simRunOff = Nothing
            diffRunOff = Nothing

        Catch ex As Exception
            Call ErrorMsg("", ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' The run ID typed here becomes part of the report file name in CreateReport.
    ''' </summary>
    Private Sub txtRun_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRun.TextChanged
        IDCalib = txtRun.Text

    End Sub

    Private Sub EnableWQ()
        If RunWQAnal = True Then
        Else
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick the LSPC input file and then loads it. FilterIndex 2 preselects "All
    ''' files". Cancelling disposes the dialog and leaves the current input unchanged.
    ''' </summary>
    Private Sub btnInput_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInput.Click
        Dim button1 As Button = CType(sender, Button)
        Dim txtbox1 As TextBox = txtInput

        Dim ctlOpen As New OpenFileDialog With {
                    .Filter = "LSPC Input File (*.inp)|*.inp|All files (*.*)|*.*",
                    .FilterIndex = 2,
                    .InitialDirectory = IO.Path.GetDirectoryName(GisUtil.ProjectFileName) & "\LSPC",
                    .RestoreDirectory = True,
                    .ValidateNames = True,
                    .CheckFileExists = True
                    }
        If ctlOpen.ShowDialog(Me) <> DialogResult.OK Then ctlOpen.Dispose() : Exit Sub
        txtbox1.Text = ctlOpen.FileName
        LSPCInpFile = txtbox1.Text
        ctlOpen.Dispose()
        ctlOpen = Nothing

        Call ReadLSPCInpFile()
        ' The land-use and stream options are enabled only when the LanduseOutput value read from
        ' the file is below 3.
        If LanduseOutput < 3 Then
            chkLanduse.Enabled = True
            chkStream.Enabled = True
        Else
            chkLanduse.Enabled = False
            chkStream.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Parses the input file through clsLSPCInput, with binary output turned off, and copies its
    ''' period, basins, folders, air-file maps, land-use data and option flags into form fields. Any
    ''' failure, including an empty basin list that makes SelectedIndex = 0 throw, shows the message
    ''' and returns before the status label reads "Ready".
    ''' </summary>
    Private Sub ReadLSPCInpFile()
        Call UpdateLabel("Reading LSPC inputfile " + LSPCInpFile + "...")
        Dim usebinaryout As Boolean = False
        Dim readLSPC As clsLSPCInput

        Try
            readLSPC = New clsLSPCInput(LSPCInpFile, Me, usebinaryout)
            LSPCBegDate = readLSPC.LSPCFromDate
            LSPCEndDate = readLSPC.LSPCToDate
            LSPCBasins = readLSPC.LSPCBasins
            OutputType = readLSPC.LSPCOutput
            LanduseOutput = readLSPC.LanduseOutType
            StreamOutput = readLSPC.StreamOutType
            OutputDir = readLSPC.LSPCOutFolder
            MetDir = readLSPC.LSPCMetFolder
            DictAirFiles = readLSPC.DictAirFile
            DictSubbasinAirFile = readLSPC.DictSubbasinAir
            LSPCLanduseMap = readLSPC.DictLanduseMap
            LSPCBasinAreas = readLSPC.LanduseAreas
            WithPS = readLSPC.WithPS
            Debug.WriteLine("In frmCalib, WithPS= " & WithPS.ToString)
            DOBODModule = readLSPC.DOBODOption
            readLSPC = Nothing

            ' Binding the basin list can raise the basin-change handler, which reads OutputDir,
            ' MetDir and both air-file dictionaries. That is why all of those are assigned above,
            ' before this line.
            cboBasins.DataSource = LSPCBasins
            cboBasins.SelectedIndex = 0
            begDateLSPC.Value = LSPCBegDate
            endDateLSPC.Value = LSPCEndDate
            SelectedBasin = cboBasins.SelectedItem
            ' OutputDir is joined to the name with no separator added, so it must end in a
            ' backslash. For example, "...\out\" and "B1" give "...\out\B1.out".
            LSPCOutFile = OutputDir & SelectedBasin & ".out"
            LSPCLanduseOutFile = OutputDir & "Landuse.csv"
            LSPCStreamOutFile = OutputDir & "Stream.csv"
            lblOutFile.Text = LSPCOutFile
        Catch ex As Exception
            MessageBox.Show("Error reading LSPC inpfile ..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return
        End Try
        Call UpdateLabel("Ready ...")
    End Sub

    ''' <summary>
    ''' Points LSPCOutFile at the selected basin's output file. It then finds the air file in two
    ''' steps: from the subbasin to an air key through DictSubbasinAirFile, and from that key to a
    ''' file name through DictAirFiles. The result is placed under MetDir.
    ''' </summary>
    Private Sub cboBasins_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboBasins.SelectedIndexChanged
        'set current outfile for selected basin/subbasin
        SelectedBasin = cboBasins.SelectedItem
        LSPCOutFile = OutputDir & SelectedBasin & ".out"
        lblOutFile.Text = LSPCOutFile

        'set the corresponding air file for selected basin
        Debug.WriteLine("Basin = " & SelectedBasin & ", Met Dir=" & MetDir)
        Dim strAir As String = ""
        Dim strAirFile As String = ""

        DictSubbasinAirFile.TryGetValue(SelectedBasin, strAir)
        DictAirFiles.TryGetValue(strAir, strAirFile)
        LSPCAirFile = MetDir & strAirFile
        lblAirFile.Text = MetDir & strAirFile
    End Sub

    ''' <summary>
    ''' Records the chosen USGS gage text file and sets USGSDataSource to 3. If the dialog is
    ''' cancelled, the previous file and source stay as they were.
    ''' </summary>
    Private Sub btnImportNWIS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImportNWIS.Click
        'selected USGS Gage data File
        Dim button1 As Button = CType(sender, Button)

        Dim ctlOpen As New OpenFileDialog With {
            .Title = "Open a USGS Gage Data File (.txt) ...",
            .Filter = "USGS Gage Data File (*.txt)|*.txt|All files (*.*)|*.*",
            .FilterIndex = 1,
            .InitialDirectory = IO.Path.GetDirectoryName(GisUtil.ProjectFileName) & "\LSPC",
            .RestoreDirectory = True,
            .ValidateNames = True,
            .CheckFileExists = True
            }
        If ctlOpen.ShowDialog(Me) = DialogResult.OK Then
            USGSDataFile = ctlOpen.FileName
            USGSDataSource = 3
            lblTextGage.Text = USGSDataFile
        End If
        ctlOpen.Dispose()
        ctlOpen = Nothing

        Try

        Catch ex As Exception
            MessageBox.Show("Error reading LSPC outfile ..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every keystroke. It accepts values above 0 up to and including 1, and resets
    ''' anything else to 0.95. Writing 0.95 into the box raises this handler once more, and that
    ''' pass accepts it. For example, typing "1" gives Alpha = 1 here, but txtAlpha_Validating later
    ''' turns it into 0.95.
    ''' </summary>
    Private Sub txtAlpha_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAlpha.TextChanged
        If IsNumeric(txtAlpha.Text) Then
            If Convert.ToDouble(txtAlpha.Text) > 1 Then
                txtAlpha.Text = (0.95).ToString
                Alpha = Convert.ToDouble(txtAlpha.Text)
            ElseIf Convert.ToDouble(txtAlpha.Text) <= 0 Then
                txtAlpha.Text = (0.95).ToString
                Alpha = Convert.ToDouble(txtAlpha.Text)
            Else
                Alpha = Convert.ToDouble(txtAlpha.Text)
            End If
        Else
            txtAlpha.Text = (0.95).ToString
            Alpha = Convert.ToDouble(txtAlpha.Text)
        End If
    End Sub

End Class
