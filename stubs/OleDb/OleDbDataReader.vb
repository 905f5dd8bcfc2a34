' Stand-in for System.Data.OleDb over SQLite (Mono.Data.Sqlite), used because Mono's OleDb is not
' implemented. This file: the data reader.

''' <summary>
''' A forward-only cursor over the rows a command read (OleDbCommand reads them all at once).
''' Values come as SQLite gives them: Int64 for integers, String for text, Double for reals,
''' Boolean for columns declared BIT or BOOLEAN, DBNull for NULL.
''' </summary>
Public Class OleDbDataReader
    Implements IDisposable

    Private ReadOnly m_table As DataTable
    Private m_row As Integer = -1
    Private m_closed As Boolean

    Friend Sub New(table As DataTable)
        m_table = table
    End Sub

    Public Function Read() As Boolean
        If m_closed OrElse m_row >= m_table.Rows.Count Then Return False
        m_row += 1
        Return m_row < m_table.Rows.Count
    End Function

    Default Public ReadOnly Property Item(index As Integer) As Object
        Get
            Return CurrentRow()(index)
        End Get
    End Property

    ''' <summary>The column is found by name, ignoring case.</summary>
    Default Public ReadOnly Property Item(name As String) As Object
        Get
            If Not m_table.Columns.Contains(name) Then Throw New IndexOutOfRangeException(name)
            Return CurrentRow()(name)
        End Get
    End Property

    Public ReadOnly Property HasRows As Boolean
        Get
            Return m_table.Rows.Count > 0
        End Get
    End Property

    Public ReadOnly Property IsClosed As Boolean
        Get
            Return m_closed
        End Get
    End Property

    Public ReadOnly Property FieldCount As Integer
        Get
            Return m_table.Columns.Count
        End Get
    End Property

    Public Function GetName(index As Integer) As String
        Return m_table.Columns(index).ColumnName
    End Function

    Public Function GetValue(index As Integer) As Object
        Return Item(index)
    End Function

    Public Function IsDBNull(index As Integer) As Boolean
        Return Convert.IsDBNull(Item(index))
    End Function

    Public Sub Close()
        m_closed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

    Private Function CurrentRow() As DataRow
        If m_closed Then Throw New InvalidOperationException("Invalid attempt to read when the reader is closed.")
        If m_row < 0 OrElse m_row >= m_table.Rows.Count Then Throw New InvalidOperationException("No data exists for the row/column.")
        Return m_table.Rows(m_row)
    End Function
End Class
