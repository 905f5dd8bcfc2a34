''' <summary>
''' Users and roles through DataManager, as the forms AddUser, ChangePassword, AddRoles, AddRole and
''' RoleManagement call it, on a database made from the shipped SQL.
''' </summary>
Public Class UsersAndRolesTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own new database file, which
    ''' Open also sets as the DataManager's shared connection.
    ''' </summary>
    Private ReadOnly con As OleDb.OleDbConnection = TestDatabase.Open()
    Private ReadOnly db As New dataservice.DataManager

    ''' <summary>
    ''' Closes the connection after each test; the file stays in the temp folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        con.Close()
    End Sub

    <Fact>
    Public Sub AnAddedUserLogsInAndThenOnlyWithTheNewPassword()
        db.AddUser("Clerk One", "clerk", "clerk123")
        Assert.True(db.Login("clerk", "clerk123"))

        db.SetPassword("clerk", "newpass1")

        Assert.False(db.Login("clerk", "clerk123"))
        Assert.True(db.Login("clerk", "newpass1"))
        ' Changing one user's password leaves the other users' logins as they were.
        Assert.True(db.Login("admin", "admin123"))
    End Sub

    <Fact>
    Public Sub ARoleGrantsItsFunctionsToItsUsersUntilWithdrawn()
        db.AddUser("Clerk One", "clerk", "clerk123")
        Assert.True(db.AddRole("Reader"))
        ' A second role with the same description is refused, and AddRole returns False.
        Assert.False(db.AddRole("Reader"))
        Dim reader As Integer = CInt(db.GetRoles.Select("description = 'Reader'")(0)("roleid"))
        Assert.True(reader > 3)
        db.AddFunction(reader, HL7Reader.globals.Functions.OpenBatches)
        db.AddFunction(reader, HL7Reader.globals.Functions.GlobalSearch)
        ' Grants given to a role do not reach a user until that role is assigned to the user.
        Assert.False(db.isAuthorized("clerk", HL7Reader.globals.Functions.OpenBatches))

        db.AddUserRole("clerk", reader)
        Assert.True(db.isAuthorized("clerk", HL7Reader.globals.Functions.OpenBatches))
        Assert.True(db.isAuthorized("clerk", HL7Reader.globals.Functions.GlobalSearch))
        Assert.False(db.isAuthorized("clerk", HL7Reader.globals.Functions.ExportAbstracts))

        ' RoleManagement saves a role by deleting its grants and adding the ticked ones.
        db.DeleteFunctions(reader)
        db.AddFunction(reader, HL7Reader.globals.Functions.OpenBatches)
        ' After the grants are deleted and only OpenBatches is added back, GlobalSearch is no
        ' longer granted.
        Assert.False(db.isAuthorized("clerk", HL7Reader.globals.Functions.GlobalSearch))

        db.RemoveUserRole("clerk", reader)
        Assert.False(db.isAuthorized("clerk", HL7Reader.globals.Functions.OpenBatches))
    End Sub

    <Fact>
    Public Sub AUserIDThatExistsIsRefused()
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() db.AddUser("Second Admin", "admin", "secret12"))
        Assert.Contains("already exists", ex.Message)
        ' The failed add writes no row, so only the shipped admin user is left and its password
        ' still works.
        Assert.Equal(1L, CLng(TestDatabase.Scalar(con, "select count(*) from users")))
        Assert.True(db.Login("admin", "admin123"))
    End Sub
End Class
