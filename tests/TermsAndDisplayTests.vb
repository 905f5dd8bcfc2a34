Imports HL7Reader

''' <summary>
''' The setup forms of the Administration menu: the search and negation term tables as the next
''' start's NegEx and import use them, and the abstract and HL7 report display choices.
''' </summary>
Public Class TermsAndDisplayTests

    ''' <summary>
    ''' The batch file copied next to the test assembly under data; Batch only reads it and writes
    ''' altered copies elsewhere, so every test starts from the same text.
    ''' </summary>
    Private Shared ReadOnly Sample As String = IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")

    ''' <summary>
    ''' Runs a scalar query on the program's own connection, globals.g_con, and converts the result
    ''' to a string, so a count or a code is compared as text, e.g. "1" or "8560".
    ''' </summary>
    Private Shared Function Value(ByVal sql As String) As String
        Return Convert.ToString(TestDatabase.Scalar(globals.g_con, sql))
    End Function

    ''' <summary>The sample batch with the breast report's diagnosis and number changed.</summary>
    Private Shared Function Batch(ByVal diagnosis As String, ByVal reportNumber As String) As String
        ' Each call writes a new temp file, so two imports in one test read separate files;
        ' Replace changes every occurrence of the diagnosis and of the report number.
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, IO.File.ReadAllText(Sample).Replace("invasive adenocarcinoma", diagnosis).Replace("SP26-0001", reportNumber))
        Return file
    End Function

    <Fact>
    Public Sub ASearchTermAddedWithItsHistologyIsAutocodedByTheNextImportUntilDeleted()
        ' These options go into the option file before the databases open: autocoding is on, and
        ' both search and autocoding look only at the PathFinalDiagnosis section.
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")
        Dim f As New ManageFilterTerms
        f.Show()
        f.txtSearch.Text = "adenosquamous carcinoma"
        f.txtHistology.Text = "8560"
        f.txtBehavior.Text = "3"
        ' Adds the typed term with histology 8560 and behavior 3 to the search term table.
        f.btnAdd.PerformClick()
        f.Close()

        ' Initialize runs again as the next start would, so the import below works with the term
        ' the form just added.
        globals.Initialize()
        Assert.True(Process.Import(Batch("adenosquamous carcinoma", "SP26-0101"), True))
        ' A subquery that finds a report's msgid by its path report number; it is formatted with
        ' each number in turn.
        Dim report As String = "(select msgid from obr where pathreportnumber = '{0}')"
        Assert.Equal("1", Value("select reportabilitystatus from hl7messages where msgid = " & String.Format(report, "SP26-0101")))
        ' The diagnosis text now matches the added term, so the abstract takes the term's
        ' histology 8560.
        Assert.Equal("8560", Value("select histology from abstract where msgid = " & String.Format(report, "SP26-0101")))

        ' The id is looked up through search_terms_combined by the term's text, then passed to
        ' DeleteSearchTerm with 1 as its second argument.
        globals.DataService.DeleteSearchTerm(CInt(Value("select emarcid from search_terms_combined where searchterm = 'adenosquamous carcinoma'")), 1)
        globals.Initialize()
        ' A new report number keeps this import's rows apart from the first import's rows.
        Assert.True(Process.Import(Batch("adenosquamous carcinoma", "SP26-0102"), True))
        ' The same diagnosis now gives 8010 rather than 8560, so the deleted term no longer codes
        ' the report.
        Assert.Equal("8010", Value("select histology from abstract where msgid = " & String.Format(report, "SP26-0102")))
    End Sub

    ''' <summary>
    ''' ManageFilterTerms updates the table of the selected row's type (column 5): a site row's
    ''' code, and a term's text when no code box is filled.
    ''' </summary>
    <Fact>
    Public Sub AnUpdatedTermChangesOnlyItsOwnRow()
        TestDatabase.StartProgram()
        Dim f As New ManageFilterTerms
        f.Show()
        ' Makes the row whose column 1 holds the term the current row; if several rows match, the
        ' last one wins, and if none match, the current cell is left as it was.
        Dim pick = Sub(term As String)
                       For Each row As Windows.Forms.DataGridViewRow In f.dgTerms.Rows
                           If Convert.ToString(row.Cells(1).Value) = term Then f.dgTerms.CurrentCell = row.Cells(1)
                       Next
                   End Sub

        pick("breast")
        ' Only the site box is filled, so Update changes the code of the selected site row.
        f.txtSite.Text = "C508"
        f.btnUpdate.PerformClick()
        pick("malignancy")
        ' No code box is filled for this row, so Update changes the term's text.
        f.txtSearch.Text = "malignant neoplasm"
        f.btnUpdate.PerformClick()
        pick("lymphoma")
        f.txtHistology.Text = "9591"
        f.btnUpdate.PerformClick()
        f.Close()

        Assert.Equal("C508", Value("select sitecode from search_terms_sites where searchterm = 'breast'"))
        ' Row 1 still holds its own text and code, so the updates reached only the selected rows.
        Assert.Equal("adenocarcinoma|8140", Value("select searchterm || '|' || histology_code from search_terms_combined where emarcid = 1"))
        ' The length column follows the new text: "malignant neoplasm" has 9 + 1 + 8 = 18
        ' characters.
        Assert.Equal("malignant neoplasm|18", Value("select searchterm || '|' || length from search_terms_combined where emarcid = 7"))
        Assert.Equal("9591", Value("select histology_code from search_terms_combined where searchterm = 'lymphoma'"))
    End Sub

    <Fact>
    Public Sub NegationTermsChangeWhatTheNextStartNegates()
        TestDatabase.StartProgram()
        ' Declared As Object, so the negation calls below are late-bound and resolved at run time.
        Dim db As Object = globals.DataService
        Const Pre As String = "Margins: absence of carcinoma."
        Const Post As String = "Carcinoma was excluded."
        ' Before any term is added, each sentence counts one cancer term that is not negated.
        Assert.Equal(1, Process.HasNonnegatedCancerTerms(Pre, False))
        Assert.Equal(1, Process.HasNonnegatedCancerTerms(Post, False))

        db.AddPreNegationTerm("ABSENCE OF")
        db.AddPostNegationTerm("WAS EXCLUDED")
        ' baseid holds the next ids; the first added pre and post terms both get 1001.
        Assert.Equal("1001|1001", Value("select prenegationid || '|' || postnegationid from baseid"))
        ' The table has changed, but the loaded NegEx has not, so the result stays 1 until
        ' Initialize reloads it.
        Assert.Equal(1, Process.HasNonnegatedCancerTerms(Pre, False))
        globals.Initialize()
        ' The term is stored in capitals but the text is lower case, so the match ignores case.
        Assert.Equal(0, Process.HasNonnegatedCancerTerms(Pre, False))
        Assert.Equal(0, Process.HasNonnegatedCancerTerms(Post, False))

        db.UpdatePreNegationTerm("ABSENCE OF", "LACK OF")
        db.UpdatePostNegationTerm("WAS EXCLUDED", "WAS NOT FOUND")
        globals.Initialize()
        ' After the rename and a reload, the old phrase "absence of" no longer negates.
        Assert.Equal(1, Process.HasNonnegatedCancerTerms(Pre, False))
        Assert.Equal(0, Process.HasNonnegatedCancerTerms("Margins: lack of carcinoma.", False))
        Assert.Equal(0, Process.HasNonnegatedCancerTerms("Carcinoma was not found.", False))

        db.DeletePreNegationTerm("LACK OF")
        ' The term is stored as "WAS NOT FOUND", yet the lower-case delete removes it, as the
        ' results below and the counts show.
        db.DeletePostNegationTerm("was not found")
        globals.Initialize()
        Assert.Equal(1, Process.HasNonnegatedCancerTerms("Margins: lack of carcinoma.", False))
        Assert.Equal(1, Process.HasNonnegatedCancerTerms("Carcinoma was not found.", False))
        ' One term was added and one deleted in each table, so these counts are the tables' counts
        ' as shipped.
        Assert.Equal("5|3", Value("select (select count(*) from prenegation) || '|' || (select count(*) from postnegation)"))
    End Sub

    <Fact>
    Public Sub AFieldChosenWithADefaultAndMarkedCriticalIsSavedInItsSection()
        TestDatabase.StartProgram()
        ' The section must exist before the form opens so that lstSections lists it.
        globals.DataService.AddSection("Address")
        Dim f As New SelectAbstractFields
        f.Show()
        For Each item As ListItem In f.lstFields.Items
            If item.Value = "70" Then f.lstFields.SelectedItem = item
        Next
        ' Add appends the chosen field to the end of lstSelectedFields, which is why the last
        ' index is selected next.
        f.btnAdd.PerformClick()
        f.lstSelectedFields.SelectedIndex = f.lstSelectedFields.Items.Count - 1
        For Each item As ListItem In f.lstSections.Items
            If item.Text = "Address" Then f.lstSections.SelectedItem = item
        Next
        f.btnAddSection.PerformClick()

        ' What the Properties button does, without its modal window.
        Dim fp As New FieldProperties
        ' Reads the form's private dtSelectedFields by reflection, so FieldProperties edits the
        ' same table that Save writes.
        fp.dtFields = GetType(SelectAbstractFields).GetField("dtSelectedFields", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
        fp.NAACCR_Item_no = "70"
        fp.Show()
        fp.txtDefaultValue.Text = "9"
        fp.chkCritical.Checked = True
        fp.txtPrompt.Text = "City at diagnosis"
        ' OK writes the default, the critical flag and the prompt into that table; Save then
        ' stores them.
        fp.btnOK.PerformClick()
        f.btnSave.PerformClick()

        Dim row As DataRow = globals.DataService.GetUserSelectedAbstractFields.Select("naaccr_item_no = 70")(0)
        Assert.Equal("70|12|Address|9|1|City at diagnosis", String.Join("|", row("naaccr_item_no"), row("sequence"), row("section"), row("defaultvalue"), row("critical"), row("prompt")))
    End Sub

    <Fact>
    Public Sub AFieldMovedUpAboveASectionHeaderIsSavedInTheSectionAbove()
        TestDatabase.StartProgram()
        Dim f As New SelectAbstractFields
        f.Show()
        For Each item As ListItem In f.lstFields.Items
            If item.Value = "70" Then f.lstFields.SelectedItem = item
        Next
        f.btnAdd.PerformClick()
        f.lstSelectedFields.SelectedIndex = f.lstSelectedFields.Items.Count - 1

        ' Three moves up take the field past a section header, and Save files it under the header
        ' now above it.
        For i As Integer = 1 To 3
            f.btnUp.PerformClick()
        Next
        f.btnSave.PerformClick()

        Dim row As DataRow = globals.DataService.GetUserSelectedAbstractFields.Select("naaccr_item_no = 70")(0)
        Assert.Equal("10|Tumor", row("sequence") & "|" & row("section"))
    End Sub

    <Fact>
    Public Sub ASectionHeaderTakenOutWithTheFieldsButtonIsNotOfferedAsAField()
        TestDatabase.StartProgram()
        Dim f As New SelectAbstractFields
        f.Show()
        Dim offered As Integer = f.lstFields.Items.Count
        f.lstSelectedFields.SelectedIndex = 0
        Assert.Equal("Patient", f.lstSelectedFields.SelectedItem.ToString)

        ' Removing a header does not add it to lstFields; the next entry becomes the first field,
        ' indented four spaces.
        f.btnRemove.PerformClick()

        Assert.Equal(offered, f.lstFields.Items.Count)
        Assert.Equal("    Name--Last (2230) - PID.5.1", f.lstSelectedFields.Items(0).ToString)
    End Sub

    <Fact>
    Public Sub AnElementRemovedFromTheHL7DisplayLeavesTheReportView()
        TestDatabase.StartProgram()
        Assert.Equal(1, globals.vwdatamap_pid.ToTable.Select("hl7element = 'PID.3.1'").Length)
        Dim f As New SelectPathFields
        f.Show()
        For i As Integer = 0 To f.lstFields.Items.Count - 1
            ' Unticks only the PID.3.1 item, leaving every other item as it was.
            If f.lstFields.Items(i).Value = "PID.3.1" Then f.lstFields.SetItemChecked(i, False)
        Next
        f.btnSave.PerformClick()

        Assert.Equal("0", Value("select count(*) from reportelements where dataelement = 'PID.3.1'"))
        Assert.Equal("1", Value("select count(*) from reportelements where dataelement = 'PID.5.1'"))
        ' The view changes straight after Save, with no further Initialize call.
        Assert.Empty(globals.vwdatamap_pid.ToTable.Select("hl7element = 'PID.3.1'"))
        Assert.Equal(1, globals.vwdatamap_pid.ToTable.Select("hl7element = 'PID.5.1'").Length)
    End Sub
End Class
