''' <summary>
''' Lets users browse, filter, add, rename and delete search terms held by globals.DataService,
''' shown in a grid sorted by term. Entering a row copies its text into txtSearch and its id into
''' m_termid, and the delete and update handlers then act on that id. If the owning form is
''' GlobalSearch, entering a row also pushes the id into that form. Each change first checks the
''' current user's UpdateSearchTerms permission, then rebuilds the grid's view from GetfilterTerms.
''' </summary>
Public Class SearchTermsTable
    ''' <summary>
    ''' View bound to the grid; replaced by a fresh, unfiltered view after every add, update or
    ''' delete.
    ''' </summary>
    Private dv As DataView
    ''' <summary>
    ''' Id (grid column 0) of the row last entered. btnClear does not reset it, so delete and update
    ''' still act on that row after the text is edited or cleared.
    ''' </summary>
    Friend m_termid As Integer
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Dispose()
    End Sub

    Private Sub SearchTermsTable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dv = New DataView(globals.DataService.Getsearchtermsex)
        dv.Sort = "SearchTerm"
        dgTerms.DataSource = dv

        ' Column 0 holds the term id and column 1 the term text, as the row handlers read them.
        dgTerms.Columns(0).Width = 100
        dgTerms.Columns(1).Width = 500
    End Sub

    Private Sub dgTerms_RowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgTerms.RowEnter
        Dim dg As DataGridView
        dg = sender

        ' Nothing is copied while the grid has no selected row.
        If dg.SelectedRows.Count > 0 Then
            txtSearch.Text = dg.Rows(e.RowIndex).Cells(1).Value
            m_termid = dg.Rows(e.RowIndex).Cells(0).Value
            If Not Owner Is Nothing Then
                If Owner.Name = "GlobalSearch" Then
                    Dim f As Form = Owner
                    ' Find searches only the owner's direct children, so the textbox must sit
                    ' directly on that form; if none matches, indexing (0) throws.
                    Dim t As TextBox = f.Controls.Find("txtHistologySiteText", False)(0)
                    t.Text = m_termid
                End If
            End If
        End If
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        ' Single quotes are doubled so the text stays one filter literal: O'NEIL gives searchterm
        ' like '%O''NEIL%'. The result matches the text anywhere in the term.
        dv.RowFilter = "searchterm like '%" & txtSearch.Text.Replace("'", "''") & "%'"
        dgTerms.DataSource = dv
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If globals.DataService.isauthorized(globals.g_UserID, globals.Functions.UpdateSearchTerms) Then
            If txtSearch.Text <> "" Then
                If MsgBox("Delete " & txtSearch.Text & "?", MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                    ' The selected row's term is deleted: the grid lists search_terms_combined, type 1.
                    globals.DataService.deletesearchterm(m_termid, 1)
                    ' The new view has no RowFilter, so any filter applied by Find is dropped.
                    dv = New DataView(globals.DataService.GetfilterTerms)
                    dv.Sort = "SearchTerm"
                    dgTerms.DataSource = dv
                    MsgBox("Search Term has been deleted.", MsgBoxStyle.Information, "eMaRC Plus")
                End If
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim sPreviousTerm As String = ""
        Dim sUpdatedTerm As String = ""
        Dim sUpdatedUser As String = ""
        Dim sUpdatedDate As String = ""
        If globals.DataService.isauthorized(globals.g_UserID, globals.Functions.UpdateSearchTerms) Then
            ' Needs non-empty text and exactly one selected row, whose column 1 supplies the old
            ' term for the prompt. The new text is stored uppercased under m_termid.
            If txtSearch.Text = "" = False And (dgTerms.SelectedRows.Count = 1) Then
                sPreviousTerm = dgTerms.SelectedRows(0).Cells(1).Value
                sUpdatedTerm = txtSearch.Text
                If MsgBox("Change " & sPreviousTerm & vbCrLf & "to" & vbCrLf & sUpdatedTerm, MsgBoxStyle.YesNo, "eMaRC Plus") = MsgBoxResult.Yes Then
                    globals.DataService.updatesearchterm(m_termid, UCase(sUpdatedTerm))
                    dv = New DataView(globals.DataService.GetfilterTerms)
                    dv.Sort = "SearchTerm"
                    dgTerms.DataSource = dv
                    MsgBox("Search Term has been updated.", MsgBoxStyle.Information, "eMaRC Plus")
                End If
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim sdateend As String
        Dim sdatebegin As String
        If globals.DataService.isauthorized(globals.g_UserID, globals.Functions.UpdateSearchTerms) Then
            sdatebegin = ""
            sdateend = ""
            If txtSearch.Text = "" = False Then
                ' Both date arguments are always empty here. The term is stored uppercased with
                ' type 1, the same type the delete call passes.
                globals.DataService.addsearchterm(UCase(txtSearch.Text), UCase(sdateend), UCase(sdatebegin), "", 1)
                dv = New DataView(globals.DataService.GetfilterTerms)
                dv.Sort = "SearchTerm"
                dgTerms.DataSource = dv
                MsgBox("Search Term has been added.", MsgBoxStyle.Information, "eMaRC Plus")
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        txtSearch.Text = ""
    End Sub

    Private Sub dgTerms_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgTerms.CellContentClick

    End Sub
End Class
