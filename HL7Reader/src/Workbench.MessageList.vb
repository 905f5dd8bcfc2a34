' Fills and drives the Workbench message list, where path report messages from an import batch or
' from the user's consult queue are listed, filtered by processing status and opened one at a
' time. LoadMessageList gets the rows through DataService, builds the columns and items, and
' selects a starting row, which raises SelectedIndexChanged. That handler moves the record lock
' from the previous message to the new one, offers to save unsaved abstract edits, starts the
' background worker and builds one tab per abstract. prevmsgid and previndex carry the open
' message between these handlers and the closing and dispose handlers, which save or unlock it.
' Clicking a column header rebuilds the whole list with a new sort.
Partial Public Class Workbench
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the list from scratch on each call, so column clicks re-sort by passing a DataView
    ''' sort expression; an empty columnname keeps the order of the data source. Any error is shown
    ''' in a message box and not rethrown.
    ''' </summary>
    Public Sub LoadMessageList(ByVal columnname As String)
        Try
            Dim newColumn As ColumnHeader
            Dim drView As DataRowView
            Dim lstitem As ListViewItem
            Dim strValue As String
            Dim strStatus As String
            Dim intRow As Integer
            lstMessages.Items.Clear()
            lstMessages.Columns.Clear()

            RefreshVisibleFields()

            ' Batch mode picks the query by batch type: types 0 and 1 use the standard message
            ' list and any other type uses the pipe-path list. reporttype also decides below
            ' whether the reportability and autocode columns appear.
            If Source = "batch" Then
                reporttype = DataService.getbatchtype(importid)
                If reporttype = 0 Or reporttype = 1 Then
                    dtMessages = DataService.GetMessageList(importid)
                Else
                    dtMessages = DataService.getmessagelistforpipepath(importid)
                End If
            Else
                ' Consult mode lists the messages waiting for this user; when there are none, the
                ' user is told and the form is disposed.
                dtMessages = DataService.GetConsultMessageList(g_UserID)
                If dtMessages.Rows.Count = 0 Then
                    MsgBox("You do not have any consults to review.")
                    Me.Dispose()
                End If
            End If

            ' Sorting is done on a DataView over the table, so dtMessages itself keeps its row
            ' order.
            dvMessages = New DataView(dtMessages)
            If columnname <> "" Then
                dvMessages.Sort = columnname
            End If

            lstMessages.View = View.Details
            Me.WindowState = FormWindowState.Maximized

            ' Column order must match the order of SubItems.Add below and the fixed indexes read
            ' in SelectedIndexChanged (2, 5, 6, 8, 10). Zero-width columns hold values the code
            ' needs without showing them. With reporttype 2 there are 12 columns, otherwise 17.
            newColumn = New ColumnHeader
            newColumn.Text = "MsgNo"
            newColumn.Width = 0
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "PathID"
            newColumn.Width = 0
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "PathReportNumber"
            newColumn.Width = 100
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "Last Name"
            newColumn.Width = 80
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "First Name"
            newColumn.Width = 80
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "Sex"
            newColumn.Width = 50
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "Spec Date"
            newColumn.Width = 80
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "Lab"
            newColumn.Width = 0
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "Import Date/Time"
            newColumn.Width = 0
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "Process Status"
            newColumn.Width = 100
            lstMessages.Columns.Add(newColumn)
            newColumn = New ColumnHeader
            newColumn.Text = "Process Status code"
            newColumn.Width = 0
            lstMessages.Columns.Add(newColumn)
            ' The row loop adds subitems for these five columns under the same reporttype test,
            ' which keeps the item and column counts aligned.
            If reporttype <> 2 Then
                newColumn = New ColumnHeader
                newColumn.Text = "Reportability at Import"
                newColumn.Width = 100
                lstMessages.Columns.Add(newColumn)
                newColumn = New ColumnHeader
                newColumn.Text = "Reportability at Import code"
                newColumn.Width = 0
                lstMessages.Columns.Add(newColumn)
                newColumn = New ColumnHeader
                newColumn.Text = "Site Autocode at Import"
                newColumn.Width = 100
                lstMessages.Columns.Add(newColumn)
                newColumn = New ColumnHeader
                newColumn.Text = "Histology Autocode at Import"
                newColumn.Width = 100
                lstMessages.Columns.Add(newColumn)
                newColumn = New ColumnHeader
                newColumn.Text = "Behavior Autocode at Import"
                newColumn.Width = 100
                lstMessages.Columns.Add(newColumn)
            End If
            newColumn = New ColumnHeader
            newColumn.Text = "BundleID"
            newColumn.Width = 0
            lstMessages.Columns.Add(newColumn)

            'get list of report processingstatus to display
            'blncomplete, blnreview, blnconsult, blnnonreportable, blnnonrelevant
            For Each drView In dvMessages
                ' A row passes only if its processingstatus matches a checked filter flag; And
                ' binds tighter than Or, so each line is one flag-and-status pair. The
                ' non-reportable flag admits both status 3 and status 4. For example, with only
                ' blnreview checked, a status 1 row is skipped.
                If Not (blncomplete = True And drView.Item("processingstatus") = 1 Or _
                    blnreview = True And drView.Item("processingstatus") = 0 Or _
                    blnconsult = True And drView.Item("processingstatus") = 2 Or _
                    blnnonreportable = True And drView.Item("processingstatus") = 3 Or _
                    blnnonreportable = True And drView.Item("processingstatus") = 4 Or _
                    blnnonrelevant = True And drView.Item("processingstatus") = 5) Then
                    Continue For
                End If

                'do not show followbacks
                If blnnonrelevant = False And drView.Item("reportabilitystatus") = 4 Then Continue For

                strValue = CStr(drView.Item("MsgId"))
                lstitem = New ListViewItem(strValue)
                strValue = CStr(drView.Item("PathID"))
                lstitem.SubItems.Add(strValue)
                strValue = CStr(drView.Item("PathReportNumber"))
                lstitem.SubItems.Add(strValue)
                strValue = CStr(drView.Item("NameLast"))
                lstitem.SubItems.Add(strValue)
                strValue = CStr(drView.Item("NameFirst"))
                lstitem.SubItems.Add(strValue)
                strValue = CStr(drView.Item("Sex"))
                lstitem.SubItems.Add(strValue)
                strValue = CStr(drView.Item("PATHDATESPECCOLLECTION"))
                ' Values whose trimmed length is at least eight are taken as YYYYMMDD and
                ' rewritten as MM/DD/YYYY from the first eight characters only, so anything after
                ' them is dropped. Shorter values are shown unchanged.
                If Len(Trim(strValue)) >= 8 Then
                    strValue = Mid(strValue, 1, 8)
                    strValue = strValue.Substring(4, 2) & "/" & strValue.Substring(6) & "/" & strValue.Substring(0, 4)
                Else
                    strValue = strValue
                End If
                lstitem.SubItems.Add(strValue)
                strValue = CStr(drView.Item("LabName"))
                lstitem.SubItems.Add(strValue)
                strValue = CStr(drView.Item("ImportDateTime"))
                lstitem.SubItems.Add(strValue)
                strStatus = CStr(drView.Item("ProcessingStatus"))
                ' The status cell shows the code and label together, so status 1 gives
                ' "1-Complete". The bare code goes into the hidden column that
                ' SelectedIndexChanged reads back as subitem 10.
                Select Case strStatus
                    Case "0"
                        strValue = "Review"
                    Case "1"
                        strValue = "Complete"
                    Case "2"
                        strValue = "Consult"
                    Case "3"
                        strValue = "Non-reportable"
                    Case "4"
                        strValue = "Followback"
                    Case "5"
                        strValue = "No cancer terms"
                End Select
                lstitem.SubItems.Add(strStatus & "-" & strValue)
                lstitem.SubItems.Add(strStatus)
                If reporttype <> 2 Then
                    strStatus = CStr(drView.Item("ReportabilityStatus"))
                    Select Case strStatus
                        Case "1"
                            strValue = "Reportable"
                        Case "3"
                            strValue = "Non-reportable"
                        Case "4"
                            strValue = "No cancer terms"
                    End Select
                    lstitem.SubItems.Add(strStatus & "-" & strValue)
                    lstitem.SubItems.Add(strStatus)
                    ' Null autocode flags are shown as "0".
                    strValue = IIf(IsDBNull(drView.Item("siteautocoded")), "0", drView.Item("siteautocoded"))
                    lstitem.SubItems.Add(strValue)
                    strValue = IIf(IsDBNull(drView.Item("histologyautocoded")), "0", drView.Item("histologyautocoded"))
                    lstitem.SubItems.Add(strValue)

                    strValue = IIf(IsDBNull(drView.Item("behaviorautocoded")), "0", drView.Item("behaviorautocoded"))
                    lstitem.SubItems.Add(strValue)
                End If

                ' At this point strValue holds the last value written. That is the behavior
                ' autocode when the reportability columns were built, and the processing-status
                ' label otherwise. A value of "Error" turns the row red.
                If strValue = "Error" Then
                    lstitem.ForeColor = System.Drawing.Color.Red
                End If
                'added for pipe bath type
                strValue = CStr(drView.Item("ImportID"))
                lstitem.SubItems.Add(strValue)
                lstMessages.Items.Add(lstitem)
            Next

            ' When StartMsgID is set, the row whose MsgNo equals it is selected; if no row
            ' matches, nothing is selected. Otherwise the first row is selected. Either selection
            ' raises SelectedIndexChanged, which opens that message.
            If lstMessages.Items.Count > 0 Then
                If StartMsgID > 0 Then
                    For intRow = 0 To lstMessages.Items.Count - 1
                        If CDbl(lstMessages.Items(intRow).Text) = StartMsgID Then
                            lstMessages.Items(intRow).Selected = True
                        End If
                    Next
                Else
                    lstMessages.Items(0).Selected = True
                End If
            End If

        Catch er As Exception
            MsgBox(er.Message)
        End Try
    End Sub


    ''' <summary>
    ''' On dispose, the batch list is flagged for reload and this user's lock on the last opened
    ''' message is released.
    ''' </summary>
    Private Sub Workbench_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        g_blnReloadBatch = True
        DataService.unlockmessage(prevmsgid, g_UserID)
        If (frmBatches IsNot Nothing) Then
            frmBatches.Refresh()
            frmBatches.Invalidate()
        End If
    End Sub

    Private Sub Workbench_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


        ' previndex points at the row of the open message, and that row's text is its MsgId, so
        ' unsaved edits are saved to that message before closing. The dirty flag is cleared
        ' whatever the answer.
        If g_isabstractdirty = True Then
            If (MsgBox("Do you want to save your changes before moving to next record?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then
                SaveAbstracts(CInt(Me.lstMessages.Items.Item(previndex).Text))
            End If
        End If
        'reset now
        g_isabstractdirty = False

        ' The splitter position is stored in user settings here and restored in Workbench_Load.
        My.Settings.SplitterSetting = SplitContainer2.SplitterDistance
        My.Settings.Save()


    End Sub

    Private Sub Workbench_GotFocus(sender As Object, e As System.EventArgs) Handles Me.GotFocus
    End Sub

    ''' <summary>
    ''' Starts with the left panel of SplitContainer1 collapsed and the detail panel shown, then
    ''' runs ReadFilter and LoadDataSegmentsViews on every load.
    ''' </summary>
    Private Sub Workbench_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.SplitContainer2.Panel2Collapsed = False
        Me.SplitContainer1.Panel1Collapsed = True
        Me.SplitContainer2.SplitterDistance = My.Settings.SplitterSetting
        lblLeftSizer.Text = ">"
        ReadFilter()
        LoadDataSegmentsViews()

    End Sub

#Region "Workbench Controls"

    ''' <summary>
    ''' Clicking columns 2 to 7 rebuilds the list sorted on the matching field. The Spec Date column
    ''' sorts by fDxDate, not by the field it displays, and clicks on any other column do nothing.
    ''' </summary>
    Private Sub lstMessages_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstMessages.ColumnClick
        Dim lstView As ListView = sender
        Dim intView As Integer
        intView = e.Column

        Select Case intView
            Case 0
            Case 1
            Case 2
                LoadMessageList("PathReportNumber")
            Case 3
                LoadMessageList("NameLast")
            Case 4
                LoadMessageList("NameFirst")
            Case 5
                LoadMessageList("Sex")
            Case 6
                LoadMessageList("fDxDate")
            Case 7
                LoadMessageList("Labname")
        End Select

    End Sub

    ''' <summary>
    ''' Order matters here. The old lock is released and the new one taken first, and the save
    ''' prompt uses prevmsgid before it is replaced. Only then is the new message loaded.
    ''' </summary>
    Private Sub lstMessages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMessages.SelectedIndexChanged

        Dim lockit As Boolean = True

        Dim reportstatus As Integer
        reportstatus = 0

        If Me.lstMessages.SelectedItems.Count > 0 Then
            ' If the previous lock cannot be released, the handler stops and the old message stays
            ' open.
            If Not DataService.unlockmessage(prevmsgid, g_UserID) Then
                Exit Sub
            End If
            ' If the new message cannot be locked, the previous message is locked again so it
            ' stays held, and the handler stops.
            If Not DataService.lockmessage(Me.lstMessages.SelectedItems(0).Text, g_UserID) Then
                DataService.lockmessage(prevmsgid, g_UserID)
                Exit Sub
            End If

            If g_isabstractdirty = True Then
                If (MsgBox("Do you want to save your changes before moving to next record?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then
                    SaveAbstracts(prevmsgid)
                End If
            End If

            ' SubItems indexes follow the column order built in LoadMessageList: 2 is the report
            ' number, 5 sex, 6 specimen date, 8 import date/time and 10 the processing status
            ' code.
            prevmsgid = CInt(Me.lstMessages.SelectedItems(0).Text)  'MsgId
            previndex = Me.lstMessages.SelectedIndices(0)
            Pathlabno.Text = Trim(Me.lstMessages.SelectedItems(0).SubItems(2).Text)   'PathNo

            Sex.Text = Me.lstMessages.SelectedItems(0).SubItems(5).Text         'Sex
            SpecDate.Text = Me.lstMessages.SelectedItems(0).SubItems(6).Text    'SpecDate

            'enable non-reportable if report is not non-reportable
            reportstatus = CInt(Me.lstMessages.SelectedItems(0).SubItems(10).Text)
            ' The button views notes for a status 3 report and marks any other report
            ' non-reportable.
            If reportstatus = 3 Then
                btnNonReportable.Text = "View NR Notes"
                btnNonReportable.ToolTipText = "View non-reportable notes or change status to review."
            Else
                btnNonReportable.Text = "Non-reportable"
                btnNonReportable.ToolTipText = "Mark this path report as non-reportable."
            End If

            ' The title shows the import date/time, the batch number and the 1-based row position,
            ' so the third of 40 rows ends with "- 3 of 40".
            Me.Text = Me.lstMessages.SelectedItems(0).SubItems(8).Text & ", Batch No: " & Me.importid & " - " & Me.lstMessages.SelectedIndices(0) + 1 & " of " & Me.lstMessages.Items.Count
            'show indicator
            If reportstatus = 1 Then
                pnlHeader.ForeColor = Color.Blue
                lblStatus.Text = "Complete"

            ElseIf reportstatus = 2 Then
                pnlHeader.ForeColor = Color.Green
                lblStatus.Text = "Consult for " & DataService.getreportuser(prevmsgid)

            ElseIf reportstatus = 3 Then
                pnlHeader.ForeColor = Color.Red
                lblStatus.Text = "Non-reportable"
                btnNonReportable.Text = "View NR Notes"
                btnNonReportable.ToolTipText = "View non-reportable notes, or change status to review."

            ElseIf reportstatus = 4 Then
                pnlHeader.ForeColor = Color.Maroon
                lblStatus.Text = "Follow-back"

            ElseIf reportstatus = 5 Then
                pnlHeader.ForeColor = Color.Red
                lblStatus.Text = "No cancer terms"

            ElseIf reportstatus = 0 Then
                pnlHeader.ForeColor = Color.Black
                lblStatus.Text = "Review"

            End If
            lblStatus.Text = "Processing status: " & lblStatus.Text
            If DataService.ispathreportexported(prevmsgid) Then lblStatus.Text = lblStatus.Text & " " & "(Exported)"

            'check if abstract export status must have to be changed
            If g_blnUpdateExportedAbstract = True Then
                lockit = True
            Else
                'if report has been exported, lock entire report
                If DataService.ispathreportexported(prevmsgid) Then
                    lockit = False
                Else
                    lockit = True
                End If
            End If

            'threading
            currPath = CInt(Me.lstMessages.SelectedItems(0).Text)
            If Not bw.IsBusy Then
                Me.btnNext.Enabled = False
                Me.btnBack.Enabled = False
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                bw.RunWorkerAsync()
            Else
                MsgBox("Background process is busy. Please try again.")
                Exit Sub
            End If

            'get abstractids associated with spid
            Dim arrAbstractIDs() As Integer
            Dim intRow As Integer, reportuser As String

            ' The loop below starts at index 1, so element 0 of the returned array never gets a
            ' page. With an upper bound of 2, pages "Abstract 1" and "Abstract 2" are built from
            ' elements 1 and 2.
            arrAbstractIDs = GetAbstracts(Me.lstMessages.SelectedItems(0).Text)
            reportuser = DataService.GetReportUser(Me.lstMessages.SelectedItems(0).Text)

            ' Under Mono, clearing the pages while a field on them has the focus throws (the tab
            ' control reads its removed selected page), so the tab control takes the focus first.
            tababstracts.Focus()
            tababstracts.TabPages.Clear()

            For intRow = 1 To UBound(arrAbstractIDs)

                Dim tpPage As New Windows.Forms.TabPage
                tpPage.Width = tababstracts.Width
                tpPage.Height = tababstracts.Height
                ' The abstract id is kept on the page Tag.
                tpPage.Tag = arrAbstractIDs(intRow)
                tpPage.Text = "Abstract " & intRow

                LoadAbstractFields(tpPage)
                tababstracts.TabPages.Add(tpPage)
                'If consult and not the logged-in user, allow only viewing
                If UCase(g_UserID) = UCase(reportuser) = False And reportstatus = 2 Then
                    lockit = False
                    LoadAbstract(arrAbstractIDs(intRow), tpPage, lockit)
                    lblStatus.Text = lblStatus.Text & " (not available for update)"
                Else
                    ' lockit carries through unchanged, keeping the exported-report decision made
                    ' above.
                    lockit = lockit And lockit
                    LoadAbstract(arrAbstractIDs(intRow), tpPage, lockit)
                End If

            Next

            ShowDetails()

            'log-in view
            DataService.loguseraction(prevmsgid, 0, importid, UserAction.ReportAccessed, g_UserID, " Accessed report")

        End If
    End Sub

    ''' <summary>
    ''' Loads the abstract whose id is on the clicked LinkLabel's Tag into TabPage1 with False. It
    ''' then shows the detail panel and collapses the left panel, as Workbench_Load does.
    ''' </summary>
    Private Sub LinkLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LoadAbstract(CInt(CType(sender, LinkLabel).Tag), TabPage1, False)
        Me.SplitContainer2.Panel2Collapsed = False
        Me.SplitContainer1.Panel1Collapsed = True
        lblLeftSizer.Text = ">"
    End Sub


#End Region

End Class
