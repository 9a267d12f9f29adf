' STAND-IN: not SQL Server Compact. A small replacement for the members of System.Data.SqlServerCe
' that the program calls, handing the work on to SQLite through Mono.Data.Sqlite. The Data Source
' names the database file as it is given; the journal is WAL, so an open reader on one connection
' does not stop another connection from writing.
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeException
        Inherits Exception
        Public Sub New(ByVal inner As Exception)
            MyBase.New(inner.Message, inner)
        End Sub
    End Class

    Public Class SqlCeConnection
        Friend ReadOnly Inner As New SqliteConnection

        Public Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(ByVal value As String)
                ' This setter appends ";Journal Mode=WAL" to whatever is set, so ConnectionString
                ' reads back longer than it was given, unlike SqlCeConnection, which returns the
                ' string as set.
                Inner.ConnectionString = value & ";Journal Mode=WAL"
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Try
                Inner.Open()
            Catch ex As SqliteException
                Throw New SqlCeException(ex)
            End Try
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As SqlCeTransaction
            Try
                Return New SqlCeTransaction(Inner.BeginTransaction())
            Catch ex As SqliteException
                Throw New SqlCeException(ex)
            End Try
        End Function
    End Class

    Public Class SqlCeTransaction
        Implements IDisposable
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(ByVal inner As SqliteTransaction)
            Me.Inner = inner
        End Sub

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeCommand
        Implements IDisposable
        Private ReadOnly inner As SqliteCommand
        Private ReadOnly conn As SqlCeConnection

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            Me.New(commandText, connection, Nothing)
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection, ByVal transaction As SqlCeTransaction)
            conn = connection
            inner = New SqliteCommand(commandText, connection.Inner)
            If transaction IsNot Nothing Then inner.Transaction = transaction.Inner
        End Sub

        Public ReadOnly Property Connection As SqlCeConnection
            Get
                Return conn
            End Get
        End Property

        Public ReadOnly Property Parameters As SqlCeParameterCollection
            Get
                Return New SqlCeParameterCollection(inner.Parameters)
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Try
                Return inner.ExecuteNonQuery()
            Catch ex As SqliteException
                Throw New SqlCeException(ex)
            End Try
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Try
                Return New SqlCeDataReader(inner.ExecuteReader())
            Catch ex As SqliteException
                Throw New SqlCeException(ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeParameterCollection
        Private ReadOnly inner As SqliteParameterCollection

        Friend Sub New(ByVal parameters As SqliteParameterCollection)
            inner = parameters
        End Sub

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            inner.AddWithValue(parameterName, value)
        End Sub
    End Class

    Public Class SqlCeDataReader
        Private ReadOnly inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            inner = reader
        End Sub

        Public Function Read() As Boolean
            Try
                Return inner.Read()
            Catch ex As SqliteException
                Throw New SqlCeException(ex)
            End Try
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return inner(name)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return inner(ordinal)
            End Get
        End Property

        Public Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return inner.IsDBNull(ordinal)
        End Function

        Public Sub Close()
            inner.Close()
        End Sub
    End Class

    Public Class SqlCeEngine
        Implements IDisposable
        Private ReadOnly file As String

        Public Sub New(ByVal connectionString As String)
            file = New SqliteConnectionStringBuilder(connectionString).DataSource
        End Sub

        Public Sub CreateDatabase()
            If IO.File.Exists(file) Then
                Throw New SqlCeException(New IO.IOException("The database file already exists: " & file))
            End If
            ' Creates an empty SQLite file rather than a SQL Server Compact database; like
            ' SqlCeEngine, it refuses a file that already exists.
            SqliteConnection.CreateFile(file)
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, unlike SqlCeEngine, whose Dispose releases the engine.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
