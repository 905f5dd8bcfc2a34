''' <summary>
''' Lists the users from DataService.getusers and assigns batch BatchID to the chosen one, then logs
''' the action and shows a confirmation. The form never sets BatchID itself, so the caller must set
''' it before the form is shown.
''' </summary>
Public Class AssignBatch
    Friend BatchID As Integer

    Private Sub AssignBatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As DataTable
        Dim row As DataRow
        Dim lItem As ListItem

        dt = DataService.getusers
        lstUsers.Items.Clear()
        For Each row In dt.Rows
            lItem = New ListItem
            ' Value holds the userID. btnAssign_Click passes it to assignbatch and also uses it in
            ' place of the name in the log text and the message box.
            lItem.Value = row.Item("userID")
            lItem.Text = row.Item("Name")
            lstUsers.Items.Add(lItem)
        Next
    End Sub

    Private Sub btnAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssign.Click
        If lstUsers.SelectedItem IsNot Nothing Then
            DataService.assignbatch(BatchID, lstUsers.SelectedItem.value)
            DataService.LogUserAction(0, 0, BatchID, UserAction.AssignBatchToUser, g_UserID, "Assigned batch: " & BatchID & " to " & lstUsers.SelectedItem.value)
            MsgBox("Batch : " & BatchID & " is assigned to " & lstUsers.SelectedItem.value)
            ' Close, as Mono leaves the owner disabled when a modal form is disposed after a
            ' message box.
            Me.Close()
        Else
            MsgBox("Please select a user to assign the batch to.", MsgBoxStyle.OkOnly, "eMaRC Plus")
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel disposes the form directly, whereas Assign closes it. Nothing is assigned or
        ' logged on this path.
        Me.Dispose()
    End Sub
End Class
