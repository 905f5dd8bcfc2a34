''' <summary>
''' Runs Process.Import with File and blnPoll and stores the result in retval; set both fields
''' before calling.
''' </summary>
Public Class Importer

    Friend File As String, blnPoll As Boolean, retval As Boolean

    Public Sub StartImportThread()
        If Process.Import(Me.File, Me.blnPoll) Then
            Me.retval = True
        Else
            Me.retval = False
        End If


    End Sub

End Class
