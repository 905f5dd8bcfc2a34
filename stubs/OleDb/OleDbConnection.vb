' Stand-in for System.Data.OleDb over SQLite (Mono.Data.Sqlite), used because Mono's OleDb is not
' implemented. This file: the connection and the transaction.
Imports System.Data.Common
Imports Mono.Data.Sqlite

''' <summary>
''' Keeps the Jet connection string as given ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=FILE"),
''' so the callers' Jet branches run, and opens FILE with SQLite. A relative FILE is taken from the
''' program's folder. A missing file makes Open throw, as Jet does.
''' </summary>
Public Class OleDbConnection
    Inherits DbConnection

    Private m_connectionString As String = ""
    Friend Inner As SqliteConnection

    Shared Sub New()
        ' The functions the rewritten SQL calls (see JetSql.vb). SQLite binds them at each Open.
        SqliteFunction.RegisterFunction(GetType(JetDateFunction))
        SqliteFunction.RegisterFunction(GetType(IsNumericFunction))
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    Public Overrides Property ConnectionString As String
        Get
            Return m_connectionString
        End Get
        Set(value As String)
            m_connectionString = If(value, "")
        End Set
    End Property

    ''' <summary>The Data Source value of the connection string, as written there.</summary>
    Public Overrides ReadOnly Property DataSource As String
        Get
            For Each part As String In m_connectionString.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(part.Substring(0, eq).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return part.Substring(eq + 1).Trim().Trim(""""c, "'"c)
                End If
            Next
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return SqliteConnection.SQLiteVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            If Inner IsNot Nothing AndAlso Inner.State = ConnectionState.Open Then Return ConnectionState.Open
            Return ConnectionState.Closed
        End Get
    End Property

    Public Overrides Sub Open()
        If State = ConnectionState.Open Then
            Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
        End If
        Dim file As String = DataSource.Replace("\"c, "/"c)
        If file = "" Then Throw New InvalidOperationException("The connection string names no Data Source.")
        If Not IO.Path.IsPathRooted(file) Then file = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)
        If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Could not find file '" & file & "'.", file)
        Dim csb As New SqliteConnectionStringBuilder()
        csb.DataSource = file
        csb.FailIfMissing = True
        Dim con As New SqliteConnection(csb.ToString())
        con.Open()
        Inner = con
    End Sub

    Public Overrides Sub Close()
        If Inner IsNot Nothing Then
            Inner.Dispose()
            Inner = Nothing
        End If
    End Sub

    Public Shadows Function BeginTransaction() As OleDbTransaction
        Return DirectCast(BeginDbTransaction(IsolationLevel.Unspecified), OleDbTransaction)
    End Function

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        If State <> ConnectionState.Open Then Throw New InvalidOperationException("BeginTransaction requires an open and available Connection.")
        Return New OleDbTransaction(Me, Inner.BeginTransaction())
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New OleDbCommand("", Me)
    End Function

    Public Overrides Sub ChangeDatabase(databaseName As String)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Close()
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>
''' A SQLite transaction on the connection. SQLite statements on the connection run inside it
''' whether or not a command names it, so OleDbCommand.Transaction is only kept for show; a
''' transaction already committed or rolled back is dropped when assigned to a command.
''' </summary>
Public Class OleDbTransaction
    Inherits DbTransaction

    Private ReadOnly m_connection As OleDbConnection
    Private ReadOnly m_inner As SqliteTransaction
    Friend Completed As Boolean

    Friend Sub New(connection As OleDbConnection, inner As SqliteTransaction)
        m_connection = connection
        m_inner = inner
    End Sub

    ''' <summary>The connection, or Nothing once the transaction is committed or rolled back.</summary>
    Public Shadows ReadOnly Property Connection As OleDbConnection
        Get
            Return If(Completed, Nothing, m_connection)
        End Get
    End Property

    Protected Overrides ReadOnly Property DbConnection As DbConnection
        Get
            Return Connection
        End Get
    End Property

    Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
        Get
            Return IsolationLevel.Serializable
        End Get
    End Property

    Public Overrides Sub Commit()
        CheckOpen()
        m_inner.Commit()
        Completed = True
    End Sub

    Public Overrides Sub Rollback()
        CheckOpen()
        m_inner.Rollback()
        Completed = True
    End Sub

    Private Sub CheckOpen()
        If Completed Then Throw New InvalidOperationException("This OleDbTransaction has completed; it is no longer usable.")
    End Sub
End Class
