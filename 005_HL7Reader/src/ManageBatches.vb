Public Class ManageBatches

End Class
