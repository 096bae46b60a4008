Imports System.Data.SQLite

''' <summary>
''' A WRDB database: an SQLite file (.sdb) whose data tables each hold the columns Station_ID,
''' PCode, Date_Time and Result, one row per measured value. Reads a station's series of one
''' parameter code as daily values.
''' </summary>
Public Class clsDataBase

    Private mConnection As SQLiteConnection
    Private mSeries As New SortedDictionary(Of Date, String)

    Public Sub New(ByVal aSdbFile As String)
        mConnection = New SQLiteConnection("Data Source=" & aSdbFile & ";FailIfMissing=True")
        mConnection.Open()
    End Sub

    ''' <summary>The tables that hold Station_ID, PCode, Date_Time and Result.</summary>
    Public Function TableNames() As List(Of String)
        Dim names As New List(Of String)
        Using cmd As New SQLiteCommand("SELECT name FROM sqlite_master WHERE type='table' ORDER BY name", mConnection)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader
                While rdr.Read
                    names.Add(rdr.GetString(0))
                End While
            End Using
        End Using
        Return names.FindAll(Function(t) IsDataTable(t))
    End Function

    Private Function IsDataTable(ByVal aTable As String) As Boolean
        Dim cols As New List(Of String)
        Using cmd As New SQLiteCommand("PRAGMA table_info(" & Quote(aTable) & ")", mConnection)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader
                While rdr.Read
                    cols.Add(rdr.GetString(1).ToUpper)
                End While
            End Using
        End Using
        Return cols.Contains("STATION_ID") AndAlso cols.Contains("PCODE") AndAlso cols.Contains("DATE_TIME") AndAlso cols.Contains("RESULT")
    End Function

    ''' <summary>The parameter codes found in a table.</summary>
    Public Function PCodes(ByVal aTable As String) As List(Of String)
        Return DistinctValues("SELECT DISTINCT PCode FROM " & Quote(aTable) & " ORDER BY PCode", Nothing)
    End Function

    ''' <summary>The stations that have values of a parameter code in a table.</summary>
    Public Function Stations(ByVal aTable As String, ByVal aPCode As String) As List(Of String)
        Return DistinctValues("SELECT DISTINCT Station_ID FROM " & Quote(aTable) & " WHERE PCode = @pcode ORDER BY Station_ID", aPCode)
    End Function

    Private Function DistinctValues(ByVal aSql As String, ByVal aPCode As String) As List(Of String)
        Dim values As New List(Of String)
        Using cmd As New SQLiteCommand(aSql, mConnection)
            If aPCode IsNot Nothing Then cmd.Parameters.AddWithValue("@pcode", aPCode)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader
                While rdr.Read
                    If Not rdr.IsDBNull(0) Then values.Add(Convert.ToString(rdr.GetValue(0)))
                End While
            End Using
        End Using
        Return values
    End Function

    ''' <summary>
    ''' Reads the station's values of the parameter code into USGSSeries, one per day (the first
    ''' of a day is kept), each divided by aAreaRatio. Returns the number of days read.
    ''' </summary>
    Public Function ReadSeries(ByVal aTable As String, ByVal aPCode As String, ByVal aStation As String, ByVal aAreaRatio As Double) As Integer
        mSeries = New SortedDictionary(Of Date, String)
        Using cmd As New SQLiteCommand("SELECT Date_Time, Result FROM " & Quote(aTable) &
                                       " WHERE Station_ID = @sta AND PCode = @pcode ORDER BY Date_Time", mConnection)
            cmd.Parameters.AddWithValue("@sta", aStation)
            cmd.Parameters.AddWithValue("@pcode", aPCode)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader
                While rdr.Read
                    If rdr.IsDBNull(0) OrElse rdr.IsDBNull(1) Then Continue While
                    Dim day As Date = Convert.ToDateTime(rdr.GetValue(0)).Date
                    If Not mSeries.ContainsKey(day) Then
                        mSeries.Add(day, (Convert.ToDouble(rdr.GetValue(1)) / aAreaRatio).ToString("#.00"))
                    End If
                End While
            End Using
        End Using
        Return mSeries.Count
    End Function

    Public ReadOnly Property USGSSeries As SortedDictionary(Of Date, String)
        Get
            Return mSeries
        End Get
    End Property

    Public Sub CloseDatabase()
        If mConnection IsNot Nothing Then
            mConnection.Close()
            mConnection.Dispose()
            mConnection = Nothing
        End If
    End Sub

    Private Shared Function Quote(ByVal aName As String) As String
        Return """" & aName.Replace("""", """""") & """"
    End Function

End Class
