Public Class AddUser

End Class
