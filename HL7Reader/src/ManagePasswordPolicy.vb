' Edits the stored password policy in a dialog. On load, the policy read through DataService fills
' the check boxes and text boxes. OK copies them into a new PasswordPolicy and saves it through
' DataService, while Cancel closes without saving. A check box fills in a preset pattern, and Test
' hands the current pattern to the TestPassword form.
Imports Entities

Public Class ManagePasswordPolicy

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Dispose()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim PWDPolicy As New Entities.PasswordPolicy
        ' Pattern and description are required only when strong passwords are on; otherwise empty
        ' boxes are saved as they stand.
        If chkEnforceStrongPasswords.Checked = True AndAlso (txtRegex.Text = "" Or txtValidationDescription.Text = "") Then
            MsgBox("Password validation rule and validation description boxes must be filled if you choose strong password validation.")
            Exit Sub
        Else
            PWDPolicy.ForceChangePasswordAfterFirstLogin = chkForceChangeAfterLogin.Checked
            PWDPolicy.StrongPassword = chkEnforceStrongPasswords.Checked
            PWDPolicy.ValidationRegularExpression = txtRegex.Text
            PWDPolicy.ValidationDescription = txtValidationDescription.Text
            ' A blank or non-numeric entry such as "abc" makes CInt throw InvalidCastException,
            ' and a number beyond Int32 range throws OverflowException; either stops the save and
            ' leaves the dialog open.
            Try
                PWDPolicy.PasswordChangeDays = CInt(txtPWDChangeDays.Text)
                PWDPolicy.PasswordHistory = CInt(txtPWDHistory.Text)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                MsgBox("Password change days and password history boxes must hold whole numbers.")
                Exit Sub
            End Try
            DataService.updatepasswordpolicy(PWDPolicy)
            ' The form is disposed only after the update call returns.
            Me.Dispose()
        End If
    End Sub

    Private Sub ManagePasswordPolicy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim RetrievedPWDPolicy As PasswordPolicy = DataService.getpasswordpolicy

        chkForceChangeAfterLogin.Checked = RetrievedPWDPolicy.ForceChangePasswordAfterFirstLogin()
        chkEnforceStrongPasswords.Checked = RetrievedPWDPolicy.StrongPassword()
        txtRegex.Text = RetrievedPWDPolicy.ValidationRegularExpression()
        txtValidationDescription.Text = RetrievedPWDPolicy.ValidationDescription()
        txtPWDChangeDays.Text = CStr(RetrievedPWDPolicy.PasswordChangeDays())
        txtPWDHistory.Text = CStr(RetrievedPWDPolicy.PasswordHistory())
    End Sub

    Private Sub chkDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefault.CheckedChanged
        If chkDefault.Checked Then
            ' The lookaheads reject all-digit or all-letter input, so "abc12345" passes while
            ' "12345678" and "abc$1234" fail.
            txtRegex.Text = "(?!^[0-9]*$)(?!^[a-zA-Z]*$)^([a-zA-Z0-9]{8,20})$"
            txtValidationDescription.Text = "Password must be between 8 to 20 characters, contain at least one digit and one alphabetic character, and must not contain any special characters."
        Else
            ' Unchecking clears both boxes, including any hand-typed text.
            txtRegex.text = ""
            txtValidationDescription.text = ""
        End If
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        ' The pattern is set on the default form instance before ShowDialog, so the test uses the
        ' current, unsaved text.
        My.Forms.TestPassword.regex = txtRegex.Text
        My.Forms.TestPassword.ShowDialog()
    End Sub
End Class
