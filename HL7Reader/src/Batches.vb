''' <summary>
''' Shows the imported batches in a sortable list with per-batch and overall report counts, and lets
''' the user open a batch in the workbench or view its import errors. LoadBatches fills the list and
''' the summary labels; it runs from Paint when the shared g_blnReloadBatch flag is set (Load sets
''' it) and directly from Refresh. Column clicks install a ListViewComparer and mark the sorted
''' header with a "&gt; " or "&lt; " prefix, tracked in m_SortingColumn. Opening a batch checks its
''' assigned user against g_UserID under the rule chosen by the batchassignoption setting, then sets
''' up the shared frmWorkbench and shows it as an MDI child of frmStartup.
''' </summary>
Public Class Batches

    ''' <summary>
    ''' Header that currently carries the two-character sort marker; Nothing until the first column
    ''' click.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader

    Private Sub Batches_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets the flag instead of loading here, so the first Paint triggers LoadBatches once the
        ' form is drawn.
        g_blnReloadBatch = True
    End Sub

    Private Sub lstBatches_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstBatches.ColumnClick
        Dim new_sorting_column As ColumnHeader =
            lstBatches.Columns(e.Column)

        Dim new_sort_order As SortOrder
        ' On the first click there is no earlier header to unmark, so the order starts ascending.
        If m_SortingColumn Is Nothing Then
            new_sort_order = SortOrder.Ascending
        Else
            ' Clicking the same column again flips the order: a "> " (ascending) header becomes
            ' descending, and a "< " one becomes ascending. A different column always starts
            ' ascending.
            If new_sorting_column.Equals(m_SortingColumn) Then
                If m_SortingColumn.Text.StartsWith("> ") Then
                    new_sort_order = SortOrder.Descending
                Else
                    new_sort_order = SortOrder.Ascending
                End If
            Else
                new_sort_order = SortOrder.Ascending
            End If
            ' Strips the two-character marker from the previous header so that prefixes don't pile
            ' up. On a same-column click this is the header that gets a new marker just below.
            m_SortingColumn.Text =
                m_SortingColumn.Text.Substring(2)
        End If

        m_SortingColumn = new_sorting_column

        If new_sort_order = SortOrder.Ascending Then
            m_SortingColumn.Text = "> " & m_SortingColumn.Text
        Else
            m_SortingColumn.Text = "< " & m_SortingColumn.Text
        End If

        ' A new comparer is built on each click from the clicked column index and the chosen
        ' order. Sort then reorders the items with it.
        lstBatches.ListViewItemSorter = New _
              ListViewComparer(e.Column, new_sort_order)

        lstBatches.Sort()

    End Sub

    Private Sub lstBatches_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstBatches.DoubleClick
        ' frmWorkbench is a shared form. Once it has been closed and disposed, a new instance is
        ' needed before its properties can be set.
        If frmworkbench.IsDisposed Then frmWorkbench = New Workbench()

        ' The batch ID is the text of the first selected row. An empty user is turned into "NONE",
        ' the same word LoadBatches shows for unassigned batches.
        Dim user As String = DataService.GetBatchUser(lstBatches.SelectedItems.Item(0).Text)
        If user = "" Then
            user = "NONE"
        End If

        ' With option "1", only the assigned user may open the batch, compared case-insensitively,
        ' and nothing is reassigned. With any other value, unassigned batches are claimed for the
        ' current user before opening, and batches held by someone else are refused.
        If GetOption("batchassignoption") = "1" Then
            If UCase(user) <> UCase(g_UserID) Then
                MsgBox("You can only open batches that are assigned to you. Please contact administrator to have the batch assigned to you.")
            Else
                ' CLng converts the row text, which LoadBatches took from ImportID.
                frmWorkbench.importid = CLng(lstBatches.SelectedItems.Item(0).Text)
                frmWorkbench.Text = lstBatches.SelectedItems.Item(0).Text
                frmWorkbench.MdiParent = frmStartup
                frmWorkbench.Source = "batch"
                frmWorkbench.Show()
            End If
        Else
            If user = "NONE" Or UCase(user) = UCase(g_UserID) Then
                ' The batch is assigned to the current user even when it already belongs to them,
                ' then opened.
                DataService.assignbatch(lstBatches.SelectedItems.Item(0).Text, g_UserID)
                frmWorkbench.importid = CLng(lstBatches.SelectedItems.Item(0).Text)
                frmWorkbench.Text = lstBatches.SelectedItems.Item(0).Text
                frmWorkbench.MdiParent = frmStartup
                frmWorkbench.Source = "batch"
                frmWorkbench.Show()
            Else
                MsgBox("You can only open batches that are assigned to you or unassigned batches. Please contact administrator if you want to open this batch.")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Applies the same ownership rules as the double-click handler, but first makes sure a row is
    ''' selected. Changes to the rules should be made in both handlers.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, _
         ByVal e As System.EventArgs) Handles btnOpen.Click
        'need to check if a batch is selected
        If lstBatches.SelectedItems.Count = 0 Then
            MsgBox("Please select a batch")
            Exit Sub
        End If


        If frmworkbench.IsDisposed Then frmWorkbench = New Workbench()
        Dim user As String = DataService.GetBatchUser(lstBatches.SelectedItems.Item(0).Text)
        If user = "" Then
            user = "NONE"
        End If

        If GetOption("batchassignoption") = "1" Then
            If UCase(user) <> UCase(g_UserID) Then
                MsgBox("You can only open batches that are assigned to you. Please contact administrator to have the batch assigned to you.")
            Else
                frmWorkbench.importid = CLng(lstBatches.SelectedItems.Item(0).Text)
                frmWorkbench.Text = lstBatches.SelectedItems.Item(0).Text
                frmWorkbench.MdiParent = frmStartup
                frmWorkbench.Source = "batch"
                frmWorkbench.Show()
            End If
        Else
            If user = "NONE" Or UCase(user) = UCase(g_UserID) Then
                DataService.assignbatch(lstBatches.SelectedItems.Item(0).Text, g_UserID)
                frmWorkbench.importid = CLng(lstBatches.SelectedItems.Item(0).Text)
                frmWorkbench.Text = lstBatches.SelectedItems.Item(0).Text
                frmWorkbench.MdiParent = frmStartup
                frmWorkbench.Source = "batch"
                frmWorkbench.Show()
            Else
                MsgBox("You can only open batches that are assigned to you or unassigned batches. Please contact administrator if you want to open this batch.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' A new ErrorsLog window is created on each click as a child of the startup form. It receives
    ''' the selected batch ID through msgid, converted with CInt.
    ''' </summary>
    Private Sub btnImportErrors_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportErrors.Click
        Dim errors As New ErrorsLog
        errors.MdiParent = My.Forms.startup
        If lstBatches.SelectedItems.Count > 0 Then
            errors.msgid = CInt(lstBatches.SelectedItems.Item(0).Text)
            errors.Show()
        Else
            MsgBox("Please select a batch.")
        End If
    End Sub

    Private Sub Batches_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The flag is cleared before loading, so later repaints don't reload again. Setting
        ' g_blnReloadBatch elsewhere asks for a reload on the next paint.
        If g_blnReloadBatch Then
            g_blnReloadBatch = False
            LoadBatches()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch. Clear removes both the items and the columns, so the columns
    ''' are re-added on every call in a fixed order. The column-click indices and the summary label
    ''' positions depend on that order. Any exception only shows its message, and the list may be
    ''' left half filled.
    ''' </summary>
    Sub LoadBatches()
        Dim batches As DataTable = New DataTable
        Dim batch As DataRow
        Dim item As ListViewItem
        Dim total = 0, complete = 0, consult = 0, review = 0, nonrelevant = 0, nonreportable = 0
        Dim typ As String
        lstBatches.Clear()
        Try

            batches = DataService.GetBatchinfo
            lstBatches.View = View.Details
            'Batch ID
            Dim batchIdHeader As ColumnHeader = New ColumnHeader
            batchIdHeader.Text = "BatchID"
            batchIdHeader.Width = 60
            lstBatches.Columns.Add(batchIdHeader)

            Dim filenameHeader As ColumnHeader = New ColumnHeader
            filenameHeader.Text = "Filename"
            filenameHeader.Width = 100
            lstBatches.Columns.Add(filenameHeader)

            Dim labHeader As ColumnHeader = New ColumnHeader
            labHeader.Text = "Lab"
            labHeader.Width = 150
            lstBatches.Columns.Add(labHeader)

            Dim dateHeader As ColumnHeader = New ColumnHeader
            dateHeader.Text = "Import Date/Time"
            dateHeader.Width = 130
            lstBatches.Columns.Add(dateHeader)

            Dim statusHeader As ColumnHeader = New ColumnHeader
            statusHeader.Text = "Status"
            statusHeader.Width = 80
            lstBatches.Columns.Add(statusHeader)

            Dim userHeader As ColumnHeader = New ColumnHeader
            userHeader.Text = "User"
            userHeader.Width = 60
            lstBatches.Columns.Add(userHeader)

            Dim totalheader As ColumnHeader = New ColumnHeader
            totalheader.Text = "# Reports"
            totalheader.Width = 80
            lstBatches.Columns.Add(totalheader)

            Dim reviewheader As ColumnHeader = New ColumnHeader
            reviewheader.Text = "# Review"
            reviewheader.Width = 80
            lstBatches.Columns.Add(reviewheader)

            Dim consultheader As ColumnHeader = New ColumnHeader
            consultheader.Text = "# Consult"
            consultheader.Width = 80
            lstBatches.Columns.Add(consultheader)

            Dim completeheader As ColumnHeader = New ColumnHeader
            completeheader.Text = "# Complete"
            completeheader.Width = 80
            lstBatches.Columns.Add(completeheader)

            Dim nonrelevantheader As ColumnHeader = New ColumnHeader
            nonrelevantheader.Text = "# No cancer terms"
            nonrelevantheader.Width = 100
            lstBatches.Columns.Add(nonrelevantheader)

            Dim nonreportableHeader As ColumnHeader = New ColumnHeader
            nonreportableHeader.Text = "# Nonreportable"
            nonreportableHeader.Width = 100
            lstBatches.Columns.Add(nonreportableHeader)

            Dim typeheader As ColumnHeader = New ColumnHeader
            typeheader.Text = "Type"
            typeheader.Width = 100
            lstBatches.Columns.Add(typeheader)

            typ = ""
            For Each batch In batches.Rows
                Dim id As String = batch("ImportID")
                item = New ListViewItem(id)
                Dim filename As String = batch("Filename")
                ' Keeps only the text after the last backslash, for example "C:\in\lab.hl7"
                ' becomes "lab.hl7". With no backslash, LastIndexOf returns -1 and Substring(0)
                ' keeps the whole name.
                Dim q As Integer = filename.LastIndexOf("\")
                filename = filename.Substring(q + 1)

                item.SubItems.Add(filename)

                ' A null lab name is shown as an empty cell.
                id = IIf(IsDBNull(batch("LabName")), "", batch("LabName"))
                item.SubItems.Add(id)


                id = batch("ImportDateTime")
                item.SubItems.Add(id)

                ' A null status counts as 0. A status of 0 shows "Review", and any other value
                ' shows "Complete".
                id = IIf(IsDBNull(batch("status")), 0, batch("status"))
                If id = 0 Then
                    id = "Review"
                Else
                    id = "Complete"
                End If
                item.SubItems.Add(id)

                ' A null UserID is shown as "NONE", matching what the open handlers use for
                ' unassigned batches.
                item.SubItems.Add(IIf(IsDBNull(batch("UserID")), "NONE", batch("UserID")))

                id = batch("MessageCount")
                ' Each count column is shown in its cell and also added to a running total for the
                ' summary labels.
                total += batch("MessageCount")
                item.SubItems.Add(id)

                item.SubItems.Add(batch("Review"))
                review += batch("Review")

                item.SubItems.Add(batch("Consult"))


                consult += batch("consult")

                item.SubItems.Add(batch("Complete"))
                complete += batch("complete")

                item.SubItems.Add(batch("Nonrelevant"))
                nonrelevant += batch("Nonrelevant")

                item.SubItems.Add(batch("Nonreportable"))
                nonreportable += batch("nonreportable")

                ' Type code 1 or 2 is mapped to a label and any other code gives a blank cell.
                ' Case Else resets typ so a previous row's type is never carried over.
                Select Case batch("Type")
                    Case 1
                        typ = "HL7 ORU^1"
                    Case 2
                        typ = "Pipe-delimited"
                    Case Else
                        typ = ""
                End Select
                item.SubItems.Add(typ)

                lstBatches.Items.Add(item)

            Next

            lbltotal.Text = "#REPORTS" & vbCrLf & total
            ' Each summary label is placed by adding lstBatches.Left to the widths of the columns
            ' before it. With the widths set above, lbltotal.Left = 8 + 60 + 100 + 150 + 130 + 80
            ' + 60 = 588. Changing any column width or the column order moves these labels.
            lbltotal.Left = lstBatches.Left + lstBatches.Columns(0).Width + lstBatches.Columns(1).Width + lstBatches.Columns(2).Width + lstBatches.Columns(3).Width + lstBatches.Columns(4).Width + lstBatches.Columns(5).Width

            ' Each label skips one more column than the one before it, so it sits under its own
            ' count column. For example, lblReview = 588 + 80 = 668, under "# Review" (index 7).
            lblReview.Left = lstBatches.Left + lstBatches.Columns(0).Width + lstBatches.Columns(1).Width + lstBatches.Columns(2).Width + lstBatches.Columns(3).Width + lstBatches.Columns(4).Width + lstBatches.Columns(5).Width + lstBatches.Columns(6).Width

            lblConsult.Left = lstBatches.Left + lstBatches.Columns(0).Width + lstBatches.Columns(1).Width + lstBatches.Columns(2).Width + lstBatches.Columns(3).Width + lstBatches.Columns(4).Width + lstBatches.Columns(5).Width + lstBatches.Columns(6).Width + lstBatches.Columns(7).Width

            lblComplete.Left = lstBatches.Left + lstBatches.Columns(0).Width + lstBatches.Columns(1).Width + lstBatches.Columns(2).Width + lstBatches.Columns(3).Width + lstBatches.Columns(4).Width + lstBatches.Columns(5).Width + lstBatches.Columns(6).Width + lstBatches.Columns(7).Width + lstBatches.Columns(8).Width

            ' Sums columns 0 to 10, which also skips "# No cancer terms", so this label lands
            ' under "# Nonreportable" (index 11).
            lblNonreportable.Left = lstBatches.Left + lstBatches.Columns(0).Width + lstBatches.Columns(1).Width + lstBatches.Columns(2).Width + lstBatches.Columns(3).Width + lstBatches.Columns(4).Width + lstBatches.Columns(5).Width + lstBatches.Columns(6).Width + lstBatches.Columns(7).Width + lstBatches.Columns(8).Width + lstBatches.Columns(9).Width + lstBatches.Columns(10).Width
            lblNonreportable.Text = "#NON-REPORTABLE" & vbCrLf & nonreportable
            lblReview.Text = "#REVIEW" & vbCrLf & review
            lblConsult.Text = "#CONSULT" & vbCrLf & consult
            lblComplete.Text = "#COMPLETE" & vbCrLf & complete

        Catch Excep As Exception
            MsgBox(Excep.Message)
        End Try

    End Sub


    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ' Reloads straight away instead of waiting for the paint flag.
        LoadBatches()

    End Sub
    Private Sub lstBatches_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBatches.SelectedIndexChanged

    End Sub

End Class
