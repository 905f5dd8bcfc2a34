Public Class Audit

    Private Sub Audit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As DataTable, ds As DataView, dt2 As DataTable
        Dim row As DataRow, lItem As ListItem

        ' Default range is the last seven days through today: opened on the 10th, it shows the 3rd
        ' to the 10th. The format is set first, as Mono reads the text in the picker's format.
        dtFrom.Format = DateTimePickerFormat.Short
        dtFrom.Text = Today.AddDays(-7)
        dtTo.Format = DateTimePickerFormat.Short
        dtTo.Text = Today

        dt2 = DataService.getusers
        lstUsers.Items.Clear()
        ' "All" is index 0 with an empty Value; searching treats an empty Value as no user filter.
        lItem = New ListItem
        lItem.Value = ""
        lItem.Text = "All"
        lstUsers.Items.Add(lItem)
        For Each row In dt2.Rows
            lItem = New ListItem
            lItem.Value = row.Item("userID")
            lItem.Text = row.Item("Name")
            lstUsers.Items.Add(lItem)
        Next
        lstUsers.SelectedIndex = 0

        dt = DataService.Getaudit(dtFrom.Text, dtTo.Text)
        ds = New DataView(dt)
        ' With edit, new and delete turned off, the grid stays read-only.
        ds.AllowEdit = False
        ds.AllowNew = False
        ds.AllowDelete = False
        dgAudits.DataSource = ds
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim dt As DataTable, ds As DataView

        If lstUsers.SelectedItem Is Nothing OrElse lstUsers.SelectedItem.value = "" Then
            dt = DataService.Getaudit(dtFrom.Text, dtTo.Text)
        Else
            dt = DataService.Getaudit(dtFrom.Text, dtTo.Text, lstUsers.SelectedItem.value)
        End If

        ds = New DataView(dt)
        ds.AllowEdit = False
        ds.AllowNew = False
        ds.AllowDelete = False
        dgAudits.DataSource = ds
    End Sub
End Class
