''' <summary>
''' The abstractor's notes on the abstract of the tab selected when the form opens. OK puts the
''' edited text into that abstract's hidden comment box, which SaveAbstracts stores.
''' </summary>
Public Class AbstractorComments

    Private page As TabPage

    Private Sub AbstractorComments_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        page = frmWorkbench.tababstracts.SelectedTab
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim comment As Control = page.Controls.Find("pnl" & page.Name, False)(0).Controls.Find("abstractorcomment", False)(0)
        If comment.Text <> txtComment.Text Then
            comment.Text = txtComment.Text
            g_isabstractdirty = True
        End If
        Me.Close()
    End Sub

End Class
