''' <summary>
''' Sorts ListView rows by the text of one column: as numbers when both values are numbers, else
''' as text; descending reverses the order.
''' </summary>
Public Class ListViewComparer
    Implements IComparer

    Private m_Column As Integer
    Private m_Order As SortOrder

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
        m_Column = column
        m_Order = order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim a As String = CType(x, ListViewItem).SubItems(m_Column).Text
        Dim b As String = CType(y, ListViewItem).SubItems(m_Column).Text
        Dim result As Integer
        If IsNumeric(a) And IsNumeric(b) Then
            result = CDbl(a).CompareTo(CDbl(b))
        Else
            result = String.Compare(a, b, True)
        End If
        If m_Order = SortOrder.Descending Then result = -result
        Return result
    End Function
End Class
