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

    ''' <summary>
    ''' Writes the option file that the program reads from its folder, pointing at new databases
    ''' made from the shipped SQL, with the given extra "name=value" options, reads it, and opens
    ''' the databases through globals.OpenDBConnection, as LoginForm does.
    ''' </summary>
    Public Sub Configure(ByVal ParamArray options() As String)
        Dim config As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "myconfig.cfg")
        IO.File.WriteAllLines(config, New String() {
            "dbtype=MSACCESS",
            "dbconnectionstring=Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Create("emarc.sql"),
            "queueconnectionstring=Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Create("phinmsq.sql")}.Concat(options))
        NegEx.configoption.Initialize(config)
        HL7Reader.globals.OpenDBConnection()
    End Sub

    ''' <summary>Configure, then the start form's globals.Initialize, with admin logged in.</summary>
    Public Sub StartProgram(ByVal ParamArray options() As String)
        Configure(options)
        HL7Reader.globals.g_UserID = "admin"
        HL7Reader.globals.Initialize()
    End Sub

    Public Function Scalar(ByVal con As OleDb.OleDbConnection, ByVal sql As String) As Object
        Return New OleDb.OleDbCommand(sql, con).ExecuteScalar()
    End Function
End Module
