Public Class ImportPipedFile

End Class
