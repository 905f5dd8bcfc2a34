''' <summary>
''' The data validation rules as a table: data item (an HL7 element such as PID.19), validation
''' function and parameter. Save replaces the saved rules, which the next import applies.
''' </summary>
Public Class ManageDataValidation

    Private Sub ManageDataValidation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each dr As DataRow In DataService.GetValidationRules.Rows
            dgRules.Rows.Add(dr("dataitem"), dr("validationfunction"), dr("functionparameter"), dr("itemusage"))
        Next
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' SaveValidationRules reads the columns by these names and skips a row without a data item,
        ' such as the grid's empty last row.
        Dim dt As New DataTable
        dt.Columns.Add("dataitem")
        dt.Columns.Add("validationfunction")
        dt.Columns.Add("Parameter")
        dt.Columns.Add("Usage")
        dgRules.EndEdit()
        For Each row As DataGridViewRow In dgRules.Rows
            dt.Rows.Add(row.Cells(0).Value, row.Cells(1).Value, row.Cells(2).Value, row.Cells(3).Value)
        Next
        DataService.SaveValidationRules(dt)
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
