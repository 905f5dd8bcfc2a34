' Stand-in for System.Data.OleDb over SQLite (Mono.Data.Sqlite), used because Mono's OleDb is not
' implemented. This file: the command, its parameters and the parameter collection.
Imports System.Data.Common
Imports Mono.Data.Sqlite

''' <summary>
''' Runs its Jet SQL on SQLite after JetSql.Rewrite. The "?" placeholders are bound by position:
''' the Nth "?" gets the Nth parameter, whatever its name; extra parameters are ignored.
''' </summary>
Public Class OleDbCommand
    Inherits DbCommand

    Private m_connection As OleDbConnection
    Private m_transaction As OleDbTransaction
    Private ReadOnly m_parameters As New OleDbParameterCollection()

    Public Sub New()
    End Sub

    Public Sub New(cmdText As String)
        CommandText = cmdText
    End Sub

    Public Sub New(cmdText As String, connection As OleDbConnection)
        CommandText = cmdText
        m_connection = connection
    End Sub

    Public Overrides Property CommandText As String = ""
    Public Overrides Property CommandTimeout As Integer = 30
    ''' <summary>
    ''' CommandType is stored but never read, so StoredProcedure or TableDirect text still runs as
    ''' plain SQL, unlike the real class, which treats those types differently.
    ''' </summary>
    Public Overrides Property CommandType As CommandType = CommandType.Text
    Public Overrides Property DesignTimeVisible As Boolean
    Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None

    Public Shadows Property Connection As OleDbConnection
        Get
            Return m_connection
        End Get
        Set(value As OleDbConnection)
            m_connection = value
        End Set
    End Property

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return m_connection
        End Get
        Set(value As DbConnection)
            m_connection = DirectCast(value, OleDbConnection)
        End Set
    End Property

    ''' <summary>A transaction already committed or rolled back is ignored (kept as Nothing).</summary>
    Public Shadows Property Transaction As OleDbTransaction
        Get
            Return m_transaction
        End Get
        Set(value As OleDbTransaction)
            m_transaction = If(value IsNot Nothing AndAlso value.Completed, Nothing, value)
        End Set
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return m_transaction
        End Get
        Set(value As DbTransaction)
            Transaction = DirectCast(value, OleDbTransaction)
        End Set
    End Property

    Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
        Get
            Return m_parameters
        End Get
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return m_parameters
        End Get
    End Property

    ''' <summary>
    ''' An empty body: Cancel does nothing here, while the real OleDbCommand.Cancel tries to stop a
    ''' running command.
    ''' </summary>
    Public Overrides Sub Cancel()
    End Sub

    ''' <summary>
    ''' An empty body: nothing is prepared and no connection check is made, while the real
    ''' OleDbCommand.Prepare prepares the command on the data source and needs an open connection.
    ''' </summary>
    Public Overrides Sub Prepare()
    End Sub

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return New OleDbParameter()
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Using cmd As SqliteCommand = ToSqlite()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Using cmd As SqliteCommand = ToSqlite()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Shadows Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(Query(CommandBehavior.Default))
    End Function

    ''' <summary>Used by DbDataAdapter.Fill.</summary>
    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return Query(behavior).CreateDataReader()
    End Function

    ''' <summary>
    ''' Runs the query and reads all its rows at once, so no SQLite statement stays open (an open
    ''' statement would hold a lock on the file). Duplicate column names get 1, 2, ... appended.
    ''' </summary>
    Private Function Query(behavior As CommandBehavior) As DataTable
        Dim table As New DataTable()
        Using cmd As SqliteCommand = ToSqlite(), rdr As SqliteDataReader = cmd.ExecuteReader()
            For i As Integer = 0 To rdr.FieldCount - 1
                Dim name As String = rdr.GetName(i), unique As String = name
                Dim n As Integer = 0
                While table.Columns.Contains(unique)
                    n += 1
                    unique = name & n
                End While
                table.Columns.Add(unique, rdr.GetFieldType(i))
            Next
            While rdr.Read()
                Dim values(rdr.FieldCount - 1) As Object
                rdr.GetValues(values)
                table.Rows.Add(values)
            End While
        End Using
        ' The connection closes as soon as the rows are buffered, not when the reader is closed as
        ' in the real class.
        If (behavior And CommandBehavior.CloseConnection) <> 0 Then m_connection.Close()
        Return table
    End Function

    ''' <summary>The SQLite command for the rewritten SQL, with the parameters bound by position.</summary>
    Friend Function ToSqlite() As SqliteCommand
        If m_connection Is Nothing OrElse m_connection.Inner Is Nothing Then
            Throw New InvalidOperationException("The command requires an open and available Connection.")
        End If
        Dim placeholders As Integer
        Dim sql As String = JetSql.Rewrite(CommandText, placeholders)
        If placeholders > m_parameters.Count Then
            Throw New InvalidOperationException("No value given for one or more required parameters.")
        End If
        ' The command's Transaction is not checked here, while the real OleDbCommand throws when
        ' its connection has a pending transaction that the command does not name.
        Dim cmd As New SqliteCommand(sql, m_connection.Inner)
        cmd.CommandTimeout = CommandTimeout
        For i As Integer = 0 To placeholders - 1
            ' Only Value is passed on: DbType and Size are ignored, while the real OleDbParameter
            ' uses them to type the value.
            cmd.Parameters.AddWithValue("@p" & (i + 1), JetSql.ToSqliteValue(m_parameters(i).Value))
        Next
        Return cmd
    End Function
End Class

Public Class OleDbParameter
    Inherits DbParameter

    Public Sub New()
    End Sub

    Public Sub New(name As String, value As Object)
        ParameterName = name
        Me.Value = value
    End Sub

    Public Overrides Property DbType As DbType = DbType.Object
    Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
    Public Overrides Property IsNullable As Boolean = True
    Public Overrides Property ParameterName As String = ""
    Public Overrides Property Size As Integer
    Public Overrides Property SourceColumn As String = ""
    Public Overrides Property SourceColumnNullMapping As Boolean
    Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
    Public Overrides Property Value As Object

    Public Overrides Sub ResetDbType()
        DbType = DbType.Object
    End Sub
End Class

''' <summary>An ordered list of parameters; names are kept but binding is by position.</summary>
Public Class OleDbParameterCollection
    Inherits DbParameterCollection

    Private ReadOnly m_list As New List(Of OleDbParameter)()

    Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
        Return Add(New OleDbParameter(parameterName, value))
    End Function

    Public Overloads Function Add(parameter As OleDbParameter) As OleDbParameter
        ' Nothing is accepted and added here, while the real collection throws
        ' ArgumentNullException.
        m_list.Add(parameter)
        Return parameter
    End Function

    Public Overloads Overrides Function Add(value As Object) As Integer
        Add(DirectCast(value, OleDbParameter))
        Return m_list.Count - 1
    End Function

    Default Public Shadows ReadOnly Property Item(index As Integer) As OleDbParameter
        Get
            Return m_list(index)
        End Get
    End Property

    Public Overrides ReadOnly Property Count As Integer
        Get
            Return m_list.Count
        End Get
    End Property

    Public Overrides ReadOnly Property SyncRoot As Object
        Get
            Return m_list
        End Get
    End Property

    Public Overrides Sub AddRange(values As Array)
        For Each v As Object In values
            Add(v)
        Next
    End Sub

    Public Overrides Sub Clear()
        m_list.Clear()
    End Sub

    Public Overloads Overrides Function Contains(value As Object) As Boolean
        Return IndexOf(value) >= 0
    End Function

    Public Overloads Overrides Function Contains(value As String) As Boolean
        Return IndexOf(value) >= 0
    End Function

    Public Overrides Sub CopyTo(array As Array, index As Integer)
        DirectCast(m_list, ICollection).CopyTo(array, index)
    End Sub

    Public Overrides Function GetEnumerator() As IEnumerator
        Return m_list.GetEnumerator()
    End Function

    Protected Overloads Overrides Function GetParameter(index As Integer) As DbParameter
        Return m_list(index)
    End Function

    Protected Overloads Overrides Function GetParameter(parameterName As String) As DbParameter
        Return m_list(RequireIndex(parameterName))
    End Function

    Public Overloads Overrides Function IndexOf(value As Object) As Integer
        Return m_list.IndexOf(TryCast(value, OleDbParameter))
    End Function

    Public Overloads Overrides Function IndexOf(parameterName As String) As Integer
        Return m_list.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Overrides Sub Insert(index As Integer, value As Object)
        m_list.Insert(index, DirectCast(value, OleDbParameter))
    End Sub

    Public Overrides Sub Remove(value As Object)
        m_list.Remove(DirectCast(value, OleDbParameter))
    End Sub

    Public Overloads Overrides Sub RemoveAt(index As Integer)
        m_list.RemoveAt(index)
    End Sub

    Public Overloads Overrides Sub RemoveAt(parameterName As String)
        m_list.RemoveAt(RequireIndex(parameterName))
    End Sub

    Protected Overloads Overrides Sub SetParameter(index As Integer, value As DbParameter)
        m_list(index) = DirectCast(value, OleDbParameter)
    End Sub

    Protected Overloads Overrides Sub SetParameter(parameterName As String, value As DbParameter)
        m_list(RequireIndex(parameterName)) = DirectCast(value, OleDbParameter)
    End Sub

    Private Function RequireIndex(parameterName As String) As Integer
        Dim i As Integer = IndexOf(parameterName)
        If i < 0 Then Throw New IndexOutOfRangeException("No parameter named '" & parameterName & "'.")
        Return i
    End Function
End Class
