''' <summary>
''' Imports a file of pipe-delimited pathology reports as one batch: the user chooses the format
''' of the dates in the file, then the file, and ImportPipeFormattedPathReports stores it.
''' </summary>
Public Class ImportPipedFile

    Private Sub ImportPipedFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The import's date format 1 turns MMDDYYYY into YYYYMMDD, the form the Workbench shows;
        ' format 2 keeps the value as it is.
        cboDateFormat.Items.Add(New ListItem(2, "YYYYMMDD", 0))
        cboDateFormat.Items.Add(New ListItem(1, "MMDDYYYY", 1))
        cboDateFormat.SelectedIndex = 0
    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim ErrorHandle As ExceptionHandler
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog1.FileName <> "" Then
                Process.ImportPipeFormattedPathReports(OpenFileDialog1.FileName, cboDateFormat.SelectedItem.Value, ErrorHandle)
                g_blnReloadBatch = True
                If frmBatches IsNot Nothing Then
                    frmBatches.Invalidate()
                End If
                Close()
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
