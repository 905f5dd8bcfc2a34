''' <summary>
''' Shows the abstractor's comment of the selected abstract.
''' </summary>
Public Class AbstractorComments

End Class
