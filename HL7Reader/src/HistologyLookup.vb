''' <summary>
''' Searches the histology3 lookup table for the text in txtSearch and shows the results in the
''' dgLookup grid of frmHistType. Double-clicking a row of this form's dgLookup copies that row's
''' first cell into the control named 522 on the workbench's selected abstract tab, then hides the
''' form.
''' </summary>
Public Class HistologyLookup

  Private Sub HistologyLookup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' Closing by the user only hides the form, so the same instance and its last search results are reused on
    ' the next open.
    If e.CloseReason = CloseReason.UserClosing Then
      e.Cancel = True
      Me.Hide()
    End If
  End Sub

  Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
    Dim dt As DataTable = DataService.getlookuptable("histology3", txtSearch.Text, False, False)
    frmHistType.dgLookup.DataSource = dt
    frmHistType.dgLookup.AutoResizeRows()
    frmHistType.dgLookup.Columns(1).DefaultCellStyle.WrapMode = DataGridViewTriState.True
    frmHistType.dgLookup.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
    frmHistType.dgLookup.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells


    ' Fixed widths take effect because column auto-sizing was switched off just above.
    frmHistType.dgLookup.Columns(0).Width = 60
    frmHistType.dgLookup.Columns(1).Width = 250

  End Sub

  Private Sub dgLookup_CellDoubleClick1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgLookup.CellDoubleClick
    ' Header cells report RowIndex -1, so double-clicks there do nothing.
    If e.RowIndex < 0 Then Exit Sub
    Dim tp As TabPage = frmWorkbench.tababstracts.SelectedTab
    ' The selected tab must hold a panel named pnl plus the tab's name, and Find only searches
    ' direct children, so the 522 control has to sit directly in that panel.
    Dim pnl As Panel = DirectCast(tp.Controls.Find("pnl" + tp.Name, False)(0), Panel)
    Dim ctrl As Control = pnl.Controls.Find("522", False)(0)
    ctrl.Text = dgLookup.Rows(e.RowIndex).Cells(0).Value
    Me.Hide()
  End Sub

  Private Sub HistologyLookup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    dgLookup.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
    dgLookup.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

  End Sub

  Private Sub dgLookup_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgLookup.CellContentClick

  End Sub


End Class
