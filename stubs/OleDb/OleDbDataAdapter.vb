' Stand-in for System.Data.OleDb over SQLite (Mono.Data.Sqlite), used because Mono's OleDb is not
' implemented. This file: the data adapter and the command builder.
Imports System.Data.Common
Imports Mono.Data.Sqlite

''' <summary>
''' DbDataAdapter does the work (Fill, Update); InsertCommand, UpdateCommand and DeleteCommand are
''' its own (typed DbCommand, they take an OleDbCommand). As with OleDb, a command builder made on
''' the adapter supplies the insert and update commands that are not set when Update runs.
''' </summary>
Public Class OleDbDataAdapter
    Inherits DbDataAdapter

    Friend Builder As OleDbCommandBuilder

    Public Sub New()
    End Sub

    Public Sub New(selectCommand As OleDbCommand)
        Me.SelectCommand = selectCommand
    End Sub

    Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
        Me.SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
    End Sub

    Public Shadows Property SelectCommand As OleDbCommand
        Get
            Return DirectCast(MyBase.SelectCommand, OleDbCommand)
        End Get
        Set(value As OleDbCommand)
            MyBase.SelectCommand = value
        End Set
    End Property

    Protected Overrides Function Update(dataRows As DataRow(), tableMapping As DataTableMapping) As Integer
        If Builder IsNot Nothing Then
            For Each row As DataRow In dataRows
                If row.RowState = DataRowState.Added AndAlso InsertCommand Is Nothing Then InsertCommand = Builder.GetInsertCommand()
                If row.RowState = DataRowState.Modified AndAlso UpdateCommand Is Nothing Then UpdateCommand = Builder.GetUpdateCommand()
            Next
        End If
        Return MyBase.Update(dataRows, tableMapping)
    End Function
End Class

''' <summary>
''' Builds "insert into T (...) values (?, ...)" and "update T set ... where key = ?" from the
''' adapter's SelectCommand (one table, e.g. "select * from T where 1 = 2") at the time of the call.
''' Columns declared INTEGER PRIMARY KEY AUTOINCREMENT are left out of the insert, like an Access
''' AutoNumber. The update needs the table's primary key among the selected columns.
''' </summary>
Public Class OleDbCommandBuilder
    Implements IDisposable

    Private m_adapter As OleDbDataAdapter

    Public Sub New(adapter As OleDbDataAdapter)
        m_adapter = adapter
        adapter.Builder = Me
    End Sub

    Public Function GetInsertCommand() As OleDbCommand
        Dim cmd As OleDbCommand = Nothing
        Dim table As String = ReadSchema(cmd)
        Dim names As New List(Of String), marks As New List(Of String)
        For Each col As DataRow In m_schema
            If IsTrue(col("IsAutoIncrement")) Then Continue For
            names.Add(Quote(CStr(col("BaseColumnName"))))
            marks.Add("?")
            AddParameter(cmd, col, DataRowVersion.Current)
        Next
        cmd.CommandText = "insert into " & Quote(table) & " (" & String.Join(", ", names) & ") values (" & String.Join(", ", marks) & ")"
        Return cmd
    End Function

    Public Function GetUpdateCommand() As OleDbCommand
        Dim cmd As OleDbCommand = Nothing
        Dim table As String = ReadSchema(cmd)
        Dim sets As New List(Of String), keys As New List(Of DataRow)
        For Each col As DataRow In m_schema
            If IsTrue(col("IsKey")) Then keys.Add(col) : Continue For
            If IsTrue(col("IsAutoIncrement")) Then Continue For
            sets.Add(Quote(CStr(col("BaseColumnName"))) & " = ?")
            AddParameter(cmd, col, DataRowVersion.Current)
        Next
        If keys.Count = 0 Then
            Throw New InvalidOperationException("Dynamic SQL generation for the UpdateCommand is not supported against a SelectCommand that does not return any key column information.")
        End If
        Dim wheres As New List(Of String)
        For Each col As DataRow In keys
            wheres.Add(Quote(CStr(col("BaseColumnName"))) & " = ?")
            AddParameter(cmd, col, DataRowVersion.Original)
        Next
        cmd.CommandText = "update " & Quote(table) & " set " & String.Join(", ", sets) & " where " & String.Join(" and ", wheres)
        Return cmd
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_adapter IsNot Nothing AndAlso m_adapter.Builder Is Me Then m_adapter.Builder = Nothing
        m_adapter = Nothing
    End Sub

    Private m_schema As List(Of DataRow)

    ''' <summary>
    ''' Reads the select's columns from SQLite (base table, base column, key, autoincrement) into
    ''' m_schema, makes an empty command on the select's connection and returns the table name.
    ''' </summary>
    Private Function ReadSchema(ByRef cmd As OleDbCommand) As String
        Dim sel As OleDbCommand = If(m_adapter Is Nothing, Nothing, m_adapter.SelectCommand)
        If sel Is Nothing Then Throw New InvalidOperationException("The DataAdapter.SelectCommand property needs to be initialized.")
        Dim schema As DataTable
        Using sq As SqliteCommand = sel.ToSqlite(), rdr As SqliteDataReader = sq.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
            schema = rdr.GetSchemaTable()
        End Using
        m_schema = New List(Of DataRow)
        Dim table As String = Nothing
        For Each col As DataRow In schema.Rows
            If IsTrue(col("IsHidden")) OrElse Convert.IsDBNull(col("BaseTableName")) OrElse CStr(col("BaseTableName")) = "" Then Continue For
            If table Is Nothing Then table = CStr(col("BaseTableName"))
            If Not String.Equals(table, CStr(col("BaseTableName")), StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("Dynamic SQL generation is not supported against multiple base tables.")
            End If
            m_schema.Add(col)
        Next
        If table Is Nothing Then Throw New InvalidOperationException("Dynamic SQL generation is not supported against a SelectCommand that does not return any base table information.")
        cmd = New OleDbCommand("", sel.Connection)
        Return table
    End Function

    Private Shared Sub AddParameter(cmd As OleDbCommand, col As DataRow, version As DataRowVersion)
        Dim p As New OleDbParameter("?", Nothing)
        p.SourceColumn = CStr(col("ColumnName"))
        p.SourceVersion = version
        cmd.Parameters.Add(p)
    End Sub

    Private Shared Function IsTrue(value As Object) As Boolean
        Return TypeOf value Is Boolean AndAlso CBool(value)
    End Function

    Private Shared Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function
End Class
