''' <summary>
''' Maintains roles and the functions each role is authorized to use. On load it fills a role list
''' and a checked list of all functions from DataService. Selecting a role ticks the functions
''' stored for it, and OK replaces that role's stored set with the ticked items. Roles with id 3 or
''' lower are treated as built-in: they are shown in angle brackets, their boxes are locked and they
''' cannot be deleted. Adding a role opens a separate dialog.
''' </summary>
Public Class RoleManagement

    Private Sub RoleManagement_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadRoles()
        LoadFunctions()
    End Sub

    Public Sub LoadRoles()
        Dim dt_roles As Data.DataTable
        dt_roles = DataService.getroles
        lstRoles.Items.Clear()
        ' Ids up to 3 get angle brackets so built-in roles stand out. For example, a role with id
        ' 2 and description Admin shows as <Admin>, while a role with id 7 shows its plain
        ' description.
        For Each rowRole As DataRow In dt_roles.Rows
            ' when adding listitem in the listbox, use listboxitem to specify value and name
            ' listboxitem has value property(hidden) and text property (displayed)
            If rowRole.Item("roleid") <= 3 Then ' this is standard role
                lstRoles.Items.Add(New ListItem(rowRole.Item("roleid"), "<" & rowRole.Item("Description") & ">", 0))
            Else
                lstRoles.Items.Add(New ListItem(rowRole.Item("roleid"), rowRole.Item("Description"), 0))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Lists every function once. Which boxes are ticked depends on the selected role and is set
    ''' later in lstRoles_SelectedIndexChanged.
    ''' </summary>
    Public Sub LoadFunctions()
        Dim dt_functions As Data.DataTable
        dt_functions = DataService.getfunctions
        lstAuthorizations.Items.Clear()
        For Each rowFunction As DataRow In dt_functions.Rows
            ' when adding listitem in the listbox, use listboxitem to specify value and name
            ' listboxitem has value property(hidden) and text property (displayed)
            lstAuthorizations.Items.Add(New ListItem(rowFunction.Item("code"), rowFunction.Item("Function"), 0))
        Next
    End Sub

    Private Sub lstRoles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstRoles.SelectedIndexChanged
        If lstRoles.SelectedIndex < 0 Then Exit Sub
        Dim dt_functions As Data.DataTable
        dt_functions = DataService.GetAuthorizedFunctions(lstRoles.SelectedItem.value)
        lstAuthorizations.Enabled = True
        ' Every box is cleared first and ticked only if its Value matches a functionid row for the
        ' role. This way, ticks from the previously selected role never carry over.
        For i = 0 To lstAuthorizations.Items.Count - 1
            lstAuthorizations.SetItemChecked(i, False)
            For Each rowFunction As DataRow In dt_functions.Rows
                If lstAuthorizations.Items(i).Value = rowFunction.Item("functionid") Then
                    lstAuthorizations.SetItemChecked(i, True)
                    Exit For
                End If
            Next
        Next
        ' Built-in roles get SelectionMode None so their authorizations are shown but cannot be
        ' edited, while user roles allow one selection at a time.
        If lstRoles.SelectedItem.value <= 3 Then
            lstAuthorizations.SelectionMode = SelectionMode.None
        Else
            lstAuthorizations.SelectionMode = SelectionMode.One
        End If
    End Sub

    ''' <summary>
    ''' The Focused test limits the undo to user clicks. The programmatic SetItemChecked calls made
    ''' while a role is being selected therefore still take effect.
    ''' </summary>
    Private Sub lstAuthorizations_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lstAuthorizations.ItemCheck
        ' Under Mono a click still ticks a box when SelectionMode is None, so a click on a
        ' built-in role's box is undone here.
        If lstAuthorizations.SelectionMode = SelectionMode.None AndAlso lstAuthorizations.Focused Then e.NewValue = e.CurrentValue
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes the form without saving, so any changes to the ticks are discarded.
        Me.Dispose()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim item As ListItem
        ' Saving replaces the role's whole set: all stored functions are deleted first, then each
        ' ticked item is added back, so unticked ones disappear. Running the steps in the other
        ' order would delete the new set. With no role selected, nothing is written.
        If lstRoles.SelectedIndex >= 0 Then
            DataService.deletefunctions(lstRoles.SelectedItem.value)

            For Each item In lstAuthorizations.CheckedItems
                DataService.addfunction(lstRoles.SelectedItem.value, item.Value)
            Next
        End If
        Me.Dispose()
    End Sub

    Private Sub btnAddRole_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRole.Click
        AddRole.Owner = Me
        ' ShowDialog blocks until the add-role dialog closes.
        AddRole.ShowDialog()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lstRoles.SelectedIndex >= 0 Then
            ' Uses the same id rule as LoadRoles, so built-in roles are refused before the
            ' confirmation prompt appears.
            If lstRoles.SelectedItem.value <= 3 Then
                MsgBox("You can only delete user created roles.", MsgBoxStyle.Information, "eMaRC Plus")
                Exit Sub
            End If
            If MsgBox("Are you sure you want to delete role: " & lstRoles.SelectedItem.text & "?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                DataService.deleterole(lstRoles.SelectedItem.value)
                ' Reloading rebuilds the list from DataService, so the deleted role disappears
                ' from it.
                LoadRoles()
            End If
        Else
            MsgBox("Please select the role you want to delete.")
        End If
    End Sub
End Class
