' Stand-in for SQL Server Compact (System.Data.SqlServerCe), which no registry serves.
' SqlCeConnection and SqlCeDataAdapter hand on to System.Data.SQLite, which does the real work.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SQLite

Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Inherits DbConnection

        Friend ReadOnly Inner As SQLiteConnection

        Public Sub New(connectionString As String)
            ' The connection string goes to SQLite unchanged, so it must be one that SQLite can
            ' read.
            Inner = New SQLiteConnection(connectionString)
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return Inner.BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            ' Commands are SQLite commands, so SQL runs in SQLite's dialect rather than that of
            ' SQL Server Compact.
            Return Inner.CreateCommand()
        End Function

        Protected Overrides ReadOnly Property DbProviderFactory As DbProviderFactory
            Get
                Return SQLiteFactory.Instance
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlCeDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As SqlCeConnection)
            SelectCommand = New SQLiteCommand(selectCommandText, selectConnection.Inner)
        End Sub
    End Class
End Namespace
