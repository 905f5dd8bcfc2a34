''' <summary>
''' Shows a list of users filled from DataService.getusers, then assigns the report of message MsgID
''' to the chosen user. It marks the report for consult, logs the action and updates the owning
''' Workbench's header and list before closing.
''' </summary>
Public Class HoldReport
    ''' <summary>
    ''' Must be set before Assign is clicked, because every DataService call in btnAssign_Click uses
    ''' it.
    ''' </summary>
    Public MsgID As Int32


    Private Sub HoldReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dr As DataRow

        Dim dt As DataTable = DataService.getusers()
        lstUsers.Items.Clear()
        Dim li As ListItem

        For Each dr In dt.Rows
            li = New ListItem
            li.Value = dr.Item("userID")
            li.Text = dr.Item("Name")
            lstUsers.Items.Add(li)
        Next


    End Sub

    Private Sub btnAssign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAssign.Click
        Dim mainform As Workbench

        ' With no user selected, nothing happens and the form stays open.
        If lstUsers.SelectedItem Is Nothing Then Exit Sub

        Dim userid As String = lstUsers.SelectedItem.value
        DataService.assignreport(Me.MsgID, userid)
        DataService.MarkPathReportConsult(Me.MsgID)
        DataService.loguseraction(Me.MsgID, 0, DataService.getimportid(Me.MsgID), UserAction.ChangeStatus, g_UserID, "marked for consult")
        ' Owner is converted to Workbench, so the form has to be shown with a Workbench as its
        ' owner.
        mainform = Owner

        mainform.pnlHeader.ForeColor = Color.Green 'change the status label to consult report
        mainform.lblStatus.Text = "Status: Consult"
        ' Columns 10 and 9 of the first selected row are set to status 2 so the list shows the
        ' change without reloading.
        mainform.lstMessages.SelectedItems.Item(0).SubItems.Item(10).Text = 2
        mainform.lstMessages.SelectedItems.Item(0).SubItems.Item(9).Text = "2-Consult"

        ' Selects the row after previndex unless previndex is the last row; with 5 rows and
        ' previndex 4, nothing new is selected.
        If mainform.previndex < mainform.lstMessages.Items.Count - 1 Then
            mainform.lstMessages.Items.Item(mainform.previndex + 1).Selected = True
        End If


        Me.Close()


    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
