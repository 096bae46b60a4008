' Defines the shared base for readers that expose a data source as rows of items, with field
' names, station IDs and parameter codes held in protected lists. A caller picks a table or
' station (both setters reset the record position), then calls Read in a loop and pulls values
' through the Items indexers, by column position or by field name. Field-name lookups go through
' two case-insensitive dictionaries that are built on first use and dropped whenever the active
' table changes. The GetDataTable overloads and the min/max scans all reuse this Rewind, Read and
' Items loop, and the scans rewind again afterwards so later reads start from the first record.
' Instantiate is the factory that picks a concrete reader from the file extension.
Imports System.Data.SQLite

Public MustInherit Class clsData
    Implements IDisposable

    ''' <summary>
    ''' Raised through RaiseProgress so derived readers can report how far a long read has gone.
    ''' </summary>
    Public Event Progress(ByVal Value As Long, ByVal MaxValue As Long, ByVal ProgressText As String)

    Public Enum enumLinkageType
        StationID
        SegmentNum
        ParseIJK
        IJtoIJ
    End Enum

    ''' <summary>
    ''' Format tags; DataType returns whichever of these is stored in mDataType, which stays at the
    ''' first member, BMD, until something assigns it.
    ''' </summary>
    Public Enum enumDataType As Integer
        BMD
        BMD2
        DSS
        OleDB
        Paradox
        StoretXML
        StoretStaXML
        Text
        WDM
        HBN
        GSSHA
        LspcOut
        LspcAir
        EFDC
        CuashiSta
        YSI
        SQLite
    End Enum

    ''' <summary>
    ''' Column layouts SetupDataTable can build: every field as text, or a fixed set of station,
    ''' date and result columns.
    ''' </summary>
    Protected Enum enumDataTableColumns
        All
        Station_Result
        Station_Date_Result
        Date_Result
    End Enum

    Public Enum enumAggregateFunction As Integer
        Num
        Min
        Max
        Mean
        Median
        Geomean
        Pct5
        Pct10
        Pct25
        Pct75
        Pct90
        Pct95
    End Enum

    Protected mFilename As String 'Text file being parsed
    Protected mRecordNum As Integer 'Current record number
    Protected mHasHeaders As Boolean 'True if first line contains field names
    Protected mFieldNames As List(Of String) 'List of all field/column names
    Protected mItems As List(Of String) 'Items parsed from current line
    Protected mTableNames As List(Of String) 'List of table names
    Protected mStationIDs As List(Of String) 'List of StationIDs
    Protected mPCodes As List(Of String) 'List of field/parameter names
    Protected mActiveTable As String 'Current table
    Protected mActiveStationID As String 'Current StationID
    Protected mActiveStationIDSet As Boolean 'True if ActiveStationID set by app
    Protected mDataType As enumDataType 'BMD, Paradox, etc
    ''' <summary>
    ''' Date.MinValue and Date.MaxValue act as not-yet-computed markers; MinDate and MaxDate trigger
    ''' a full scan while they hold them.
    ''' </summary>
    Protected mMinDate As Date
    Protected mMaxDate As Date
    ''' <summary>
    ''' Per-parameter extremes, indexed in the same order as mPCodes; Nothing until GetMinMaxValues
    ''' first runs.
    ''' </summary>
    Protected mMinValue() As Single
    Protected mMaxValue() As Single
    ''' <summary>
    ''' Built lazily by FieldIndex and keyed by upper-cased names, so lookups ignore case; reset to
    ''' Nothing when ActiveTable changes.
    ''' </summary>
    Protected dictFieldIndex As Dictionary(Of String, Integer) = Nothing
    Protected dictPCodeIndex As Dictionary(Of String, Integer) = Nothing
    Protected dictIJK_StationID As Dictionary(Of String, String) = Nothing 'K = 1 layer gets 'key' of only I,J coords

    Protected Sub RaiseProgress(ByVal Value As Long, ByVal MaxValue As Long, ByVal ProgressText As String)
        RaiseEvent Progress(Value, MaxValue, ProgressText)
    End Sub

    Public MustOverride Function PercentComplete() As Double

    ''' <summary>
    ''' The extension is compared upper-cased, so .wdm and .WDM both give a clsDataWDM that has
    ''' already been initialized; any other extension returns Nothing, so callers must check the
    ''' result.
    ''' </summary>
    Public Shared Function Instantiate(ByVal FileName As String) As clsData
        Dim WDMData As clsData = Nothing

        Dim Extension As String = System.IO.Path.GetExtension(FileName).ToUpper

        Select Case Extension
            Case ".WDM"
                WDMData = New clsDataWDM
                WDMData.Initialize(FileName)
        End Select

        Return WDMData
    End Function

    'Attach this object to a text file with optional header row.
    'If file has no headers, field names will be set to "Field1", "Field2", ...
    Public Overridable Sub Initialize(ByVal _Filename As String)
        'Initialize
        mFilename = _Filename
        ' -1 means no record has been read yet, so NumRead reports 0 until the first Read.
        mRecordNum = -1

        mFieldNames = New List(Of String)
        mItems = New List(Of String)
        mTableNames = New List(Of String)
        mStationIDs = New List(Of String)
        mPCodes = New List(Of String)

        ' Sentinels that make the first MinDate or MaxDate request scan the data.
        mMinDate = Date.MinValue
        mMaxDate = Date.MaxValue
    End Sub

    'Read a row from the table
    Public Overridable Function Read() As Boolean
        ' The base version only counts records and never reports the end of data; the Do While
        ' Read loops below end only when a derived reader returns False.
        mRecordNum += 1
        Return True
    End Function

    Public ReadOnly Property NumRead() As Integer
        Get
            ' mRecordNum is zero-based, so after records 0, 1 and 2 have been read this returns 3.
            Return mRecordNum + 1
        End Get
    End Property

    Public ReadOnly Property NumItems() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    'Move to the beginning of the text file, and clear all previously-parsed lines
    Public Overridable Sub Rewind()
        ' Only the counter is reset here; after this, Read numbers records from 0 again.
        mRecordNum = -1
    End Sub
    Public Overridable Sub Rewind(ByVal _HasHeaders As Boolean)
        mHasHeaders = _HasHeaders
        Rewind()
    End Sub

    ReadOnly Property FileName() As String
        Get
            Return mFilename
        End Get
    End Property

    'Return list of table names
    Public Overridable Function TableNames() As List(Of String)
        Return mTableNames
    End Function

    'Return list of unique station IDs
    Public Overridable Function StationIDs() As List(Of String)
        Return mStationIDs
    End Function

    'Return station ID corresponding to LSPC layer coords IJK
    Public Function TryGetStationIDFromIJK(IJK As String, ByRef StationID As String) As Boolean
        ' On a miss, StationID is left as passed in and False is returned.
        If dictIJK_StationID.ContainsKey(IJK) Then
            StationID = dictIJK_StationID(IJK)
            Return True
        Else
            Return False
        End If
    End Function

    'Return list of unique pcodes/fields
    Public Overridable Function PCodes() As List(Of String)
        Return mPCodes
    End Function

    ReadOnly Property FieldNames() As List(Of String)
        Get
            Return mFieldNames
        End Get
    End Property

    Public Overridable Function PCodeFromField(ByVal FieldName As String) As String
        ' Example: a field named "DO_MG_L_AVERAGE" gives "DO_MG_L_AV"; names of ten characters or
        ' fewer come back whole, trimmed.
        Return Left(FieldName, 10).Trim 'by default, assume first 10 columns are pcode
    End Function
    Public Function ContainsFieldName(ByVal FieldName As String) As Boolean
        ' True for either an exact field name or a parameter code, since FieldIndex checks both.
        Return FieldIndex(FieldName) <> -1
    End Function
    'Return index (column number) of specified field in the text file
    Public Overridable Function FieldIndex(ByVal FieldName As String) As Integer
        'First time: build dictionary to allow throughput-efficient lookups
        If dictFieldIndex Is Nothing Then
            ' Both dictionaries are built together from mFieldNames on the first lookup, so field
            ' names must be loaded before the first call.
            dictFieldIndex = New Dictionary(Of String, Integer)
            For I As Integer = 0 To mFieldNames.Count - 1
                ' Names are compared upper-cased, so "Result" and "RESULT" count as duplicates and
                ' stop the build with an exception.
                If dictFieldIndex.ContainsKey(mFieldNames(I).ToUpper) Then
                    Throw New DataException("Duplicate field names were encountered in the import file; please make sure all columns are unique: " & mFieldNames(I))
                Else
                    dictFieldIndex.Add(mFieldNames(I).ToUpper, I)
                End If
            Next

            dictPCodeIndex = New Dictionary(Of String, Integer)
            For I As Integer = 0 To mFieldNames.Count - 1
                Dim PCode As String = PCodeFromField(mFieldNames(I)).ToUpper
                ' Several fields can share a code; only the first column with that code is kept,
                ' so a code lookup returns the leftmost match.
                If Not dictPCodeIndex.ContainsKey(PCode) Then dictPCodeIndex.Add(PCode, I)
            Next
        End If

        Dim Index As Integer = -1
        ' Exact names are tried before codes. Example: with "Date_Time" at 0 and
        ' "TEMP_C_MAX_DAILY" at 1, asking for "temp_c_max" misses the name dictionary and gets 1
        ' from the code dictionary.
        If dictFieldIndex.TryGetValue(FieldName.ToUpper, Index) Then Return Index
        If dictPCodeIndex.TryGetValue(FieldName.ToUpper, Index) Then Return Index
        ' -1 signals not found; ContainsFieldName and the name indexer test for it.
        Return -1
    End Function

    Default ReadOnly Property Items(ByVal Index As Integer) As String
        Get
            ' A position out of range gives an empty string rather than an exception, unlike the
            ' name indexer below.
            If Index < 0 Or Index > mItems.Count - 1 Then
                Return ""
            Else
                Return mItems(Index)
            End If
        End Get
    End Property
    Default ReadOnly Property Items(ByVal FieldName As String) As String
        Get
            Dim Index As Integer = FieldIndex(FieldName)
            ' Unknown names throw; a found index is used directly, without the range check the
            ' numeric indexer applies.
            If Index = -1 Then Throw New ArgumentException("Field name " & FieldName & " not found in dataset.")
            Return mItems(Index)
        End Get
    End Property

    Public Overridable ReadOnly Property Layers() As List(Of Integer)
        Get
            Dim retval As New List(Of Integer)
            For Each StationID As String In mStationIDs
                ' For an ID like "I=3,J=5,K=2", the part after K= is read with Val, giving layer
                ' 2; IDs that do not split into exactly two pieces around K= are ignored.
                Dim tokens() As String = modCommon.StringSplit(StationID, "K=", True)
                If tokens.Length = 2 Then
                    Dim layerno As String = Val(tokens(1))
                    If Not retval.Contains(layerno) Then retval.Add(layerno)
                End If
            Next
            ' Distinct layer numbers are returned in ascending order.
            retval.Sort()
            Return retval
        End Get
    End Property

    Public Overridable Property ActiveTable() As String
        Get
            Return mActiveTable
        End Get
        Set(ByVal Value As String)
            'Move to the beginning of the text file
            mRecordNum = -1
            ' Field lookups are cached per table, so clearing them makes FieldIndex rebuild from
            ' the new table's field names.
            dictFieldIndex = Nothing
            dictPCodeIndex = Nothing
            mActiveTable = Value
        End Set
    End Property

    Public Overridable Property ActiveStationID() As String
        Get
            Return mActiveStationID
        End Get
        Set(ByVal Value As String)
            ' Rewinding here means each GetDataTable overload that sets a station starts reading
            ' from the first record.
            Rewind()
            mActiveStationIDSet = True
            mActiveStationID = Value
        End Set
    End Property

    'Return list of unique station IDs
    Public Overridable Function GetStationTable() As DataTable
        ' One string column, with one row for each entry of mStationIDs in list order.
        Dim StationTable As New DataTable
        StationTable.Columns.Add("Station ID")
        For Each s As String In mStationIDs
            StationTable.Rows.Add(s)
        Next
        Return StationTable
    End Function

    'Return list of pcodes/fields
    Public Overridable Function GetPCodeTable() As DataTable
        Dim PCodeTable As New DataTable
        PCodeTable.Columns.Add("PCode")
        For Each s As String In mPCodes
            PCodeTable.Rows.Add(s)
        Next
        Return PCodeTable
    End Function

    'Create new data table with specified columns
    Protected Function SetupDataTable(ByVal DataTableColumns As enumDataTableColumns) As DataTable
        Dim CurDataTable As New DataTable
        With CurDataTable.Columns
            Select Case DataTableColumns
                Case enumDataTableColumns.All
                    ' All mode gives one text column per field name, so values keep their raw
                    ' form.
                    For Each FieldName As String In FieldNames
                        Dim DataType As Type = GetType(String)
                        .Add(FieldName, DataType)
                    Next
                Case enumDataTableColumns.Station_Result
                    .Add("Station_ID", GetType(String))
                    ' Typed columns mean DataTable converts each added value to Single or Date,
                    ' and a value that cannot be converted makes Rows.Add throw.
                    .Add("Result", GetType(Single))
                Case enumDataTableColumns.Station_Date_Result
                    .Add("Station_ID", GetType(String))
                    .Add("Date_Time", GetType(Date))
                    .Add("Result", GetType(Single))
                Case enumDataTableColumns.Date_Result
                    .Add("Date_Time", GetType(Date))
                    .Add("Result", GetType(Single))
            End Select
        End With
        Return CurDataTable
    End Function

    Protected Function TryParseIJK(StationID As String, ByRef IJK As String) As Boolean
        ' Example: "I=3,J=5,K=2" splits on = into "I", "3,J", "5,K", "2"; Val reads each leading
        ' number, giving "3,5" and then "3,5,2". Without K= the result is just "3,5".
        If StationID.Contains("I=") And StationID.Contains("J=") Then
            Dim tokens() As String = StationID.Split("="c)
            IJK = String.Format("{0},{1}", Val(tokens(1)), Val(tokens(2)))
            If StationID.Contains("K=") Then IJK = IJK & "," & Val(tokens(3))
            Return True
        Else : Return False
        End If
    End Function


    'Return all data for the specified stationID and pcode
    Public Overridable Function GetDataTable(ByVal StationID As String, ByVal PCode As String) As DataTable
        Dim ColNum As Integer = -1
        For I As Integer = 0 To mFieldNames.Count - 1
            ' Unlike FieldIndex, this match is a case-sensitive prefix test, and the first field
            ' that begins with PCode is used.
            If mFieldNames(I).StartsWith(PCode) Then
                ColNum = I
                Exit For
            End If
        Next
        If ColNum = -1 Then Throw New ApplicationException("File does not contain the column: " & PCode)

        ' Setting the station also rewinds, so the loop below sees every record the reader yields
        ' for it.
        ActiveStationID = StationID

        Dim CurDataTable As DataTable = SetupDataTable(enumDataTableColumns.Date_Result)

        Do While Read()
            ' Needs a field named Date_Time; the value column is taken by position.
            CurDataTable.Rows.Add(Items("Date_Time"), Items(ColNum))
        Loop

        Return CurDataTable
    End Function

    Public Overridable Function GetDataTable() As DataTable
        ' Returns only the column layout, with every field typed as string and no rows.
        Dim CurDataTable As New DataTable
        With CurDataTable.Columns
            For Each FieldName As String In FieldNames
                CurDataTable.Columns.Add(FieldName, GetType(String))
            Next
        End With
        Return CurDataTable
    End Function

    'Assume data is already in WRDB format and will be returned from this function unmodified
    Public Function GetDataTable(ByVal StationID As String) As DataTable
        Dim CurDataTable As DataTable = SetupDataTable(enumDataTableColumns.All)
        ActiveStationID = StationID
        Do While Read()
            Dim NewRow As DataRow = CurDataTable.NewRow
            ' Values are copied by position, so a row must not hold more items than there are
            ' field names.
            For I As Integer = 0 To NumItems - 1
                NewRow(I) = Items(I)
            Next
            CurDataTable.Rows.Add(NewRow)
        Loop
        Return CurDataTable
    End Function

    Public Overridable Function GetDataTable(ByVal StationIDs() As String, ByVal PCode As String, ByVal MinDate As Date, ByVal MaxDate As Date) As DataTable
        Dim CurDataTable As DataTable = SetupDataTable(enumDataTableColumns.Station_Result)

        For Each StationID As String In StationIDs
            ActiveStationID = StationID
            Do While Read()
                Dim CurDate As Date = Items("Date_Time")
                ' Both ends of the date range are inclusive; each row carries its own station ID,
                ' so stations stay apart in the merged table.
                If CurDate >= MinDate And CurDate <= MaxDate Then
                    CurDataTable.Rows.Add(StationID, Items(PCode))
                End If
            Loop
        Next

        Return CurDataTable
    End Function

    Public Overridable ReadOnly Property MinDate() As Date
        Get
            ' Scans only on the first request; after that the cached value is returned.
            If mMinDate = Date.MinValue Then GetMinMaxDates()
            Return mMinDate
        End Get
    End Property

    Public Overridable ReadOnly Property MaxDate() As Date
        Get
            If mMaxDate = Date.MaxValue Then GetMinMaxDates()
            Return mMaxDate
        End Get
    End Property

    Public Overridable ReadOnly Property MinValue(ByVal PCode As String) As Single
        Get
            If mMinValue Is Nothing Then GetMinMaxValues()
            ' The code is found by its position in mPCodes; a code not in that list gives index
            ' -1, and the array access throws.
            Return mMinValue(mPCodes.IndexOf(PCode))
        End Get
    End Property

    Public Overridable ReadOnly Property MaxValue(ByVal PCode As String) As Single
        Get
            If mMaxValue Is Nothing Then GetMinMaxValues()
            Return mMaxValue(mPCodes.IndexOf(PCode))
        End Get
    End Property

    Protected Overridable Sub GetMinMaxValues()
        ' Start at +infinity and -infinity so the first value read replaces both; a code with no
        ' records keeps these infinities.
        ReDim mMinValue(mPCodes.Count - 1)
        ReDim mMaxValue(mPCodes.Count - 1)
        For I As Integer = 0 To mPCodes.Count - 1
            mMinValue(I) = Single.PositiveInfinity
            mMaxValue(I) = Single.NegativeInfinity
        Next
        Rewind()
        Do While Read()
            For I As Integer = 0 To mPCodes.Count - 1
                ' Each item is text and is converted to Double here, so a value that does not
                ' parse raises an error.
                Dim CurValue As Double = Items(mPCodes(I))
                mMinValue(I) = Math.Min(mMinValue(I), CurValue)
                mMaxValue(I) = Math.Max(mMaxValue(I), CurValue)
            Next
        Loop
        ' Rewinding again leaves the reader at the start for the caller.
        Rewind()
    End Sub

    Protected Overridable Sub GetMinMaxDates()
        ' Starting inverted means that with no Date_Time field, or no records, MinDate ends up
        ' after MaxDate; since neither then equals its sentinel, the scan is not repeated.
        mMinDate = Date.MaxValue
        mMaxDate = Date.MinValue
        Dim DateIndex As Integer = FieldIndex("Date_Time")
        If DateIndex = -1 Then Return
        Rewind()
        Do While Read()
            Dim CurDate As Date = mItems(DateIndex)
            If CurDate < mMinDate Then mMinDate = CurDate
            If CurDate > mMaxDate Then mMaxDate = CurDate
        Loop
        Rewind()
    End Sub

    Public Overridable Function Dates() As List(Of Date)
        System.Diagnostics.Debug.Assert(False)
        Dim CurList As New List(Of Date)
        ' Collects each record's Date_Time in read order, duplicates included; with no such field
        ' the list is empty.
        Dim DateIndex As Integer = FieldIndex("Date_Time")
        If Not DateIndex = -1 Then
            Rewind()
            Do While Read()
                CurList.Add(mItems(DateIndex))
            Loop
            Rewind()
        End If
        Return CurList
    End Function

    ReadOnly Property DataType() As enumDataType
        Get
            Return mDataType
        End Get
    End Property

    Protected Function RemoveBrackets(ByVal s As String) As String
        ' Example: "[Sheet1$]" becomes "Sheet1"; single quotes are removed as well.
        Return s.Replace("[", "").Replace("]", "").Replace("'", "").Replace("$", "")
    End Function

    'File access is no longer needed. Close file and release variables.
    Public Overridable Sub Close()
        ' Lists are emptied rather than set to Nothing, so count-based members still work after
        ' Close and return empty results.
        mFieldNames.Clear()
        mItems.Clear()
        mTableNames.Clear()
        mStationIDs.Clear()
        mPCodes.Clear()
    End Sub

#Region " IDisposable Support "

    'Track whether Dispose has been called
    Private disposed As Boolean = False

    'Public implementation of Dispose pattern callable by consumers.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Disposal has been done, so the runtime is told not to run a finalizer for this object.
        GC.SuppressFinalize(Me)
    End Sub

    'Virtual implementation of Dispose pattern provides safe method for subclasses to override.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        'Do not re-dispose
        If Not disposed Then
            If disposing Then
            End If
        End If
        disposed = True
    End Sub

#End Region

    Public Shared Function RoundDateTime(ByVal Original As DateTime) As DateTime
        ' Rounds to the nearest minute: 10:14:30 becomes 10:15:00, and 10:14:29 becomes 10:14:00,
        ' with milliseconds dropped too. Adding the minute first lets a carry roll over the hour
        ' or day, so 23:59:45 becomes 00:00 the next day.
        If Original.Second >= 30 Then Original = Original.AddMinutes(1)
        Dim NewDT As New DateTime(Original.Year, Original.Month, Original.Day, Original.Hour, Original.Minute, 0)
        Return NewDT
    End Function

    Private WRDBFields() As String = {"Station_ID", "PCode", "Date_Time", "Result", "RCode", "CCode", "Agency", "LEW_Pct", "Depth_M"}
    ''' <summary>
    ''' IsWRDBField checks this upper-case copy of the standard column names, so the test ignores
    ''' case.
    ''' </summary>
    Private WRDBFieldsUpper() As String = {"STATION_ID", "PCODE", "DATE_TIME", "RESULT", "RCODE", "CCODE", "AGENCY", "LEW_PCT", "DEPTH_M"}
    Public Function IsWRDBField(ByVal FieldName As String) As Boolean
        ' Example: "date_time" and "Date_Time" both return True, while "Date" returns False.
        Return Array.IndexOf(WRDBFieldsUpper, FieldName.ToUpper) <> -1
    End Function

End Class
