''' <summary>
''' The import batches with their report counts (GetBatchInfo). The selected batch can be deleted
''' with all its reports, assigned to a user, or marked complete.
''' </summary>
Public Class ManageBatches

    Private Sub ManageBatches_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadBatches()
    End Sub

    Private Sub LoadBatches()
        ' Binding the grid to a fresh GetBatchInfo table redraws it from the database, so each
        ' action below calls this to show the new counts and status.
        dgBatches.DataSource = DataService.GetBatchInfo
    End Sub

    ''' <summary>The importid of the selected row, or 0 after a message when none is selected.</summary>
    Private Function SelectedBatch() As Integer
        ' The callers treat 0 as "no batch selected" and stop, so this message is the only
        ' feedback they give.
        If dgBatches.CurrentRow Is Nothing Then
            MsgBox("Please select a batch.", MsgBoxStyle.Information, "eMaRC Plus")
            Return 0
        End If
        ' The grid cell holds an Object, which is converted to Integer on return.
        Return dgBatches.CurrentRow.Cells("importid").Value
    End Function

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim BatchID As Integer = SelectedBatch()
        If BatchID = 0 Then Exit Sub
        If MsgBox("Batch " & BatchID & " and all its reports will be deleted. Are you sure you want to proceed?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
            DataService.DeleteBatch(BatchID)
            DataService.LogUserAction(0, 0, BatchID, UserAction.DeleteBatch, g_UserID, "Deleted batch: " & BatchID)
            LoadBatches()
        End If
    End Sub

    Private Sub btnAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssign.Click
        Dim frm As New AssignBatch
        ' The form is built before the check, but it is shown only when a batch was selected; the
        ' batches are reloaded after it closes.
        frm.BatchID = SelectedBatch()
        If frm.BatchID = 0 Then Exit Sub
        frm.ShowDialog()
        LoadBatches()
    End Sub

    Private Sub btnComplete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComplete.Click
        Dim BatchID As Integer = SelectedBatch()
        If BatchID = 0 Then Exit Sub
        ' The batch is set to status 1, which the log entry records as complete.
        DataService.SetBatchStatus(BatchID, 1)
        DataService.LogUserAction(0, 0, BatchID, UserAction.ChangeStatus, g_UserID, "Marked batch: " & BatchID & " complete")
        LoadBatches()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        LoadBatches()
    End Sub
End Class
