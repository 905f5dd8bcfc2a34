Public Class PSiteLookup

  Private Sub PSiteLookup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' Closing by the user only hides the form, so LoadPSiteForm's instance is reused on the next open.
    If e.CloseReason = CloseReason.UserClosing Then
      e.Cancel = True
      Me.Hide()
    End If
  End Sub

  Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
    dgLookup.DataSource = DataService.getlookuptable("rpsites", txtSearch.Text, False, False)
    dgLookup.AutoResizeRows()
    dgLookup.Columns(0).Width = 60
    dgLookup.Columns(1).Width = 250
  End Sub

  Private Sub dgLookup_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgLookup.CellDoubleClick
    If e.RowIndex < 0 Then Exit Sub
    Dim tp As TabPage = frmWorkbench.tababstracts.SelectedTab
    ' The primary site is NAACCR item 400 on the selected abstract's panel.
    Dim pnl As Panel = DirectCast(tp.Controls.Find("pnl" + tp.Name, False)(0), Panel)
    pnl.Controls.Find("400", False)(0).Text = dgLookup.Rows(e.RowIndex).Cells(0).Value
    Me.Hide()
  End Sub

End Class
