Public Class DeleteBatch

End Class
