''' <summary>
''' Sets a new password, typed twice, for the user whose ID User puts in Tag before showing it.
''' It is closed before it is disposed: under Mono a modal form that is only disposed leaves
''' its owner disabled.
''' </summary>
Public Class ChangePassword

    Private Sub ChangePassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblUser.Text = "User ID: " & Me.Tag
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim policy As Entities.PasswordPolicy
        If txtPassword.Text <> txtConfirm.Text Then
            MsgBox("The two passwords do not match.", MsgBoxStyle.Exclamation, "eMaRC Plus")
            txtConfirm.Text = ""
            txtConfirm.Focus()
            Exit Sub
        End If
        ' The same strong-password rule as for a new user.
        policy = DataService.GetPasswordPolicy
        If policy.StrongPassword AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(txtPassword.Text, policy.ValidationRegularExpression) Then
            MsgBox(policy.ValidationDescription, MsgBoxStyle.Exclamation, "eMaRC Plus")
            Exit Sub
        End If
        DataService.SetPassword(Me.Tag, txtPassword.Text)
        DataService.LogUserAction(0, 0, 0, UserAction.ChangePassword, g_UserID, "Changed password of " & Me.Tag)
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
        Me.Dispose()
    End Sub
End Class
