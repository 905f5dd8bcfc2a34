Imports HL7Reader

''' <summary>
''' Pipe-delimited reports on the sample file tests/data/reports.txt: a lung biopsy negative for
''' carcinoma, a breast ductal carcinoma, and a record with too few fields, a seven-digit date and
''' a sex code too long for its field.
''' </summary>
Public Class PipeDelimitedTests

    ''' <summary>
    ''' The sample holds three CRLF-separated records. Records copies some of them to a temporary
    ''' file, and the format test reads the whole file.
    ''' </summary>
    Private Shared ReadOnly Sample As String = IO.Path.Combine(TestDatabase.Folder, "data", "reports.txt")

    ''' <summary>
    ''' Convert.ToString turns both Nothing (no row) and DBNull (a null column) into an empty
    ''' string, so a missing value compares as "".
    ''' </summary>
    Private Shared Function Value(ByVal sql As String) As String
        Return Convert.ToString(TestDatabase.Scalar(globals.g_con, sql))
    End Function

    ''' <summary>A file of the given records of the sample, changed by the given replacements.</summary>
    Private Shared Function Records(ByVal first As Integer, ByVal count As Integer, ByVal ParamArray replacements() As String) As String
        ' Records are counted by splitting on CRLF, so the sample must use CRLF line ends for
        ' first and count to pick the intended records.
        Dim lines() As String = IO.File.ReadAllText(Sample).Split(New String() {vbCrLf}, StringSplitOptions.None)
        ' Takes count lines starting at index first; for example, Records(1, 1) takes only the
        ' second record, VP26-0102. The trailing CRLF makes the last record end like the others.
        Dim text As String = String.Join(vbCrLf, lines, first, count) & vbCrLf
        ' Replacements come in old/new pairs, walked two at a time. With none, UBound is -1 and
        ' the loop does not run.
        For i As Integer = 0 To UBound(replacements) Step 2
            ' Each pair replaces every occurrence in the text, so a later pair sees the changes
            ' made by earlier ones.
            text = text.Replace(replacements(i), replacements(i + 1))
        Next
        ' GetTempFileName creates an empty, uniquely named file, which is then overwritten with
        ' the chosen records.
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    <Fact>
    Public Sub ImportStoresOneBatchWithReportabilityAndTheSectionsInTheirColumns()
        ' Searching only PathFinalDiagnosis is why the markup asserted on the final diagnosis
        ' appears there, while the other sections come back as plain text.
        TestDatabase.StartProgram("searchterms=Mark", "text_sections_to_search=PathFinalDiagnosis")

        Process.ImportPipeFormattedPathReports(Records(0, 2), 2, ExceptionHandler.SkipMessage)

        ' One importlog row records type 2, the lab name and a message count of 2; the same type 2
        ' is asserted on the batch's hl7messages rows.
        Assert.Equal("2|Valley Lab|2", Value("select type || '|' || labname || '|' || messagecount from importlog"))
        Assert.Equal("2", Value("select count(*) from hl7messages where type = 2 and importid = (select importid from importlog)"))
        ' Message ids are found by report number, so the assertions do not depend on the order the
        ' records were stored in.
        Dim lung As String = "(select msgid from parsedpipedpathreport where pathreportnumber = 'VP26-0101')"
        Dim breast As String = "(select msgid from parsedpipedpathreport where pathreportnumber = 'VP26-0102')"
        ' The lung report, negative for carcinoma, gets processing status 3, the same status
        ' ReviewTests sees after marking a report non-reportable by hand. The breast report stays
        ' at 0.
        Assert.Equal("3|3", Value("select reportabilitystatus || '|' || processingstatus from hl7messages where msgid = " & lung))
        Assert.Equal("1|0", Value("select reportabilitystatus || '|' || processingstatus from hl7messages where msgid = " & breast))
        ' The matched term is wrapped in a red font tag inside the stored final diagnosis.
        Assert.Contains("invasive <font color='red'>ductal carcinoma</font>.", Value("select pathfinaldiagnosis from parsedpipedpathreport where msgid = " & breast))
        Assert.Equal("Palpable mass, left breast.", Value("select pathclinicalhistory from parsedpipedpathreport where msgid = " & breast))
        ' Only surrounding whitespace may differ here, because the value is trimmed before it is
        ' compared.
        Assert.Equal("Breast core biopsy.", Value("select pathtextdiagnosis from parsedpipedpathreport where msgid = " & breast).Trim())
        Assert.Equal("cT2 N0", Value("select textstaging from parsedpipedpathreport where msgid = " & breast))
        ' The report number sits in the abstract at 1-based offset 6651, 15 characters wide and
        ' padded, hence the trim.
        Assert.Equal("VP26-0102", Value("select trim(substr(abstract, 6651, 15)) from abstract where msgid = " & breast))
    End Sub

    <Fact>
    Public Sub FormatTestPassesTheGoodRecordsAndListsTheFaultsOfTheBadOne()
        TestDatabase.StartProgram()
        Dim test As New TestPipeformat

        ' TestFile checks all three sample records without importing them, which the count on the
        ' last line of this test confirms.
        test.TestFile(Sample)

        ' Each row is the record number and a message, and one bad record can give several rows,
        ' in the order they were found.
        Dim rows As String = String.Join(vbLf, test.lstResults.Items.Cast(Of Windows.Forms.ListViewItem).Select(Function(r) r.Text & ": " & r.SubItems(1).Text))
        ' The third record has 39 pipes against at least 62, a six-character sex code for a
        ' one-character field, and a seven-digit collection date.
        Assert.Equal("1: OK" & vbLf & "2: OK" & vbLf & "3: Expected at least 62 pipes, found 39" & vbLf &
                     "3: Field value was larger than expected: Field: sex, Expected: 1, Got: 6" & vbLf &
                     "3: Misformatted date: 2026031 found in pathdatespeccollection", rows)
        Assert.Equal("0", Value("select count(*) from hl7messages"))
    End Sub

    <Fact>
    Public Sub ImportTurnsMMDDYYYYDatesAroundAndLogsAndCutsATooLongField()
        TestDatabase.StartProgram("searchterms=Mark")

        ' Uses only the breast record. It turns 20260304 into 03042026 and lengthens the lab name
        ' to 20 characters against a field of 15.
        Process.ImportPipeFormattedPathReports(Records(1, 1, "20260304", "03042026", "Valley Lab", "Valley Pathology Lab"), 1, ExceptionHandler.SkipMessage)

        ' The date is stored back as 20260304, and the 20-character name is cut to its first 15
        ' characters, "Valley Patholog".
        Assert.Equal("20260304|Valley Patholog", Value("select pathdatespeccollection || '|' || pathreportingfacid from parsedpipedpathreport"))
        ' The cut is logged under errorcode 3 with the field name, the expected width and the
        ' actual width.
        Assert.Equal("Field Value was larger than expected: Field: pathreportingfacid, Expected: 15, Got: 20", Value("select errormessage from errorslog where errorcode = 3"))
    End Sub

    <Fact>
    Public Sub TheDisplaySetupSavesTheChosenFieldsForTheWorkbench()
        TestDatabase.StartProgram()
        Dim setup As New SelectPipePathFields
        setup.Show()
        ' Removes the fifth selected field (zero-based index 4), then adds Clinical History, which
        ' goes to the end of the list.
        setup.lstSelectedFields.SelectedIndex = 4
        setup.btnRemove.PerformClick()
        setup.lstFields.SelectedIndex = setup.lstFields.FindStringExact("Clinical History ()")
        setup.btnAdd.PerformClick()

        setup.btnSave.PerformClick()

        ' Five fields remain, the added one (pipesequence 55) last, so its stored display sequence
        ' is 5.
        Assert.Equal("23 5 6 24 55", String.Join(" ", globals.datamap_pipe.Rows.Cast(Of DataRow).Select(Function(r) r("pipesequence").ToString)))
        Assert.Equal("5", Value("select displaysequence from pipepathdisplay where pipesequence = 55"))
    End Sub

    <Fact>
    Public Sub TheWorkbenchShowsTheChosenFieldsAndTheSectionsWithTheirMarkupAsFormatting()
        TestDatabase.StartProgram("searchterms=Mark", "text_sections_to_search=PathFinalDiagnosis")
        ' Only the breast record is imported, so the one parsed row is VP26-0102.
        Process.ImportPipeFormattedPathReports(Records(1, 1), 2, ExceptionHandler.SkipMessage)
        Dim list As Windows.Forms.ListView = frmWorkbench.lstMessages
        ' The list is taken off the Workbench while it is cleared and refilled, and is put back
        ' before the report is built.
        frmWorkbench.lstMessages = Nothing
        list.Items.Clear()
        ' Reading Handle creates the native ListView, so the item added next can be selected.
        list.Handle.ToString()
        ' The single item's text is the imported message's id, and it is marked selected.
        list.Items.Add(Value("select msgid from parsedpipedpathreport")).Selected = True
        frmWorkbench.lstMessages = list
        Dim view As New WebBrowser

        ' GetHTMLPipedPathReport is non-public, so it is called through reflection with the
        ' WebBrowser as its only argument.
        GetType(Workbench).GetMethod("GetHTMLPipedPathReport", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmWorkbench, {view})

        ' Each chosen field shows as a label, a tab and its value, and the final diagnosis shows
        ' its text with the font markup used as formatting rather than shown as tags.
        Assert.Equal("Path Report Number: " & vbTab & "VP26-0102" & vbLf & "Name--Last: " & vbTab & "GREEN" & vbLf & "Name--First: " & vbTab & "CAROL" & vbLf &
                     "Path Date Spec Collection: " & vbTab & "20260304" & vbLf & "Final Diagnosis: " & vbTab & "Breast, left, core biopsy: invasive ductal carcinoma.", view.Text.Trim())
    End Sub
End Class
