Imports HL7Reader

''' <summary>
''' The steps LoginForm takes, without its window: the option file, OpenDBConnection, Login,
''' then globals.Initialize as the start form runs it.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub TheAdministratorLogsInAndTheProgramInitializes()
        TestDatabase.Configure()

        Assert.False(globals.DataService.Login("admin", "not the password"))
        Assert.True(globals.DataService.Login("admin", "admin123"))
        globals.Initialize()
        Assert.True(globals.DataService.isauthorized("admin", globals.Functions.OpenBatches))
        Assert.Equal(7, CInt(globals.g_oNegEx.PrenegDistance))
    End Sub
End Class
