Public Class AddRole

End Class
