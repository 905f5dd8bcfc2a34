Public Class AddRoles

End Class
