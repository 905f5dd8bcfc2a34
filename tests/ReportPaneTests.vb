Imports HL7Reader
Imports System.Windows.Forms

''' <summary>
''' The report panes on the sample batch tests/data/reports.hl7: the search's Print Selected
''' Reports and the Workbench's moves between reports.
''' </summary>
Public Class ReportPaneTests

    ''' <summary>
    ''' The settings are applied once, then the sample is imported the given number of times, each
    ''' import asserted to succeed.
    ''' </summary>
    Private Shared Sub Import(ByVal times As Integer)
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")
        For i As Integer = 1 To times
            Assert.True(Process.Import(IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7"), True))
        Next
    End Sub

    <Fact>
    Public Sub PrintSelectedReportsShowsEveryCheckedReport()
        ' Two imports give two copies of Smith's report, both found by the search.
        Import(2)
        Dim search As New GlobalSearch
        search.Show()
        search.txtLastName.Text = "Smith"
        search.btnSearch.PerformClick()
        For Each item As ListViewItem In search.lstResult.Items
            item.Checked = True
        Next

        ' Print builds one WebReport from the checked rows; Single fails unless exactly one such
        ' form is open.
        search.btnPrint.PerformClick()
        Dim report As WebReport = Application.OpenForms.OfType(Of WebReport)().Single()
        Dim text As String = report.WebBrowser1.Text
        ' Both forms are disposed before the assertion, so they are closed even when it fails.
        report.Dispose()
        search.Dispose()
        ' Splitting on the report number gives one more part than there are occurrences: two
        ' copies give three parts.
        Assert.Equal(2, text.Split({"Path Report #: SP26-0001"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub NextWithTheCursorInAnAbstractFieldShowsTheNextReport()
        Import(1)
        Dim images As String = IO.Path.Combine(Application.StartupPath, "Images")
        IO.Directory.CreateDirectory(images)
        IO.File.Copy(IO.Path.Combine(TestDatabase.Folder, "Images", "search.gif"), IO.Path.Combine(images, "search.gif"), True)
        ' The shared frmWorkbench is swapped for a fresh one on batch 1 and is restored before the
        ' assertion.
        Dim original As Workbench = frmWorkbench
        frmWorkbench = New Workbench
        frmWorkbench.importid = 1
        frmWorkbench.Source = "batch"
        globals.g_isabstractdirty = False
        frmWorkbench.Show()
        Dim names As New List(Of String)

        ' Shown loads the list and selects its first report; a report loads its codes in the
        ' background, and Next is enabled again when they are in.
        For i As Integer = 1 To 3
            ' Each report gets up to 30 seconds. On timeout the loop still exits, and the field is
            ' read from whatever is shown.
            Dim wait As Date = Now.AddSeconds(30)
            Do Until (frmWorkbench.lstMessages.SelectedItems.Count > 0 And frmWorkbench.btnNext.Enabled) Or Now > wait
                Application.DoEvents()
            Loop
            ' Reads the control named 2230 on the selected tab. The expected order "", Brown,
            ' Smith is the order the Workbench's list presents the three reports.
            names.Add(frmWorkbench.tababstracts.SelectedTab.Controls.Find("2230", True)(0).Text)
            If i < 3 Then
                ' Focusing the control named 440 puts the cursor in an abstract field before Next
                ' is pressed, which is the case under test.
                frmWorkbench.tababstracts.SelectedTab.Controls.Find("440", True)(0).Select()
                frmWorkbench.btnNext.PerformClick()
            End If
        Next
        frmWorkbench.Dispose()
        frmWorkbench = original
        Assert.Equal({"", "Brown", "Smith"}, names)
    End Sub
End Class
