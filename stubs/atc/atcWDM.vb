' Stands in for atcWDM, the toolkit's reader of WDM files (binary files of time-series datasets, which
' can't be had here). This stand-in keeps the datasets in a plain text file of its own, described
' below, and offers what the LSPC plug-in's clsDataWDM and clsFlowWDM call: open a file, list its
' datasets with their attributes, and get one dataset's dated values as an atcTimeseries.
'
' ---- The text WDM file --------------------------------------------------------------------------
' A UTF-8 text file (any extension; the plug-in looks for *.wdm). Blank lines and lines starting with
' # are ignored. The file holds any number of datasets, each:
'
'   DSN 101                          starts a dataset: its number (a positive integer, unique in the file)
'   StaId: 01646500                  station id
'   Constituent: FLOW                what is measured (FLOW, PREC, ATEM, PEVT, SOLR, WIND, DEWP, CLOU, ...)
'   Scenario: OBSERVED               scenario / data source (e.g. OBSERVED, NLDAS, NCDC)
'   Latitude: 38.9498                decimal degrees
'   Longitude: -77.1276              decimal degrees (west negative)
'   Description: Potomac River near Washington
'   DATA                             the dated values follow, one per line:
'   2000-01-01 1230                  <date> [<time>] <value>: date yyyy-MM-dd, time HH:mm (optional),
'   2000-01-02 1190                  value a number with "." decimals (NaN for a missing value)
'   END                              ends the dataset
'
' Attribute lines are "Name: value" (the names above are the ones the plug-in reads; any other name is
' kept as a text attribute). The date of a value line is the start of its interval: each interval ends
' where the next line's begins, and the last one is as long as the one before it (a day if the dataset
' has one value). Lines must be in time order. So in the atcTimeseries of a dataset, Value(i) (i = 1..N)
' is the value of line i, Dates.Value(i - 1) its date and Dates.Value(N) the end of the last interval.
' Attribute names on the atcTimeseries: ID (the DSN, Integer), StaId, Constituent, Scenario,
' Latitude and Longitude (Double), Description; plus any other given in the file.
' ---------------------------------------------------------------------------------------------------
Imports System.Globalization
Imports System.IO
Imports atcData

Namespace atcWDM

    ''' <summary>A WDM file (the text form described at the top of this file) opened for reading.</summary>
    Public Class atcDataSourceWDM
        Implements IDisposable

        Private mFileName As String = ""
        Private ReadOnly mDataSets As New atcTimeseriesGroup

        Public Sub New()
        End Sub

        ''' <summary>The file opened.</summary>
        Public ReadOnly Property Specification As String
            Get
                Return mFileName
            End Get
        End Property

        ''' <summary>All datasets of the file, in file order.</summary>
        Public ReadOnly Property DataSets As atcTimeseriesGroup
            Get
                Return mDataSets
            End Get
        End Property

        ''' <summary>The dataset with that DSN, or Nothing.</summary>
        Public Function DataSet(ByVal aDsn As Integer) As atcTimeseries
            For Each ts In mDataSets
                If CInt(ts.Attributes.GetValue("ID", -1)) = aDsn Then Return ts
            Next
            Return Nothing
        End Function

        ''' <summary>Reads the file. False (with the reason in LastError) when it is missing or malformed.</summary>
        Public Function Open(ByVal aFileName As String) As Boolean
            mDataSets.Clear()
            mLastError = ""
            mFileName = aFileName
            Dim lineNo As Integer = 0
            Try
                Dim ts As atcTimeseries = Nothing
                Dim dates As List(Of Double) = Nothing
                Dim values As List(Of Double) = Nothing
                Dim inData As Boolean = False
                For Each raw As String In File.ReadLines(aFileName)
                    lineNo += 1
                    Dim line As String = raw.Trim()
                    If line = "" OrElse line.StartsWith("#") Then Continue For
                    If ts Is Nothing Then
                        If Not line.StartsWith("DSN ", StringComparison.OrdinalIgnoreCase) Then Throw New FormatException("expected ""DSN <number>""")
                        ts = New atcTimeseries
                        Dim dsn As Integer = Integer.Parse(line.Substring(4).Trim(), CultureInfo.InvariantCulture)
                        If DataSet(dsn) IsNot Nothing Then Throw New FormatException("DSN " & dsn & " appears twice")
                        ts.Attributes.SetValue("ID", dsn)
                        dates = New List(Of Double)
                        values = New List(Of Double)
                        inData = False
                    ElseIf line.Equals("END", StringComparison.OrdinalIgnoreCase) Then
                        Finish(ts, dates, values)
                        mDataSets.Add(ts)
                        ts = Nothing
                    ElseIf inData Then
                        Dim parts() As String = line.Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)
                        If parts.Length < 2 OrElse parts.Length > 3 Then Throw New FormatException("expected ""<date> [<time>] <value>""")
                        Dim stamp As String = If(parts.Length = 3, parts(0) & " " & parts(1), parts(0))
                        Dim d As Date = Date.Parse(stamp, CultureInfo.InvariantCulture)
                        If dates.Count > 0 AndAlso d.ToOADate() <= dates(dates.Count - 1) Then Throw New FormatException("dates out of order")
                        dates.Add(d.ToOADate())
                        values.Add(Double.Parse(parts(parts.Length - 1), NumberStyles.Float, CultureInfo.InvariantCulture))
                    ElseIf line.Equals("DATA", StringComparison.OrdinalIgnoreCase) Then
                        inData = True
                    Else
                        Dim colon As Integer = line.IndexOf(":"c)
                        If colon <= 0 Then Throw New FormatException("expected ""Name: value"", DATA or END")
                        Dim name As String = line.Substring(0, colon).Trim()
                        Dim val As String = line.Substring(colon + 1).Trim()
                        Select Case name.ToLowerInvariant()
                            Case "latitude", "longitude"
                                ts.Attributes.SetValue(name, Double.Parse(val, NumberStyles.Float, CultureInfo.InvariantCulture))
                            Case "id", "dsn"
                                Throw New FormatException("the DSN is given on the DSN line")
                            Case Else
                                ts.Attributes.SetValue(name, val)
                        End Select
                    End If
                Next
                If ts IsNot Nothing Then Throw New FormatException("DSN " & CStr(ts.Attributes.GetValue("ID")) & " has no END")
                Return True
            Catch ex As Exception
                mLastError = aFileName & If(lineNo > 0, " line " & lineNo, "") & ": " & ex.Message
                mDataSets.Clear()
                Return False
            End Try
        End Function

        Private mLastError As String = ""
        ''' <summary>Why the last Open failed ("" after a successful one).</summary>
        Public ReadOnly Property LastError As String
            Get
                Return mLastError
            End Get
        End Property

        Private Shared Sub Finish(ByVal ts As atcTimeseries, ByVal dates As List(Of Double), ByVal values As List(Of Double))
            Dim n As Integer = values.Count
            ts.numValues = n
            Dim ds As New atcTimeseries
            ds.numValues = n
            For i As Integer = 0 To n - 1
                ts.Value(i + 1) = values(i)
                ds.Value(i) = dates(i)
            Next
            If n = 1 Then
                ds.Value(n) = dates(0) + 1
            ElseIf n > 1 Then
                ds.Value(n) = dates(n - 1) + (dates(n - 1) - dates(n - 2))
            End If
            ts.Dates = ds
        End Sub

        Public Sub Clear()
            mDataSets.Clear()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Clear()
        End Sub
    End Class

End Namespace
