''' <summary>
''' Finds text in the raw message of the HL7Message window that owns it (HL7Message.btnFind shows
''' it with Show(Me)): each Find Next selects the next match after the selection, from the top
''' again past the last one, ignoring case.
''' </summary>
Public Class FindText

    Private Sub btnFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindNext.Click
        Dim rtf As RichTextBox = CType(Me.Owner, HL7Message).rtfHL7
        If txtFind.Text = "" Then Exit Sub
        ' The match stays shown while the focus is in this window.
        rtf.HideSelection = False
        Dim found As Integer = rtf.Text.IndexOf(txtFind.Text, Math.Min(rtf.SelectionStart + rtf.SelectionLength, rtf.TextLength), StringComparison.OrdinalIgnoreCase)
        If found < 0 Then found = rtf.Text.IndexOf(txtFind.Text, StringComparison.OrdinalIgnoreCase)
        If found < 0 Then
            MsgBox("""" & txtFind.Text & """ was not found.", MsgBoxStyle.Information, "eMaRC Plus")
        Else
            rtf.Select(found, txtFind.Text.Length)
            rtf.ScrollToCaret()
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
