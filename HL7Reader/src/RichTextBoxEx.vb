Imports System.Drawing.Printing

''' <summary>
''' A RichTextBox that prints its own text page by page: FormatRange lays the text out within the
''' page's margins itself, since Mono has no EM_FORMATRANGE.
''' </summary>
Public Class RichTextBoxEx
    Inherits RichTextBox

    ''' <summary>
    ''' Fits the text from charFrom up to charTo on the page, draws it unless measureOnly, and
    ''' returns the index of the first character that did not fit.
    ''' </summary>
    Public Function FormatRange(ByVal measureOnly As Boolean, ByVal e As PrintPageEventArgs, ByVal charFrom As Integer, ByVal charTo As Integer) As Integer
        Dim text As String = Me.Text.Substring(charFrom, charTo - charFrom)
        Dim fitted, lines As Integer
        Dim format As New StringFormat(StringFormat.GenericTypographic)
        format.Trimming = StringTrimming.Word
        e.Graphics.MeasureString(text, Me.Font, e.MarginBounds.Size, format, fitted, lines)
        If Not measureOnly Then
            e.Graphics.DrawString(text.Substring(0, fitted), Me.Font, Brushes.Black, e.MarginBounds, format)
        End If
        Return charFrom + fitted
    End Function

    ''' <summary>
    ''' Ends a print job. FormatRange keeps nothing between pages, so there is nothing to release.
    ''' </summary>
    Public Sub FormatRangeDone()
    End Sub
End Class
