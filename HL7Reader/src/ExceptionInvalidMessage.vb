''' <summary>
''' ApplicationException subclass carrying only a caller-supplied message, with no extra data.
''' </summary>
Public Class ExceptionInvalidMessage
    Inherits System.ApplicationException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

End Class
