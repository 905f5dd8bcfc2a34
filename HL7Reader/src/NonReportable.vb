' A dialog that records a decision on one pathology report, identified by MSGID: delete it, send
' it back for review as reportable, or mark it non-reportable, with a reason from the drop-down or
' the free-text box. Loading fills the drop-down with stored reasons and pre-fills the free text
' with the report's notes. OK runs the chosen data-service call, logs it, updates the owning
' Workbench's header, status and selected row, then moves the selection on and closes.
Imports System.Windows.Forms
Imports System.Data

Public Class NonReportable
    ''' <summary>
    ''' Must be set before the form loads, because Load reads the report's notes with it.
    ''' </summary>
    Friend MSGID As Integer

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' The form is rejected only when both reason inputs are empty; when both are filled, the
        ' drop-down text wins in every branch below.
        If cmbNonReportableReasons.Text = "" And txtOtherReason.Text = "" Then
            MsgBox("You must select or type a reason for making this report nonreportable.", MsgBoxStyle.Exclamation, "eMaRC Plus")
            Exit Sub
        End If
        ' Owner must be a Workbench for this conversion to succeed.
        Dim wb As Workbench = Owner
        Dim comment As String
        If radDelete.Checked = True Then
            If MsgBox("Do you want to delete this report and all the associated abstracts?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                If cmbNonReportableReasons.Text <> "" Then
                    comment = cmbNonReportableReasons.Text
                    DataService.DeletePathReport(MSGID, cmbNonReportableReasons.Text)
                Else
                    comment = txtOtherReason.Text
                    DataService.DeletePathReport(MSGID, txtOtherReason.Text)
                End If
                DataService.loguseraction(MSGID, 0, DataService.getimportid(MSGID), 2, g_UserID, "Report deleted as nonreportable, user comment: " & comment)
                ' Assumes a row is selected in the list.
                globals.frmWorkbench.lstMessages.SelectedItems(0).Remove()
            End If
        ElseIf rdReportable.Checked = True Then
            If cmbNonReportableReasons.Text <> "" Then
                DataService.MarkPathReportReportableManually(MSGID, cmbNonReportableReasons.Text)
            Else
                DataService.MarkPathReportReportableManually(MSGID, txtOtherReason.Text)
            End If
            DataService.loguseraction(MSGID, 0, DataService.getimportid(MSGID), UserAction.ChangeStatus, g_UserID, "marked for review")
            wb.pnlHeader.ForeColor = Color.Black
            wb.lblStatus.Text = "Status: " & "Review"
            wb.btnNonReportable.Text = "Non-reportable"
            ' Column 10 holds the status code and column 9 holds code and label, here
            ' "0-Reportable".
            wb.lstMessages.SelectedItems(0).SubItems(10).Text = 0
            wb.lstMessages.SelectedItems(0).SubItems(9).Text = 0 & "-" & "Reportable"
        Else
            If cmbNonReportableReasons.Text <> "" Then
                DataService.MarkPathReportNonreportableManually(MSGID, cmbNonReportableReasons.Text)
            Else
                DataService.MarkPathReportNonreportableManually(MSGID, txtOtherReason.Text)
            End If
            DataService.loguseraction(MSGID, 0, DataService.getimportid(MSGID), UserAction.ChangeStatus, g_UserID, "marked as non-reportable")
            wb.pnlHeader.ForeColor = Color.Red
            wb.lblStatus.Text = "Status: " & "Non-reportable"
            ' Non-reportable uses code 3, giving "3-Non-reportable" in column 9.
            wb.lstMessages.SelectedItems(0).SubItems(10).Text = 3
            wb.lstMessages.SelectedItems(0).SubItems(9).Text = 3 & "-" & "Non-reportable"
        End If
        ' Only a typed reason with no drop-down choice is saved, so an existing list entry is not
        ' added again.
        If chkAddtolist.Checked = True And txtOtherReason.Text <> "" And cmbNonReportableReasons.Text = "" Then
            cmbNonReportableReasons.Items.Add(txtOtherReason.Text)
            cmbNonReportableReasons.Text = txtOtherReason.Text
            DataService.addnonreportablereason(cmbNonReportableReasons.Text, MSGID)
        End If
        ' Selects the row after previndex; for example, previndex 4 of 6 items selects index 5,
        ' while on the last row nothing is selected.
        If wb.previndex < wb.lstMessages.Items.Count - 1 Then
            wb.lstMessages.Items(wb.previndex + 1).Selected() = True
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub NonReportable_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim nonreportabletable As DataTable
        nonreportabletable = DataService.getnonreportablereasons()
        For Each row As DataRow In nonreportabletable.Rows
            cmbNonReportableReasons.Items.Add(row.Item("Reason"))
        Next
        ' Pre-filled notes let the OK check pass even when nothing new is typed.
        txtOtherReason.Text = DataService.GetPathNotes(MSGID)
    End Sub
End Class
