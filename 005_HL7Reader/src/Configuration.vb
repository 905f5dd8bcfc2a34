Public Class Configuration

End Class
