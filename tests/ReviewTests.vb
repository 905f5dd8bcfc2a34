Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports HL7Reader

''' <summary>
''' Reviewing an imported batch through the DataManager calls that the Workbench and its dialogs
''' (NonReportable, HoldReport) make, on the sample batch tests/data/reports.hl7; the sorting of
''' the batch list and the page layout of a printed report.
''' </summary>
Public Class ReviewTests

    ''' <summary>
    ''' The same three-report batch that the other test classes import.
    ''' </summary>
    Private Shared ReadOnly Sample As String = IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")

    Private Shared Function Value(ByVal sql As String) As String
        Return Convert.ToString(TestDatabase.Scalar(globals.g_con, sql))
    End Function

    ''' <summary>Imports the sample and returns its batch id and the message ids by report number.</summary>
    Private Shared Function ImportSample(ByRef importid As Integer) As Dictionary(Of String, Integer)
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")
        Assert.True(Process.Import(Sample, True))
        ' Only one batch is imported, so the first row of the batch info is its ImportID.
        importid = CInt(globals.DataService.GetBatchInfo().Rows(0)("ImportID"))
        Dim msgids As New Dictionary(Of String, Integer)
        ' Maps each report number to its message id; the sample's three report numbers are
        ' distinct, so no entry is overwritten.
        For Each row As DataRow In CType(globals.DataService.GetMessageList(importid), DataTable).Rows
            msgids(CStr(row("PathReportNumber"))) = CInt(row("MsgID"))
        Next
        Return msgids
    End Function

    <Fact>
    Public Sub MarkingNonreportableConsultAndDeleteStoresTheStatusAndTheAuditRows()
        Dim importid As Integer
        Dim msg = ImportSample(importid)
        ' Typed as Object, the calls are late-bound, so they are resolved at run time and their
        ' names match regardless of case.
        Dim ds As Object = globals.DataService
        Dim colon As Integer = msg("SP26-0003"), breast As Integer = msg("SP26-0001"), lung As Integer = msg("SP26-0002")

        ' NonReportable: change the status to Nonreportable, with a typed reason added to the list.
        ds.MarkPathReportNonreportableManually(colon, "Outside the registry's area")
        ' Action code 12 is used for both status changes logged by admin, and code 2 for the
        ' deletion.
        ds.loguseraction(colon, 0, ds.getimportid(colon), 12, "admin", "marked as non-reportable")
        ds.addnonreportablereason("Outside the registry's area", colon)
        ' HoldReport: consult, held for admin.
        ds.assignreport(breast, "admin")
        ds.MarkPathReportConsult(breast)
        ds.loguseraction(breast, 0, ds.getimportid(breast), 12, "admin", "marked for consult")
        ' NonReportable: delete the report and its abstracts.
        ds.DeletePathReport(lung, "Duplicate report")
        ds.loguseraction(lung, 0, ds.getimportid(lung), 2, "admin", "Report deleted as nonreportable, user comment: Duplicate report")

        ' Marking non-reportable by hand stores processing status 3 and puts the reason in notes.
        Assert.Equal("3|Outside the registry's area", Value("select processingstatus || '|' || notes from hl7messages where msgid = " & colon))
        Assert.Equal("Outside the registry's area", Value("select reason from reasonnonreportable"))
        ' The consult keeps status 2 and the assigned user.
        Assert.Equal("2|admin", Value("select processingstatus || '|' || userid from hl7messages where msgid = " & breast))
        Assert.Equal("0", Value("select count(*) from hl7messages where msgid = " & lung))
        Assert.Equal("0", Value("select count(*) from abstract where msgid = " & lung))
        ' Rows are concatenated in logid order, filtered to codes 2 and 12 by admin, giving the
        ' three actions in the order they were made.
        Assert.Equal(String.Format("12 {0} marked as non-reportable;12 {1} marked for consult;2 {2} Report deleted as nonreportable, user comment: Duplicate report", colon, breast, lung),
                     Value("select group_concat(actioncode || ' ' || msgid || ' ' || comment, ';') from (select * from useractionlog where actioncode in (2, 12) and userid = 'admin' order by logid)"))
        Dim consults As DataTable = ds.GetConsultMessageList("admin")
        ' Single fails unless exactly the breast report is listed for admin.
        Assert.Equal(breast, CInt(consults.Rows.Cast(Of DataRow).Single()("MsgID")))
        Assert.Equal(1, CInt(ds.GetBatchInfo().Rows(0)("Consult")))
    End Sub

    <Fact>
    Public Sub ReportsMarkedByHandAreCountedAndRemovedByTheirNewReportability()
        Dim importid As Integer
        Dim msg = ImportSample(importid)
        Dim ds As Object = globals.DataService
        ' Non-reportable with a reason, and the report the import found non-reportable back to review.
        ds.MarkPathReportNonreportableManually(msg("SP26-0003"), "Outside the registry's area")
        ' The lung report, marked non-reportable at import, goes back to review, leaving only the
        ' colon report non-reportable.
        ds.MarkPathReportReportableManually(msg("SP26-0002"), "")

        Assert.Equal(1, CInt(ds.GetBatchInfo().Rows(0)("Nonreportable")))
        ' DeleteNonreportables returns 1 and removes only SP26-0003, so two OBR rows remain.
        Assert.Equal(1, CInt(ds.DeleteNonreportables()))
        ' The inner ordered select gives group_concat the report numbers in sorted order.
        Assert.Equal("SP26-0001,SP26-0002", Value("select group_concat(pathreportnumber) from (select pathreportnumber from obr order by 1)"))
    End Sub

    <Fact>
    Public Sub AConsultIsListedForTheUserItIsHeldForUntilItGoesBackToReview()
        Dim importid As Integer
        Dim msg = ImportSample(importid)
        Dim ds As Object = globals.DataService
        ds.assignreport(msg("SP26-0001"), "clerk")
        ds.MarkPathReportConsult(msg("SP26-0001"))

        ' The consult list is per user, so admin sees none of clerk's consults.
        Assert.Equal(0, CType(ds.GetConsultMessageList("admin"), DataTable).Rows.Count)
        Dim consults As DataTable = ds.GetConsultMessageList("clerk")
        ' The Workbench's list reads these of every row, consults included.
        For Each column As String In New String() {"siteautocoded", "histologyautocoded", "behaviorautocoded", "reportabilitystatus", "ImportID"}
            Assert.True(consults.Columns.Contains(column), column)
        Next
        ' This consult row carries -1 in histologyautocoded.
        Assert.Equal("-1", Convert.ToString(consults.Rows(0)("histologyautocoded")))

        ' Marking it reportable returns it to processing status 0, which takes it off clerk's
        ' consult list.
        ds.MarkPathReportReportableManually(msg("SP26-0001"), "")
        Assert.Equal(0, CType(ds.GetConsultMessageList("clerk"), DataTable).Rows.Count)
        Assert.Equal("0", Value("select processingstatus from hl7messages where msgid = " & msg("SP26-0001")))
    End Sub

    <Fact>
    Public Sub ABatchIsCompleteOnceNoReportIsLeftInReviewConsultOrNonreportable()
        Dim importid As Integer
        Dim msg = ImportSample(importid)
        Dim ds As Object = globals.DataService
        ds.MarkPathReportComplete(msg("SP26-0001"))
        ds.MarkPathReportComplete(msg("SP26-0003"))
        ' The lung report, non-reportable at import, still holds the batch open.
        Assert.False(ds.isbatchcomplete(importid))

        ' Deleting the last open report, with an empty reason, leaves the batch complete.
        ds.DeletePathReport(msg("SP26-0002"), "")
        Assert.True(ds.isbatchcomplete(importid))
        ' The status passed in is stored as is in the batch's importlog row.
        ds.setbatchstatus(importid, 1)
        Assert.Equal("1", Value("select status from importlog where importid = " & importid))
    End Sub

    <Fact>
    Public Sub TheBatchListSortsNumbersByValueAndTextIgnoringCase()
        Dim rows As ListViewItem() = {New ListViewItem({"10", "beta"}), New ListViewItem({"9", "Alpha"}), New ListViewItem({"100", "gamma"})}

        ' Column 0 holds numbers as text and is sorted by value, 9 10 100; sorted as text it would
        ' be 10 100 9.
        Array.Sort(CType(rows, Array), New ListViewComparer(0, SortOrder.Ascending))
        Assert.Equal("9 10 100", String.Join(" ", rows.Select(Function(i) i.Text)))
        ' Column 1 is sorted descending by its text.
        Array.Sort(CType(rows, Array), New ListViewComparer(1, SortOrder.Descending))
        Assert.Equal("gamma beta Alpha", String.Join(" ", rows.Select(Function(i) i.SubItems(1).Text)))
    End Sub

    <Fact>
    Public Sub APrintedReportRunsOnOverPagesUntilItsLastCharacter()
        Dim box As New RichTextBoxEx()
        ' 120 lines of text, more than one page can hold.
        box.Text = String.Join(vbLf, Enumerable.Range(1, 120).Select(Function(i) "Line " & i & " of the final diagnosis"))
        ' An 850 by 1100 bitmap stands for the page, with 100-pixel margins leaving a 650 by 900
        ' printable area.
        Using page As New Bitmap(850, 1100), g As Graphics = Graphics.FromImage(page)
            Dim first As Integer = 0, pages As Integer = 0
            Do
                Dim e As New PrintPageEventArgs(g, New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), New PageSettings())
                ' FormatRange returns the index of the first character that did not fit. The next
                ' page starts there, and the check that it moved forward keeps the loop from
                ' repeating one page.
                Dim nextFirst As Integer = box.FormatRange(False, e, first, box.TextLength)
                Assert.True(nextFirst > first)
                first = nextFirst
                pages += 1
            Loop While first < box.TextLength
            Assert.Equal(box.TextLength, first)
            ' The text must end on its last character after at least two pages and no more than
            ' ten.
            Assert.InRange(pages, 2, 10)
        End Using
        ' FormatRangeDone is called once, after every page has been formatted.
        box.FormatRangeDone()
    End Sub
End Class
