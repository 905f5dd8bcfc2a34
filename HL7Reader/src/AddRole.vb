''' <summary>
''' Adds a role by its description. RoleManagement opens it with itself as Owner and lists the
''' roles again afterwards.
''' It is closed before it is disposed: under Mono a modal form that is only disposed leaves
''' its owner disabled.
''' </summary>
Public Class AddRole

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' AddRole returns False when a role with this description exists.
        If Not DataService.AddRole(txtRole.Text) Then
            MsgBox("Role " & txtRole.Text & " already exists.", MsgBoxStyle.Exclamation, "eMaRC Plus")
            Exit Sub
        End If
        CType(Owner, RoleManagement).LoadRoles()
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
        Me.Dispose()
    End Sub
End Class
