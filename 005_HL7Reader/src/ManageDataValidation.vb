Public Class ManageDataValidation

End Class
