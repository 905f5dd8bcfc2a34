' Handles several Workbench form events: toggling a report's follow-back status, restoring the
' splitter and loading the message list when the form is first shown, and filling histology and
' behavior fields with codes fetched by a background worker. The follow-back handler saves
' abstracts for the selected message, flips its stored status through DataService, logs the
' change, updates the header colour, status label and list columns, then advances the selection
' using previndex. DoWork runs the code lookup off the UI thread, and RunWorkerCompleted then
' reads histcodes and psites on the UI thread and re-enables navigation.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports NegEx

Partial Public Class Workbench
    Inherits System.Windows.Forms.Form

    Private Sub btnFollowback_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFollowback.Click

        ' Saving first keeps edits to the current report from being left behind when the handler
        ' later selects the next item.
        SaveAbstracts(lstMessages.SelectedItems(0).Text)

        Dim status As Object = DataService.gethl7messagestatus(lstMessages.SelectedItems(0).Text)
        ' If the report is already in follow-back, the user is asked whether to unmark it; any
        ' other status marks it for follow-back without asking.
        If status = ProcessStatus.Followback Then

            Dim ans As MsgBoxResult = MsgBox("This report has been marked for follow-back." + vbCrLf + "Do you want to unmark it?", MsgBoxStyle.YesNo, "eMaRC Plus")

            If ans = MsgBoxResult.Yes Then
                ' Status 0 is the Review state, matching the label and list columns set just
                ' below.
                DataService.SetHL7MessageStatus(lstMessages.SelectedItems(0).Text, 0)
                ' log this event
                DataService.loguseraction(lstMessages.SelectedItems(0).Text(), 0, DataService.getimportid(lstMessages.SelectedItems(0).Text), UserAction.ChangeStatus, g_UserID, "unmarked follow-back")

                pnlHeader.ForeColor = Color.Black
                lblStatus.Text = "Status: Review"

                ' update the listview
                lstMessages.SelectedItems(0).SubItems(10).Text = 0
                ' Column 9 shows the number and name together, such as "0-Review", while column 10
                ' holds the bare number.
                lstMessages.SelectedItems(0).SubItems(9).Text = "0" + "-Review"

            End If

        Else
            ' set status to 4
            DataService.SetHL7MessageStatus(lstMessages.SelectedItems(0).Text, ProcessStatus.Followback)

            DataService.loguseraction(lstMessages.SelectedItems(0).Text(), 0, DataService.getimportid(lstMessages.SelectedItems(0).Text), UserAction.ChangeStatus, g_UserID, "marked for follow-back")

            pnlHeader.ForeColor = Color.Maroon
            lblStatus.Text = "Status: Follow-back"

            ' update the listview
            lstMessages.SelectedItems(0).SubItems(10).Text = 4
            lstMessages.SelectedItems(0).SubItems(9).Text = "4" + "-Followback"

        End If

        Dim intMsgCnt As Integer

        ' select the next report (if there is one)
        intMsgCnt = lstMessages.Items.Count - 1

        ' With 5 items intMsgCnt is 4, so previndex 3 selects item 4, while previndex 4 (the last
        ' row) leaves the selection alone.
        If previndex < intMsgCnt Then
            lstMessages.Items(previndex + 1).Selected = True
        End If
    End Sub

    Private Sub SplitContainer2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitContainer2.Resize
    End Sub
    Private Sub SplitContainer2_SplitterMoving(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterCancelEventArgs) Handles SplitContainer2.SplitterMoving
        ' Keeps splitterpos in step with the splitter while it is dragged.
        splitterpos = SplitContainer2.SplitterDistance
    End Sub

    Private Sub Workbench_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The saved splitter distance is applied before the list loads, which is sorted by the
        ' NameLast column.
        SplitContainer2.SplitterDistance = My.Settings.SplitterSetting

        LoadMessageList("NameLast")
    End Sub

    Private Sub bw_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork

        GetHistologySiteandBehaviorCodes()

    End Sub
    Private Sub bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted

        btnNext.Enabled = True
        btnBack.Enabled = True

        Me.Cursor = Cursors.Arrow

        ' populated just-retrieved histologic behavior codes
        If Not histcodes Is Nothing AndAlso UBound(histcodes) = 0 Then
            Dim tp As TabPage = tababstracts.SelectedTab
            If tp.Controls.Find("pnl" + tp.Name, False).Length > 0 Then
                Dim pnlAbstractView As Panel = tp.Controls.Find("pnl" + tp.Name, False)(0)
                If pnlAbstractView.Controls.Find("522", True).Length > 0 Then
                    If UBound(histcodes) = 0 Then
                        ' For example, "8140/3 - Adenocarcinoma" splits on " -" to "8140/3", then
                        ' on "/" to histcode "8140" and behcode "3"; text with no slash, such as
                        ' "81403", keeps its first four characters, "8140".
                        Dim tempString As String = Split(histcodes(0), " -")(0)
                        If tempString <> "" Then
                            Dim histcode As String
                            Dim behcode As String
                            If UBound(Split(tempString, "/")) = 1 Then
                                histcode = Split(tempString, "/")(0)
                                behcode = Split(tempString, "/")(1)
                            Else
                                If Len(tempString) >= 4 Then
                                    histcode = tempString.Substring(0, 4)
                                End If
                            End If

                            ' always populate the histologic code
                            Dim tb As TextBox = pnlAbstractView.Controls.Find("522", True)(0)
                            ' Only an empty box is filled and coloured aqua to flag the
                            ' auto-filled value; a value already entered is kept and shown white.
                            If tb.Text.Trim = "" Then
                                tb.Text = histcode
                                tb.BackColor = Color.Aqua
                            Else
                                tb.BackColor = Color.White
                            End If

                            Dim cmbbox As ComboBox = pnlAbstractView.Controls.Find("523", True)(0)
                            If cmbbox.Text = "" Then

                                ' Combo items are DataRowViews, and the first column of each is
                                ' compared with behcode.
                                For Each dr As DataRowView In cmbbox.Items
                                    If dr.Item(0) = behcode Then
                                        cmbbox.SelectedItem = dr
                                        Exit For
                                    End If
                                Next

                                ' The highlight depends only on behcode being non-empty, not on
                                ' whether a matching item was found.
                                If behcode <> "" Then
                                    cmbbox.BackColor = Color.Aqua
                                Else
                                    cmbbox.BackColor = Color.White
                                End If
                            Else
                                cmbbox.BackColor = Color.White
                            End If

                        End If
                    End If
                End If
            End If
        End If

        ' populated just-retrieved primary site
        If Not psites Is Nothing AndAlso UBound(psites) = 1 Then
            Dim tp As TabPage = tababstracts.SelectedTab
            If tp.Controls.Find("pnl" + tp.Name, False).Length > 0 Then
                Dim pnlAbstractView As Panel = tp.Controls.Find("pnl" + tp.Name, False)(0)
                If pnlAbstractView.Controls.Find("400", True).Length > 0 Then
                    If UBound(psites) = 1 Then
                        Dim ps As String = psites(1)
                        If ps <> "" Then
                            ' Keeps the text before the first space, so "C50.9 Breast" becomes
                            ' "C50.9".
                            ps = ps.Substring(0, ps.IndexOf(" "))
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub btnShowHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowHide.Click
        ShowHideList()
    End Sub
End Class

Public Enum rtfJustify
    Full
    Left
    Right
    Center
End Enum
