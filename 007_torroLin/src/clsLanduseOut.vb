' Builds a land-use summary table from the model output files Landuse.out and Landuse.csv in the
' output folder. The constructor first counts the fields listed under the "TT Label" block of
' Landuse.out. It then builds hydrology or water-quality columns according to sType and reads the
' CSV, where each summary record spans numfld consecutive lines with one field per line. Each
' group of lines becomes one table row: flows are divided by the land-use area, loads are copied,
' and the area is appended. Callers read LanduseSum and Gridlabel after construction, and nothing
' is recomputed later.
Imports MapWinUtility
Imports System.IO
Class clsLanduseOut
    ''' <summary>
    ''' Report mode set by the caller: 1 gives one average-annual value per field, 2 yearly values
    ''' and 3 monthly values. It picks both the CSV column that holds each value and, for water
    ''' quality, the column layout.
    ''' </summary>
    Private LanduseOut As Integer
    Private DOModule As Integer
    Private LanduseOutTable As DataTable
    Private OutputDir As String
    Private BegDate As Date
    Private EndDate As Date
    ''' <summary>
    ''' Number of fields counted in Landuse.out. Each record in Landuse.csv spans exactly this many
    ''' lines, and the words buffer is sized 3 + numfld from it.
    ''' </summary>
    Private numfld As Integer
    ''' <summary>
    ''' One dictionary per subbasin, in the same order as lstBasins, mapping a land-use id to its
    ''' area. Only the water-quality reader takes areas from here.
    ''' </summary>
    Private lstLUareas As List(Of Dictionary(Of Integer, Single))
    ''' <summary>
    ''' Maps a land-use id to its display name; an id with no entry gives an empty Landuse cell.
    ''' </summary>
    Private dictLUmap As Dictionary(Of Integer, String)
    Private lstBasins As List(Of String)
    Private sType As Integer = 0 'hyd = 0, wq = 1
    ''' <summary>
    ''' Grid caption, overwritten on every CSV line read, so it follows LanduseOut. It stays empty
    ''' if the CSV has no data lines.
    ''' </summary>
    Private lblGrid As String = String.Empty

    ''' <summary>
    ''' Indexed by Month - 1, so a date in March 2005 is labelled "Mar-2005".
    ''' </summary>
    Private smonth As New List(Of String)({"Jan-", "Feb-", "Mar-", "Apr-", "May-", "Jun-", "Jul-", "Aug-", "Sep-", "Oct-", "Nov-", "Dec-"})

    ''' <summary>
    ''' The header is read first because both CSV readers size their buffer and group lines by
    ''' numfld, and every parameter is stored before that because the readers use them. sType 0
    ''' builds the hydrology table and 1 the water-quality table; any other value leaves
    ''' LanduseOutTable unset.
    ''' </summary>
    Public Sub New(ByVal _stype As Integer, ByVal _outDir As String, ByVal _LUout As Integer, ByRef _dobodmod As Integer, ByRef _lstBasins As List(Of String), ByRef _LUmap As Dictionary(Of Integer, String), ByRef _LUareas As List(Of Dictionary(Of Integer, Single)))

        LanduseOut = _LUout
        DOModule = _dobodmod
        OutputDir = _outDir
        lstLUareas = _LUareas
        dictLUmap = _LUmap
        lstBasins = _lstBasins
        sType = _stype
        ReadLanduseOutHeader()
        If sType = 0 Then
            CreateHydSummaryTable()
            ReadLanduseCSVHyd()
        ElseIf sType = 1 Then
            CreateWQSummaryTable()
            ReadLanduseCSVWQ()
        End If

    End Sub

    ''' <summary>
    ''' ReadLanduseCSVHyd fills row(0) through row(9) by position, so this column order must match
    ''' the index order used there.
    ''' </summary>
    Private Sub CreateHydSummaryTable()
        LanduseOutTable = New DataTable
        LanduseOutTable.Columns.Add("Subbasin", GetType(String))
        LanduseOutTable.Columns.Add("Landuse", GetType(String))
        LanduseOutTable.Columns.Add("Period", GetType(String))
        LanduseOutTable.Columns.Add("Rainfall, in", GetType(String))
        LanduseOutTable.Columns.Add("Surface Runoff, in", GetType(String))
        LanduseOutTable.Columns.Add("Interflow, in", GetType(String))
        LanduseOutTable.Columns.Add("Groundwater, in", GetType(String))
        LanduseOutTable.Columns.Add("Total Outflow, in", GetType(String))
        LanduseOutTable.Columns.Add("Actual ET, in", GetType(String))
        LanduseOutTable.Columns.Add("Area, acre", GetType(String))
    End Sub

    ''' <summary>
    ''' Mode 1 splits BOD5, TN and TP into surface, interflow, groundwater and total, giving 21
    ''' columns. Modes 2 and 3 keep one load per constituent, giving 12 columns. ReadLanduseCSVWQ
    ''' writes by index into whichever layout was built.
    ''' </summary>
    Private Sub CreateWQSummaryTable()
        Select Case LanduseOut
            Case 1
                LanduseOutTable = New DataTable
                LanduseOutTable.Columns.Add("Subbasin", GetType(String))
                LanduseOutTable.Columns.Add("Landuse", GetType(String))
                LanduseOutTable.Columns.Add("Period", GetType(String))
                LanduseOutTable.Columns.Add("Runoff, in", GetType(String))
                LanduseOutTable.Columns.Add("Interflow, in", GetType(String))
                LanduseOutTable.Columns.Add("Groundwater, in", GetType(String))
                LanduseOutTable.Columns.Add("Total Outflow, in", GetType(String))
                LanduseOutTable.Columns.Add("Sediment, tons", GetType(String))
                LanduseOutTable.Columns.Add("BOD5 Surface", GetType(String))
                LanduseOutTable.Columns.Add("BOD5 Interflow", GetType(String))
                LanduseOutTable.Columns.Add("BOD5 GW", GetType(String))
                LanduseOutTable.Columns.Add("BOD5 Total", GetType(String))
                LanduseOutTable.Columns.Add("TN Surface", GetType(String))
                LanduseOutTable.Columns.Add("TN Interflow", GetType(String))
                LanduseOutTable.Columns.Add("TN GW", GetType(String))
                LanduseOutTable.Columns.Add("TN Total", GetType(String))
                LanduseOutTable.Columns.Add("TP Surface", GetType(String))
                LanduseOutTable.Columns.Add("TP Interflow", GetType(String))
                LanduseOutTable.Columns.Add("TP GW", GetType(String))
                LanduseOutTable.Columns.Add("TP Total", GetType(String))
                LanduseOutTable.Columns.Add("Area, acre", GetType(String))
            Case 2, 3
                LanduseOutTable = New DataTable
                LanduseOutTable.Columns.Add("Subbasin", GetType(String))
                LanduseOutTable.Columns.Add("Landuse", GetType(String))
                LanduseOutTable.Columns.Add("Period", GetType(String))
                LanduseOutTable.Columns.Add("Runoff, in", GetType(String))
                LanduseOutTable.Columns.Add("Interflow, in", GetType(String))
                LanduseOutTable.Columns.Add("Groundwater, in", GetType(String))
                LanduseOutTable.Columns.Add("Total Outflow, in", GetType(String))
                LanduseOutTable.Columns.Add("Sediment, tons", GetType(String))
                LanduseOutTable.Columns.Add("BOD5 Load", GetType(String))
                LanduseOutTable.Columns.Add("TN Load", GetType(String))
                LanduseOutTable.Columns.Add("TP Load", GetType(String))
                LanduseOutTable.Columns.Add("Area, acre", GetType(String))
        End Select
    End Sub

    ''' <summary>
    ''' After a line containing "TT Label", each following line that splits on spaces into more than
    ''' one piece counts as a field. A line with a single piece, such as an empty line, ends the
    ''' list. Counting continues through any later "TT Label" blocks, so the total is summed over
    ''' all of them.
    ''' </summary>
    Private Sub ReadLanduseOutHeader()
        ' OutputDir is joined to the file name with no separator, so it must already end with one.
        Dim srInFile As StreamReader = New StreamReader(OutputDir & "Landuse.out")
        Dim S As String = String.Empty
        Dim fldCount As Integer = 0
        Try
            Do
                S = srInFile.ReadLine
                If S.Contains("TT Label") Then
                    Do
                        S = srInFile.ReadLine
                        If S Is Nothing Then Exit Do
                        Dim parts() As String = S.Split(New Char() {" "c})
                        If parts.Length = 1 Then Exit Do

                        fldCount += 1
                    Loop
                End If
            Loop Until srInFile.EndOfStream
            ' numfld is only set once the whole file has been read. A field list that runs to
            ' the end of the file ends the count there.
            numfld = fldCount
            Debug.WriteLine("Numflds=" & numfld.ToString)
            srInFile.Close()
            srInFile = Nothing
        Catch ex As Exception
            ' numfld keeps its earlier value (zero for a new instance), the error is only
            ' displayed, and the constructor still goes on to read the CSV.
            srInFile.Close()
            MessageBox.Show("Error reading Landuse Summary Header File..." + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Each record is numfld consecutive lines, one per field. Column 0 holds the subbasin and
    ''' column 1 the land-use id. The value comes from column 3 in average-annual mode, or from
    ''' column 4 in the other modes, where column 3 holds the date. Values land in words(3) onward
    ''' in header order.
    ''' </summary>
    Private Sub ReadLanduseCSVHyd()
        Dim del As String = " "
        Dim srInFile As StreamReader = New StreamReader(OutputDir & "Landuse.csv")
        ' Slots 0 to 2 hold subbasin, land-use id and period, and slots 3 to 2+numfld hold field
        ' values. The buffer is reused for every group, and each slot is overwritten per group.
        Dim words(2 + numfld) As String

        Dim S As String = String.Empty
        Dim rch_area_acre As Double = 0.0
        Dim numHeaders As Integer = 0


        Try
            ' The first CSV line is a header and contributes no rows.
            S = srInFile.ReadLine
            Dim Headers() As String = S.Split(New Char() {","c})
            numHeaders = Headers.Length
            Headers = Nothing

            Debug.WriteLine("header=" & numHeaders.ToString)
            Do
                ' Each pass of the outer loop consumes exactly numfld lines, so subbasin, id and
                ' period come from the group's last line.
                For lu As Integer = 1 To numfld
                    S = srInFile.ReadLine
                    Dim ss() As String = S.Split(New Char() {","c})
                    Select Case LanduseOut
                        Case 1 'avg annual
                            lblGrid = "Landuse Flow Summary (Avg Annual, in/yr)"
                            words(0) = ss(0)
                            words(1) = ss(1)
                            words(2) = "Annual"
                            words(2 + lu) = ss(3)
                        Case 2 'yearly
                            lblGrid = "Landuse Flow Summary (Yearly, in/yr)"
                            words(0) = ss(0)
                            words(1) = ss(1)
                            ' Yearly rows are labelled only by the year of the date in column 3,
                            ' for example "2005".
                            words(2) = CDate(ss(3)).Year.ToString
                            words(2 + lu) = ss(4)
                        Case 3 'monthly
                            lblGrid = "Landuse Flow Summary (Monthly, in/mon)"
                            words(0) = ss(0)
                            words(1) = ss(1)
                            ' Assigning the string to a Date converts it using the current culture
                            ' settings.
                            Dim tempdate As Date = ss(3)
                            Dim m As Integer = tempdate.Month
                            Dim y As Integer = tempdate.Year
                            words(2) = smonth(m - 1) + y.ToString
                            words(2 + lu) = ss(4)
                    End Select
                    ss = Nothing
                Next

                '### note when aggregating summaries we need to aggregate the areas since each landuse is pervious and impervious, 
                'we need to aggregate any occurrence of the same landuse
                Dim row As DataRow
                row = LanduseOutTable.NewRow
                Dim luname As String = String.Empty
                Dim area As Double = 0.0
                Dim LUDict As New Dictionary(Of Integer, Single)
                Dim sub_id As Integer = words(0)
                Dim imlink As Integer = words(1)


                dictLUmap.TryGetValue(imlink, luname)
                ' The first field of each group is the area, and the hydrology fields after it are
                ' divided by it. For example, an area of 50 with words(4) = 125 gives a rainfall
                ' of 2.500.
                area = words(3)
                row(0) = sub_id.ToString
                row(1) = If(luname, String.Empty)
                row(2) = words(2).ToString

                ' An area that is zero or negative writes 0.000 to every value column, including
                ' area, so no division by zero occurs.
                If area > 0.0 Then
                    row(3) = (CDbl(words(4)) / area).ToString("0.000")
                    row(4) = (CDbl(words(5)) / area).ToString("0.000")
                    row(5) = (CDbl(words(6)) / area).ToString("0.000")
                    row(6) = (CDbl(words(7)) / area).ToString("0.000")
                    row(7) = (CDbl(words(8)) / area).ToString("0.000")
                    ' Negating a Boolean gives 1 for True and 0 for False, and Not applies after
                    ' the comparison. So a positive words(9) is divided by the area and anything
                    ' else shows 0.000; for example, 30 over an area of 50 gives 0.600, while -4
                    ' gives 0.000.
                    If Not -(CDbl(words(9)) > 0.0) = 0 Then
                        row(8) = (CDbl(words(9)) / area).ToString("0.000")
                    Else
                        row(8) = ("0.000").ToString
                    End If
                    row(9) = area.ToString("0.000")
                Else
                    row(3) = "0.000"
                    row(4) = "0.000"
                    row(5) = "0.000"
                    row(6) = "0.000"
                    row(7) = "0.000"
                    row(8) = "0.000"
                    row(9) = "0.000"
                End If
                ' Each group adds exactly one row, so a land use that occurs twice in a subbasin
                ' yields two rows.
                LanduseOutTable.Rows.Add(row)
                row = Nothing
                LUDict = Nothing
            Loop Until srInFile.EndOfStream

        Catch ex As Exception
            ' Any parse failure, or a final group shorter than numfld lines (ReadLine returns
            ' Nothing and Split throws), ends reading here. Rows already added are kept.
            MessageBox.Show("Error reading Landuse Summary File..." + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)
        End Try

        ' The close sits after the Try, so it runs whether or not reading failed.
        srInFile.Close()
        srInFile = Nothing
    End Sub

    ''' <summary>
    ''' Groups lines exactly as the hydrology reader does. The area, however, comes from lstLUareas
    ''' rather than from the file, so words(3) does not feed any column here.
    ''' </summary>
    Private Sub ReadLanduseCSVWQ()
        Dim del As String = " "
        Dim srInFile As StreamReader = New StreamReader(OutputDir & "Landuse.csv")
        Dim words(2 + numfld) As String

        Dim S As String = String.Empty
        Dim rch_area_acre As Double = 0.0
        Dim numHeaders As Integer = 0
        Dim fact As Double = 0.0054684
        Dim tempDate As Date = Date.Now
        Dim m As Integer = 1
        Dim y As Integer = 2000

        Try
            S = srInFile.ReadLine
            Dim Headers() As String = S.Split(New Char() {","c})
            numHeaders = Headers.Length
            Headers = Nothing

            Do
                For lu As Integer = 1 To numfld
                    S = srInFile.ReadLine
                    Dim ss() As String = S.Split(New Char() {","c})
                    Select Case LanduseOut
                        Case 1 'avg annual
                            lblGrid = "Landuse Load Summary (Avg Annual, lb/yr)"
                            words(0) = ss(0)
                            words(1) = ss(1)
                            words(2) = "Annual"
                            words(2 + lu) = ss(3)
                        Case 2 'yearly
                            lblGrid = "Landuse Load Summary (Yearly, lb/yr)"
                            words(0) = ss(0)
                            words(1) = ss(1)
                            words(2) = CDate(ss(3)).Year.ToString
                            words(2 + lu) = ss(4)
                        Case 3 'monthly
                            lblGrid = "Landuse Load Summary (Monthly, lb/mon)"
                            words(0) = ss(0)
                            words(1) = ss(1)
                            tempDate = ss(3)
                            m = tempDate.Month
                            y = tempDate.Year
                            words(2) = smonth(m - 1) + y.ToString
                            words(2 + lu) = ss(4)
                    End Select
                    ss = Nothing
                Next

                '### note when aggregating summaries we need to aggregate the areas since each landuse is pervious and impervious, 
                'we need to aggregate any occurrence of the same landuse
                Dim row As DataRow
                row = LanduseOutTable.NewRow
                Dim luname As String = String.Empty
                Dim area As Double = 0.0
                Dim LUDict As New Dictionary(Of Integer, Single)
                Dim sub_id As Integer = words(0)
                Dim imlink As Integer = words(1)


                dictLUmap.TryGetValue(imlink, luname)
                ' The subbasin text is looked up in lstBasins to find its area dictionary. An id
                ' not in that list gives index -1, which throws and ends reading in the catch. A
                ' land use missing from the dictionary leaves the area at 0.
                LUDict = lstLUareas(lstBasins.IndexOf(words(0)))
                LUDict.TryGetValue(imlink, area)

                row(0) = sub_id.ToString
                row(1) = If(luname, String.Empty)
                row(2) = words(2).ToString
                ' In mode 1, words(4) to words(7) are divided by the area into runoff through
                ' total outflow, and words(8) is skipped. Sediment comes from words(9), then BOD5,
                ' TN and TP take four fields each from words(10) to words(21).
                Select Case LanduseOut
                    Case 1
                        If area > 0.0 Then
                            ' Multiplying by 1.0 passes each load through unchanged, only
                            ' formatted to three decimals.
                            fact = 1.0
                            row(3) = (CDbl(words(4)) / area).ToString("0.000")
                            row(4) = (CDbl(words(5)) / area).ToString("0.000")
                            row(5) = (CDbl(words(6)) / area).ToString("0.000")
                            row(6) = (CDbl(words(7)) / area).ToString("0.000")
                            row(7) = (CDbl(words(9)) * fact).ToString("0.000")
                            row(8) = (CDbl(words(10)) * fact).ToString("0.000")
                            row(9) = (CDbl(words(11)) * fact).ToString("0.000")
                            row(10) = (CDbl(words(12)) * fact).ToString("0.000")
                            row(11) = (CDbl(words(13)) * fact).ToString("0.000")
                            row(12) = (CDbl(words(14)) * fact).ToString("0.000")
                            row(13) = (CDbl(words(15)) * fact).ToString("0.000")
                            row(14) = (CDbl(words(16)) * fact).ToString("0.000")
                            row(15) = (CDbl(words(17)) * fact).ToString("0.000")
                            row(16) = (CDbl(words(18)) * fact).ToString("0.000")
                            row(17) = (CDbl(words(19)) * fact).ToString("0.000")
                            row(18) = (CDbl(words(20)) * fact).ToString("0.000")
                            row(19) = (CDbl(words(21)) * fact).ToString("0.000")
                            row(20) = area.ToString("0.000")
                        Else
                            ' When the area is not positive, all 18 value columns from 3 to 20 are
                            ' zeroed.
                            For i As Integer = 3 To 20
                                row(i) = "0.000"
                            Next
                        End If
                    ' In modes 2 and 3, sediment, BOD5, TN and TP come from words(9) to words(12),
                    ' and the area goes to column 11.
                    Case 2, 3
                        If area > 0.0 Then
                            fact = 1.0
                            row(3) = (CDbl(words(4)) / area).ToString("0.000")
                            row(4) = (CDbl(words(5)) / area).ToString("0.000")
                            row(5) = (CDbl(words(6)) / area).ToString("0.000")
                            row(6) = (CDbl(words(7)) / area).ToString("0.000")
                            row(7) = (CDbl(words(9)) * fact).ToString("0.000")
                            row(8) = (CDbl(words(10)) * fact).ToString("0.000")
                            row(9) = (CDbl(words(11)) * fact).ToString("0.000")
                            row(10) = (CDbl(words(12)) * fact).ToString("0.000")
                            row(11) = (area).ToString("0.000")
                        Else
                            For i As Integer = 3 To 11
                                row(i) = "0.000"
                            Next
                        End If

                End Select
                LanduseOutTable.Rows.Add(row)
                row = Nothing
                LUDict = Nothing
            Loop Until srInFile.EndOfStream

        Catch ex As Exception
            ' As in the hydrology reader, rows added before a failure remain in the table.
            MessageBox.Show("Error reading Landuse Summary File..." + vbCrLf + ex.Message + vbCrLf + ex.StackTrace)
        End Try

        srInFile.Close()
        srInFile = Nothing
    End Sub

    Public ReadOnly Property LanduseSum() As DataTable
        Get
            ' Filled during construction; the same table object is returned each time, so a
            ' caller's edits persist.
            Return LanduseOutTable
        End Get
    End Property

    Public ReadOnly Property Gridlabel() As String
        Get
            ' Caption matching the mode, taken from the last CSV line read.
            Return lblGrid
        End Get
    End Property


End Class
