''' <summary>
''' Lets the user look up, add, change and delete filter terms fetched through DataService, shown in
''' a grid bound to a DataView sorted by term. Entering a grid row copies its term and three
''' autocode values into the text boxes, and the add, update and delete handlers read those boxes.
''' Update and delete also take the selected row's hidden key in column 0 and the first character of
''' column 5. Each change is checked with IsAuthorized for UpdateSearchTerms, then LoadSearchGrid
''' reloads the grid.
''' </summary>
Public Class ManageFilterTerms

    ''' <summary>
    ''' View shared by the handlers: Find sets its RowFilter, and LoadSearchGrid replaces it with a
    ''' new view, so a reload drops any filter.
    ''' </summary>
    Private dv As DataView
    Friend m_termid As Integer

    ''' <summary>
    ''' Runs each time the form becomes active, such as when it gets focus back from another window,
    ''' so the boxes start empty then.
    ''' </summary>
    Private Sub ManageFilterTerms_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        txtSearch.Text = ""
        txtBehavior.Text = ""
        txtHistology.Text = ""
        txtSite.Text = ""
    End Sub

    Private Sub ManageFilterTerms_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dv = New DataView(DataService.GetSearchTerms)
        dv.Sort = "SearchTerm"
        dgTerms.DataSource = dv
        ' Column 0 holds the key that update and delete read, so it stays bound and is only hidden
        ' (a width of 0 is below the column's minimum and throws).
        dgTerms.Columns(0).Visible = False
        dgTerms.Columns(1).Width = 500
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        ' Quotes are doubled so the filter expression stays valid, e.g. O'Hara gives searchterm
        ' like '%O''Hara%', which matches the text anywhere within a term.
        dv.RowFilter = "searchterm like '%" & txtSearch.Text.Replace("'", "''") & "%'"
        dgTerms.DataSource = dv

    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        txtSearch.Text = ""
        txtHistology.Text = ""
        txtBehavior.Text = ""
        txtSite.Text = ""
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        If DataService.IsAuthorized(g_UserID, Functions.UpdateSearchTerms) Then
            If txtSearch.Text = "" Then
                MsgBox("Please enter search term to add first.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "eMaRC Plus")
                Exit Sub
            Else
                ' When all three autocode boxes are empty, the term alone is stored and the last
                ' argument is 1; otherwise the three values are stored with 2.
                If txtHistology.Text = "" And txtSite.Text = "" And txtBehavior.Text = "" Then
                    ' The term is read before the message box, whose closing activates the form
                    ' again and so clears the boxes.
                    Dim term As String = txtSearch.Text
                    MsgBox("Autocode boxes are empty. " & vbCrLf & term & " will be added as a filter term only.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "eMaRC Plus")
                    DataService.AddSearchTerm(term, "", "", "", 1)
                Else
                    DataService.AddSearchTerm(txtSearch.Text, txtHistology.Text, txtSite.Text, txtBehavior.Text, 2)
                End If
                Me.LoadSearchGrid()
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        If DataService.IsAuthorized(g_UserID, Functions.UpdateSearchTerms) Then
            If txtSearch.Text = "" Then
                MsgBox("Please enter search term to update first.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "eMaRC Plus")
                Exit Sub
            Else

                ' With the autocode boxes empty, only the key and new term are sent. Otherwise the
                ' three values go too, with the first character of column 5's text, e.g. "Xyz"
                ' gives "X".
                If txtHistology.Text = "" And txtSite.Text = "" And txtBehavior.Text = "" Then
                    ' Relies on a row being selected in the grid.
                    DataService.Updatesearchterm(dgTerms.SelectedRows(0).Cells(0).Value, txtSearch.Text)
                Else
                    DataService.Updatesearchterm(dgTerms.SelectedRows(0).Cells(0).Value, txtSearch.Text, txtHistology.Text, txtSite.Text, txtBehavior.Text, CStr(dgTerms.SelectedRows(0).Cells(5).Value).Substring(0, 1))
                End If
                Me.LoadSearchGrid()
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    Private Sub dgTerms_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgTerms.CellContentClick

    End Sub

    Private Sub dgTerms_RowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgTerms.RowEnter
        ' Fires whenever the current row changes, including while the grid binds. DBNull autocode
        ' cells become empty strings, which add and update then read as no autocode.
        txtSearch.Text = dgTerms.Rows(e.RowIndex).Cells(1).Value
        txtHistology.Text = IIf(IsDBNull(dgTerms.Rows(e.RowIndex).Cells(2).Value), "", dgTerms.Rows(e.RowIndex).Cells(2).Value)
        txtBehavior.Text = IIf(IsDBNull(dgTerms.Rows(e.RowIndex).Cells(3).Value), "", dgTerms.Rows(e.RowIndex).Cells(3).Value)
        txtSite.Text = IIf(IsDBNull(dgTerms.Rows(e.RowIndex).Cells(4).Value), "", dgTerms.Rows(e.RowIndex).Cells(4).Value)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        If DataService.IsAuthorized(g_UserID, Functions.UpdateSearchTerms) Then
            If MsgBox("Delete " & txtSearch.Text & " from the search terms table?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                ' Uses the same key and column 5 first character as update. Only a Yes answer
                ' deletes.
                DataService.deletesearchterm(dgTerms.SelectedRows(0).Cells(0).Value, dgTerms.SelectedRows(0).Cells(5).Value.substring(0, 1))
                LoadSearchGrid()
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the view from freshly fetched data so the grid shows the change. Rebinding
    ''' regenerates the columns, so the key column is hidden and the term column widened again, as
    ''' on load.
    ''' </summary>
    Private Sub LoadSearchGrid()
        dv = New DataView(DataService.GetSearchTerms)
        dv.Sort = "SearchTerm"
        Me.dgTerms.DataBindings.Clear()
        Me.dgTerms.DataSource = dv
        dgTerms.Columns(0).Visible = False
        dgTerms.Columns(1).Width = 500

    End Sub

End Class
