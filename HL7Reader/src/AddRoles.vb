''' <summary>
''' Lists the roles with those of the user whose ID User puts in Tag ticked; ticking or unticking
''' a role grants or withdraws it at once.
''' It is closed before it is disposed: under Mono a modal form that is only disposed leaves
''' its owner disabled.
''' </summary>
Public Class AddRoles

    Private Sub AddRoles_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtUserRoles As DataTable = DataService.GetUserRoles(Me.Tag)
        For Each rowRole As DataRow In DataService.GetRoles.Rows
            lstRoles.Items.Add(New ListItem(rowRole("roleid"), rowRole("description"), 0), dtUserRoles.Select("role = " & rowRole("roleid")).Length > 0)
        Next
        ' Joined only now, so that the ticks set above are not taken for changes.
        AddHandler lstRoles.ItemCheck, AddressOf lstRoles_ItemCheck
    End Sub

    Private Sub lstRoles_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        Dim item As ListItem = lstRoles.Items(e.Index)
        If e.NewValue = CheckState.Checked Then
            DataService.AddUserRole(Me.Tag, item.Value)
            DataService.LogUserAction(0, 0, 0, UserAction.ChangeRoleForUser, g_UserID, "Added role " & item.Text & " to " & Me.Tag)
        Else
            DataService.RemoveUserRole(Me.Tag, item.Value)
            DataService.LogUserAction(0, 0, 0, UserAction.ChangeRoleForUser, g_UserID, "Removed role " & item.Text & " from " & Me.Tag)
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
        Me.Dispose()
    End Sub
End Class
