''' <summary>
''' Lets an authorized user browse, search, add, rename and delete prenegation terms in a grid bound
''' to a sorted DataView over the table that DataService returns. Entering a grid row copies that
''' row's second column into txtSearch, and the Add, Update, Delete and Find buttons all take their
''' input from that box. Each change first passes DataService.isauthorized for
''' Functions.UpdateNegation, then calls DataService and rebuilds dv from a fresh query. After each
''' change the user is told to restart for it to take effect.
''' </summary>
Public Class PrenegationTermsTable
    ''' <summary>
    ''' This is the view behind the grid. Find sets its RowFilter, while Add, Update and Delete
    ''' replace it with a new, unfiltered view.
    ''' </summary>
    Dim dv As DataView

    Private Sub dgTerms_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgTerms.CellContentClick

    End Sub

    Private Sub PrenegationTermsTable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sorting on Term keeps the grid in alphabetical order. The fixed widths and the hidden
        ' third column require the returned table to have at least three columns.
        dv = New DataView(DataService.GetprenegationTerms)
        dv.Sort = "Term"
        dgTerms.DataSource = dv
        dgTerms.Columns(0).Width = 100
        dgTerms.Columns(1).Width = 500
        dgTerms.Columns(2).Visible = False
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If DataService.isauthorized(g_UserID, Functions.UpdateNegation) Then
            If Not txtSearch.Text = "" Then
                ' The term is passed in upper case, so "no sign of" is added as "NO SIGN OF". An
                ' empty box does nothing.
                DataService.addprenegationterm(UCase(txtSearch.Text))
                ' The rebuilt view has no Find filter, so the whole list reappears with the new
                ' term in it.
                dv = New DataView(DataService.GetprenegationTerms)
                dv.Sort = "Term"
                dgTerms.DataSource = dv
                MsgBox("Negation Term has been added, please restart the application for the change to take effect.", MsgBoxStyle.Information, "eMaRC Plus")
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim oldText As String = ""
        Dim newText As String = ""

        If DataService.isauthorized(g_UserID, Functions.UpdateNegation) Then
            ' An update needs both text in the box and exactly one selected row. The old term
            ' comes from that row's second column, and the new term comes from the box.
            If Not txtSearch.Text = "" And dgTerms.SelectedRows.Count = 1 Then

                oldText = CStr(dgTerms.SelectedRows.Item(0).Cells(1).Value)
                newText = CStr(txtSearch.Text)

                If MsgBox("Change " & oldText & vbCrLf & "to" & vbCrLf & newText, MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                    ' Both the old and the new values are upper-cased before the update.
                    DataService.updateprenegationterm(UCase(oldText), UCase(newText))
                    dv = New DataView(DataService.GetprenegationTerms)
                    dv.Sort = "Term"
                    dgTerms.DataSource = dv
                    MsgBox("Negation term has been updated, please restart the application for the change to take effect.", MsgBoxStyle.Information, "eMaRC Plus")
                End If
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If DataService.isauthorized(g_UserID, Functions.UpdateNegation) Then
            If Not txtSearch.Text = "" Then
                If MsgBox("Delete " & txtSearch.Text & "?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then

                    ' The text is passed exactly as typed. Add and Update upper-case their values,
                    ' but this call does not.
                    DataService.deleteprenegationterm(txtSearch.Text)
                    dv = New DataView(DataService.Getprenegationterms)
                    dv.Sort = "Term"
                    dgTerms.DataSource = dv
                    MsgBox("Search Term has been deleted, please restart the application for the change to take effect.", MsgBoxStyle.Information, "eMaRC Plus")
                End If
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub dgTerms_RowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgTerms.RowEnter
        Dim dg As DataGridView = sender

        ' Negative row indexes are skipped. On every row change, the box is overwritten with that
        ' row's term.
        If e.RowIndex >= 0 Then
            txtSearch.Text = dg.Rows(e.RowIndex).Cells(1).Value
        End If
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        ' The escaped text is wrapped in % so a term matches anywhere in its text. For example,
        ' typing 50% gives the filter term like '%50[%]%'.
        dv.RowFilter = "term like '%" & EscapeLikeValue(txtSearch.Text) & "%'"
        dgTerms.DataSource = dv
    End Sub

    ''' <summary>
    ''' Wrapping *, %, [ and ] in brackets makes each one match literally in a DataView LIKE
    ''' pattern. A single quote is doubled so it stays inside the quoted literal, so O'NEIL becomes
    ''' O''NEIL.
    ''' </summary>
    Private Function EscapeLikeValue(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In value
            If c = "*"c OrElse c = "%"c OrElse c = "["c OrElse c = "]"c Then
                sb.Append("[").Append(c).Append("]")
            ElseIf c = "'"c Then
                sb.Append("''")
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Clearing the box does not reset dv.RowFilter, so the last Find stays applied to the
        ' grid.
        txtSearch.Text = ""
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Disposing the form closes it.
        Me.Dispose()
    End Sub
End Class
