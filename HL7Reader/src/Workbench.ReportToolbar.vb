' Handles the workbench toolbar buttons: moving through the message list, adding an abstract tab,
' changing a report's status, filtering, finding and printing. Most handlers act on the first
' selected item in lstMessages, whose text is passed to DataService as the message key. Abstract
' handlers find the selected tab's panel under "pnl" plus the tab name. After each status dialog
' closes, the batch status for importid is recomputed.
Partial Public Class Workbench
    Inherits System.Windows.Forms.Form

    Private Sub btnNext_Click(sender As Object, e As System.EventArgs) Handles btnNext.Click
        Dim foundindex As Integer

        ' Only the first selected index counts. With nothing selected nothing happens, and on the
        ' last row (index 9 of 10 items) a message is shown instead of moving.
        If lstMessages.SelectedItems.Count > 0 Then
            foundindex = lstMessages.SelectedIndices(0)
            If foundindex < lstMessages.Items.Count - 1 Then
                lstMessages.Items(foundindex + 1).Selected = True
            Else
                MsgBox("Reached the end of list.", , "eMaRC Plus")
            End If
        End If

    End Sub

    Private Sub ToolStripButton2_Click(sender As System.Object, e As System.EventArgs) Handles btnAddAbstract.Click
        Dim tab1 As TabPage = New TabPage()
        ' Later handlers look up this tab's panel as "pnl" plus its name, so "pnlNew" here. The
        ' empty Tag is what the abstract printout shows as its reference ID.
        tab1.Name = "New"
        tab1.Tag = ""
        ' Fields are loaded before the tab joins tababstracts, and InitAbstract runs only after it
        ' has been added.
        Call LoadAbstractFields(tab1)
        tababstracts.TabPages.Add(tab1)
        InitAbstract(tab1, "datamap")
        ' The count already includes the new tab, so with two existing tabs this one is titled
        ' "Abstract 3".
        tab1.Text = "Abstract " & tababstracts.TabPages.Count
        tababstracts.SelectedTab = tab1
    End Sub

    Private Sub btnComment_Click(sender As System.Object, e As System.EventArgs) Handles btnComment.Click
        Dim loncomment As AbstractorComments
        loncomment = New AbstractorComments
        Dim tbpage As TabPage
        tbpage = frmWorkbench.tababstracts.SelectedTab
        Dim pnlabstract As Panel
        ' Find(...)(0) requires the panel, and the abstractorcomment control inside it, to exist
        ' on the selected tab, or the indexing fails.
        pnlabstract = tbpage.Controls.Find("pnl" & tbpage.Name, False)(0)
        loncomment.txtComment.Text = pnlabstract.Controls.Find("abstractorcomment", False)(0).Text
        loncomment.Show()
    End Sub

    Private Sub btnNonReportable_Click(sender As System.Object, e As System.EventArgs) Handles btnNonReportable.Click
        Dim strUserID As String
        Dim frmNonReport As NonReportable
        ' A report in status 2 is refused and the dialog never opens, so its status stays as it
        ' is.
        If DataService.gethl7messagestatus(lstMessages.SelectedItems(0).Text) = 2 Then
            strUserID = UCase(DataService.getreportuser(lstMessages.SelectedItems(0).Text))
            MsgBox("This report has been marked as Consult for: " & strUserID & vbCrLf & _
                     "You cannot change the status of this report.", , "eMaRC Plus")
            Exit Sub
        End If
        frmNonReport = New NonReportable
        frmNonReport.MSGID = lstMessages.SelectedItems(0).Text
        frmNonReport.Owner = Me
        frmNonReport.ShowDialog()
        ' ShowDialog blocks until the dialog closes, so the batch completeness check sees whatever
        ' the dialog changed. The batch is set to 1 when complete and 0 otherwise.
        If DataService.isbatchcomplete(importid) Then
            DataService.setbatchstatus(importid, 1)
        Else
            DataService.setbatchstatus(importid, 0)
        End If
    End Sub

    Private Sub btnConsult_Click(sender As System.Object, e As System.EventArgs) Handles btnConsult.Click
        Dim frmHold As HoldReport
        Dim strUserID As String
        Dim strHoldUserID As String
        ' Abstracts are saved before any status check, so edits are kept even when the handler
        ' exits early.
        SaveAbstracts(lstMessages.SelectedItems(0).Text)
        Dim lstindex As Integer
        lstindex = lstMessages.SelectedIndices(0)
        If DataService.gethl7messagestatus(lstMessages.SelectedItems(0).Text) = ProcessStatus.Consult Then
            strUserID = UCase(DataService.getreportuser(lstMessages.SelectedItems(0).Text))
            strHoldUserID = UCase(DataService.getbatchuser(importid))
            ' Only the user whose name matches the batch user may remove consult. UCase makes the
            ' comparison ignore case.
            If UCase(g_UserID) = strHoldUserID Then
                If MsgBox("This report has been marked as Consult for " & strUserID & "." & vbCrLf & _
                         "Do you want to remove consult?" & vbCrLf & _
                         "Click Yes if you want to remove consult." & vbCrLf & _
                         "If you remove consult the status of this report will change to Review.", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                    ' Removing consult reassigns the report to the current user and sets its
                    ' stored status to 0. The list row is then updated to match.
                    DataService.assignreport(lstMessages.SelectedItems(0).Text, g_UserID)
                    DataService.SetHL7MessageStatus(lstMessages.SelectedItems(0).Text, 0)
                    lstMessages.SelectedItems(0).SubItems(9).Text = 0
                    ' Selects the first row and then the remembered row again, so the selection
                    ' moves off this report and back onto it.
                    lstMessages.Items(0).Selected = True
                    lstMessages.Items(lstindex).Selected = True
                    pnlHeader.ForeColor = Color.Black
                    lblStatus.Text = "Review"
                    lstMessages.SelectedItems(0).SubItems(10).Text = 0
                    ' The Review text is written into subitem 9 after the header and label are
                    ' reset, and it replaces the value set just above.
                    lstMessages.SelectedItems(0).SubItems(9).Text = 1 & "-Review"
                End If
            Else
                MsgBox("You cannot remove consult on this report")
            End If
            ' The Consult branch always returns, so the hold dialog opens only for reports that
            ' are not in Consult.
            Exit Sub
        End If
        frmHold = New HoldReport
        frmHold.MsgID = lstMessages.SelectedItems(0).Text
        frmHold.Owner = Me
        frmHold.ShowDialog()
        If DataService.isbatchcomplete(importid) Then
            DataService.setbatchstatus(importid, 1)
        Else
            DataService.setbatchstatus(importid, 0)
        End If
    End Sub

    Private Sub btnFilter_Click(sender As System.Object, e As System.EventArgs) Handles btnFilter.Click
        Dim frmFilter As Reports_Filter

        frmFilter = New Reports_Filter
        frmFilter.Owner = Me
        ' The filter dialog is modal and owned by the workbench.
        frmFilter.ShowDialog()
    End Sub

    Private Sub ToolStrip2_ItemClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip2.ItemClicked

    End Sub

    Private Sub ReadFilter()
        DataService.ReadFilter(blncomplete, blnreview, blnconsult, blnexported, blnnonreportable, blnnonrelevant)
    End Sub

    Private Sub btnPrintReport_Click(sender As System.Object, e As System.EventArgs) Handles btnPrintReport.Click

        ' Prints whatever page WebBrowser1 is currently showing.
        WebBrowser1.Print()
    End Sub


    Private Sub btnHL7Format_Click(sender As System.Object, e As System.EventArgs)
        Dim frmMessage As New HL7Message
        ' Shows the stored message text for the selected item in a modal viewer.
        frmMessage.rtfHL7.Text = DataService.GetHL7Message(lstMessages.SelectedItems(0).Text)
        frmMessage.ShowDialog()
    End Sub

    Private Sub btnPrintAbstract_Click(sender As System.Object, e As System.EventArgs) Handles btnPrintAbstract.Click

        Dim loncontrol As Control
        Dim mydoc As HtmlDocument
        Dim abstractfields As DataTable
        Dim lonfield As DataRow
        Dim lonstring As String
        Dim lonvalue As String
        Dim lonkey As String
        Dim loncomment As String
        Dim lontabpage As TabPage
        Dim pnlabstract As Panel
        Dim loncombo As ComboBox
        Dim WebReport As New WebReport

        ' Navigating to an empty address gives the hidden report browser a document that the HTML
        ' below can be written into.
        WebReport.WebBrowser1.Navigate("")
        mydoc = WebReport.WebBrowser1.Document
        abstractfields = g_selectedabstractfields
        lonstring = ""
        lonvalue = ""
        lonkey = ""
        loncomment = ""
        lontabpage = tababstracts.SelectedTab
        pnlabstract = lontabpage.Controls.Find("pnl" & lontabpage.Name, False)(0)
        loncomment = pnlabstract.Controls.Find("abstractorcomment", False)(0).Text

        mydoc.Write("<style> .BOLDTEXT{font-family: Arial; font-size: 10pt; font-weight: bold}; BODY {Font-face:Arial; Font-size:11pt} </style>")
        mydoc.Write("<BODY>")
        mydoc.Write("<center class='BOLDTEXT'> Abstract Reference ID:" & lontabpage.Tag & "</center>")
        mydoc.Write("<table>")
        ' Each row of g_selectedabstractfields names a control by NAACCR_Item_No. Rows with no
        ' matching control on the panel are left out of the table.
        For Each lonfield In abstractfields.Rows
            lonkey = lonfield("NAACCR_Item_No")
            lonstring = lonfield("Description")
            If pnlabstract.Controls.Find(lonkey, False).Length > 0 Then
                mydoc.Write("<tr>")
                loncontrol = pnlabstract.Controls.Find(lonkey, False)(0)
                ' Combo boxes report SelectedValue rather than the displayed text, so coded values
                ' are printed.
                If loncontrol.GetType().FullName = GetType(ComboBox).FullName Then
                    loncombo = loncontrol
                    lonvalue = loncombo.SelectedValue
                Else
                    lonvalue = loncontrol.Text
                End If
                ' Labels are cut to 25 characters, so a 30-character description keeps only its
                ' first 25.
                If Len(lonstring) > 25 Then
                    lonstring = Mid(lonstring, 1, 25)
                End If
                mydoc.Write("<td class='BOLDTEXT' width='500px' valign='top'>" & lonstring & ":</td> <td valign='top'> " & lonvalue & "</td>")
                mydoc.Write("</tr>")
            End If
        Next
        mydoc.Write("</table>")
        mydoc.Write("</body>")
        ' The browser is refreshed before printing so that the written document is the one sent to
        ' the printer.
        WebReport.WebBrowser1.Refresh()
        WebReport.WebBrowser1.Print()

    End Sub


    Private Sub btnFind_Click(sender As System.Object, e As System.EventArgs) Handles btnFind.Click
        ' Opens the search window without blocking, with the workbench as its owner.
        Search.Show(Me)
    End Sub

End Class
