''' <summary>
''' Finds rows in the workbench message list whose chosen column exactly matches the search text.
''' The load handler fills the column combo box, and the selected item's value is used as the
''' subitem index. OK scans from the top, and Next continues after the last hit. Both share
''' iLastFound as the resume point. Each hit is selected and scrolled into view.
''' </summary>
Public Class Search
    ''' <summary>
    ''' Row index of the most recent match. Next resumes one past it. It stays 0 when OK finds
    ''' nothing, so Next then starts at row 1.
    ''' </summary>
    Private iLastFound As Integer

    Private Sub Search_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' populate column combo box
        Dim item As ListItem
        With Workbench.lstMessages
            item = New ListItem(1, "PathID", 0)
            cmbColumn.Items.Add(item)
            item = New ListItem(2, "PathReportNumber", 0)
            cmbColumn.Items.Add(item)
            item = New ListItem(3, "Last Name", 0)
            cmbColumn.Items.Add(item)
            item = New ListItem(4, "First Name", 0)
            cmbColumn.Items.Add(item)
            item = New ListItem(5, "Sex", 0)
            cmbColumn.Items.Add(item)
            item = New ListItem(6, "Spec Date", 0)
            cmbColumn.Items.Add(item)
            item = New ListItem(7, "Lab", 0)
            cmbColumn.Items.Add(item)
            item = New ListItem(8, "Import Date/Time", 0)
            cmbColumn.Items.Add(item)
        End With
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Dispose()
    End Sub


    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If cmbColumn.SelectedItem Is Nothing Then
            MsgBox("Please select a column to search from the dropdrown list.", MsgBoxStyle.Information, "eMaRC Plus")
            Exit Sub
        End If
        Dim i As Integer = cmbColumn.SelectedItem.value
        ' Reset so OK always scans from the first row, whatever Next found before.
        iLastFound = 0
        With globals.frmWorkbench.lstMessages
            For j As Integer = iLastFound To .Items.Count - 1
                ' Exact string comparison on the subitem text, so an empty search term matches
                ' rows with an empty cell in that column.
                If .Items(j).SubItems(i).Text = txtSearchTerm.Text Then
                    Dim test = .Items(j)
                    .Items(j).Selected = True
                    .EnsureVisible(j)
                    iLastFound = j
                    ' Stopping at the first hit lets each click advance by one match.
                    Exit For
                End If
            Next
        End With

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        If cmbColumn.SelectedItem Is Nothing Then
            MsgBox("Please select a column to search from the dropdrown list.", MsgBoxStyle.Information, "eMaRC Plus")
            Exit Sub
        End If
        Dim i As Integer = cmbColumn.SelectedItem.value
        With globals.frmWorkbench.lstMessages
            ' If no later row matches, iLastFound is unchanged and nothing new is selected.
            For j As Integer = (iLastFound + 1) To .Items.Count - 1
                If .Items(j).SubItems(i).Text = txtSearchTerm.Text Then
                    Dim test = .Items(j)

                    .Items(j).Selected = True
                    .EnsureVisible(j)
                    iLastFound = j
                    Exit For
                End If
            Next
        End With
    End Sub
End Class
