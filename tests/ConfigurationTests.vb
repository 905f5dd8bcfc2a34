Imports HL7Reader

''' <summary>
''' The option file as the configuration form writes it and the next start reads it, and the
''' connection test the form offers.
''' </summary>
Public Class ConfigurationTests

    ''' <summary>
    ''' Writes the given lines as the option file in the startup folder, replacing any earlier one,
    ''' and returns its path for Initialize.
    ''' </summary>
    Private Function WriteConfig(ByVal ParamArray lines() As String) As String
        Dim config As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "myconfig.cfg")
        IO.File.WriteAllLines(config, lines)
        Return config
    End Function

    <Fact>
    Public Sub SavedSettingsAreWhatTheNextStartUses()
        ' Connection strings are written in plain text with encryption off. They point at
        ' databases that TestDatabase.Create builds from the two SQL files.
        Dim config As String = WriteConfig(
            "dbtype=MSACCESS",
            "dbconnectionstring=Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TestDatabase.Create("emarc.sql"),
            "queueconnectionstring=Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TestDatabase.Create("phinmsq.sql"),
            "encrypt=no")
        NegEx.configoption.Initialize(config)
        Dim f As New Configuration
        ' The form is shown first, then edited and saved as a user would do it.
        f.Show()
        f.txtPreneg.Text = "3"
        f.chkEncrypt.Checked = True
        f.SaveSettings()
        f.Close()
        ' With encryption checked, the saved file must no longer carry the connection strings as
        ' readable text.
        Assert.DoesNotContain("Data Source", IO.File.ReadAllText(config))

        ' The next start: LoginForm's steps, then the start form's.
        NegEx.configoption.Initialize(config)
        globals.OpenDBConnection()
        Assert.True(globals.DataService.Login("admin", "admin123"))
        globals.Initialize()
        ' The distance typed into the form, 3, must reach the NegEx object through the saved file
        ' after the login and start steps.
        Assert.Equal(3, CInt(globals.g_oNegEx.PrenegDistance))
    End Sub

    <Fact>
    Public Sub OptionsWrittenAreReadBackAndTheOthersKept()
        ' The file includes a comment line and a key in mixed case, Prenegcount, so that reading
        ' back tests case handling.
        Dim config As String = WriteConfig(
            "# a comment",
            "dbtype=MSACCESS",
            "dbconnectionstring=Provider=Microsoft.Jet.OLEDB.4.0;Data Source=emarc.db",
            "Prenegcount=7")
        NegEx.configoption.Initialize(config)
        Dim changed As New Dictionary(Of String, String)
        ' Keys are given in other cases than the file uses. PRENEGCOUNT must update the existing
        ' line, and Notify, absent from the file, must be added.
        changed("PRENEGCOUNT") = "2"
        changed("Notify") = "True"
        NegEx.configoption.SaveOptions(changed)

        NegEx.configoption.Initialize(config)
        Assert.Equal("2", NegEx.configoption.GetOption("prenegcount"))
        Assert.Equal("True", NegEx.configoption.GetOption("notify"))
        ' Options left out of the changed set keep their values.
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=emarc.db", NegEx.configoption.GetOption("dbconnectionstring"))
        Assert.Equal("MSACCESS", NegEx.configoption.GetOption("dbtype"))
        ' The existing line keeps its own spelling of the key and takes the new value.
        Assert.Contains("Prenegcount=2", IO.File.ReadAllLines(config))
    End Sub

    <Fact>
    Public Sub TheTestOpensTheShippedDatabase()
        ' CheckDBConnection returns True when a connection to the created database opens.
        Assert.True(globals.CheckDBConnection("MSAccess", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TestDatabase.Create("emarc.sql")))
    End Sub

    ' CheckDBConnection shows a message box when the connection fails, which a test cannot
    ' reach; the failure it reports is the connection's Open throwing.
    <Fact>
    Public Sub AConnectionToAMissingFileDoesNotOpen()
        ' The file sits under a folder named by a new Guid, so it is absent and Open must throw
        ' FileNotFoundException.
        Dim con As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString, "emarc.db"))
        Assert.Throws(Of IO.FileNotFoundException)(Sub() con.Open())
    End Sub
End Class
