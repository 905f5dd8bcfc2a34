''' <summary>
''' An entry of a ListBox or ComboBox: the list shows Text and the code reads Value and Index.
''' </summary>
Public Class ListItem
    Public Property Value As Object
    Public Property Text As String
    Public Property Index As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Object, ByVal text As String, ByVal index As Integer)
        Me.Value = value
        Me.Text = text
        Me.Index = index
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
