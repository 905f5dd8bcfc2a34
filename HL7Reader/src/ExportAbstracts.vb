''' <summary>
''' File > Export Abstracts: writes the abstracts of the complete reports the user checks to the
''' file the user names, one NAACCR fixed-width record a line, marks those reports exported and
''' logs each abstract written. Reports exported before are offered again only when exported
''' abstracts may be updated (option AbstractUpdateOption).
''' </summary>
Public Class ExportAbstracts

    Private Sub ExportAbstracts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkExported.Visible = g_blnUpdateExportedAbstract
        LoadReports()
    End Sub

    ''' <summary>
    ''' One checked line a complete report that has abstracts; the report number is read from
    ''' the abstract at the column of the preferences.
    ''' </summary>
    Friend Sub LoadReports()
        Dim row As DataRow
        Dim item As ListViewItem
        Dim exported As Boolean
        lstReports.Items.Clear()
        For Each row In DataService.GetAbstractsByStatus("hl7messages.processingstatus = 1").Rows
            If Not lstReports.Items.ContainsKey(CStr(row("msgid"))) Then
                exported = DataService.IsPathReportExported(row("msgid"))
                If chkExported.Checked Or Not exported Then
                    item = lstReports.Items.Add(CStr(row("msgid")), CStr(row("msgid")), -1)
                    item.SubItems.Add(Trim(Mid(row("abstract"), g_ColPathReportNo, 15)))
                    item.SubItems.Add(IIf(exported, "Yes", "No"))
                    item.Checked = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces FileName with every abstract of the checked reports and marks each report
    ''' exported. Returns the number of abstracts written.
    ''' </summary>
    Friend Function Export(ByVal FileName As String) As Integer
        Dim item As ListViewItem
        Dim ids() As Integer
        Dim i As Integer
        Dim msgid As Integer
        Dim count As Integer
        pbExport.Maximum = lstReports.CheckedItems.Count
        pbExport.Value = 0
        Using writer As New IO.StreamWriter(FileName, False)
            For Each item In lstReports.CheckedItems
                msgid = CInt(item.Text)
                ids = DataService.GetAbsrefids(msgid)
                ' The abstract ids start at index 1.
                For i = 1 To UBound(ids)
                    writer.WriteLine(DataService.GetAbstracts(ids(i)))
                    DataService.LogUserAction(msgid, ids(i), DataService.GetImportID(msgid), UserAction.ExportAbstract, g_UserID, "abstract exported")
                    count = count + 1
                Next
                DataService.MarkPathReportExported(msgid)
                pbExport.Value = pbExport.Value + 1
            Next
        End Using
        Return count
    End Function

    Private Sub chkExported_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExported.CheckedChanged
        LoadReports()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        If dlgSave.ShowDialog(Me) = DialogResult.OK Then txtFile.Text = dlgSave.FileName
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        If lstReports.CheckedItems.Count = 0 Then
            MsgBox("Check the reports whose abstracts you want to export.", MsgBoxStyle.Exclamation, "eMaRC Plus")
        ElseIf Trim(txtFile.Text) = "" Then
            MsgBox("Choose the file to export the abstracts to.", MsgBoxStyle.Exclamation, "eMaRC Plus")
        Else
            Try
                MsgBox("Abstracts exported to " & txtFile.Text & ": " & Export(txtFile.Text), MsgBoxStyle.Information, "eMaRC Plus")
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "eMaRC Plus")
            End Try
            LoadReports()
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
