' A Windows form for viewing and editing the list of postnegation terms. It shows the terms in a
' grid sorted by term, filters them by a typed substring, and adds, renames or deletes terms
' through DataService. The one text box is both the search box and the edit field, and entering a
' grid row copies that row's term into it. Add, update and delete each check authorization first,
' then reload the whole table into a new DataView and rebind the grid, which drops any active
' filter.
Imports System.Data
Public Class PostnegationTermsTable
	''' <summary>
	''' The sorted view bound to the grid; Load must create it before Find, which only sets its
	''' RowFilter.
	''' </summary>
	Dim dv As DataView

	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Me.Dispose()
	End Sub
	Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
		txtSearch.Text = ""
	End Sub
	Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
		' Single quotes are doubled so the typed text stays inside the quoted LIKE literal, e.g.
		' don't becomes term like '%don''t%'.
		dv.RowFilter = "term like '%" & txtSearch.Text.Replace("'", "''") & "%'"
		Me.dgTerms.DataSource = dv
	End Sub
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If CBool(DataService.isauthorized(g_UserID, Functions.UpdateNegation)) Then
            ' The term deleted is the text box content, not the selected row, so it is whatever
            ' was typed or last copied in by RowEnter.
            If Not txtSearch.Text = "" AndAlso MsgBox("Delete " & txtSearch.Text & "?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                DataService.deletepostnegationterm(txtSearch.Text)
                dv = New DataView(DataService.Getpostnegationterms)
                dv.Sort = "Term"
                dgTerms.DataSource = dv
                MsgBox("Search Term has been deleted, , please restart the application for the change to take effect.", MsgBoxStyle.Information, "eMaRC Plus")
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

	Private Sub dgTerms_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgTerms.RowEnter
		With DirectCast(sender, DataGridView)
			If e.RowIndex >= 0 Then
				' Cells(1) is the term column, the one Load widens to 500; column 0 is narrower
				' and column 2 hidden.
				txtSearch.Text = .Rows(e.RowIndex).Cells(1).Value
			End If
		End With
	End Sub

	Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim sOldTerm = ""
        Dim sNewTerm = ""
        If CBool(DataService.isauthorized(g_UserID, Functions.UpdateNegation)) Then
            ' The old value comes from the single selected row and the new one from the text box.
            If Not txtSearch.Text = "" And dgTerms.SelectedRows.Count = 1 Then
                sOldTerm = dgTerms.SelectedRows(0).Cells(1).Value
                sNewTerm = txtSearch.Text
                If MsgBox("Change " & sOldTerm & vbCrLf & "to" & vbCrLf & sNewTerm, MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                    ' Both terms are upper-cased here, as Add does, while Delete passes its text
                    ' unchanged.
                    DataService.updatepostnegationterm(UCase(sOldTerm), UCase(sNewTerm))
                    dv = New DataView(DataService.GetpostnegationTerms)
                    dv.Sort = "Term"
                    dgTerms.DataSource = dv
                    MsgBox("Postnegation term has been updated, , please restart the application for the change to take effect.", MsgBoxStyle.Information, "eMaRC Plus")
                End If
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
	End Sub

	Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If CBool(DataService.isauthorized(g_UserID, Functions.UpdateNegation)) Then
            If Not txtSearch.Text = "" Then
                DataService.addpostnegationterm(UCase(txtSearch.Text))
                dv = New DataView(DataService.GetpostnegationTerms)
                dv.Sort = "Term"
                dgTerms.DataSource = dv
                MsgBox("Negation Term has been added, , please restart the application for the change to take effect.", MsgBoxStyle.Information, "eMaRC Plus")
            End If
		Else
			MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
		End If
	End Sub

	Private Sub PostnegationTermsTable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		dv = New DataView(DataService.GetpostnegationTerms)
		dv.Sort = "Term"
		dgTerms.DataSource = dv
		' Columns are addressed by position, so the returned table needs at least three columns.
		dgTerms.Columns(0).Width = 100
		dgTerms.Columns(1).Width = 500
		dgTerms.Columns(2).Visible = False
	End Sub

End Class
