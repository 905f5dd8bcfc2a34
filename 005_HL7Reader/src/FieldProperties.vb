''' <summary>
''' Edits the display properties of one selected abstract field, a row of dtFields.
''' </summary>
Public Class FieldProperties
    Public dtFields As DataTable
    Public NAACCR_Item_no As String

End Class
