' Stand-in for the Access (Jet 4.0) database engine behind System.Data.OleDb, which Mono does not
' implement. Each database file (.mdb) is kept as an SQLite file, opened through Mono.Data.Sqlite;
' the Jet SQL the code issues is translated by JetSql before it runs.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>Connection to a database file named by "Data Source=" in the connection string.</summary>
    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private _connectionString As String = String.Empty
        Friend Inner As SqliteConnection
        ' The transaction begun and not yet committed or rolled back; Jet allows one at a time.
        Friend Pending As OleDbTransaction

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                ' The string can be changed at any time, and its Provider keyword is never read.
                ' The real OleDbConnection refuses a change while open and requires a Provider.
                _connectionString = If(value, String.Empty)
            End Set
        End Property

        ''' <summary>The file named by "Data Source=".</summary>
        Public Overrides ReadOnly Property DataSource As String
            Get
                For Each part As String In _connectionString.Split(";"c)
                    Dim eq As Integer = part.IndexOf("="c)
                    If eq > 0 AndAlso String.Equals(part.Substring(0, eq).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                        Return part.Substring(eq + 1).Trim().Trim(""""c)
                    End If
                Next
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This fixed text is returned even when the connection is closed. The real
                ' property reports the provider's version and throws InvalidOperationException on
                ' a closed connection.
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub Open()
            If State = ConnectionState.Open Then
                Throw New InvalidOperationException("The connection is already open.")
            End If
            ' The code builds paths with backslashes; SQLite opens the file itself, past MONO_IOMAP.
            Dim file As String = DataSource.Replace("\"c, IO.Path.DirectorySeparatorChar)
            If file.Length = 0 OrElse Not IO.File.Exists(file) Then
                Throw New OleDbException("Could not find file '" & file & "'.", Nothing)
            End If
            Try
                Inner = New SqliteConnection("Data Source=" & file & ";Version=3;FailIfMissing=True")
                Inner.Open()
            Catch ex As SqliteException
                Inner = Nothing
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        Public Overrides Sub Close()
            If Inner IsNot Nothing Then
                Pending = Nothing
                Inner.Close()
                Inner.Dispose()
                Inner = Nothing
            End If
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException("A Jet connection has one database.")
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return BeginTransaction(IsolationLevel.ReadCommitted)
        End Function

        Public Shadows Function BeginTransaction(isolationLevel As IsolationLevel) As OleDbTransaction
            If State <> ConnectionState.Open Then
                Throw New InvalidOperationException("BeginTransaction requires an open connection.")
            End If
            If Pending IsNot Nothing Then
                Throw New InvalidOperationException("OleDbConnection does not support parallel transactions.")
            End If
            ' The isolation level is only recorded, and the SQLite transaction is begun the same
            ' way for every level. The real connection passes the level to the provider.
            Pending = New OleDbTransaction(Me, Inner.BeginTransaction(), isolationLevel)
            Return Pending
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return BeginTransaction(isolationLevel)
        End Function

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand(String.Empty, Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A transaction on an OleDbConnection.</summary>
    Public NotInheritable Class OleDbTransaction
        Inherits DbTransaction

        Private ReadOnly _connection As OleDbConnection
        Private ReadOnly _level As IsolationLevel
        Friend Inner As SqliteTransaction

        Friend Sub New(connection As OleDbConnection, inner As SqliteTransaction, level As IsolationLevel)
            _connection = connection
            Me.Inner = inner
            _level = level
        End Sub

        Public Shadows ReadOnly Property Connection As OleDbConnection
            Get
                Return _connection
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return _level
            End Get
        End Property

        Public Overrides Sub Commit()
            Finish()
            Try
                Inner.Commit()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        Public Overrides Sub Rollback()
            Finish()
            Try
                Inner.Rollback()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        Private Sub Finish()
            If Inner Is Nothing OrElse _connection.Pending IsNot Me Then
                Throw New InvalidOperationException("This OleDbTransaction has completed; it is no longer usable.")
            End If
            _connection.Pending = Nothing
        End Sub

        ''' <summary>Disposing a transaction that was neither committed nor rolled back rolls it back.</summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Inner IsNot Nothing Then
                If _connection.Pending Is Me Then _connection.Pending = Nothing
                Inner.Dispose()
                Inner = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The error a database operation raises.</summary>
    Public NotInheritable Class OleDbException
        Inherits DbException

        ''' <summary>
        ''' This stub has no Errors collection, which the real OleDbException fills from the
        ''' provider's errors.
        ''' </summary>
        Friend Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
