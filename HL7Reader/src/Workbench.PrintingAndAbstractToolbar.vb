' Turns the workbench's current report and abstracts into screen output, print jobs and saved
' state. GetHeader builds an HTML head whose script shows a histology popup when the pointer is
' over a numbered anchor, and GetHTMLPipedPathReport writes a name/value table into a WebBrowser.
' PrintRichTextContents copies text into myRichTextBoxEx, and the three print handlers then page
' it, sharing m_nFirstCharOnPage as the position to resume from. The save, complete and delete
' handlers act on the first selected entry of lstMessages and the selected abstract tab, so a list
' selection must exist before they run.
Option Strict Off
Imports System.Text
Imports System.IO
Imports System
Imports System.Data
Imports System.windows.forms

Partial Public Class Workbench
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Splits the report body on the anchor opening so each piece after the first starts with an
    ''' anchor id. Each numeric id gets its histology text from DataService, and one JavaScript
    ''' array entry is emitted for it. The result holds the popup div and the script but no body.
    ''' </summary>
    Private Function GetHeader(ByVal body As String) As String
        Dim a_msg(,) As String
        Dim p_msg_split As Object

        Dim phistory As Integer
        Dim strHistology As String
        Dim strfield As String

        Dim sb As New StringBuilder
        ' Element 0 is the text before the first anchor, which is why the loop below starts at 1.
        p_msg_split = Split(body, "<a id = ")
        Dim ict As Integer = UBound(p_msg_split)
        ' Row icnt holds the anchor id in column 0 and its histology text in column 1.
        ReDim a_msg(ict, 2)
        sb.Append("<html>")
        sb.Append("<head>")
        sb.Append("<style>EM {Font-style:bold; Font-face:Arial; Font-size:10pt; color:red}; BODY {Font-face:Arial; Font-size:10pt} </style>")
        sb.Append("<div id='msg' style='width:240px;height=30px;background-color:yellow;position:absolute;visibility:hidden;top:10px;left=10px;'>Some message here </div>")
        sb.Append("<script>")
        sb.Append("var arrAnchors;")
        sb.Append("var arrMessage;")
        sb.Append("function loadarray() {")
        sb.Append("if (document.anchors.length==0) return;")
        ' JavaScript arrays grow on assignment, so entries beyond this initial size still fit.
        sb.Append("arrMessage = new Array(document.anchors.length-1);")
        For icnt As Integer = 1 To ict
            strfield = p_msg_split(icnt)

            ' The id is the text before the first space, as in a piece "12 name='x'>text</a>",
            ' which gives 12. Substring throws on a piece with no space, and on one with no '>' or
            ' '</a>' once the id is numeric.
            If IsNumeric(strfield.Substring(0, strfield.IndexOf(" "))) Then
                phistory = CInt(strfield.Substring(0, strfield.IndexOf(" ")))
                strHistology = strfield.Substring(strfield.IndexOf(">") + 1)
                strHistology = strHistology.Substring(0, strHistology.IndexOf("</a>"))

                a_msg(icnt, 0) = phistory
                a_msg(icnt, 1) = DataService.gethistologybyid(phistory)

                'showing one ahead since the first line of the file is an empty line
                'when converting a textstring to HTML.
                sb.Append("arrMessage[" & icnt - 1 & "] = new Array(2);")
                sb.Append("arrMessage[" & icnt - 1 & "][0] = " & phistory & ";")
                ' Backslashes are doubled before quotes are escaped so the backslash added for
                ' each quote is not doubled again. For example, O'Neil becomes O\'Neil inside the
                ' single-quoted literal.
                sb.Append("arrMessage[" & icnt - 1 & "][1] = '" & Replace(Replace(a_msg(icnt, 1), "\", "\\"), "'", "\'") & "';")

            End If
        Next
        sb.Append("}")
        sb.Append("function showdetail() {")
        sb.Append("document.body.style.cursor='pointer';")
        sb.Append("div = document.getElementById('msg');")
        sb.Append("element = event.srcElement;")
        sb.Append("for (i = 0; i < document.anchors.length; i++) {")
        ' Loose == lets the anchor's string id match the numeric id stored in the array.
        sb.Append("if (arrMessage[i][0] == element.id) {")
        sb.Append("var m; ")
        sb.Append("m = arrMessage[i][1];")
        sb.Append("break;")
        sb.Append("}")
        sb.Append("}")

        sb.Append("if (div) {")
        sb.Append("div.innerText='Histology/Behavior: ' + m;")
        ' Puts the popup 20 pixels above the anchor, adding the offset of the anchor's grandparent
        ' element.
        sb.Append("div.style.top = parseInt(element.offsetTop) + parseInt(element.parentElement.parentElement.offsetTop) - 20; ")
        ' Keeps the popup inside the page. With clientWidth 800 and offsetLeft 650, 890 > 800, so
        ' left becomes 550 and the 240px div ends at 790.
        sb.Append("if (parseInt(element.offsetLeft)+ 240  <= parseInt(document.body.clientWidth)) {")
        sb.Append("div.style.left = element.offsetLeft;} ")
        ' 250 is the 240px div width plus a 10px margin from the right edge.
        sb.Append("else { div.style.left = parseInt(document.body.clientWidth) - 250;} ")
        sb.Append("div.style.visibility='visible';")
        sb.Append("}")
        sb.Append("}")
        ' Undoes showdetail by restoring the normal cursor and hiding the popup div.
        sb.Append("function hidedetail() {")
        sb.Append("document.body.style.cursor='auto';")
        sb.Append("document.getElementById('msg').style.visibility='hidden';")
        sb.Append("}")
        sb.Append("</script>")
        sb.Append("</head>")
        Return sb.ToString
    End Function


    ''' <summary>
    ''' Writes one table row per mapping row in datamap_pipe for each case row of the selected
    ''' message, with the item name on the left and the stored value on the right.
    ''' </summary>
    Private Function GetHTMLPipedPathReport(ByVal webbrowser1 As WebBrowser) As String
        Dim found As Boolean = False
        Dim sb As New StringBuilder
        Dim ritem As DataRow
        Dim rcase As DataRow

        ' Navigating to an empty address gives the control a document that Write can fill.
        webbrowser1.Navigate("")
        Dim doc As HtmlDocument = webbrowser1.Document

        sb.Append("<style>EM {Font-style:bold; Font-face:Arial; Font-size:10pt; color:red}; BODY {Font-face:Arial; Font-size:10pt} </style>")
        sb.Append("<BODY>")
        sb.Append("<table>")
        ' Requires a selected list entry, since Item(0) throws when the selection is empty.
        For Each rcase In CType(DataService.Getpipedpathdata(lstMessages.SelectedItems.Item(0).Text), DataTable).Rows
            For Each ritem In datamap_pipe.Rows
                sb.Append("<tr>")
                sb.Append("<td valign='top' width='30%'>")
                sb.Append(ritem("NAACCRItemName") & ": ")
                sb.Append("</td>")
                sb.Append("<td valign='bottom' width='70%'>")
                ' A DBNull field becomes an empty string, so the cell is blank rather than
                ' failing.
                Dim value As String = Convert.ToString(IIf(IsDBNull(rcase.Item(ritem("DataFieldName"))), "", rcase.Item(ritem("DataFieldName"))))
                ' The import stores the text sections (pipe sequences 54 to 61) with their markup.
                sb.Append(IIf(ritem("PIPESEQUENCE") >= 54 And ritem("PIPESEQUENCE") <= 61, value, System.Net.WebUtility.HtmlEncode(value)))
                sb.Append("</td>")
                sb.Append("</tr>")
            Next
        Next
        sb.Append("<tr></tr>")
        sb.Append("</table>")
        sb.Append("</BODY>")
        doc.Write(sb.ToString)
        webbrowser1.Refresh()

    End Function

    ''' <summary>
    ''' Reloads the chosen abstract fields and then redraws the details.
    ''' </summary>
    Private Sub btnRefresh_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'refresh selected abstract fields
        RefreshVisibleFields()
        ShowDetails()
    End Sub

    Private Sub btnAbstractFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Opened modally, with this form set as the dialog's owner.
        Dim frmabstract As New SelectAbstractFields
        frmabstract.Owner = Me
        frmabstract.ShowDialog(Me)
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PrintRichTextContents()
    End Sub

    ''' <summary>
    ''' Tab 0 of the import form supplies the RTF path report and tab 1 the plain HL7 text. Any
    ''' other tab, or no import form, leaves the box's current content to be printed.
    ''' </summary>
    Public Sub PrintRichTextContents()
        If Not frmImportEx Is Nothing Then
            If frmImportEx.TabControl1.SelectedIndex = 0 Then
                myRichTextBoxEx.Rtf = frmImportEx.rtfPathReport.Rtf
            End If
            If frmImportEx.TabControl1.SelectedIndex = 1 Then
                myRichTextBoxEx.Text = frmImportEx.rtfHL7.Text
            End If
        End If
        ' Removing each handler before adding it keeps it attached once, so repeated prints do not
        ' run PrintPage twice per page.
        RemoveHandler PrintDocument1.BeginPrint, AddressOf printDoc_BeginPrint
        RemoveHandler PrintDocument1.PrintPage, AddressOf Me.printDoc_PrintPage
        RemoveHandler PrintDocument1.EndPrint, AddressOf printDoc_EndPrint
        AddHandler PrintDocument1.BeginPrint, AddressOf printDoc_BeginPrint

        AddHandler PrintDocument1.PrintPage, _
            AddressOf Me.printDoc_PrintPage
        AddHandler PrintDocument1.EndPrint, AddressOf printDoc_EndPrint
        ' Raises BeginPrint, then PrintPage once per page while HasMorePages is True, then
        ' EndPrint.
        PrintDocument1.Print()
    End Sub

    Private Sub printDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)

        ' Each print job starts again from the first character.
        m_nFirstCharOnPage = 0

    End Sub

    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' The return value is where the next page must start. For a 5000-character text, a first
        ' page returning 2100 sets HasMorePages, and paging ends once the return reaches 5000.
        m_nFirstCharOnPage = myRichTextBoxEx.FormatRange(False, e, _
                        m_nFirstCharOnPage, _
                        myRichTextBoxEx.TextLength)

        If m_nFirstCharOnPage < myRichTextBoxEx.TextLength Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

    End Sub

    Private Sub printDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)

        ' Called once after the last page, when paging has ended.
        myRichTextBoxEx.FormatRangeDone()

    End Sub

    Private Sub btnPathlabFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SelectPathLabFields As New SelectPathFields
        SelectPathLabFields.ShowDialog(Me)

    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefreshVisibleFields()
        ' Unlike btnRefresh_Click_1, the details are redrawn through frmWorkbench rather than Me.
        frmWorkbench.ShowDetails()
    End Sub

    Private Sub lblLeftSizer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLeftSizer.Click
        ShowHideList()
    End Sub

    ''' <summary>
    ''' The label shows the direction the list will move on the next click: &lt; to hide it, &gt; to
    ''' show it.
    ''' </summary>
    Private Sub ShowHideList()
        If Me.SplitContainer1.Panel1Collapsed Then
            Me.SplitContainer1.Panel1Collapsed = False
            Me.lblLeftSizer.Text = "<"
        Else
            Me.SplitContainer1.Panel1Collapsed = True
            Me.lblLeftSizer.Text = ">"
        End If
    End Sub

    Private Sub btnSaveAbstract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveAbstracts(Me.lstMessages.SelectedItems.Item(0).Text)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim a_absrefid() As Integer
        a_absrefid = GetAbstracts(Me.lstMessages.SelectedItems.Item(0).Text)

        ' An upper bound of 1 is taken to mean the report has a single abstract, which must not be
        ' deleted.
        If UBound(a_absrefid) = 1 Then
            MsgBox("This is the only abstract for this pathology report. " & _
                                             "You cannot delete this abstract. Mark this report as " & _
                                             "Non-reportable instead.")
            Return
        End If
        If MsgBox("Do you want to delete this abstract?", MsgBoxStyle.YesNo) = _
                                         MsgBoxResult.Yes Then
            DataService.DeleteAbstract(Me.tababstracts.SelectedTab.Tag)
            ' Action code 31 is logged with 0 in the first argument, where the other delete
            ' handler passes the message id.
            DataService.loguseraction(0, Me.tababstracts.SelectedTab.Tag, _
                          Me.importid, 31, _
                          g_UserID, "deleted abstract")
            MsgBox("Abstract has been deleted.")
        End If
    End Sub

    ''' <summary>
    ''' Saves first, then stops for reports in Consult status. Every abstract tab must pass
    ''' CheckCritical, and the first failure stops the completion. After that the report is marked
    ''' complete with action code 12, the list row is updated, the batch status is set, and the next
    ''' entry is selected.
    ''' </summary>
    Private Sub btnSaveAbstract_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAbstract.Click
        SaveAbstracts(Me.lstMessages.SelectedItems.Item(0).Text)
        Dim rptuser As String
        If DataService.gethl7messagestatus(Me.lstMessages.SelectedItems.Item(0).Text) = ProcessStatus.Consult Then
            rptuser = UCase(DataService.getreportuser(Me.lstMessages.SelectedItems.Item(0).Text))
            MsgBox("This report has been marked as Consult for: " & rptuser & vbNewLine & _
                "You cannot change the status of this report.", , "eMaRC Plus")
            Return
        End If
        Dim obj As TabPage
        For Each obj In frmWorkbench.tababstracts.TabPages
            If Not CheckCritical(obj.Tag) Then
                Return
            End If
        Next
        DataService.MarkPathReportComplete(Me.lstMessages.SelectedItems.Item(0).Text)
        DataService.loguseraction(Me.lstMessages.SelectedItems.Item(0).Text, 0, _
                                            DataService.getimportid(Me.lstMessages.SelectedItems.Item(0).Text), _
                                            12, g_UserID, "marked as complete")
        'show status in list
        Me.lstMessages.SelectedItems.Item(0).SubItems.Item(10).Text = ProcessStatus.Complete
        ' Sub-item 10 holds the bare status and sub-item 9 holds the status with its label.
        Me.lstMessages.SelectedItems.Item(0).SubItems.Item(9).Text = ProcessStatus.Complete & "-Complete"

        ' The batch gets status 1 once all of its reports are complete, and 0 otherwise, so
        ' completing a report may close the batch.
        If DataService.isbatchcomplete(Me.importid) Then
            DataService.setbatchstatus(Me.importid, 1)
        Else
            DataService.setbatchstatus(Me.importid, 0)
        End If

        ' Advancing stops at the last entry; previndex is the position recorded for the current
        ' selection.
        If Me.previndex < Me.lstMessages.Items.Count - 1 Then
            Me.lstMessages.Items.Item(Me.previndex + 1).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Reads the abstract as a fixed-width record and tests each selected field flagged critical.
    ''' All blank critical fields are listed together in one dialog, and False is returned if any
    ''' was found.
    ''' </summary>
    Public Function CheckCritical(ByVal AbsrefID As Integer) As Boolean
        Dim str As String = ""
        Dim rfield As DataRow
        Dim check As Boolean = True
        Dim frmmissingcritical As New MissingCritical
        str = DataService.GetAbstracts(AbsrefID)
        For Each rfield In g_selectedabstractfields.Rows
            ' ColumnStart is 1-based, so ColumnStart 10 with FieldLength 3 reads characters 10 to
            ' 12 through Substring(9, 3). And does not short-circuit, so the slice is taken for
            ' non-critical fields too, and the record must span every selected field.
            If rfield("critical") = 1 And Trim(str.Substring(rfield("ColumnStart") - 1, rfield("FieldLength"))) = "" Then
                frmmissingcritical.lstCritical.Items.Add(New ListItem(rfield("NAACCR_Item_no"), rfield("NAACCR_Item_no") & "-" & rfield("Description"), 0))
                check = False
            End If

        Next
        If Not check Then
            frmmissingcritical.Owner = Me
            frmmissingcritical.ShowDialog()
        End If
        Return check

    End Function

    ''' <summary>
    ''' Same guard and confirmation as btnDelete_Click, but it logs the message id and also removes
    ''' the deleted abstract's tab.
    ''' </summary>
    Private Sub btnDeleteAbstract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAbstract.Click
        Dim a_absrefid() As Integer
        a_absrefid = GetAbstracts(Me.lstMessages.SelectedItems.Item(0).Text)
        If UBound(a_absrefid) = 1 Then
            MsgBox("This is the only abstract for this pathology report. " & _
                                             "You cannot delete this abstract. Mark this report as " & _
                                             "Non-reportable instead.")
            Return
        End If
        If MsgBox("Do you want to delete this abstract?", MsgBoxStyle.YesNo) = _
                                         MsgBoxResult.Yes Then
            DataService.DeleteAbstract(Me.tababstracts.SelectedTab.Tag)
            DataService.loguseraction(Me.lstMessages.SelectedItems.Item(0).SubItems.Item(0).Text, _
                          Me.tababstracts.SelectedTab.Tag, _
                          Me.importid, 31, _
                          g_UserID, "deleted abstract")
            ' The tab is removed only after the delete and the log entry, so the tab strip matches
            ' the stored abstracts. Under Mono the tab control takes the focus first, as in
            ' lstMessages_SelectedIndexChanged.
            Me.tababstracts.Focus()
            ' Removes the tab of the abstract just deleted, since SelectedTab is still that tab at
            ' this point.
            Me.tababstracts.TabPages.Remove(Me.tababstracts.SelectedTab)
            MsgBox("Abstract has been deleted.")
        End If
    End Sub

    Private Sub btnCoder_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Selects the entry above the current one, shows a message at the first entry, and does
    ''' nothing when no entry is selected.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Dim idx As Integer
        If Me.lstMessages.SelectedItems.Count > 0 Then
            idx = Me.lstMessages.SelectedIndices(0)
            If idx > 0 Then
                Me.lstMessages.Items(idx - 1).Selected = True
            Else
                MsgBox("Reached the top of list.", , "eMaRC Plus")
            End If
        End If
    End Sub

End Class
