''' <summary>
''' Adds a user with a name, user ID and password. User opens it with itself as Owner, and its list
''' gains the new user.
''' It is closed before it is disposed: under Mono a modal form that is only disposed leaves
''' its owner disabled.
''' </summary>
Public Class AddUser

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim policy As Entities.PasswordPolicy = DataService.GetPasswordPolicy
        ' A strong-password policy holds the rule a new password must match and the text that
        ' explains it.
        If policy.StrongPassword AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(txtPassword.Text, policy.ValidationRegularExpression) Then
            MsgBox(policy.ValidationDescription, MsgBoxStyle.Exclamation, "eMaRC Plus")
            Exit Sub
        End If
        Try
            DataService.AddUser(txtName.Text, txtUserID.Text, txtPassword.Text)
        Catch ex As Exception
            ' AddUser refuses a user ID or a name that already exists.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "eMaRC Plus")
            Exit Sub
        End Try
        DataService.LogUserAction(0, 0, 0, UserAction.CreateUser, g_UserID, "Added " & txtName.Text & " (" & txtUserID.Text & ")")
        CType(Owner, User).lstUsers.Items.Add(New ListItem(txtUserID.Text, txtName.Text, 0))
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
        Me.Dispose()
    End Sub
End Class
