''' <summary>
''' Checks a pipe-delimited file against pipedelimitedmap as ImportPipeFormattedPathReports reads
''' it, without storing anything, and lists each record as "OK" or with one row per fault.
''' </summary>
Public Class TestPipeformat

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog1.FileName <> "" Then
                TestFile(OpenFileDialog1.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The records are the import's: the CRLF-separated lines before the last CRLF that hold a
    ''' pipe, numbered by line. A record needs at least as many pipes as the highest map sequence
    ''' (the import maps a field only below the last pipe), each date field ("D") 8 characters,
    ''' and each other field outside the text sections (sequences 54 to 62) no longer than its
    ''' fieldlength.
    ''' </summary>
    Friend Sub TestFile(ByVal File As String)
        Dim dtpipedmap As DataTable = DataService.getpipemap
        Dim objMessages() As String = Split(IO.File.ReadAllText(File), vbCrLf)
        Dim PathMessage() As String
        Dim faults As List(Of String)
        Dim l As Integer, lastSequence As Integer
        Dim item As ListViewItem

        lblFile.Text = File
        lstResults.Items.Clear()
        For Each drv As DataRow In dtpipedmap.Rows
            lastSequence = Math.Max(lastSequence, CInt(drv("Sequence")))
        Next
        For i As Integer = 0 To UBound(objMessages) - 1
            PathMessage = Split(objMessages(i), "|")
            If UBound(PathMessage) > 0 Then
                faults = New List(Of String)
                If UBound(PathMessage) < lastSequence Then
                    faults.Add("Expected at least " & lastSequence & " pipes, found " & UBound(PathMessage))
                End If
                For Each drv As DataRow In dtpipedmap.Rows
                    l = drv("Sequence") - 1
                    If l < UBound(PathMessage) Then
                        If drv("datatype") = "D" And Len(Trim(PathMessage(l))) <> 8 Then
                            faults.Add("Misformatted date: " & PathMessage(l) & " found in " & drv("datafieldname"))
                        ElseIf (l < 53 Or l > 61) And Not IsDBNull(drv("fieldlength")) Then
                            If Len(PathMessage(l)) > drv("fieldlength") Then
                                faults.Add("Field value was larger than expected: Field: " & drv("datafieldname") & ", Expected: " & drv("fieldlength") & ", Got: " & Len(PathMessage(l)))
                            End If
                        End If
                    End If
                Next
                If faults.Count = 0 Then faults.Add("OK")
                For Each fault As String In faults
                    item = New ListViewItem(CStr(i + 1))
                    item.SubItems.Add(fault)
                    lstResults.Items.Add(item)
                Next
            End If
        Next
    End Sub
End Class
