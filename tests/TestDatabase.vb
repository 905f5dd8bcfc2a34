''' <summary>
''' Makes a database file from the shipped SQL, as the start command does, and opens it through
''' the OleDb stand-in with a Jet connection string.
''' </summary>
Public Module TestDatabase
    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function Create(ByVal sqlFile As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString & ".db")
        Using con As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & path)
            con.Open()
            Using cmd = con.CreateCommand()
                cmd.CommandText = IO.File.ReadAllText(IO.Path.Combine(Folder, "Database", sqlFile))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return path
    End Function

    ''' <summary>A new main database, set as the DataManager's connection.</summary>
    Public Function Open() As OleDb.OleDbConnection
        Dim con As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Create("emarc.sql"))
        con.Open()
        dataservice.DataManager.m_con = con
        Return con
    End Function

    Public Function Scalar(ByVal con As OleDb.OleDbConnection, ByVal sql As String) As Object
        Return New OleDb.OleDbCommand(sql, con).ExecuteScalar()
    End Function
End Module
