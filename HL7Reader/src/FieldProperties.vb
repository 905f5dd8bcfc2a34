''' <summary>
''' Edits the display properties of one selected abstract field, a row of dtFields: default value,
''' critical flag, prompt, and text and back colours as ARGB numbers, as abstractfields holds them.
''' OK writes them into the row; SaveAbstractFields stores them when the field list is saved.
''' </summary>
Public Class FieldProperties
    Public dtFields As DataTable
    Public NAACCR_Item_no As String
    Private rowField As DataRow

    Private Sub FieldProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rowField = dtFields.Select("naaccr_item_no = " & NAACCR_Item_no)(0)
        Me.Text = "Field Properties - " & NAACCR_Item_no
        txtDefaultValue.Text = rowField("DefaultValue") & ""
        chkCritical.Checked = (rowField("critical") & "" = "1")
        txtPrompt.Text = rowField("Prompt") & ""
        If IsNumeric(rowField("ForeColor")) Then lblSample.ForeColor = Color.FromArgb(rowField("ForeColor"))
        If IsNumeric(rowField("BackColor")) Then lblSample.BackColor = Color.FromArgb(rowField("BackColor"))
    End Sub

    Private Sub btnForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForeColor.Click
        Dim cd As New ColorDialog
        cd.Color = lblSample.ForeColor
        If cd.ShowDialog(Me) = DialogResult.OK Then lblSample.ForeColor = cd.Color
    End Sub

    Private Sub btnBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackColor.Click
        Dim cd As New ColorDialog
        cd.Color = lblSample.BackColor
        If cd.ShowDialog(Me) = DialogResult.OK Then lblSample.BackColor = cd.Color
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        rowField("DefaultValue") = txtDefaultValue.Text
        rowField("critical") = IIf(chkCritical.Checked, 1, 0)
        rowField("Prompt") = txtPrompt.Text
        ' Colours left as the form's own are not stored, so the abstract keeps its defaults.
        If lblSample.ForeColor <> Me.ForeColor Then rowField("ForeColor") = lblSample.ForeColor.ToArgb.ToString
        If lblSample.BackColor <> Me.BackColor Then rowField("BackColor") = lblSample.BackColor.ToArgb.ToString
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
