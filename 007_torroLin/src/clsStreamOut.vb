Imports System.IO
Friend Class clsStreamOut
#Region "Declarations"

    ''' <summary>
    ''' Period selector: 1 is an annual average with the value in column 3. 2 (yearly) and 3
    ''' (monthly) take the date from column 3 and the value from column 4. Any other value matches
    ''' no case, so q is never filled.
    ''' </summary>
    Private StreamOut As Integer
    Private StreamOutTable As DataTable
    Private OutputDir As String
    Private BegDate As DateTime
    Private EndDate As DateTime
    ''' <summary>
    ''' Lines per record block in Stream.csv: the label lines counted under "TT Label" in
    ''' Stream.out, plus 24. Every reader reads this many lines per row.
    ''' </summary>
    Private numfld As Integer
    ''' <summary>
    ''' 0 builds the hydrology table and 1 the water-quality one; any other value leaves
    ''' StreamOutTable as Nothing.
    ''' </summary>
    Private sType As Integer = 0
    ''' <summary>
    ''' Caption set only by the water-quality readers, so it stays empty for a hydrology summary.
    ''' </summary>
    Private lblGrid As String = String.Empty
    Private smonth As New List(Of String)(New String() {"Jan-", "Feb-", "Mar-", "Apr-", "May-", "Jun-", _
                                                            "Jul-", "Aug-", "Sep-", "Oct-", "Nov-", "Dec-"})

    ''' <summary>
    ''' Days per month, used as the load divisor for monthly output; February is always 28, leap
    ''' years included.
    ''' </summary>
    Private sday As New List(Of Integer)(New Integer() {31, 28, 31, 30, 31, 30, _
                                                           31, 31, 30, 31, 30, 31})
    ''' <summary>
    ''' Chooses both which columns the tables get and which q indices fill them, so the table
    ''' builder and the reader see the same value.
    ''' </summary>
    Private WithPS As Boolean
    Private DOModule As Integer
#End Region

    ''' <summary>
    ''' All reading happens here, in a fixed order. The header must come first because numfld sets
    ''' both the q array size and the block length in every reader. A missing Stream.out or
    ''' Stream.csv makes the StreamReader constructor throw outside the readers' Try blocks, so the
    ''' exception reaches whoever calls New.
    ''' </summary>
    Sub New(ByVal _isWithPS As Boolean, ByVal _stype As Integer, ByVal _outDir As String, ByVal _rchOut As Integer, ByVal _DOmodule As Integer)

        StreamOut = _rchOut
        DOModule = _DOmodule
        OutputDir = _outDir
        WithPS = _isWithPS
        sType = _stype
        ReadStreamOutHeader()
        If sType = 0 Then
            CreateSummaryHydTable()
            ReadStreamCSVHyd()
        ElseIf sType = 1 Then
            CreateSummaryWQTable()
            If WithPS = True Then
                ReadStreamCSVWQ_PS()
            Else 'no PS
                ReadStreamCSVWQ_NOPS()
            End If
        End If


        System.Diagnostics.Debug.WriteLine("With PS " & WithPS.ToString)
    End Sub
#Region "HydOut Methods"

    ''' <summary>
    ''' Hydrology layout: six columns without PS and eight with it. All are typed String because
    ''' values are stored already formatted.
    ''' </summary>
    Private Sub CreateSummaryHydTable()
        StreamOutTable = New DataTable
        StreamOutTable.Columns.Add("Reach", GetType(System.String))
        StreamOutTable.Columns.Add("Period", GetType(System.String))
        StreamOutTable.Columns.Add("U/S Inflow, cfs", GetType(System.String))
        StreamOutTable.Columns.Add("Basin Inflow, cfs", GetType(System.String))
        If WithPS = True Then
            StreamOutTable.Columns.Add("PS Inflow, cfs", GetType(System.String))
            StreamOutTable.Columns.Add("Withdrawals, cfs", GetType(System.String))
        End If
        StreamOutTable.Columns.Add("Total Inflow, cfs", GetType(System.String))
        StreamOutTable.Columns.Add("Outflow, cfs", GetType(System.String))

    End Sub
    ''' <summary>
    ''' Must run before any reader, since numfld is its only result; the reader is closed in Finally
    ''' even when parsing fails.
    ''' </summary>
    Private Sub ReadStreamOutHeader()
        ' OutputDir is joined with no separator, so it must already end with one.
        Dim rdr As StreamReader = New StreamReader(OutputDir & "Stream.out")
        Dim str As String = String.Empty
        Dim numFlds As Integer = 0
        Try
            Do
                str = rdr.ReadLine
                ' The outer loop reads only while data remains, so str is never Nothing here. The
                ' line that ends an inner section is consumed there and is not itself tested for
                ' "TT Label".
                If str.Contains("TT Label") Then
                    Do
                        ' Only lines after "TT Label" are counted, up to the first line with no
                        ' space, and a second "TT Label" section adds to the same count. A
                        ' section that runs to end of file ends the count there.
                        str = rdr.ReadLine
                        If str Is Nothing Then Exit Do
                        ' Splitting on a single space gives more than one piece whenever the line
                        ' holds any space at all, so even a line with only a leading space is
                        ' counted.
                        Dim h() As String = str.Split(" ")
                        If h.Length = 1 Then
                            Exit Do
                        Else
                            numFlds += 1
                        End If
                    Loop
                End If
            Loop While Not rdr.EndOfStream
            ' Example: 70 label lines give numfld 94. If an error is caught before this line,
            ' numfld stays 0. The readers then read no lines, and the first row fails on the empty
            ' q(0).
            numfld = numFlds + 24
            Debug.WriteLine("Numflds=" & numfld.ToString)
        Catch ex As Exception
            MessageBox.Show("Error reading Stream Summary Header File..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            rdr.Close()
            rdr = Nothing
        End Try

    End Sub
#Region "HydReadMethods"
    ''' <summary>
    ''' Builds one flow row per block of numfld lines in Stream.csv.
    ''' </summary>
    Private Sub ReadStreamCSVHyd()

        Dim DS As Boolean = True
        Dim dem As String = " "
        Dim rdr As New StreamReader(OutputDir & "Stream.csv")
        ' Upper bound is numfld+2: q(0) holds the reach, q(1) the period label, and q(1+i) the
        ' value from the i-th line of the block, so q(k) holds line k-1.
        Dim q(1 + numfld + 1) As String
        Dim tstr As String = String.Empty
        Dim sum As Double = 0
        Dim idx As Integer = 0

        ' Seconds in a 365.25-day year; for example, a value of 63,115,200 divides to "2.000".
        Dim div As Double = (365.25 * 24 * 3600)

        Try
            ' The first line is treated as a header and skipped before the blocks start.
            tstr = rdr.ReadLine
            Dim hh() As String = tstr.Split(",")
            idx = hh.Length
            hh = Nothing

            Do
                ' Each pass reads exactly numfld lines, and reach and period are rewritten from
                ' every line, so the block's last line decides them. A block cut short at end of
                ' file makes ReadLine return Nothing; Split then throws into the Catch, and rows
                ' already added are kept.
                For i As Integer = 1 To numfld
                    tstr = rdr.ReadLine
                    Dim t() As String = tstr.Split(",")
                    Select Case StreamOut
                        Case 1
                            q(0) = t(0)
                            q(1) = "Annual"
                            q(1 + i) = t(3)
                        Case 2
                            q(0) = t(0)
                            ' CType parses the date text by current-culture rules, so the file's
                            ' date format must suit the machine's culture.
                            q(1) = CType(t(3), Date).Year.ToString
                            q(1 + i) = t(4)
                        Case 3
                            q(0) = t(0)
                            Dim tdat As DateTime = CType(t(3), Date)
                            Dim m As Integer = tdat.Month
                            Dim y As Integer = tdat.Year
                            ' Month label such as "Mar-2005", built from smonth indexed by month
                            ' minus one.
                            q(1) = smonth(m - 1) & y.ToString
                            q(1 + i) = t(4)

                    End Select
                    t = Nothing
                Next

                ' DS is always True, so the two cases cover both values of WithPS. The q strings
                ' are converted to Double implicitly for the division.
                Select Case WithPS
                    Case False
                        Dim row As DataRow = StreamOutTable.NewRow
                        row(0) = q(0).ToString
                        row(1) = q(1).ToString
                        row(2) = (q(2) / div).ToString("0.000")
                        row(3) = (q(3) / div).ToString("0.000")
                        row(4) = (q(6) / div).ToString("0.000")
                        row(5) = (q(7) / div).ToString("0.000")
                        StreamOutTable.Rows.Add(row)
                        row = Nothing
                    Case DS
                        Dim row As DataRow
                        row = StreamOutTable.NewRow
                        row(0) = q(0).ToString
                        row(1) = q(1).ToString
                        row(2) = (q(2) / div).ToString("0.000")
                        row(3) = (q(3) / div).ToString("0.000")
                        row(4) = (q(6) / div).ToString("0.000")
                        row(5) = (q(7) / div).ToString("0.000")
                        row(6) = (q(9) / div).ToString("0.000")
                        row(7) = (q(10) / div).ToString("0.000")
                        StreamOutTable.Rows.Add(row)
                        row = Nothing
                End Select

            Loop While Not rdr.EndOfStream
        Catch ex As Exception
            MessageBox.Show("Error reading Stream Summary File..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        ' The close sits after the Try and is still reached, because every exception inside it is
        ' caught.
        rdr.Close()
        rdr = Nothing

    End Sub
#End Region
#End Region
    ''' <summary>
    ''' Water-quality layout: 24 columns without PS and 30 with it. Each WQ reader writes exactly
    ''' indices 0 to 23 or 0 to 29, so adding a column here means changing the matching reader too.
    ''' </summary>
    Private Sub CreateSummaryWQTable()
        StreamOutTable = New DataTable
        StreamOutTable.Columns.Add("Reach", GetType(System.String))
        StreamOutTable.Columns.Add("Period", GetType(System.String))
        StreamOutTable.Columns.Add("U/S Inflow, cfs", GetType(System.String))
        StreamOutTable.Columns.Add("Basin Inflow, cfs", GetType(System.String))
        If WithPS = True Then
            StreamOutTable.Columns.Add("PS Inflow, cfs", GetType(System.String))
            StreamOutTable.Columns.Add("Withdrawals, cfs", GetType(System.String))
        End If
        StreamOutTable.Columns.Add("Total Inflow, cfs", GetType(System.String))
        StreamOutTable.Columns.Add("Outflow, cfs", GetType(System.String))
        StreamOutTable.Columns.Add("U/S Sediment", GetType(System.String))
        StreamOutTable.Columns.Add("Basin Sediment", GetType(System.String))
        If WithPS = True Then
            StreamOutTable.Columns.Add("PS sediment", GetType(System.String))
        End If
        StreamOutTable.Columns.Add("Total Sediment", GetType(System.String))
        StreamOutTable.Columns.Add("U/S BOD5", GetType(System.String))
        StreamOutTable.Columns.Add("Basin BOD5", GetType(System.String))
        If WithPS = True Then
            StreamOutTable.Columns.Add("PS BOD5", GetType(System.String))
        End If
        StreamOutTable.Columns.Add("Atm BOD5", GetType(System.String))
        StreamOutTable.Columns.Add("Inflow BOD5", GetType(System.String))
        StreamOutTable.Columns.Add("Outflow BOD5", GetType(System.String))
        StreamOutTable.Columns.Add("U/S TN", GetType(System.String))
        StreamOutTable.Columns.Add("Basin TN", GetType(System.String))
        If WithPS = True Then
            StreamOutTable.Columns.Add("PS TN", GetType(System.String))
        End If
        StreamOutTable.Columns.Add("Atm TN", GetType(System.String))
        StreamOutTable.Columns.Add("Inflow TN", GetType(System.String))
        StreamOutTable.Columns.Add("Outflow TN", GetType(System.String))
        StreamOutTable.Columns.Add("U/S TP", GetType(System.String))
        StreamOutTable.Columns.Add("Basin TP", GetType(System.String))
        If WithPS = True Then
            StreamOutTable.Columns.Add("PS TP", GetType(System.String))
        End If
        StreamOutTable.Columns.Add("Atm TP", GetType(System.String))
        StreamOutTable.Columns.Add("Inflow TP", GetType(System.String))
        StreamOutTable.Columns.Add("Outflow TP", GetType(System.String))

    End Sub
#Region "WQReadMethods"
    ''' <summary>
    ''' Reads the same block layout as the hydrology reader but fills the 30-column PS table: flows
    ''' are divided by div and loads by DayDiv.
    ''' </summary>
    Private Sub ReadStreamCSVWQ_PS()

        Dim dem As String = " "
        Dim rdr As New StreamReader(OutputDir & "Stream.csv")
        ' The highest index read below is q(95), the 94th line of a block. If numfld is below 93,
        ' q is too short and the index throws into the Catch.
        Dim q(1 + numfld + 1) As String
        Dim tstr As String = String.Empty
        Dim sum As Double = 0
        Dim idx As Integer = 0

        ' Seconds in a 365.25-day year, 31,557,600. The same value is kept for every period, monthly
        ' included.
        Dim div As Double = (365.25 * 24 * 3600)
        ' Load divisor: 365.25 days for annual and yearly output, or the month's days from sday
        ' for monthly output.
        Dim DayDiv As Double = 365.25
        Try
            tstr = rdr.ReadLine
            Dim hh() As String = tstr.Split(",")
            idx = hh.Length
            hh = Nothing

            Do
                For i As Integer = 1 To numfld
                    tstr = rdr.ReadLine
                    Dim t() As String = tstr.Split(",")
                    Select Case StreamOut
                        Case 1
                            ' The caption is reassigned on every line, so Gridlabel returns the
                            ' one set by the last branch taken.
                            lblGrid = "Stream Load Summary (Avg Annual, WQ in lb/d, Sediment in tons/d)"
                            q(0) = t(0)
                            q(1) = "Annual"
                            q(1 + i) = t(3)
                            div = (365.25 * 24 * 3600)
                            DayDiv = 365.25
                        Case 2
                            lblGrid = "Stream Load Summary (Yearly, WQ in lbs/d, Sediment in tons/d)"
                            q(0) = t(0)
                            q(1) = CType(t(3), Date).Year.ToString
                            q(1 + i) = t(4)

                            div = (365.25 * 24 * 3600)
                            DayDiv = 365.25
                        Case 3
                            lblGrid = "Stream Load Summary (Monthly, WQ in lbs/d, Sediment in tons/d)"
                            q(0) = t(0)
                            Dim tdat As DateTime = CType(t(3), Date)
                            Dim m As Integer = tdat.Month
                            Dim y As Integer = tdat.Year
                            q(1) = smonth(m - 1) & y.ToString
                            q(1 + i) = t(4)
                            div = (365.25 * 24 * 3600)
                            ' Example: a March block gives DayDiv 31, so a load value of 310 is
                            ' shown as "10.000".
                            DayDiv = sday(m - 1)
                    End Select
                    t = Nothing
                Next

                Dim row As DataRow
                row = StreamOutTable.NewRow
                row(0) = q(0).ToString
                row(1) = q(1).ToString
                ' These flows use the same q indices as the hydrology PS row. Columns 8 onward are
                ' loads divided by DayDiv, in groups of sediment, BOD5, TN and TP.
                row(2) = (q(2) / div).ToString("0.000")
                row(3) = (q(3) / div).ToString("0.000")
                row(4) = (q(6) / div).ToString("0.000")
                row(5) = (q(7) / div).ToString("0.000")
                row(6) = (q(9) / div).ToString("0.000")
                row(7) = (q(10) / div).ToString("0.000")
                row(8) = (q(22) / DayDiv).ToString("0.000")
                row(9) = (q(23) / DayDiv).ToString("0.000")
                row(10) = (q(26) / DayDiv).ToString("0.000")
                row(11) = (q(29) / DayDiv).ToString("0.000")
                row(12) = (q(58) / DayDiv).ToString("0.000")
                row(13) = (q(59) / DayDiv).ToString("0.000")
                row(14) = (q(62) / DayDiv).ToString("0.000")
                row(15) = (q(65) / DayDiv).ToString("0.000")
                row(16) = (q(66) / DayDiv).ToString("0.000")
                row(17) = (q(69) / DayDiv).ToString("0.000")
                row(18) = (q(71) / DayDiv).ToString("0.000")
                row(19) = (q(72) / DayDiv).ToString("0.000")
                row(20) = (q(75) / DayDiv).ToString("0.000")
                row(21) = (q(78) / DayDiv).ToString("0.000")
                row(22) = (q(79) / DayDiv).ToString("0.000")
                row(23) = (q(82) / DayDiv).ToString("0.000")
                row(24) = (q(84) / DayDiv).ToString("0.000")
                row(25) = (q(85) / DayDiv).ToString("0.000")
                row(26) = (q(88) / DayDiv).ToString("0.000")
                row(27) = (q(91) / DayDiv).ToString("0.000")
                row(28) = (q(92) / DayDiv).ToString("0.000")
                row(29) = (q(95) / DayDiv).ToString("0.000")
                StreamOutTable.Rows.Add(row)
                row = Nothing

            Loop While Not rdr.EndOfStream
        Catch ex As Exception
            MessageBox.Show("Error reading Stream Summary File..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        rdr.Close()
        rdr = Nothing

    End Sub
    ''' <summary>
    ''' The no-PS counterpart of ReadStreamCSVWQ_PS, filling the 24-column table from the same block
    ''' layout.
    ''' </summary>
    Private Sub ReadStreamCSVWQ_NOPS()

        Dim dem As String = " "
        Dim rdr As New StreamReader(OutputDir & "Stream.csv")
        ' The highest index read below is q(71), so numfld must be at least 69 for the array to
        ' reach it.
        Dim q(1 + numfld + 1) As String
        Dim tstr As String = String.Empty
        Dim sum As Double = 0
        Dim idx As Integer = 0

        Dim div As Double = (365.25 * 24 * 3600)
        Dim DayDiv As Double = 365.25
        Try
            tstr = rdr.ReadLine
            Dim hh() As String = tstr.Split(",")
            idx = hh.Length
            hh = Nothing

            Do
                For i As Integer = 1 To numfld
                    tstr = rdr.ReadLine
                    Dim t() As String = tstr.Split(",")
                    Select Case StreamOut
                        Case 1
                            lblGrid = "Stream Load Summary (Avg Annual, WQ in lb/d, Sediment in tons/d)"
                            q(0) = t(0)
                            q(1) = "Annual"
                            q(1 + i) = t(3)
                            div = (365.25 * 24 * 3600)
                            DayDiv = 365.25
                        Case 2
                            lblGrid = "Stream Load Summary (Yearly, WQ in lbs/d, Sediment in tons/d)"
                            q(0) = t(0)
                            q(1) = CType(t(3), Date).Year.ToString
                            q(1 + i) = t(4)

                            div = (365.25 * 24 * 3600)
                            DayDiv = 365.25
                        Case 3
                            lblGrid = "Stream Load Summary (Monthly, WQ in lbs/d, Sediment in tons/d)"
                            q(0) = t(0)
                            Dim tdat As DateTime = CType(t(3), Date)
                            Dim m As Integer = tdat.Month
                            Dim y As Integer = tdat.Year
                            q(1) = smonth(m - 1) & y.ToString
                            q(1 + i) = t(4)
                            div = (365.25 * 24 * 3600)
                            DayDiv = sday(m - 1)
                    End Select
                    t = Nothing
                Next

                Dim row As DataRow
                row = StreamOutTable.NewRow
                row(0) = q(0).ToString
                row(1) = q(1).ToString
                ' There are only four flow columns here. From row(6) on, each value is a load
                ' divided by DayDiv, read from a different set of q indices than the PS reader
                ' uses.
                row(2) = (q(2) / div).ToString("0.000")
                row(3) = (q(3) / div).ToString("0.000")
                row(4) = (q(6) / div).ToString("0.000")
                row(5) = (q(7) / div).ToString("0.000")
                row(6) = (q(16) / DayDiv).ToString("0.000")
                row(7) = (q(17) / DayDiv).ToString("0.000")
                row(8) = (q(20) / DayDiv).ToString("0.000")
                row(9) = (q(43) / DayDiv).ToString("0.000")
                row(10) = (q(44) / DayDiv).ToString("0.000")
                row(11) = (q(47) / DayDiv).ToString("0.000")
                row(12) = (q(48) / DayDiv).ToString("0.000")
                row(13) = (q(51) / DayDiv).ToString("0.000")
                row(14) = (q(53) / DayDiv).ToString("0.000")
                row(15) = (q(54) / DayDiv).ToString("0.000")
                row(16) = (q(57) / DayDiv).ToString("0.000")
                row(17) = (q(58) / DayDiv).ToString("0.000")
                row(18) = (q(61) / DayDiv).ToString("0.000")
                row(19) = (q(63) / DayDiv).ToString("0.000")
                row(20) = (q(64) / DayDiv).ToString("0.000")
                row(21) = (q(67) / DayDiv).ToString("0.000")
                row(22) = (q(68) / DayDiv).ToString("0.000")
                row(23) = (q(71) / DayDiv).ToString("0.000")
                StreamOutTable.Rows.Add(row)
                row = Nothing
            Loop While Not rdr.EndOfStream
        Catch ex As Exception
            MessageBox.Show("Error reading Stream Summary File..." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

        rdr.Close()
        rdr = Nothing

    End Sub
#End Region

#Region "StreamProperty"
    ''' <summary>
    ''' Returns the table filled in the constructor, or Nothing when sType was neither 0 nor 1.
    ''' Callers get the same instance, so changes they make show up in later reads.
    ''' </summary>
    Public ReadOnly Property StreamSum() As DataTable
        Get
            Return StreamOutTable
        End Get
    End Property
    ''' <summary>
    ''' Empty for hydrology output, since only the WQ readers set it.
    ''' </summary>
    Public ReadOnly Property Gridlabel() As String
        Get
            Return lblGrid
        End Get
    End Property
#End Region
End Class
