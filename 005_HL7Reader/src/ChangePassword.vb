Public Class ChangePassword

End Class
