''' <summary>
''' Reads the configuration, opens the database and checks the user's ID and password. The
''' start form reads g_loggedon after this dialog closes.
''' </summary>
Public Class LoginForm

    Private Sub LoginForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        configoption.Initialize(Application.StartupPath & "\myconfig.cfg")
        OpenDBConnection()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If DataService.Login(txtUserID.Text, txtPassword.Text) Then
            g_UserID = txtUserID.Text
            g_loggedon = True
            DataService.loguseraction(0, 0, 0, UserAction.LoggedIn, g_UserID, "User: " & g_UserID & " logged in")
            Me.Close()
        Else
            DataService.loguseraction(0, 0, 0, UserAction.InvalidLogin, txtUserID.Text, "Invalid login: " & txtUserID.Text)
            MsgBox("Invalid user ID or password.", MsgBoxStyle.Exclamation, "eMaRC Plus")
            txtPassword.Text = ""
            txtPassword.Focus()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
