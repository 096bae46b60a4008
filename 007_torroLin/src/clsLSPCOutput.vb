''' <summary>
''' Reads a tab-separated LSPC model output file and turns one day's values per data row into
''' in-memory results. Each of the four constructors picks one reader and runs it at once: daily
''' outflow only, nine averaged hydrology values, water-quality rows with monthly averages, or
''' water-quality rows alone. Every reader follows the same path. It skips 14 header lines, scans
''' label lines up to a date/time marker line, then parses data rows whose dates fall inside the
''' window read from fCalib. The results are exposed through the read-only properties at the end.
''' Three of the readers also narrow LSPCBegDate and LSPCEndDate to the first and last dates they
''' actually kept.
''' </summary>
Friend Class clsLSPCOutput

    ''' <summary>
    ''' Only the first value seen for each date is stored. Its first and last keys later replace
    ''' LSPCBegDate and LSPCEndDate.
    ''' </summary>
    Friend dlyQ As SortedDictionary(Of Date, String) '--collection of daily Q values from acc file
    Friend dlyWQ As SortedDictionary(Of Date, clsLSPCWQ)
    Friend LSPCOutFile As String
    ''' <summary>
    ''' This is late-bound, so the readers look up LSPCBegDate and LSPCEndDate by name on whatever
    ''' object is passed. A missing member only shows up at run time.
    ''' </summary>
    Private fCalib As Object
    Private ListHydroVars As List(Of String)
    ''' <summary>
    ''' These start as the requested window copied from fCalib. The flow and water-quality readers
    ''' then narrow them to the dates actually kept, while the all-hydrology reader leaves the
    ''' fCalib values.
    ''' </summary>
    Friend LSPCBegDate As Date
    Friend LSPCEndDate As Date
    ''' <summary>
    ''' The water-quality constructors replace this with the caller's DataTable, so rows added here
    ''' show up in the caller's table and through DailyWQData.
    ''' </summary>
    Private tblLSPCOut As New DataTable
    Private tblAnnLSPCOut As New DataTable
    Private tblMonLSPCOut As New DataTable

    ''' <summary>
    ''' Fills only dlyQ with daily outflow. The reader's Boolean result is not kept, so a failed
    ''' read leaves whatever was parsed before the error.
    ''' </summary>
    Friend Sub New(ByVal _LSPCOutFile As String, ByRef _fCalib As Object)
        LSPCOutFile = _LSPCOutFile
        fCalib = _fCalib
        ReadHydroLSPCOutFile()
    End Sub

    ''' <summary>
    ''' The same list object is stored as ListHydroVars and later cleared and refilled by the
    ''' reader. The caller's own list therefore ends up holding the nine averaged values.
    ''' </summary>
    Friend Sub New(ByVal _LSPCOutFile As String, ByRef _aList As List(Of String), ByRef _fCalib As Object)
        'Used for delineating hydro variables for the analyzer
        LSPCOutFile = _LSPCOutFile
        fCalib = _fCalib
        ListHydroVars = _aList
        ReadLSPCOutFileAllHydro(_aList)
    End Sub

    ''' <summary>
    ''' The daily and monthly tables must already have the column names that ReadWQLSPCOutFile
    ''' writes. Rows are appended without clearing what is there.
    ''' </summary>
    Friend Sub New(ByVal _LSPCOutFile As String, ByRef _fCalib As Object, _
                   ByRef _atable As DataTable, ByRef _montable As DataTable, _
                   ByRef _anntable As DataTable)
        'Used for WQ with a CalVars_02 file

        LSPCOutFile = _LSPCOutFile
        fCalib = _fCalib
        tblLSPCOut = _atable
        tblAnnLSPCOut = _anntable
        tblMonLSPCOut = _montable
        ReadWQLSPCOutFile()
    End Sub

    ''' <summary>
    ''' Only the daily table is filled here. Its rows are cleared first, so the table holds just
    ''' this file's in-range rows.
    ''' </summary>
    Friend Sub New(ByVal _LSPCOutFile As String, ByRef _atable As DataTable, ByRef _fCalib As Object)
        'Used to process WQ with a CalWQVars file
        LSPCOutFile = _LSPCOutFile
        fCalib = _fCalib
        tblLSPCOut = _atable
        ReadCompWQLSPCOutFile()
    End Sub

    ''' <summary>
    ''' Builds dlyQ and one daily row per in-range data line, and writes one monthly-average row per
    ''' calendar month, all in a single pass. Returns True on success. On any exception inside the
    ''' Try it shows a message box and returns False.
    ''' </summary>
    Friend Function ReadWQLSPCOutFile() As Boolean
        dlyQ = New SortedDictionary(Of Date, String)
        Dim delimStr As String = " "
        ' Opening the file and reading fCalib happen before the Try, so a missing file or member
        ' raises straight to the caller with no message box.
        Dim sr As New IO.StreamReader(LSPCOutFile)
        LSPCBegDate = fCalib.LSPCBegDate
        LSPCEndDate = fCalib.LSPCEndDate

        ' These record where each label line appears in the header, but the values below are read
        ' from fixed split indices, not from these positions.
        Dim LSPCcols(10) As Integer ' 1-Q, 2-SSEDOUT, 3-PoQual1, 4 - PoQual2, 5 - PoQual3, 6 - Conc1, 7 - conc2, 8 - conc3, 9 - DO , 10 - Temp 
        Dim strline As String = ""
        Dim lnex As Integer
        Try
            'strip off header
            For k As Int16 = 1 To 14
                sr.ReadLine()
            Next
            lnex = 0
            ' The ElseIf chain gives each line to the first label it contains. The marker line
            ' ends the scan and one more line is discarded. If the marker never appears, the loop
            ' stops at end of file, the data loop's ReadLine returns Nothing, and the Split throws
            ' into the Catch.
            Do
                strline = sr.ReadLine()
                lnex = lnex + 1
                'look for columns of interest
                If strline.Contains("total rate of outflow from RCHRES (cfs)") Then 'column 22
                    LSPCcols(0) = lnex ' column 22
                ElseIf strline.Contains("total suspended solid concentration in outflow from the RCHRES (mg/l)") Then 'column 35
                    LSPCcols(1) = lnex 'column 35
                ElseIf strline.Contains("POQUAL1") Then 'column 57
                    LSPCcols(2) = lnex
                ElseIf strline.Contains("POQUAL2") Then 'column 59
                    LSPCcols(3) = lnex
                ElseIf strline.Contains("POQUAL3") Then 'column 61
                    LSPCcols(4) = lnex
                ElseIf strline.Contains("CONC1") Then 'column 40
                    LSPCcols(5) = lnex
                ElseIf strline.Contains("CONC2") Then 'column 42
                    LSPCcols(6) = lnex
                ElseIf strline.Contains("CONC3") Then 'column 44
                    LSPCcols(7) = lnex
                ElseIf strline.Contains("dissolved oxygen instream concentration") Then 'Column 75
                    LSPCcols(8) = lnex
                ElseIf strline.Contains("TEMP     reach temperature") Then 'column 79
                    LSPCcols(9) = lnex
                ElseIf strline.Contains("Date/time     Values") Then
                    sr.ReadLine()
                    Exit Do
                End If
            Loop Until sr.EndOfStream
            'my data table
            Dim bFirst As Boolean = True
            Dim tempMo As Integer
            Dim tempYr As Integer
            Dim tempMo2 As Integer
            Dim valArr(10) As Double
            Dim cntr As Integer
            Do
                strline = sr.ReadLine()
                ' Splits on tabs into at most 34 pieces, with empty pieces dropped so runs of tabs
                ' count as one. Indices 1 to 3 are year, month and day. Index 33, the last piece,
                ' carries any remainder of the line.
                Dim StrSplit = strline.Split(vbTab.ToCharArray, 34, StringSplitOptions.RemoveEmptyEntries)
                Dim newdatestr As String = StrSplit(1) & "/" & StrSplit(2) & "/" & StrSplit(3)
                Dim newdate As New Date(Convert.ToInt32(StrSplit(1)), _
                                        Convert.ToInt32(StrSplit(2)), _
                                        Convert.ToInt32(StrSplit(3)))
                ' Forms a year-month key, for example 2005 and 3 give 200503. A change in either
                ' year or month starts a new monthly group, so December 2005 to January 2006 still
                ' splits.
                Dim yrmoint As Integer = (StrSplit(1) * 100) + StrSplit(2)
                Dim yrint As Integer = StrSplit(1)
                Dim moint As Integer = StrSplit(2)

                ' These are taken from the very first data line even if it is outside the window.
                ' The cntr = 0 test below makes the first in-range row accumulate anyway and reset
                ' tempMo.
                If bFirst Then
                    tempMo = yrmoint
                    tempYr = yrint
                    tempMo2 = moint
                    For i As Integer = 0 To valArr.Count - 1
                        valArr(i) = 0.0
                    Next
                    cntr = 0
                    bFirst = False
                End If
                ' The window is inclusive at both ends. Rows outside it affect neither table nor
                ' any monthly sum.
                If newdate >= LSPCBegDate AndAlso newdate <= LSPCEndDate Then
                    ' A repeated date keeps its first flow string, formatted to two decimals. The
                    ' repeated row is still added to the daily table and the monthly sums.
                    If Not dlyQ.ContainsKey(newdate) Then
                        Dim tnum As Integer = LSPCcols(0) + 5
                        Dim stringout As String = Convert.ToDouble(StrSplit(14)).ToString("0.00")
                        dlyQ.Add(newdate, stringout)
                        stringout = Nothing
                    End If
                    '---------------------------------------
                    Dim rVol As Double = StrSplit(14) 'cfs val
                    ' Going through a formatted string and back rounds the value, so 12.3467
                    ' becomes "12.35" and then 12.35. The quality values below use three decimals
                    ' and TEMP uses one.
                    rVol = (Convert.ToDouble(rVol).ToString("0.00"))

                    Dim SSEDOUT As Double = (StrSplit(19)) 'SSEDOUT col 35 (index = 20)
                    SSEDOUT = (Convert.ToDouble(SSEDOUT).ToString("0.000"))

                    Dim POQUAL1 As Double = (StrSplit(20)) 'Poqual1 col 57 (index = 21)
                    POQUAL1 = (Convert.ToDouble(POQUAL1).ToString("0.000"))

                    Dim POQUAL2 As Double = (StrSplit(21)) 'POQUAL2 col 59 (index = 22)
                    POQUAL2 = (Convert.ToDouble(POQUAL2).ToString("0.000"))

                    Dim POQUAL3 As Double = (StrSplit(22)) 'POQUAL3 col 61 (index = 23)
                    POQUAL3 = (Convert.ToDouble(POQUAL3).ToString("0.000"))

                    Dim CONC1 As Double = (StrSplit(23)) 'CONC1 col 40 (index = 24)
                    CONC1 = (Convert.ToDouble(CONC1).ToString("0.000"))

                    Dim CONC2 As Double = (StrSplit(24)) 'CONC2 col 42 (index = 25)
                    CONC2 = (Convert.ToDouble(CONC2).ToString("0.000"))

                    Dim CONC3 As Double = (StrSplit(25)) 'CONC3 col 44 (index = 26)
                    CONC3 = (Convert.ToDouble(CONC3).ToString("0.000"))

                    ' "0.##" keeps at most two decimals, so 7.456 becomes 7.46 and 7.4 stays 7.4.
                    Dim DOX As Double = CDbl(StrSplit(26)).ToString("0.##")
                    Dim TEMP As Double = (StrSplit(33))
                    TEMP = (Convert.ToDouble(TEMP).ToString("0.0"))

                    ' Each named column must exist in the caller's table, or the indexer throws
                    ' into the Catch.
                    Dim drow As DataRow = tblLSPCOut.NewRow
                    drow("Date") = newdate
                    drow("RO") = rVol
                    drow("SSEDOUT") = SSEDOUT
                    drow("CONC1") = CONC1
                    drow("CONC2") = CONC2
                    drow("CONC3") = CONC3
                    drow("POQUAL1") = POQUAL1
                    drow("POQUAL2") = POQUAL2
                    drow("POQUAL3") = POQUAL3
                    drow("DOX") = DOX
                    drow("TEMP") = TEMP
                    tblLSPCOut.Rows.Add(drow)
                    drow = Nothing

                    'now populate monthly table
                    If yrmoint = tempMo OrElse cntr = 0 Then
                        valArr(0) += rVol
                        valArr(1) += SSEDOUT
                        valArr(2) += POQUAL1
                        valArr(3) += POQUAL2
                        valArr(4) += POQUAL3
                        valArr(5) += CONC1
                        valArr(6) += CONC2
                        valArr(7) += CONC3
                        valArr(8) += DOX
                        valArr(9) += TEMP

                        cntr += 1
                        tempMo = yrmoint
                        tempYr = yrint
                        tempMo2 = moint
                    Else
                        'need to divide sums by cntr and write to monthly table
                        For i As Integer = 0 To valArr.Count - 1
                            valArr(i) /= cntr
                        Next

                        ' The month written here is the previous one, taken from tempYr and
                        ' tempMo2, not the current row.
                        Dim drowMon As DataRow = tblMonLSPCOut.NewRow
                        drowMon("YEAR") = tempYr
                        drowMon("MONTH") = tempMo2
                        drowMon("RO") = valArr(0).ToString("0.00")
                        drowMon("SSEDOUT") = valArr(1).ToString("0.00")
                        drowMon("POQUAL1") = valArr(2).ToString("0.00")
                        drowMon("POQUAL2") = valArr(3).ToString("0.00")
                        drowMon("POQUAL3") = valArr(4).ToString("0.00")
                        drowMon("CONC1") = valArr(5).ToString("0.00")
                        drowMon("CONC2") = valArr(6).ToString("0.00")
                        drowMon("CONC3") = valArr(7).ToString("0.00")
                        drowMon("DOX") = valArr(8).ToString("0.0")
                        drowMon("TEMP") = valArr(9).ToString("0.0")
                        tblMonLSPCOut.Rows.Add(drowMon)
                        drowMon = Nothing

                        'start new averages
                        valArr(0) = rVol
                        valArr(1) = SSEDOUT
                        valArr(2) = POQUAL1
                        valArr(3) = POQUAL2
                        valArr(4) = POQUAL3
                        valArr(5) = CONC1
                        valArr(6) = CONC2
                        valArr(7) = CONC3
                        valArr(8) = DOX
                        valArr(9) = TEMP
                        cntr = 1
                        tempMo = yrmoint
                        tempYr = yrint
                        tempMo2 = moint
                    End If


                    '-----------------------------------------

                    'zero sums and averages
                    SSEDOUT = 0.0
                    POQUAL1 = 0.0
                    POQUAL2 = 0.0
                    POQUAL3 = 0.0
                    CONC1 = 0.0
                    CONC2 = 0.0
                    CONC3 = 0.0
                    DOX = 0.0
                    TEMP = 0.0
                End If
                newdate = Nothing
            Loop Until sr.EndOfStream

            'do last record of monthly data
            For i As Integer = 0 To valArr.Count - 1
                valArr(i) /= cntr
            Next
            Dim drowend As DataRow = tblMonLSPCOut.NewRow
            drowend("YEAR") = tempYr
            drowend("MONTH") = tempMo2
            drowend("RO") = valArr(0).ToString("0.00")
            drowend("SSEDOUT") = valArr(1).ToString("0.00")
            drowend("POQUAL1") = valArr(2).ToString("0.00")
            drowend("POQUAL2") = valArr(3).ToString("0.00")
            drowend("POQUAL3") = valArr(4).ToString("0.00")
            drowend("CONC1") = valArr(5).ToString("0.00")
            drowend("CONC2") = valArr(6).ToString("0.00")
            drowend("CONC3") = valArr(7).ToString("0.00")
            drowend("DOX") = valArr(8).ToString("0.0")
            drowend("TEMP") = valArr(9).ToString("0.0")
            tblMonLSPCOut.Rows.Add(drowend)
            drowend = Nothing

            ' Narrows the window to the dates present. For example, a request starting 2000-01-01
            ' against a file whose first in-range day is 2001-10-01 sets LSPCBegDate to
            ' 2001-10-01.
            Dim dlyBegDateKV As KeyValuePair(Of Date, String) = dlyQ.First
            Dim dlyEndDateKV As KeyValuePair(Of Date, String) = dlyQ.Last
            LSPCBegDate = dlyBegDateKV.Key
            LSPCEndDate = dlyEndDateKV.Key

            Return True
        Catch ex As Exception
            MessageBox.Show("Error reading LSPC outputfilev..." & vbCrLf _
                            & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            ' Runs on both success and failure inside the Try, so the file is released either way.
            sr.Close()
        End Try


    End Function

    ''' <summary>
    ''' Same row parsing as ReadWQLSPCOutFile, with these differences: the daily table is cleared
    ''' first, dlyQ flow uses three decimals, the labels and data marker differ, and no monthly
    ''' table is built.
    ''' </summary>
    Friend Function ReadCompWQLSPCOutFile() As Boolean
        dlyQ = New SortedDictionary(Of Date, String)
        Dim delimStr As String = " "
        Dim sr As New IO.StreamReader(LSPCOutFile)
        Debug.WriteLine("Reading in clsOutput " & LSPCOutFile)
        LSPCBegDate = fCalib.LSPCBegDate
        LSPCEndDate = fCalib.LSPCEndDate

        ' This is the caller's table object, so clearing it empties the caller's rows as well and
        ' keeps repeated reads from piling up.
        tblLSPCOut.Clear()

        Dim LSPCcols(10) As Integer ' 1-Q, 2-SSEDOUT, 3-PoQual1, 4 - PoQual2, 5 - PoQual3, 6 - Conc1, 7 - conc2, 8 - conc3, 9 - DO , 10 - Temp 
        Dim strline As String = ""
        Dim lnex As Integer
        Try
            'strip off header
            For k As Int16 = 1 To 14
                sr.ReadLine()
            Next
            lnex = 0
            Do
                strline = sr.ReadLine()
                lnex = lnex + 1
                'look for columns of interest
                If strline.Contains("total rate of outflow from RCHRES (cfs)") Then 'column 22
                    LSPCcols(0) = lnex ' column 22
                ElseIf strline.Contains("SSEDOUT") Then 'column 35
                    LSPCcols(1) = lnex 'column 35
                ElseIf strline.Contains("POQUAL1") Then 'column 57
                    LSPCcols(2) = lnex
                ElseIf strline.Contains("POQUAL2") Then 'column 59
                    LSPCcols(3) = lnex
                ElseIf strline.Contains("POQUAL3") Then 'column 61
                    LSPCcols(4) = lnex
                ElseIf strline.Contains("CONC1") Then 'column 40
                    LSPCcols(5) = lnex
                ElseIf strline.Contains("CONC2") Then 'column 42
                    LSPCcols(6) = lnex
                ElseIf strline.Contains("CONC3") Then 'column 44
                    LSPCcols(7) = lnex
                ElseIf strline.Contains("DOX      dissolved oxygen instream concentration") Then 'Column 75
                    LSPCcols(8) = lnex
                ElseIf strline.Contains("TEMP     reach temperature") Then 'column 79
                    LSPCcols(9) = lnex
                ElseIf strline.Contains("TT Date/time") Then
                    sr.ReadLine()
                    Exit Do
                End If
            Loop Until sr.EndOfStream
            'my data table
            Dim bFirst As Boolean = True
            Dim tempMo As Integer
            Dim tempYr As Integer
            Dim tempMo2 As Integer
            Dim tmpcount As Integer = 0
            Do
                strline = sr.ReadLine()
                Dim StrSplit = strline.Split(vbTab.ToCharArray, 34, StringSplitOptions.RemoveEmptyEntries)
                Dim newdatestr As String = StrSplit(1) & "/" & StrSplit(2) & "/" & StrSplit(3)
                Dim newdate As New Date(Convert.ToInt32(StrSplit(1)), _
                                        Convert.ToInt32(StrSplit(2)), _
                                        Convert.ToInt32(StrSplit(3)))
                Dim yrmoint As Integer = (StrSplit(1) * 100) + StrSplit(2)
                Dim yrint As Integer = StrSplit(1)
                Dim moint As Integer = StrSplit(2)

                If bFirst Then
                    tempMo = yrmoint
                    tempYr = yrint
                    tempMo2 = moint
                    tmpcount = 0
                    bFirst = False
                End If
                If newdate >= LSPCBegDate AndAlso newdate <= LSPCEndDate Then
                    ' As in the other reader, only the first value per date reaches dlyQ, but
                    ' every in-range row is added to the table.
                    If Not dlyQ.ContainsKey(newdate) Then
                        Dim tnum As Integer = LSPCcols(0) + 5
                        ' Flow strings here keep three decimals, one more than ReadWQLSPCOutFile
                        ' stores.
                        Dim stringout As String = Convert.ToDouble(StrSplit(14)).ToString("0.000")
                        dlyQ.Add(newdate, stringout)
                        stringout = Nothing
                    End If
                    '---------------------------------------
                    Dim rVol As Double = StrSplit(14) 'cfs val
                    rVol = (Convert.ToDouble(rVol).ToString("0.00"))

                    Dim SSEDOUT As Double = (StrSplit(19)) 'SSEDOUT col 35 (index = 20)
                    SSEDOUT = (Convert.ToDouble(SSEDOUT).ToString("0.000"))

                    Dim POQUAL1 As Double = (StrSplit(20)) 'Poqual1 col 57 (index = 21)
                    POQUAL1 = (Convert.ToDouble(POQUAL1).ToString("0.000"))

                    Dim POQUAL2 As Double = (StrSplit(21)) 'POQUAL2 col 59 (index = 22)
                    POQUAL2 = (Convert.ToDouble(POQUAL2).ToString("0.000"))

                    Dim POQUAL3 As Double = (StrSplit(22)) 'POQUAL3 col 61 (index = 23)
                    POQUAL3 = (Convert.ToDouble(POQUAL3).ToString("0.000"))

                    Dim CONC1 As Double = (StrSplit(23)) 'CONC1 col 40 (index = 24)
                    CONC1 = (Convert.ToDouble(CONC1).ToString("0.000"))

                    Dim CONC2 As Double = (StrSplit(24)) 'CONC2 col 42 (index = 25)
                    CONC2 = (Convert.ToDouble(CONC2).ToString("0.000"))

                    Dim CONC3 As Double = (StrSplit(25)) 'CONC3 col 44 (index = 26)
                    CONC3 = (Convert.ToDouble(CONC3).ToString("0.000"))


                    Dim DOX As Double = CDbl(StrSplit(26)).ToString("0.##")
                    Dim TEMP As Double = (StrSplit(33))
                    TEMP = (Convert.ToDouble(TEMP).ToString("0.0"))

                    Dim drow As DataRow = tblLSPCOut.NewRow
                    drow("Date") = newdate
                    drow("RO") = rVol
                    drow("SSEDOUT") = SSEDOUT
                    drow("CONC1") = CONC1
                    drow("CONC2") = CONC2
                    drow("CONC3") = CONC3
                    drow("POQUAL1") = POQUAL1
                    drow("POQUAL2") = POQUAL2
                    drow("POQUAL3") = POQUAL3
                    drow("DOX") = DOX
                    drow("TEMP") = TEMP
                    tblLSPCOut.Rows.Add(drow)
                    drow = Nothing

                    '-----------------------------------------

                    'zero sums and averages
                    SSEDOUT = 0.0
                    POQUAL1 = 0.0
                    POQUAL2 = 0.0
                    POQUAL3 = 0.0
                    CONC1 = 0.0
                    CONC2 = 0.0
                    CONC3 = 0.0
                    DOX = 0.0
                    TEMP = 0.0
                End If
                newdate = Nothing
            Loop Until sr.EndOfStream

            ' On a file with no in-range rows, dlyQ is empty, First throws, and the method returns
            ' False through the Catch.
            Dim dlyBegDateKV As KeyValuePair(Of Date, String) = dlyQ.First
            Dim dlyEndDateKV As KeyValuePair(Of Date, String) = dlyQ.Last
            LSPCBegDate = dlyBegDateKV.Key
            LSPCEndDate = dlyEndDateKV.Key

            Return True
        Catch ex As Exception
            MessageBox.Show("Error reading LSPC outputfilev..." & vbCrLf _
                            & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            sr.Close()
        End Try


    End Function


    ''' <summary>
    ''' Fills dlyQ with daily total outflow only. Unlike the water-quality readers, it locates the
    ''' value column from the header position of its label.
    ''' </summary>
    Friend Function ReadHydroLSPCOutFile() As Boolean
        dlyQ = New SortedDictionary(Of Date, String)
        Dim delimStr As String = " "
        Dim sr As New IO.StreamReader(LSPCOutFile)
        'read in start and end dates from fCalib
        LSPCBegDate = fCalib.LSPCBegDate
        LSPCEndDate = fCalib.LSPCEndDate
        Debug.WriteLine("In clsLSPCOutput pass from fCalib, dates based on form")
        Debug.WriteLine("LSPC BegDate = " & LSPCBegDate.ToString)
        Debug.WriteLine("LSPC EndDate = " & LSPCEndDate.ToString)
        'cols 0=prec, 1=SURO, 2=IFWO, 3=AGWO, 4=PERO, 5 = stream depth, 6=RCHRES ac-ft volume, 7 = tau (stream velocity); 8 = total flow out of RCHRES 
        Dim LSPCcols(9) As Integer
        Dim strline As String = ""
        Dim lnex As Integer
        Try
            'strip off header
            For k As Int16 = 1 To 14
                sr.ReadLine()
            Next
            lnex = 0
            Do
                strline = sr.ReadLine()
                lnex = lnex + 1
                'look for columns of interest
                If strline.Contains("PREC") Then
                    LSPCcols(0) = lnex ' column 6
                ElseIf strline.Contains("SURO") Then
                    LSPCcols(1) = lnex 'column 8
                ElseIf strline.Contains("IFWO") Then
                    LSPCcols(2) = lnex
                ElseIf strline.Contains("AGWO") Then
                    LSPCcols(3) = lnex
                ElseIf strline.Contains("PERO") Then
                    LSPCcols(4) = lnex
                ElseIf strline.Contains("stream depth") Then
                    LSPCcols(5) = lnex
                ElseIf strline.Contains("AVDEP") Then
                    LSPCcols(6) = lnex
                ElseIf strline.Contains("TAU") Then
                    LSPCcols(7) = lnex
                ElseIf strline.Contains("total rate of outflow from RCHRES (cfs)") Then
                    LSPCcols(8) = lnex
                ElseIf strline.Contains("Date/time     Values") Then
                    sr.ReadLine()
                    Exit Do
                End If
            Loop Until sr.EndOfStream
            'my data table
            Do
                strline = sr.ReadLine()
                Dim StrSplit = strline.Split(vbTab.ToCharArray, 34, StringSplitOptions.RemoveEmptyEntries)
                Dim newdate As New Date(Convert.ToInt32(StrSplit(1)), _
                                        Convert.ToInt32(StrSplit(2)), _
                                        Convert.ToInt32(StrSplit(3)))
                If newdate >= LSPCBegDate AndAlso newdate <= LSPCEndDate Then
                    If Not dlyQ.ContainsKey(newdate) Then
                        ' Assumes the variable on label line n sits at split index n + 5. For
                        ' example, if the outflow label is the 9th line scanned, values come from
                        ' StrSplit(14).
                        Dim tnum As Integer = LSPCcols(8) + 5
                        ' Default ToString keeps full precision, unlike the rounded strings the
                        ' water-quality readers store.
                        Dim stringout As String = Convert.ToDouble(StrSplit(tnum)).ToString
                        dlyQ.Add(newdate, stringout)
                        stringout = Nothing
                    End If
                End If
                newdate = Nothing

                StrSplit = Nothing
            Loop Until sr.EndOfStream
            ' Narrows LSPCBegDate and LSPCEndDate to the first and last dates kept. An empty dlyQ
            ' throws here and returns False.
            Dim dlyBegDateKV As KeyValuePair(Of Date, String) = dlyQ.First
            Dim dlyEndDateKV As KeyValuePair(Of Date, String) = dlyQ.Last
            LSPCBegDate = dlyBegDateKV.Key
            LSPCEndDate = dlyEndDateKV.Key

            Return True
        Catch ex As Exception
            MessageBox.Show("Error reading LSPC outputfile..." & vbCrLf _
                            & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            sr.Close()
        End Try


    End Function

    ''' <summary>
    ''' Computes one mean per variable over the in-range rows and writes the nine results, as
    ''' strings with two decimals, into the caller's list. dlyQ and the tables are left untouched.
    ''' </summary>
    Friend Function ReadLSPCOutFileAllHydro(ByRef lstHydro As List(Of String)) As Boolean
        Dim delimStr As String = " "
        Dim sr As New IO.StreamReader(LSPCOutFile)
        'read in start and end dates from fCalib
        LSPCBegDate = fCalib.LSPCBegDate
        LSPCEndDate = fCalib.LSPCEndDate
        'cols 0=prec, 1=SURO, 2=IFWO, 3=AGWO, 4=PERO, 5 = stream depth, 6=RCHRES ac-ft volume, 7 = tau (stream velocity); 8 = total flow out of RCHRES 
        Dim LSPCcols(9) As Integer
        ' Running sums for the nine variables, in LSPCcols order. They are divided by cntr after
        ' the loop.
        Dim ColVals(8) As Double
        Dim cntr As Integer = 0
        Dim strline As String = ""
        Dim scaleVal As Double = 0.0   ' For initial df versus rain comparison, overridden in Hydrology activity anyway.
        Try
            'strip off header
            For k As Int16 = 1 To 14
                sr.ReadLine()
            Next
            Dim lnex As Integer = 0
            Do
                strline = sr.ReadLine()
                lnex = lnex + 1
                'look for columns of interest
                If strline.Contains("PREC") Then
                    LSPCcols(0) = lnex ' column 6
                ElseIf strline.Contains("SURO") Then
                    LSPCcols(1) = lnex 'column 8
                ElseIf strline.Contains("IFWO") Then
                    LSPCcols(2) = lnex
                ElseIf strline.Contains("AGWO") Then
                    LSPCcols(3) = lnex
                ElseIf strline.Contains("PERO") Then
                    LSPCcols(4) = lnex
                ElseIf strline.Contains("stream depth") Then
                    LSPCcols(5) = lnex
                ElseIf strline.Contains("AVDEP") Then
                    LSPCcols(6) = lnex
                ElseIf strline.Contains("TAU") Then
                    LSPCcols(7) = lnex
                ElseIf strline.Contains("total rate of outflow from RCHRES") Then
                    LSPCcols(8) = lnex
                ElseIf strline.Contains("WATERSHED_") Then
                    Dim tstr = strline.Split(delimStr.ToCharArray(), 5, StringSplitOptions.RemoveEmptyEntries)
                    scaleVal = tstr(3)
                ElseIf strline.Contains("Date/time     Values") Then
                    sr.ReadLine()
                    Exit Do
                End If
            Loop Until sr.EndOfStream
            'my data table
            Do
                strline = sr.ReadLine()
                Dim StrSplit = strline.Split(vbTab.ToCharArray, 34, StringSplitOptions.RemoveEmptyEntries)
                Dim newdatestr As String = StrSplit(1) & "/" & StrSplit(2) & "/" & StrSplit(3)
                Dim newdate As New Date(Convert.ToInt32(StrSplit(1)), _
                                        Convert.ToInt32(StrSplit(2)), _
                                        Convert.ToInt32(StrSplit(3)))
                If newdate >= LSPCBegDate AndAlso newdate <= LSPCEndDate Then
                    'grab vals
                    For pr As Integer = 0 To 8
                        Dim tcol As Integer = LSPCcols(pr) + 5
                        Dim tVal As Double = Convert.ToDouble(StrSplit(tcol))
                        ColVals(pr) += tVal
                    Next
                    ' Counts every in-range row, including repeated dates, and serves as the
                    ' divisor for all nine sums.
                    cntr += 1

                End If
                newdate = Nothing

                StrSplit = Nothing
            Loop Until sr.EndOfStream
            'Send back to form
            ListHydroVars.Clear()
            ' Means every variable, and for the first five also divides by scaleVal and scales to
            ' a year. For example, a sum of 36.5 over 365 rows gives 0.1, then 0.1 / 2 * 365.25 =
            ' 18.2625, written as "18.26". A scaleVal of 0 gives an infinite or NaN string instead
            ' of an exception.
            For p As Integer = 0 To 8
                ColVals(p) /= cntr
                If p < 5 Then
                    ColVals(p) /= scaleVal
                    ColVals(p) *= 365.25
                End If
                ListHydroVars.Add(ColVals(p).ToString("0.00"))
            Next
            ' ListHydroVars already is the caller's list, so this only reassigns the same
            ' reference.
            lstHydro = ListHydroVars
            Return True
        Catch ex As Exception
            MessageBox.Show("Error reading LSPC outputfile..." & vbCrLf _
                            & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            sr.Close()
        End Try


    End Function

    ''' <summary>
    ''' Groups the daily table's rows by a "YearMon" text column and writes each group's POQUAL1
    ''' total to the console. It changes no field.
    ''' </summary>
    Friend Sub GenerateMonthly()
        Dim FilteredMonthly = From drow In tblLSPCOut.Rows _
            Group drow By datemo = drow.Field(Of String)("YearMon") Into g = Group _
            Select New With _
        {.YrMon = datemo, .Total = g.Sum(Function(drow) Convert.ToDouble(drow.Field(Of String)("POQUAL1")))}

        ' One console line per distinct YearMon value, in the order the grouping yields them.
        For Each mo In FilteredMonthly
            Console.WriteLine("datemo = {0} " & vbTab & "Total sum = {1}", _
                              mo.YrMon, mo.Total)
        Next

    End Sub

    ''' <summary>
    ''' Returns the live dictionary itself, so changes made by the caller affect this object's data.
    ''' </summary>
    Public ReadOnly Property DailyQ() As SortedDictionary(Of Date, String)
        Get
            Return dlyQ
        End Get
    End Property
    ''' <summary>
    ''' Returns dlyWQ as it stands. None of the readers here assign it.
    ''' </summary>
    Public ReadOnly Property DailyWQ() As SortedDictionary(Of DateTime, clsLSPCWQ)
        Get
            Return dlyWQ
        End Get
    End Property

    ''' <summary>
    ''' For the water-quality constructors this is the caller's own table. For the others it is the
    ''' empty table created with the field.
    ''' </summary>
    Public ReadOnly Property DailyWQData() As DataTable
        Get
            Return tblLSPCOut
        End Get
    End Property

    ''' <summary>
    ''' Holds the nine formatted averages, in LSPCcols order, after the all-hydrology read. For the
    ''' other constructors it is Nothing.
    ''' </summary>
    Public ReadOnly Property ListOfHydroVars() As List(Of String)
        Get
            Return ListHydroVars
        End Get
    End Property

End Class
