''' <summary>
''' Edits six shared status flags: on load the checkboxes mirror them, OK writes them back,
''' optionally persists them, then has the owning Workbench reload its list in batch mode.
''' </summary>
Public Class Reports_Filter
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        blnconsult = Me.chkConsult.Checked
        blnreview = Me.chkReview.Checked
        blncomplete = Me.chkComplete.Checked
        blnnonreportable = Me.chkNonreportable.Checked
        blnexported = Me.chkExported.Checked
        blnnonrelevant = Me.chkNonrelevant.Checked
        Dim Workbench As Workbench
        ' Saving is optional; the shared flags are already updated, so the reload uses them either
        ' way.
        If Me.chkSave.Checked = True Then
            DataService.SaveFilter(blncomplete, blnreview, blnconsult, blnexported, blnnonreportable, blnnonrelevant)
        End If
        ' The form must be shown with a Workbench as owner, or the next line fails.
        Workbench = Me.Owner
        Workbench.Source = "batch"
        Workbench.LoadMessageList("NameLast")
        Me.Close()
    End Sub

    Private Sub Reports_Filter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.chkComplete.Checked = blncomplete
        Me.chkReview.Checked = blnreview
        Me.chkConsult.Checked = blnconsult
        Me.chkExported.Checked = blnexported
        Me.chkNonreportable.Checked = blnnonreportable
        Me.chkNonrelevant.Checked = blnnonrelevant
    End Sub

    ''' <summary>
    ''' Closing here keeps the shared flags unchanged, since only OK writes them.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
