Public Class ExportAbstracts

End Class
