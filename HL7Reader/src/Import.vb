''' <summary>
''' A form whose Abort button raises the Friend flag blnAbort and then disposes of the form.
''' </summary>
Public Class Import

    Private m_strFile As String

    Friend blnAbort As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnAbort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAbort.Click

        ' The flag is set before Dispose so other code can still read it after the form closes.
        Me.blnAbort = True
        Me.Dispose()

    End Sub

    Private Sub Import_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
