Public Class FindText

End Class
