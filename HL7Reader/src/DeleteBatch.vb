''' <summary>
''' Deletes the chosen import batch with all its reports.
''' </summary>
Public Class DeleteBatch

    ''' <summary>
    ''' The list is cleared before filling, so loading again does not duplicate batches. Each item
    ''' carries the importid as Value and shows "importid - filename".
    ''' </summary>
    Private Sub DeleteBatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbBatches.Items.Clear()
        For Each row As DataRow In DataService.GetBatchInfo.Rows
            cmbBatches.Items.Add(New ListItem(row("importid"), row("importid") & " - " & row("filename"), cmbBatches.Items.Count))
        Next
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Without a selected batch, SelectedItem is Nothing and reading Value below would fail.
        If cmbBatches.SelectedItem Is Nothing Then
            MsgBox("Please select a batch.", MsgBoxStyle.Information, "eMaRC Plus")
            Exit Sub
        End If
        Dim BatchID As Integer = cmbBatches.SelectedItem.Value
        ' Answering No leaves the form open with the same choice; only Yes deletes, logs and
        ' closes.
        If MsgBox("Batch " & BatchID & " and all its reports will be deleted. Are you sure you want to proceed?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
            DataService.DeleteBatch(BatchID)
            DataService.LogUserAction(0, 0, BatchID, UserAction.DeleteBatch, g_UserID, "Deleted batch: " & BatchID)
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
