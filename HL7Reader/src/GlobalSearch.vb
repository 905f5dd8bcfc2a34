Imports dataservice

Public Class GlobalSearch

    ''' <summary>
    ''' Rebuilds the criteria on every click from the current text boxes and check boxes; nothing is
    ''' kept between searches, so each search reflects only what is on screen at that moment.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' A new DataManager is created for each search, and only SearchPatient is called on it.
        Dim NewDm As dataservice.DataManager = New dataservice.DataManager()
        Dim dt As DataTable

        Dim dr, drcriteria As DataRow
        Dim dtcriteria As DataTable

        ' Each criteria row names a database field or SQL expression in Field, the entered text in
        ' Value1, an optional second value in Value2, and a numeric SearchType code that
        ' SearchPatient interprets; the column names must match what SearchPatient reads.
        dtcriteria = New DataTable
        dtcriteria.Columns.Add("Field")
        dtcriteria.Columns.Add("Value1")
        dtcriteria.Columns.Add("Value2")
        dtcriteria.Columns.Add("SearchType")

        ' The first thirteen criteria are added even when their text box is empty, so
        ' SearchPatient receives a row for every one of them and decides itself how an empty
        ' Value1 is treated.
        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "NameLast"
        drcriteria("SearchType") = 2
        drcriteria("Value1") = txtLastName.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "NameFirst"
        drcriteria("SearchType") = 2
        drcriteria("Value1") = txtFirstName.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "SocialSecurityNumber"
        drcriteria("SearchType") = 2
        drcriteria("Value1") = txtSSN.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "PID.MedicalRecordNumber"
        drcriteria("SearchType") = 2
        drcriteria("Value1") = txtMRN.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        ' Rows with SearchType 6 or 5 fill both Value1 and Value2 from a pair of text boxes,
        ' giving a from/to pair for the field.
        drcriteria("Field") = "BirthDate"
        drcriteria("SearchType") = 6
        drcriteria("Value1") = txtDOB1.Text
        drcriteria("Value2") = txtDOB2.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "PATHLABID"
        drcriteria("SearchType") = 2
        drcriteria("Value1") = txtLabID.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "PATHORDFACILITYNAME"
        drcriteria("SearchType") = 2
        drcriteria("Value1") = txtFacilityName.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        ' Field holds an SQL expression rather than a bare column: replace() strips the hyphens
        ' from ImportDateTime, so the received-date bounds are compared against the stored value
        ' with its hyphens removed.
        drcriteria("Field") = "replace(ImportDateTime,'-','')"
        drcriteria("SearchType") = 6
        drcriteria("Value1") = txtDateRecvd1.Text
        drcriteria("Value2") = txtDateRecvd2.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "PATHREPORTNUMBER"
        drcriteria("SearchType") = 2
        drcriteria("Value1") = txtPathreportNumber.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "MESSAGECONTROLID"
        drcriteria("SearchType") = 1
        drcriteria("Value1") = txtMsgID.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        drcriteria("Field") = "SPECIMENRECEIVEDDATETIME"
        drcriteria("SearchType") = 6
        drcriteria("Value1") = txtSpecDate1.Text
        drcriteria("Value2") = txtSpecDate2.Text
        dtcriteria.Rows.Add(drcriteria)


        drcriteria = dtcriteria.NewRow
        ' The reviewer criterion is qualified with its table name, as PID.MedicalRecordNumber is
        ' above, so the field text reaches SearchPatient with its table prefix.
        drcriteria("Field") = "HL7Messages.UserID"
        drcriteria("SearchType") = 1
        drcriteria("Value1") = txtReviewedBy.Text
        dtcriteria.Rows.Add(drcriteria)

        drcriteria = dtcriteria.NewRow
        ' ReviewDate uses SearchType 5 rather than the 6 used by the other date pairs, so
        ' SearchPatient receives a different code for this pair.
        drcriteria("Field") = "ReviewDate"
        drcriteria("SearchType") = 5
        drcriteria("Value1") = txtDateReviewed1.Text
        drcriteria("Value2") = txtDateReviewed2.Text
        dtcriteria.Rows.Add(drcriteria)

        ' The last three criteria are added only when their box is non-empty, so an empty box
        ' contributes no row at all, unlike the rows above.
        If Me.txtHistologySiteText.Text <> "" Then
            drcriteria = dtcriteria.NewRow
            drcriteria("Field") = "SearchTermID"
            drcriteria("SearchType") = 4
            ' Value1 is the entered text with a leading colon and a trailing Chr(3) character
            ' appended; SearchPatient matches this composed value against SearchTermID with type
            ' 4, so changing either delimiter changes the value that is matched.
            drcriteria("Value1") = ":" & Me.txtHistologySiteText.Text & Chr(3)
            dtcriteria.Rows.Add(drcriteria)
        End If
        If Me.txtHistology.Text <> "" Then
            drcriteria = dtcriteria.NewRow
            drcriteria("Field") = "Histology"
            drcriteria("SearchType") = 1
            drcriteria("Value1") = Me.txtHistology.Text
            dtcriteria.Rows.Add(drcriteria)
        End If
        If Me.txtSiteCode.Text <> "" Then
            drcriteria = dtcriteria.NewRow
            drcriteria("Field") = "Site"
            drcriteria("SearchType") = 1
            drcriteria("Value1") = Me.txtSiteCode.Text
            dtcriteria.Rows.Add(drcriteria)
        End If
      
        ' Builds the status filter as one parenthesized OR list. The opening '(' doubles as the
        ' empty marker: while sqlstr is still exactly '(' the next term is added without ' OR '.
        ' With Coded and Review checked the result is '(Processingstatus = <Coded> OR
        ' Processingstatus = <Review>)'; with no box checked the string passed on is '()'.
        Dim sqlstr As String
        sqlstr = "("
        If Me.chkCoded.Checked Then
            sqlstr = sqlstr & "Processingstatus = " & DataManager.ProcessStatus.Coded
        End If
        If Me.chkConsults.Checked Then
            If sqlstr <> "(" Then
                sqlstr = sqlstr & " OR Processingstatus = " & DataManager.ProcessStatus.Consultation
            Else
                sqlstr = sqlstr & "Processingstatus = " & DataManager.ProcessStatus.Consultation
            End If
        End If
        If Me.chkFolloback.Checked Then
            If sqlstr <> "(" Then
                sqlstr = sqlstr & " OR Processingstatus = " & DataManager.ProcessStatus.Followback
            Else
                sqlstr = sqlstr & "Processingstatus = " & DataManager.ProcessStatus.Followback
            End If
        End If
        ' The exported box tests the exported column instead of Processingstatus, so a row can
        ' meet this term whatever its status.
        If Me.chkExported.Checked Then
            If sqlstr <> "(" Then
                sqlstr = sqlstr & " OR exported = 1"
            Else
                sqlstr = sqlstr & "exported = 1"
            End If
        End If
        ' This one check box adds two terms, NonReportable and Exempt, so both statuses are
        ' included together.
        If Me.chkNonreportable.Checked Then
            If sqlstr <> "(" Then
                sqlstr = sqlstr & " OR Processingstatus = " & DataManager.ProcessStatus.NonReportable _
            & " OR Processingstatus = " & DataManager.ProcessStatus.Exempt
            Else
                sqlstr = sqlstr & "Processingstatus = " & DataManager.ProcessStatus.NonReportable _
            & " OR Processingstatus = " & DataManager.ProcessStatus.Exempt

            End If
        End If
        If Me.chkReview.Checked Then
            If sqlstr <> "(" Then
                sqlstr = sqlstr & " OR Processingstatus = " & DataManager.ProcessStatus.Review
            Else
                sqlstr = sqlstr & "Processingstatus = " & DataManager.ProcessStatus.Review
            End If
        End If
        sqlstr = sqlstr & ")"

        ' SearchPatient receives the criteria table and the status clause. On zero rows the method
        ' returns before the list is touched, so the previous search's results stay on screen
        ' behind the message.
        dt = NewDm.SearchPatient(dtcriteria, sqlstr)
        If dt.Rows.Count = 0 Then
            MsgBox("No match found.", vbInformation, "eMaRC Plus")
            Return
        End If
        ' Columns and items are cleared and rebuilt on every successful search; the header order
        ' below must stay in step with the SubItems order in the loop, since the ListView pairs
        ' them by position.
        lstResult.View = View.Details
        lstResult.Columns.Clear()
        lstResult.Items.Clear()


    
        Dim col As ColumnHeader
        col = New ColumnHeader
        col.Text = "Message ID"
        col.Width = 70
        lstResult.Columns.Add(col)

        ' Batch ID is column index 1; btnOpen_Click and lstResult_MouseDoubleClick read
        ' SubItems(1) as the batch ID, so inserting a column before it would send a different
        ' value to OpenMessage.
        col = New ColumnHeader
        col.Text = "Batch ID"
        col.Width = 60
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Pathlab ID"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Pathology Report Number"
        col.Width = 140
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Ordering Facility"
        col.Width = 120
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Medical Record Number"
        col.Width = 100
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Specimen Date"
        col.Width = 100
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Last Name"
        col.Width = 100
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "First Name"
        col.Width = 100
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Birth Date"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "SSN"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Dx City"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Dx State"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Site"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Histology"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Grade"
        col.Width = 80
        lstResult.Columns.Add(col)

        col = New ColumnHeader
        col.Text = "Laterality"
        col.Width = 80
        lstResult.Columns.Add(col)

        ' Seventeen columns are created above and each item carries seventeen values, the item
        ' text plus sixteen SubItems, in the same order.
        Dim itm As ListViewItem
        For Each dr In dt.Rows
            ' The item text is MsgID; OpenMessage and btnPrint_Click read it back as the message
            ' ID.
            itm = New ListViewItem(dr("MsgID").ToString)
            ' ImportID fills the Batch ID column. In these ToString calls a DBNull value becomes
            ' an empty string.
            itm.SubItems.Add(dr("ImportID").ToString)
            itm.SubItems.Add(dr("PathlabID").ToString)
            itm.SubItems.Add(dr("PathReportNumber").ToString)
            itm.SubItems.Add(dr("PathOrdFacilityName").ToString)
            itm.SubItems.Add(dr("MedicalRecordNumber").ToString)
            itm.SubItems.Add(dr("PathDateSpecCollection").ToString)
            itm.SubItems.Add(dr("NameLast").ToString)
            itm.SubItems.Add(dr("NameFirst").ToString)
            itm.SubItems.Add(dr("BirthDate").ToString)
            itm.SubItems.Add(dr("SocialSecurityNumber").ToString)
            itm.SubItems.Add(dr("AddrAtDxCity").ToString)
            itm.SubItems.Add(dr("AddrAtDxState").ToString)
            ' IIf evaluates both arguments before choosing, so dr(...) is read in either case and
            ' a DBNull value is replaced by an empty string.
            itm.SubItems.Add(IIf(IsDBNull(dr("Site")), "", dr("Site")))
            itm.SubItems.Add(IIf(IsDBNull(dr("Histology")), "", dr("Histology")))
            itm.SubItems.Add(IIf(IsDBNull(dr("Grade")), "", dr("Grade")))
            itm.SubItems.Add(IIf(IsDBNull(dr("Laterality")), "", dr("Laterality")))
            lstResult.Items.Add(itm)
        Next
        ' Check boxes are switched on only after the list is filled; btnPrint_Click prints the
        ' checked rows and lstResult_ItemChecked turns each check into a selection.
        lstResult.CheckBoxes = True
    End Sub

    ''' <summary>
    ''' Disposing closes and releases the form, so this instance cannot be shown again and a new
    ''' GlobalSearch is needed to reopen the search.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Dispose()
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        ' Only the first selected item is opened; when several rows are selected, as checking rows
        ' can cause, the others are ignored.
        If lstResult.SelectedItems.Count = 0 Then
            MsgBox("Please select a batch")
        Else

            ' Both arguments are strings from the list and are converted to Integer when passed to
            ' OpenMessage: SubItems(1) is the Batch ID column and Text is the Message ID.
            OpenMessage(lstResult.SelectedItems(0).SubItems(1).Text, lstResult.SelectedItems(0).Text)
        End If
    End Sub


    ''' <summary>
    ''' Opens the workbench on one batch, starting at one message, subject to batch assignment.
    ''' frmWorkbench is a shared form instance reused between calls and is recreated only after it
    ''' has been disposed, because a disposed form cannot be shown again.
    ''' </summary>
    Private Sub OpenMessage(ByVal BatchID As Integer, ByVal MsgID As Integer)
        Dim Curuser As String
        If frmWorkbench.IsDisposed = True Then
            frmWorkbench = New Workbench
        End If

        ' An empty batch user is turned into 'NONE' so the unassigned case can be tested with one
        ' string comparison below.
        Curuser = DataService.GetBatchUser(BatchID)
        If Curuser = "" Then
            Curuser = "NONE"
        End If
        ' With batchassignoption set to '1' the batch must already belong to the current user;
        ' UCase makes the comparison ignore case, so a batch user 'abc' matches g_UserID 'ABC'.
        If configoption.GetOption("batchassignoption") = "1" Then
            If UCase(Curuser) <> UCase(Globals.g_UserID) Then
                MsgBox("You can only open batches that are assigned to you. Please contact administrator to have the batch assigned to you.")
            Else
                ' The same six assignments appear in both branches: importid and StartMsgID tell
                ' the workbench which batch and message to load, Text titles it with the batch ID,
                ' MdiParent places it inside the startup form, and Source is set to 'batch'.
                frmWorkbench.importid = BatchID
                frmWorkbench.Text = BatchID
                frmWorkbench.MdiParent = Globals.frmStartup
                frmWorkbench.Source = "batch"
                frmWorkbench.StartMsgID = MsgID
                frmWorkbench.Show()
            End If
        Else
            ' Under any other option value an unassigned batch is claimed for the current user
            ' through assignbatch before it opens; a batch already assigned to this user is
            ' assigned to the same user again, and one held by someone else is refused.
            If Curuser = "NONE" Or UCase(Curuser) = UCase(Globals.g_UserID) Then
                DataService.assignbatch(BatchID, g_UserID)
                frmWorkbench.importid = BatchID
                frmWorkbench.Text = BatchID
                frmWorkbench.MdiParent = Globals.frmStartup
                frmWorkbench.Source = "batch"
                frmWorkbench.StartMsgID = MsgID
                frmWorkbench.Show()
            Else
                MsgBox("You can only open batches that are assigned to you or unassigned batches. Please contact administrator if you want to open this batch.")
            End If
        End If

    End Sub

    Private Sub lstResult_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lstResult.ItemChecked
        ' Checking a row also selects it, so btnOpen_Click, which reads SelectedItems, acts on a
        ' row the user has just checked.
        e.Item.Selected = True

    End Sub

    Private Sub lstResult_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstResult.MouseDoubleClick
        ' A double-click selects the row under the pointer before this runs, so SelectedItems(0)
        ' is that row; the IDs are read the same way as in btnOpen_Click.
        OpenMessage(lstResult.SelectedItems(0).SubItems(1).Text, lstResult.SelectedItems(0).Text)
    End Sub

    Private Sub lstResult_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResult.SelectedIndexChanged

    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim anItem As ListViewItem
        ' One blank page takes every checked report; each report ends with a page break.
        WebReport.WebBrowser1.Navigate("")
        ' Items are walked in list order, so reports appear on the page in row order; unchecked
        ' rows are skipped.
        For Each anItem In lstResult.Items
            If anItem.Checked = True Then
                ' GetHTMLPathReportEx writes into the browser's current document without
                ' navigating, so each call appends to what earlier calls wrote; CInt turns the
                ' item text, the message ID, into the Integer it takes.
                GetHTMLPathReportEx(WebReport, CInt(anItem.Text))
            End If
        Next
        ' The window is shown only after all reports are written; with no row checked it shows the
        ' blank page.
        WebReport.Show()
    End Sub

    Private Sub GlobalSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Private Sub btnSearchTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchTerm.Click
        Dim frm As SearchTermsTable
        ' Opens the search-terms table as a lookup aid: hiding the add, clear, delete and update
        ' buttons means it offers no editing from here.
        frm = New SearchTermsTable
        frm.btnAdd.Visible = False
        frm.btnClear.Visible = False
        frm.btnDelete.Visible = False
        frm.btnUpdate.Visible = False
        ' Places the table 10 pixels from the top, with a height of the working area less 20 so 10
        ' pixels remain below, right-aligned with a 10-pixel gap. Example: a working area 1040
        ' high and 1920 wide and a form 400 wide give Height 1020 and Left 1510.
        frm.Top = 10
        frm.Height = Screen.PrimaryScreen.WorkingArea.Height - 20
        frm.Left = Screen.PrimaryScreen.WorkingArea.Width - frm.Width - 10
        ' Setting Owner keeps the table above this form and closes it when this form closes, as
        ' WinForms does for owned forms.
        frm.Owner = Me
        frm.Show()


    End Sub

    ''' <summary>
    ''' Renders a whole message as a colored two-column table of label and value rows, segment by
    ''' segment: MSH, PID and PV1 from GetSegmentData, then ORC, OBR, narrative sections and OBX
    ''' from GetPathData. Which fields appear and how they are labelled comes from the vwdatamap_*
    ''' views; each mapping row names the result column to read in DataFieldName.
    ''' </summary>
    Private Function GetHTMLPathReport(ByVal frm As WebReport, ByVal MSGID As Integer) As String
        Dim dr As DataRowView
        Dim output As String
        ' DivLine stays False throughout this method, so every label below comes from
        ' NAACCRItemName without the HL7Element prefix.
        Dim DivLine As Boolean = False
        Dim sb As New System.Text.StringBuilder
        Dim curdoc As HtmlDocument
        Dim WebBrowser1 As WebBrowser = frm.WebBrowser1
        Dim drseg As DataRow
        Dim dt As DataTable

        ' Navigating to an empty string gives a blank document to write into; the opening body tag
        ' is written at once and everything else in a single Write at the end.
        WebBrowser1.Navigate("")
        curdoc = WebBrowser1.Document

        ' The body's onload calls loadarray, a script that GetHeader emits into this same
        ' document.
        curdoc.Write("<body onload ='loadarray()' style=""background-color: lightyellow""; font-family:Arial>")
        sb.Append("<table width='100%'>")
        sb.Append("<tr>")
        sb.Append("<td id='table' colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076"">")
        ' The MSH header row is always opened, but its heading text appears only when the MSH
        ' mapping has rows.
        If vwdatamap_msh.Count > 0 Then
            sb.Append("MSH  SEGMENT<br>")
        End If
        sb.Append("</td>")
        sb.Append("</tr>")
        dt = DataService.GetSegmentData("MSH", MSGID)
        ' Nested loops: each row of segment data is paired with every mapping row, so a segment
        ' with two data rows prints its full field list twice. Values are read by the column name
        ' in DataFieldName, and a DBNull value gives an empty cell.
        For Each drseg In dt.Rows
            For Each dr In vwdatamap_msh
                sb.Append("<tr>")
                sb.Append("<td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                If DivLine Then
                    sb.Append(dr("HL7Element") & " -- " & dr("NAACCRItemName") & ": ")
                Else
                    sb.Append(dr("NAACCRItemName") & ": ")
                End If
                sb.Append("</td>")
                sb.Append("<td style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                sb.Append(IIf(IsDBNull(drseg.Item(dr("DataFieldName"))), "", drseg.Item(dr("DataFieldName"))))
                sb.Append("</td>")
                sb.Append("</tr>")
            Next
            'next segment row
        Next
        'blank line
        sb.Append("<tr></tr>")
        'PID
        dt = DataService.GetSegmentData("PID", MSGID)
        ' Unlike MSH, the PID and PV1 header rows are emitted only when their mapping view has
        ' rows; an empty data table leaves just that header.
        If vwdatamap_pid.Count > 0 Then
            sb.Append("<tr>")
            sb.Append("<td  colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076"">")
            sb.Append("PID SEGMENT</td></tr>")
        End If
        For Each drseg In dt.Rows
            For Each dr In vwdatamap_pid
                sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                If DivLine Then
                    sb.Append(dr("HL7Element") & " -- " & dr("NAACCRItemName") & ": ")
                Else
                    sb.Append(dr("NAACCRItemName") & ":")
                End If
                sb.Append("</td><td style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                sb.Append(IIf(IsDBNull(drseg.Item(dr("DataFieldName"))), "", drseg.Item(dr("DataFieldName"))))
                sb.Append("</td></tr>")
            Next
            'next segment row
        Next
        'PV1
        dt = DataService.GetSegmentData("PV1", MSGID)
        If vwdatamap_pv1.Count > 0 Then
            sb.Append("<tr height='25px'>")
            sb.Append("<td  colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076"">")
            sb.Append("PV1 SEGMENT</td></tr>")
        End If
        For Each drseg In dt.Rows
            For Each dr In vwdatamap_pv1
                sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                If DivLine Then
                    sb.Append(dr("HL7Element") & " -- " & dr("NAACCRItemName") & ": ")
                Else
                    sb.Append(dr("NAACCRItemName") & ": ")
                End If
                sb.Append("</td><td style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                sb.Append(IIf(IsDBNull(drseg.Item(dr("DataFieldName"))), "", drseg.Item(dr("DataFieldName"))))
                sb.Append("</td></tr>")
            Next
            'next segment row
        Next
        'Path
        dt = DataService.GetPathData(MSGID)
        ' id2 and id1 hold the pathid and SPMID of the previous path row; starting at -1 makes the
        ' first row always count as a new pathid.
        Dim id1 As Integer = -1
        Dim id2 As Integer = -1

        ' Example trace: rows (pathid 5, SPMID 0), (5, 0) give ORC, OBR, narrative sections and
        ' OBX for the first row and only OBX for the second; rows (5, 1), (5, 2) give ORC, OBR and
        ' specimen 1 for the first and a specimen 2 block for the second. ORC and OBR print once
        ' per run of equal pathid, so rows are expected grouped by pathid.
        For Each drseg In dt.Rows

            ' A new pathid starts an order: ORC and OBR fields are read from this same path row,
            ' whose columns carry them alongside the specimen and OBX values.
            If id2 <> drseg.Item("pathid") Then
                If vwdatamap_orc.Count > 0 Then
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>ORC SEGMENT</b></td></tr>")
                End If
                For Each dr In vwdatamap_orc
                    sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")

                    If DivLine Then
                        sb.Append(dr("HL7Element") & " -- " & dr("NAACCRItemName") & ": ")
                    Else
                        sb.Append(dr("NAACCRItemName") & ": ")
                    End If
                    sb.Append("</td><td style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                    sb.Append(IIf(IsDBNull(drseg.Item(dr("DataFieldName"))), "", drseg.Item(dr("DataFieldName"))))
                    sb.Append("</td></tr>")
                Next

                If vwdatamap_obr.Count > 0 Then
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>OBR SEGMENT</b></td></tr>")
                End If

                For Each dr In vwdatamap_obr
                    sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                    If DivLine Then
                        sb.Append(dr("HL7Element") & " -- " & dr("NAACCRItemName") & ": ")
                    Else
                        sb.Append(dr("NAACCRItemName") & ": ")
                    End If
                    sb.Append("</td><td style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                    sb.Append(IIf(IsDBNull(drseg.Item(dr("DataFieldName"))), "", drseg.Item(dr("DataFieldName"))))
                    sb.Append("</td></tr>")
                Next
                ' When SPMID is 0 the narrative sections follow the order directly with no
                ' SPECIMEN heading; a non-zero SPMID that differs from the previous row's gets a
                ' heading showing that number first.
                If drseg.Item("SPMID") = 0 Then
                    sb.Append("<tr><td colspan=2></td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Final Diagnosis</b></td></tr>")
                    Dim str As String
                    ' Each narrative field falls back to the text 'xxx' when it is DBNull or
                    ' empty, and CR LF pairs become <br> tags so line breaks show in HTML; the
                    ' value is otherwise inserted unencoded.
                    str = IIf(IsDBNull(drseg.Item("PathFinalDiagnosis_html")), "xxx", drseg.Item("PathFinalDiagnosis_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Text Diagnosis</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathTextDiagnosis_html")), "xxx", drseg.Item("PathTextDiagnosis_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Clinical History</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathClinicalHistory_html")), "xxx", drseg.Item("PathClinicalHistory_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Nature of Specimen</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathNatureOfSpecimen_html")), "xxx", drseg.Item("PathNatureOfSpecimen_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Gross Pathology</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathGrossPathology_html")), "xxx", drseg.Item("PathGrossPathology_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Micro Pathology</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathMicroPathology_html")), "xxx", drseg.Item("PathMicroPathology_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Comment Section</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathCommentSection_html")), "xxx", drseg.Item("PathCommentSection_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Supplement Reports</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathSupplReports_html")), "xxx", drseg.Item("PathSupplReports_html"))
                    str = IIf(str = "", "xxx", str)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                ElseIf (id1 <> drseg.Item("SPMID")) Then

                    ' The same seven narrative sections as the SPMID 0 case, preceded by a
                    ' SPECIMEN heading between blank rows.
                    sb.Append("<tr><td colspan=2></td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>SPECIMEN: " & drseg.Item("SPMID") & "</b></td></tr>")
                    sb.Append("<tr><td colspan=2></td></tr>")

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Final Diagnosis</b></td></tr>")
                    Dim str As String
                    str = IIf(IsDBNull(drseg.Item("PathFinalDiagnosis_html")), "xxx", drseg.Item("PathFinalDiagnosis_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Text Diagnosis</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathTextDiagnosis_html")), "xxx", drseg.Item("PathTextDiagnosis_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Clinical History</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathClinicalHistory_html")), "xxx", drseg.Item("PathClinicalHistory_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Nature of Specimen</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathNatureOfSpecimen_html")), "xxx", drseg.Item("PathNatureOfSpecimen_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Gross Pathology</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathGrossPathology_html")), "xxx", drseg.Item("PathGrossPathology_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Micro Pathology</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathMicroPathology_html")), "xxx", drseg.Item("PathMicroPathology_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Comment Section</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathCommentSection_html")), "xxx", drseg.Item("PathCommentSection_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Supplement Reports</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathSupplReports_html")), "xxx", drseg.Item("PathSupplReports_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                End If
            Else
                'new specimen header
                If drseg.Item("SPMID") > 0 And id1 <> drseg.Item("SPMID") Then
                    ' Within the same pathid, only a change to a non-zero SPMID prints a new
                    ' specimen block; a repeated SPMID, or SPMID 0, prints no narrative here.
                    sb.Append("<tr><td colspan=2></td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>SPECIMEN: " & drseg.Item("SPMID") & "</b></td></tr>")
                    sb.Append("<tr><td colspan=2></td></tr>")

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Final Diagnosis</b></td></tr>")
                    Dim str As String
                    str = IIf(IsDBNull(drseg.Item("PathFinalDiagnosis_html")), "xxx", drseg.Item("PathFinalDiagnosis_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Text Diagnosis</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathTextDiagnosis_html")), "xxx", drseg.Item("PathTextDiagnosis_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Clinical History</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathClinicalHistory_html")), "xxx", drseg.Item("PathClinicalHistory_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Nature of Specimen</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathNatureOfSpecimen_html")), "xxx", drseg.Item("PathNatureOfSpecimen_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Gross Pathology</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathGrossPathology_html")), "xxx", drseg.Item("PathGrossPathology_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Micro Pathology</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathMicroPathology_html")), "xxx", drseg.Item("PathMicroPathology_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Comment Section</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathCommentSection_html")), "xxx", drseg.Item("PathCommentSection_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>Pathology Supplement Reports</b></td></tr>")
                    str = IIf(IsDBNull(drseg.Item("PathSupplReports_html")), "xxx", drseg.Item("PathSupplReports_html"))
                    str = IIf(str = "", "xxx", str)

                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"">" & Replace(str, vbCrLf, "<br>") & "</td></tr>")
                End If
            End If

            'obx
            If vwdatamap_obx.Count > 0 Then
                ' OBX fields are printed for every path row, whichever branch ran above.
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:#75b076""><b>OBX SEGMENT</b></td></tr>")
            End If
            For Each dr In vwdatamap_obx
                sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                If DivLine Then
                    sb.Append(dr("HL7Element") & " -- " & dr("NAACCRItemName") & ": ")
                Else
                    ' When a mapping row has no NAACCRItemName, its HL7Element text is shown as
                    ' the label instead, without a colon.
                    If dr("NAACCRItemName") = "" Then
                        sb.Append(dr("HL7Element"))
                    Else
                        sb.Append(dr("NAACCRItemName") & ": ")
                    End If
                End If
                sb.Append("</td><td valign='bottom' style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"" width='70%'>")
                sb.Append(IIf(IsDBNull(drseg.Item(dr("DataFieldName"))), "", drseg.Item(dr("DataFieldName"))))
                sb.Append("</td></tr>")
            Next
            ' The trackers are updated only after the row is rendered, so the comparisons above
            ' always see the previous row's values.
            id2 = drseg.Item("pathid")
            id1 = drseg.Item("SPMID")
        Next

        ' The closing tags end the body begun by the first Write; GetHeader scans this same string
        ' for anchors, then head and table are written together.
        sb.Append("</table>")
        sb.Append("</BODY>")
        sb.Append("</html>")
        curdoc.Write(GetHeader(sb.ToString()) + sb.ToString())
        WebBrowser1.Refresh()
        Return output
    End Function

    ''' <summary>
    ''' Writes a compact report-identification and patient-information table for one message into
    ''' the browser's current document, which must already be loaded; btnPrint_Click provides it by
    ''' navigating once before the loop. It reads only the first row of the MSH, PID, ORC and OBR
    ''' segment tables, so each must return at least one row or Rows(0) throws.
    ''' </summary>
    Private Function GetHTMLPathReportEx(ByVal frm As WebReport, ByVal MSGID As Integer) As String
        Dim dr2, dd, dt, drpid As DataRow
        Dim rtnstr, head As String
        Dim sb As New System.Text.StringBuilder
        Dim curdoc As HtmlDocument
        Dim WebBrowser1 As WebBrowser = frm.WebBrowser1
        Dim DTMSH, dtorc, dtobr, dtprint As DataTable

        curdoc = WebBrowser1.Document

        DTMSH = DataService.GetSegmentData("MSH", MSGID)
        dd = DTMSH.Rows(0)
        dtprint = DataService.GetSegmentData("PID", MSGID)
        drpid = dtprint.Rows(0)
        dtorc = DataService.GetSegmentData("ORC", MSGID)
        dr2 = dtorc.Rows(0)
        dtobr = DataService.GetSegmentData("OBR", MSGID)
        dt = dtobr.Rows(0)
        ' The h3 title is placed before the body tag in the string; every database value on the
        ' page passes through HtmlText, so markup characters in the data show as text.
        sb.Append("<h3> Path Report #: " & HtmlText(dt.Item("PATHREPORTNUMBER")) & "</h3>")
        sb.Append("<body onload ='loadarray()' style=""background-color: white""; font-family:Arial>")
        sb.Append("<table>")
        ' The header row spans two cells for report fields and four for patient fields; each data
        ' row below follows the same six-cell layout of label and value pairs, with some cells
        ' left empty.
        sb.Append("<tr>")
        sb.Append("<td id='table' colspan=2 style=""color:black; font-size:13px; font-family:Arial; Font-weight:bold; "">")
        sb.Append("Report Identification")
        sb.Append("</td>")
        sb.Append("<td id='table' colspan=4 style=""color:black; font-size:13px; font-family:Arial; Font-weight:bold; "">")
        sb.Append("Patient Information")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Facility ID:")
        sb.Append("</td>")
        sb.Append("<td>")
        ' Report-side values come from the ORC row (facility number) and the OBR row; patient-side
        ' values come from the PID row.
        sb.Append(HtmlText(dr2.Item("PATHORDFACILITYNUMBER")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Chart/MRN:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("MEDICALRECORDNUMBER")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Address:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("ADDRATDXNOSTREET")))
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Pathology ID:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("PATHREPORTNUMBER")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("SSN/SIN:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("SOCIALSECURITYNUMBER")))

        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Report Date:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("RESULTSCHNGDATETIME")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Surname:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("NAMELAST")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("City/Town:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("ADDRATDXCITY")))
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Report Type:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("UNIVSERVICEIDENTIFIER")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Given Name:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("NameFirst")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("State/Prov:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("ADDRATDXSTATE")))
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Requestor ID:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("PATHORDCLIENTPHYSLICNUM")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Sex:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("SEX")))

        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Zip/Postal Code:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("ADDRATDXPOSTALCODE")))
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Requestor:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("PATHORDCLIENTPHYSLASTNAME")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Date of Birth:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("BIRTHDATE")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Country:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Procedure Date:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("PATHDATESPECCOLLECTION")))

        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Age:")
        sb.Append("</td>")
        ' Age at specimen collection: each date is cut to its first eight characters and blanked
        ' if those are not numeric, so only dates of at least eight characters whose first eight
        ' are digits are used.
        Dim BirthDate As String = Convert.ToString(drpid.Item("BIRTHDATE"))
        Dim SpecCol As String = Convert.ToString(dt.Item("PATHDATESPECCOLLECTION"))
        If Len(BirthDate) >= 8 Then
            BirthDate = BirthDate.Substring(0, 8)
            If Not IsNumeric(BirthDate) Then
                BirthDate = ""
            End If
        End If
        If Len(SpecCol) >= 8 Then
            SpecCol = SpecCol.Substring(0, 8)
            If Not IsNumeric(SpecCol) Then
                SpecCol = ""
            End If
        End If
        sb.Append("<td>")
        Dim myage As Integer
        ' Age is the year difference, less one when the collection month-day comes before the
        ' birth month-day. Example: birth 19650812 and collection 20200701 give 2020 − 1965 = 55,
        ' and 701 < 812, so 54; on the birthday itself nothing is subtracted. If either date fails
        ' the checks the cell stays empty.
        If Len(BirthDate) = 8 And Len(SpecCol) = 8 Then

            myage = Val(SpecCol.Substring(0, 4)) - Val(BirthDate.Substring(0, 4))
            If Val(SpecCol.Substring(4, 4)) < Val(BirthDate.Substring(4, 4)) Then
                myage = myage - 1
            End If
            sb.Append(myage)
        End If
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Surgeon ID:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("PRIMARYSURGEON")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Insurer:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Surgeon:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Insurance No:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")

        sb.Append("<td>")
        sb.Append("")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Pathologist ID:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(dt.Item("PATHOLOGISTLICENSENUMBER")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Race:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("Race1")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td>")
        sb.Append("Pathologist:")
        sb.Append("</td>")
        sb.Append("<td>")
        ' The three name parts are appended in last, first, middle order into one cell, each
        ' encoded separately.
        sb.Append(HtmlText(dt.Item("PATHOLOGISTLASTNAME")))
        sb.Append(HtmlText(dt.Item("PATHOLOGISTFIRSTNAME")))
        sb.Append(HtmlText(dt.Item("PATHOLOGISTMIDDLENAME")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("Ethnicity:")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append(HtmlText(drpid.Item("ETHNICGROUP")))
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("")
        sb.Append("</td>")
        sb.Append("<td>")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("</table>")

        ' The h5 element is what carries the page break, through the h5 rule in GetHeader's style;
        ' changing its tag would run consecutive reports together on one page.
        sb.Append("<h5><<End of report for " & HtmlText(dt.Item("PATHREPORTNUMBER")) & ">></h5>")
        sb.Append("</BODY>")
        sb.Append("</html>")
        ' Each call writes its own head block before its body, so a print of several reports
        ' contains one head block per report.
        head = GetHeader(sb.ToString)
        curdoc.Write(head + sb.ToString())
        WebBrowser1.Refresh()
        Return rtnstr
    End Function

    ''' <summary>
    ''' Convert.ToString turns DBNull and Nothing into an empty string, and HtmlEncode escapes
    ''' characters such as &lt; and &amp;, so a value like 'A&lt;B' displays as written.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Builds the HTML head: a style block, a hidden message div and three scripts. loadarray fills
    ''' arrMessage with an [id, histology text] pair for each anchor with a numeric id found in
    ''' body, looked up through DataService.gethistologybyid; showdetail and hidedetail show and
    ''' hide that text in the div. The returned string is written just before the body passed in.
    ''' </summary>
    Private Function GetHeader(ByVal body As String) As String
        Dim HistologyCode(,) As String
        Dim ar As Object
        Dim sb As New System.Text.StringBuilder
        Dim num As Integer

        ' Splitting on the literal '<a id = ' leaves the text before the first anchor in ar(0),
        ' and each later piece starts with an anchor's id; UBound therefore equals the anchor
        ' count, and no anchors give num 0 and an empty loop.
        ar = Split(body, "<a id = ")
        num = UBound(ar)
        ' HistologyCode is sized 0..num by 0..2 and indexed from 1 to match ar; column 0 keeps the
        ' id and column 1 the looked-up text.
        ReDim HistologyCode(num, 2)

        sb.Append("<html>")
        sb.Append("<head>")
        sb.Append("<style>EM {Font-style:bold; Font-face:Arial; Font-size:10pt; color:red}; BODY {Font-face:Arial; Font-size:10pt}")
        ' The h5 page-break rule separates printed reports, since GetHTMLPathReportEx closes each
        ' report with an h5 line.
        sb.Append("h5 {page-break-after: always;}</style>")
        ' The hidden div with id 'msg' is the popup that showdetail fills and moves and hidedetail
        ' hides again.
        sb.Append("<div id='msg' style='width:240px;height=30px;background-color:yellow;position:absolute;visibility:hidden;top:10px;left=10px;'>Some message here </div>")
        sb.Append("<script>")
        sb.Append("var arrAnchors;")
        sb.Append("var arrMessage;")

        sb.Append("function loadarray() {")
        ' loadarray returns at once when the page has no anchors; otherwise it sizes arrMessage
        ' from the anchor count and runs the assignments the loop below appends.
        sb.Append("if (document.anchors.length==0) return;")
        sb.Append("arrMessage = new Array(document.anchors.length-1);")

        Dim irow, rowid As Integer
        Dim onerow, TempHC As String

        'get all id and language descript from database
        For irow = 1 To num
            ' Each piece should start with the id followed by a space; only a numeric id produces
            ' an entry. Example: a piece '812 onmouseover=...>text</a>...' gives rowid 812 and
            ' TempHC 'text'.
            onerow = ar(irow)
            If IsNumeric(onerow.Substring(0, onerow.IndexOf(" "))) Then
                rowid = onerow.Substring(0, onerow.IndexOf(" "))
                TempHC = onerow.Substring(onerow.IndexOf(">") + 1)
                TempHC = TempHC.Substring(0, TempHC.IndexOf("</a>"))
                HistologyCode(irow, 0) = rowid
                ' The histology text is fetched once per anchor while the header is built, not
                ' when the popup opens.
                HistologyCode(irow, 1) = DataService.gethistologybyid(rowid)
                ' JavaScript arrays start at 0, so anchor irow goes to arrMessage[irow - 1],
                ' holding the id at [0] and the text at [1].
                sb.Append("arrMessage[" & irow - 1 & "] = new Array(2);")
                sb.Append("arrMessage[" & irow - 1 & "][0] = " & rowid & ";")
                sb.Append("arrMessage[" & irow - 1 & "][1] = '" & HistologyCode(irow, 1) & "';")
            End If
        Next

        sb.Append("}")


        'showdetail() 
        sb.Append("function showdetail() {")
        sb.Append("document.body.style.cursor='pointer';")
        sb.Append("div = document.getElementById('msg');")
        sb.Append("element = event.srcElement;")
        ' showdetail finds the text by matching the hovered element's id against arrMessage[i][0]
        ' and stops at the first match.
        sb.Append("for (i = 0; i < document.anchors.length; i++) {")
        sb.Append("if (arrMessage[i][0] == element.id) {")
        sb.Append("var m; ")
        sb.Append("m = arrMessage[i][1];")
        sb.Append("break;")
        sb.Append("}")
        sb.Append("}")
        sb.Append("if (div) {")
        sb.Append("div.innerText='Histology/Behavior: ' + m;")
        ' The popup sits 20 pixels above the anchor, adding the offsetTop of the anchor's
        ' grandparent to the anchor's own; horizontally it aligns with the anchor unless the
        ' anchor's left plus 200 would pass the body's client width, when it moves to 250 pixels
        ' in from the right. Example: clientWidth 800 and anchor left 650 give 850 > 800, so left
        ' becomes 550.
        sb.Append("div.style.top = parseInt(element.offsetTop) + parseInt(element.parentElement.parentElement.offsetTop) - 20; ")
        sb.Append("if (parseInt(element.offsetLeft)+ 200  <= parseInt(document.body.clientWidth)) {")
        sb.Append("div.style.left = element.offsetLeft;} ")
        sb.Append("else { div.style.left = parseInt(document.body.clientWidth) - 250;} ")
        sb.Append("div.style.visibility='visible';")
        sb.Append("}")
        sb.Append("}")

        'hidedetail
        sb.Append("function hidedetail() {")
        ' hidedetail restores the default cursor that showdetail changed to a pointer.
        sb.Append("document.body.style.cursor='auto';")
        sb.Append("document.getElementById('msg').style.visibility='hidden';")
        sb.Append("}")
        sb.Append("</script>")
        sb.Append("</head>")
        Return sb.ToString
    End Function

    Private Sub btnPrintListing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintListing.Click

    End Sub
End Class
