''' <summary>
''' Lists the critical abstract fields that CheckCritical found empty.
''' </summary>
Public Class MissingCritical

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
