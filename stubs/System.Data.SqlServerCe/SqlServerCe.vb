' Stand-in for System.Data.SqlServerCe (SQL Server Compact, a Windows DLL): the database is one
' SQLite file, named as the connection string's Data Source names it, used through Mono's own
' Mono.Data.Sqlite. The given SQL runs as it is. Passwords and other connection settings are not
' enforced: SQLite here has no encryption.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Friend Module SqlCeConnectionString

        ''' <summary>
        ''' The database file named by "Data Source" (quotes and spaces allowed, as SQL Server Compact takes it).
        ''' </summary>
        Friend Function DataSource(ByVal connectionString As String) As String
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            Dim value As Object = Nothing
            If builder.TryGetValue("Data Source", value) OrElse builder.TryGetValue("DataSource", value) Then
                Return CStr(value).Trim()
            End If
            Throw New SqlCeException("The connection string has no Data Source.")
        End Function

        ''' <summary>
        ''' The connection string SQLite takes for the same file.
        ''' </summary>
        Friend Function ForSqlite(ByVal connectionString As String) As String
            Dim builder As New DbConnectionStringBuilder()
            builder("Data Source") = DataSource(connectionString)
            builder("Version") = "3"
            Return builder.ConnectionString
        End Function

    End Module

    Public Class SqlCeException
        Inherits DbException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

    Public Class SqlCeEngine
        Implements IDisposable

        Private ReadOnly LocalConnectionString As String

        Public Sub New(ByVal connectionString As String)
            LocalConnectionString = connectionString
        End Sub

        ''' <summary>
        ''' Creates the empty database file; it must not exist yet.
        ''' </summary>
        Public Sub CreateDatabase()
            Dim fileName As String = DataSource(LocalConnectionString)
            If File.Exists(fileName) Then
                Throw New SqlCeException(String.Format("The database file already exists. [ File name = {0} ]", fileName))
            End If
            Try
                Using connection As New SqliteConnection(ForSqlite(LocalConnectionString))
                    connection.Open()
                    Using command As SqliteCommand = connection.CreateCommand()
                        ' Writes the file header, so the new file is a database and not an empty file.
                        command.CommandText = "PRAGMA user_version = 0; VACUUM;"
                        command.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Brings the database to the current format. A SQLite file has one format, so this only
        ''' checks that the file is there and opens as a database.
        ''' </summary>
        Public Sub Upgrade()
            Using connection As New SqlCeConnection(LocalConnectionString)
                connection.Open()
                Dim command As SqlCeCommand = connection.CreateCommand()
                command.CommandText = "PRAGMA schema_version"
                command.ExecuteScalar()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class SqlCeConnection
        Implements IDisposable

        Friend ReadOnly Inner As SqliteConnection

        Private ReadOnly ConnectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
            Inner = New SqliteConnection(ForSqlite(connectionString))
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        ''' <summary>
        ''' Opens the database file; a missing file is an error, as in SQL Server Compact.
        ''' </summary>
        Public Sub Open()
            Dim fileName As String = DataSource(ConnectionString)
            If Not File.Exists(fileName) Then
                Throw New SqlCeException(String.Format("The database file cannot be found. Check the path to the database. [ Data Source = {0} ]", fileName))
            End If
            Try
                Inner.Open()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand() With {.Connection = Me}
        End Function

        ''' <summary>
        ''' As in SQL Server Compact, the transaction takes no lock until a command carries it:
        ''' SQLite's transaction begins when one is given it, so that commands on other
        ''' connections before then do not wait on this one.
        ''' </summary>
        Public Function BeginTransaction() As SqlCeTransaction
            Return New SqlCeTransaction(Me)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub

    End Class

    Public Class SqlCeTransaction

        Private _inner As SqliteTransaction
        Private ReadOnly _connection As SqlCeConnection

        Friend Sub New(ByVal connection As SqlCeConnection)
            _connection = connection
        End Sub

        ''' <summary>
        ''' SQLite's transaction, begun on the first call.
        ''' </summary>
        Friend ReadOnly Property Inner As SqliteTransaction
            Get
                Try
                    If _inner Is Nothing Then _inner = _connection.Inner.BeginTransaction()
                Catch ex As SqliteException
                    Throw New SqlCeException(ex.Message, ex)
                End Try
                Return _inner
            End Get
        End Property

        Public ReadOnly Property Connection As SqlCeConnection
            Get
                Return _connection
            End Get
        End Property

        Public Sub Commit()
            Try
                If _inner IsNot Nothing Then _inner.Commit()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Rollback()
            Try
                If _inner IsNot Nothing Then _inner.Rollback()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Sub

    End Class

    Public Class SqlCeCommand
        Implements IDisposable

        Friend ReadOnly Inner As New SqliteCommand()
        Private _connection As SqlCeConnection
        Private _transaction As SqlCeTransaction
        Private ReadOnly _parameters As SqlCeParameterCollection

        Public Sub New()
            _parameters = New SqlCeParameterCollection(Inner)
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            Me.New()
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Property CommandText As String
            Get
                Return Inner.CommandText
            End Get
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public Property Connection As SqlCeConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As SqlCeConnection)
                _connection = value
                Inner.Connection = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        Public Property Transaction As SqlCeTransaction
            Get
                Return _transaction
            End Get
            Set(ByVal value As SqlCeTransaction)
                _transaction = value
                Inner.Transaction = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        Public ReadOnly Property Parameters As SqlCeParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Public Sub Prepare()
            Try
                Inner.Prepare()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Try
                Return Inner.ExecuteNonQuery()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        Public Function ExecuteScalar() As Object
            Try
                Return Inner.ExecuteScalar()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        Public Function ExecuteReader() As DbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As DbDataReader
            Try
                Return Inner.ExecuteReader(behavior)
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub

    End Class

    Public Class SqlCeParameter

        Friend ReadOnly Inner As SqliteParameter

        Friend Sub New(ByVal inner As SqliteParameter)
            Me.Inner = inner
        End Sub

        Public Property Value As Object
            Get
                Return Inner.Value
            End Get
            Set(ByVal value As Object)
                Inner.Value = value
            End Set
        End Property

    End Class

    Public Class SqlCeParameterCollection

        Private ReadOnly _command As SqliteCommand
        Private ReadOnly _list As New List(Of SqlCeParameter)

        Friend Sub New(ByVal command As SqliteCommand)
            _command = command
        End Sub

        ''' <summary>
        ''' Adds a parameter with the given name and value.
        ''' </summary>
        Public Function Add(ByVal parameterName As String, ByVal value As Object) As SqlCeParameter
            Dim parameter As New SqlCeParameter(New SqliteParameter(parameterName, value))
            _command.Parameters.Add(parameter.Inner)
            _list.Add(parameter)
            Return parameter
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqlCeParameter
            Return Add(parameterName, value)
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As SqlCeParameter
            Get
                Return _list(index)
            End Get
        End Property

    End Class

    Public Class SqlCeDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As SqlCeConnection)
            Me.SelectCommand = New SqlCeCommand(selectCommandText, selectConnection)
        End Sub

        Public Property SelectCommand As SqlCeCommand

        ''' <summary>
        ''' Fills (or adds) the table named srcTable in dataSet with the rows the select command gives.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Try
                Using adapter As New SqliteDataAdapter(SelectCommand.Inner)
                    Return adapter.Fill(dataSet, srcTable)
                End Using
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

    End Class

End Namespace
