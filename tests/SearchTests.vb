Imports HL7Reader
Imports dataservice
Imports System.Windows.Forms

''' <summary>
''' The search for pathology reports (GlobalSearch and DataManager.SearchPatient) on two imported
''' batches: the sample tests/data/reports.hl7 (messages 1-3: Smith, Brown, no last name) and the
''' same batch with other report numbers and Brown replaced by Green, born 1980 (messages 4-6).
''' Messages 2 and 5 are marked nonreportable by the import, the others are left for review.
''' </summary>
Public Class SearchTests

    Private Shared Sub ImportTwoBatches()
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")
        Dim sample As String = IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")
        Dim second As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(second, IO.File.ReadAllText(sample).Replace("SP26-000", "SP26-010").Replace("Brown", "Green").Replace("19551103", "19800101"))
        Assert.True(Process.Import(sample, True))
        Assert.True(Process.Import(second, True))
    End Sub

    ''' <summary>The message IDs SearchPatient finds for one criterion row and the status flags.</summary>
    Private Shared Function Search(ByVal field As String, ByVal type As Integer, ByVal value1 As String, Optional ByVal value2 As String = "", Optional ByVal flags As String = "()") As String
        Dim criteria As New DataTable
        criteria.Columns.Add("Field")
        criteria.Columns.Add("Value1")
        criteria.Columns.Add("Value2")
        criteria.Columns.Add("SearchType")
        criteria.Rows.Add(field, value1, value2, type)
        Dim ids As New List(Of String)
        For Each row As DataRow In New DataManager().SearchPatient(criteria, flags).Rows
            ids.Add(row("MsgID").ToString)
        Next
        ids.Sort()
        Return String.Join(",", ids)
    End Function

    <Fact>
    Public Sub SearchingByLastNameListsThatPatientsReportsFromBothBatches()
        ImportTwoBatches()
        Dim form As New GlobalSearch
        form.Show()

        form.txtLastName.Text = "Smith"
        form.btnSearch.PerformClick()

        ' Message ID, Batch ID, Pathology Report Number and Last Name of each listed report.
        Dim rows As New List(Of String)
        For Each item As ListViewItem In form.lstResult.Items
            rows.Add(String.Join(" ", item.Text, item.SubItems(1).Text, item.SubItems(3).Text, item.SubItems(7).Text))
        Next
        Assert.Equal({"1 1 SP26-0001 Smith", "4 2 SP26-0101 Smith"}, rows)

        form.txtLastName.Text = ""
        form.txtMRN.Text = "MRN1002"
        form.btnSearch.PerformClick()
        Assert.Equal({"2", "5"}, form.lstResult.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
        form.Dispose()
    End Sub

    <Fact>
    Public Sub ExactMatchesTheWholeValueAndStartsWithAPrefix()
        ImportTwoBatches()
        ' Reviewed By: the report's user, not the user of its batch.
        globals.DataService.AssignBatch(1, "admin")
        globals.DataService.AssignReport(4, "admin")

        Assert.Equal("4", Search("HL7Messages.UserID", 1, "admin"))
        Assert.Equal("", Search("MESSAGECONTROLID", 1, "VP000"))
        Assert.Equal("2,5", Search("MESSAGECONTROLID", 1, "VP0002"))
        Assert.Equal("1,4", Search("NameLast", 2, "Sm"))
    End Sub

    <Fact>
    Public Sub RangesIncludeBothEndsAndDateRangesCompareTheDatePart()
        ImportTwoBatches()
        Dim today As String = Format(Now, "yyyyMMdd")
        Dim yesterday As String = Format(Now.AddDays(-1), "yyyyMMdd")

        Assert.Equal("2,3,4", Search("PATHREPORTNUMBER", 5, "SP26-0002", "SP26-0101"))
        Assert.Equal("1,2,4", Search("BirthDate", 6, "19550101", "19651231"))
        ' Date Received: the import stores 'yyyy-MM-dd HH:mm:ss', the form takes YYYYMMDD.
        Assert.Equal("1,2,3,4,5,6", Search("replace(ImportDateTime,'-','')", 6, today, today))
        Assert.Equal("", Search("replace(ImportDateTime,'-','')", 6, yesterday, yesterday))
    End Sub

    <Fact>
    Public Sub ASearchTermIDFindsTheReportsWhereTheImportMarkedThatTerm()
        ImportTwoBatches()

        ' Term 2 (carcinoma) is marked, negated, in the lung reports; term 1 (adenocarcinoma) in the others.
        Assert.Equal("2,5", Search("SearchTermID", 4, ":2" & Chr(3)))
        Assert.Equal("1,3,4,6", Search("SearchTermID", 4, ":1" & Chr(3)))
    End Sub

    <Fact>
    Public Sub EachStatusFlagIsTheProcessingStatusTheProgramStores()
        ImportTwoBatches()
        DataManager.MarkPathReportComplete(1)
        DataManager.MarkPathReportConsult(3)
        globals.DataService.SetHL7MessageStatus(4, globals.ProcessStatus.Followback)
        DataManager.MarkPathReportNocancer(6, "")
        DataManager.MarkPathReportReportable(5, "")

        Assert.Equal("1", Search("NameLast", 1, "", , "(Processingstatus = " & DataManager.ProcessStatus.Coded & ")"))
        Assert.Equal("3", Search("NameLast", 1, "", , "(Processingstatus = " & DataManager.ProcessStatus.Consultation & ")"))
        Assert.Equal("4", Search("NameLast", 1, "", , "(Processingstatus = " & DataManager.ProcessStatus.Followback & ")"))
        Assert.Equal("2,6", Search("NameLast", 1, "", , "(Processingstatus = " & DataManager.ProcessStatus.NonReportable & " OR Processingstatus = " & DataManager.ProcessStatus.Exempt & ")"))
        Assert.Equal("5", Search("NameLast", 1, "", , "(Processingstatus = " & DataManager.ProcessStatus.Review & ")"))
        Assert.Equal("1,3,4", Search("Sex", 1, "F", , "(Processingstatus = " & DataManager.ProcessStatus.Coded & " OR Processingstatus = " & DataManager.ProcessStatus.Consultation & " OR Processingstatus = " & DataManager.ProcessStatus.Followback & ")"))
    End Sub
End Class
