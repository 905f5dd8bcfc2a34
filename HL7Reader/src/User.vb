''' <summary>
''' A user-management form that loads every user from DataService.GetUsers into a list box, keeping
''' each user ID as the item value and the name as its text. The add, delete and role buttons are
''' disabled when the logged-on user, g_UserID, lacks role 2. Selecting a user shows its ID, its
''' name and a read-only list of its roles. The delete, role and password handlers all act on the
''' selected item's value, and the role handler rebuilds the roles panel after its dialog closes.
''' </summary>
Public Class User

    Private Sub User_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
 
        Dim objDT As DataTable = DataService.GetUsers
        Dim objRow As DataRow
        Dim objItem As ListItem

        For Each objRow In objDT.Rows
            objItem = New ListItem
            ' The value holds the userID that the delete, role and password handlers later pass on
            ' as the user key.
            objItem.value = objRow("userID")
            objItem.Text = objRow("Name")
            lstUsers.Items.Add(objItem)
        Next

        ' Disable functionality  if user doesn't have Administratant role

        If Not DataService.HasRole(g_UserID, 2) Then
            ' Role 2 is the same check the password handler uses, and the password button is left
            ' enabled so users without it can still change their own password.
            btnAdd.Enabled = False
            btnDelete.Enabled = False
            btnRole.Enabled = False
            btnSetPassword.Enabled = True
        End If

     End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lstUsers.SelectedIndex >= 0 Then
            If MsgBox("Delete user: " & lstUsers.SelectedItem.ToString, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' The database delete and the log entry run before RemoveAt, because SelectedIndex
                ' still points at the chosen item only until it is removed from the list.
                DataService.DeleteUser(lstUsers.SelectedItem.value)
                DataService.LogUserAction(0, 0, 0, UserAction.DeleteUser, g_UserID, "Deleted " & lstUsers.SelectedItem.ToString)
                lstUsers.Items.RemoveAt(lstUsers.SelectedIndex)
            End If
        Else
            MsgBox("Select a user to delete.", MsgBoxStyle.Exclamation, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        My.Forms.AddUser.Owner = Me
        My.Forms.AddUser.ShowDialog()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetPassword.Click
        Dim bUserPrivilegeOk As Boolean = False

        If lstUsers.SelectedIndex = -1 Then
            MsgBox("Select a user from the list to change the password.", MsgBoxStyle.Exclamation, "eMaRC Plus")
            Return
        End If

        ' Holders of role 2 may change any user's password, and everyone else falls through to the
        ' self-only check below.
        bUserPrivilegeOk = DataService.HasRole(g_UserID, 2)

        If bUserPrivilegeOk Then
            My.Forms.ChangePassword.Tag = lstUsers.SelectedItem.value

            My.Forms.ChangePassword.ShowDialog()
            Return
        End If
        ' allow current logon user to change password 
        If g_UserID.Equals(lstUsers.SelectedItem.Value.ToString, StringComparison.InvariantCultureIgnoreCase) Then
            ' This is reached only when the selected ID matches g_UserID ignoring case, for
            ' example "ADMIN" against "admin".
            My.Forms.ChangePassword.Tag = lstUsers.SelectedItem.value
            My.Forms.ChangePassword.ShowDialog()
            Return
        Else
            MsgBox("You do not have privilege to change password for the selected account.", MsgBoxStyle.Information, "eMaRC Plus")
            Return
        End If
      
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Dispose()
    End Sub

    Private Sub lstUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstUsers.SelectedIndexChanged
        Dim objDT As DataTable
        Dim objRow As DataRow
        Dim objCheckbox As CheckBox
        Dim nTop, nLeft As Integer

        ' This happens when datasource is set for the listbox and it's cleared 
        If lstUsers.SelectedItems.Count = 0 Then Return

        txtUserName.Text = lstUsers.SelectedItem.text
        txtUserID.Text = lstUsers.SelectedItem.value

        ' display roles associated with the user

        objDT = DataService.GetUserRoles(txtUserID.Text)
        nTop = 0
        nLeft = 4

        ' The loop runs backwards because disposing a control removes it from the panel and shifts
        ' later indexes, so a forward loop would skip every other control.
        For i As Integer = pnlRoles.Controls.Count - 1 To 0 Step -1
            pnlRoles.Controls(i).Dispose()
        Next
        pnlRoles.Controls.Clear()
        Refresh()

        For Each objRow In objDT.Rows
            objCheckbox = New CheckBox
            ' Checkboxes stack 20 pixels apart from the top, so the third role sits at Top 40, and
            ' they are disabled and checked because they only display roles.
            objCheckbox.Top = nTop
            objCheckbox.Left = nLeft
            objCheckbox.Enabled = False
            objCheckbox.Checked = True
            objCheckbox.Text = objRow("Description")
            pnlRoles.Controls.Add(objCheckbox)
            nTop = nTop + 20
        Next

        Refresh()
    End Sub


    Private Sub btnRole_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRole.Click
        If lstUsers.SelectedIndex = -1 Then
            MsgBox("Select a user to add/remove role", MsgBoxStyle.Exclamation, "eMaRC Plus")
            Return
        End If

        My.Forms.AddRoles.Tag = lstUsers.SelectedItem.value
        ' The dialog is modal, so the call after it runs once the dialog closes and redraws the
        ' panel from the database.
        My.Forms.AddRoles.ShowDialog()
        ' Show the selected user's roles as they now are.
        lstUsers_SelectedIndexChanged(sender, e)
    End Sub


    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Dispose()
    End Sub
End Class
