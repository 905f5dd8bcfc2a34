Public Class TestPipeformat

End Class
