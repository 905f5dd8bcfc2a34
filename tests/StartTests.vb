Imports HL7Reader

''' <summary>
''' The steps LoginForm takes, without its window: the option file, OpenDBConnection, Login,
''' then globals.Initialize as the start form runs it.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub TheAdministratorLogsInAndTheProgramInitializes()
        Dim config As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "myconfig.cfg")
        IO.File.WriteAllLines(config, New String() {
            "dbtype=MSACCESS",
            "dbconnectionstring=Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TestDatabase.Create("emarc.sql"),
            "queueconnectionstring=Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TestDatabase.Create("phinmsq.sql")})
        NegEx.configoption.Initialize(config)
        globals.OpenDBConnection()

        Assert.False(globals.DataService.Login("admin", "not the password"))
        Assert.True(globals.DataService.Login("admin", "admin123"))
        globals.Initialize()
        Assert.True(globals.DataService.isauthorized("admin", globals.Functions.OpenBatches))
        Assert.Equal(7, CInt(globals.g_oNegEx.PrenegDistance))
    End Sub
End Class
