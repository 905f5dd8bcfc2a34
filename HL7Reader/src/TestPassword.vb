''' <summary>
''' Checks the text in txtText against the pattern in the public regex field and reports pass or
''' fail in a message box, so the caller must set regex before Test is clicked.
''' </summary>
Public Class TestPassword
    Public regex As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Dispose()
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Try
            If System.Text.RegularExpressions.Regex.IsMatch(txtText.Text, regex) Then
                MsgBox("Text passed validation.")
            Else
                MsgBox("Text did not pass validation.")
            End If
        Catch ex As Exception
            ' A malformed pattern or an unset regex makes IsMatch throw, and its message is shown
            ' here instead of ending the program.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
