Imports HL7Reader

''' <summary>
''' The import of an HL7 batch through Process.Import as the menu runs it, on the sample file
''' tests/data/reports.hl7: a breast adenocarcinoma, a negated lung carcinoma, and a colon
''' adenocarcinoma whose last name (PID.5.1, required) is missing.
''' </summary>
Public Class ImportTests

    ''' <summary>
    ''' The three-message sample batch that the import test reads.
    ''' </summary>
    Private Shared ReadOnly Sample As String = IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")

    ''' <summary>
    ''' Reads one value as text so that assertions compare strings whatever type the column gives.
    ''' Convert.ToString turns DBNull into an empty string.
    ''' </summary>
    Private Shared Function Value(ByVal sql As String) As String
        Return Convert.ToString(TestDatabase.Scalar(globals.g_con, sql))
    End Function

    <Fact>
    Public Sub ImportStoresTheBatchWithReportabilityCodesAndErrors()
        ' Turns on autocoding and punctuation-insensitive search over the final diagnosis section,
        ' so that the breast report gets a site and a histology.
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")

        Dim ok As Boolean = Process.Import(Sample, True)

        ' If the import returns False, the assertion shows the comment logged under action code
        ' 1002.
        Assert.True(ok, Value("select comment from useractionlog where actioncode = 1002"))
        ' All three messages are counted and stored, including the one missing a required item.
        Assert.Equal("3", Value("select messagecount from importlog"))
        Assert.Equal("3", Value("select count(*) from hl7messages"))
        Dim breast As String = "(select msgid from obr where pathreportnumber = 'SP26-0001')"
        ' The breast report gets status 1, against 3 for the negated lung report checked below.
        Assert.Equal("1", Value("select reportabilitystatus from hl7messages where msgid = " & breast))
        Assert.Equal("C509", Value("select site from abstract where msgid = " & breast))
        Assert.Equal("8140", Value("select histology from abstract where msgid = " & breast))
        ' The matched term is wrapped in a red font tag in the HTML copy of the final diagnosis.
        Assert.Contains("<font color='red'>adenocarcinoma</font>", Value("select pathfinaldiagnosis_html from obxcombinedtexts where msgid = " & breast))
        Assert.Equal("3", Value("select reportabilitystatus from hl7messages where msgid = (select msgid from obr where pathreportnumber = 'SP26-0002')"))
        ' The colon report's missing last name is logged under error code 2 with the item's path.
        Assert.Equal("Missing required data item PID.5.1", Value("select errormessage from errorslog where errorcode = 2 and msgid = (select msgid from obr where pathreportnumber = 'SP26-0003')"))
    End Sub
End Class

''' <summary>
''' NegEx's rules as the import uses them: a negation phrase negates a cancer term within its word
''' window only; a message that breaks a saved validation rule is logged, and skipped when the
''' error handling says so; a skipped message is stored once, and the next message of the batch is
''' imported in full; an OBX coded locally goes to the section of its alternate LOINC code.
''' </summary>
Public Class ImportRulesTests

    ''' <summary>A file of the given messages (0 to 2) of tests/data/reports.hl7, in that order.</summary>
    Private Shared Function Messages(ByVal ParamArray picked() As Integer) As String
        ' Splits the file at each "MSH|" and drops the empty piece before the first one, so index
        ' 0 is the first message. The prefix is put back when writing.
        Dim all() As String = IO.File.ReadAllText(IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")).Split(New String() {"MSH|"}, StringSplitOptions.RemoveEmptyEntries)
        Dim file As String = IO.Path.GetTempFileName()
        ' Writes the messages in the order given, so Messages(2, 0) puts the third message before
        ' the first.
        IO.File.WriteAllText(file, String.Concat(picked.Select(Function(i) "MSH|" & all(i))))
        Return file
    End Function

    <Fact>
    Public Sub NegationReachesOnlyTermsWithinItsWindow()
        ' Sets windows of three words before and after a negation phrase.
        TestDatabase.StartProgram("Prenegcount=3", "Postnegcount=3")

        ' "carcinoma" follows "negative for" directly, inside the window, so no term counts.
        Assert.Equal(0, Process.HasNonnegatedCancerTerms("Margins: negative for carcinoma.", False))
        Const FiveWordsOn As String = "Margins: negative for atypia, dysplasia or invasive carcinoma."
        ' Here "carcinoma" is the fifth word after the phrase, outside a window of 3, so one term
        ' counts.
        Assert.Equal(1, Process.HasNonnegatedCancerTerms(FiveWordsOn, False))
        ' Widening the pre-negation window to 7 reaches it, and the count drops to 0.
        globals.g_oNegEx.PrenegDistance = 7
        Assert.Equal(0, Process.HasNonnegatedCancerTerms(FiveWordsOn, False))
        ' A negation after the term, within the post window, negates it as well.
        Assert.Equal(0, Process.HasNonnegatedCancerTerms("Carcinoma is not seen.", False))
        ' A term with no negation nearby counts as 1.
        Assert.Equal(1, Process.HasNonnegatedCancerTerms("Lymphoma.", False))
    End Sub

    <Fact>
    Public Sub AMessageBreakingAValidationRuleIsLoggedAndSkipped()
        TestDatabase.Configure("searchterms=Mark")
        ' Under setting 2 a message that breaks a rule is skipped, as the stored-report checks
        ' below show. The setting and the added rule are written before Initialize so that the
        ' import loads them.
        TestDatabase.Scalar(globals.g_con, "update exceptionhandler set dataitemvalidation = 2")
        TestDatabase.Scalar(globals.g_con, "insert into validationrules (dataitem, validationfunction, functionparameter, itemusage) values ('OBR.7', 'ISVALIDDATE', '', '')")
        globals.g_UserID = "admin"
        globals.Initialize()
        Dim file As String = IO.Path.GetTempFileName()
        ' Replaces the PID.7 value with a later date throughout the sample.
        IO.File.WriteAllText(file, IO.File.ReadAllText(IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")).Replace("19600512", "20991231"))

        Assert.True(Process.Import(file, True))

        ' One validation error is logged, and it names PID.7 under ISPRIORDATE.
        Assert.StartsWith("ISPRIORDATE:PID.7 value = 20991231 is not prior to", Convert.ToString(TestDatabase.Scalar(globals.g_con, "select errormessage from errorslog where errorcode = 1")))
        Assert.Equal(1L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from errorslog where errorcode = 1")))
        ' The message carrying that error is not stored, while the next message of the batch is.
        Assert.Equal(0L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from obr where pathreportnumber = 'SP26-0001'")))
        Assert.Equal(1L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from obr where pathreportnumber = 'SP26-0002'")))
    End Sub

    <Fact>
    Public Sub AOneMessageFileWhoseMessageIsSkippedIsStoredOnce()
        TestDatabase.StartProgram("searchterms=Mark")
        Dim file As String = Messages(0)
        ' Removes the PID segment up to its carriage return, leaving the message without a PID.
        IO.File.WriteAllText(file, Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(file), "PID\|[^\r]*\r", ""))

        Assert.True(Process.Import(file, True))

        ' The skipped message is stored in hl7messages exactly once, with one "PID segment
        ' missing" error.
        Assert.Equal(1L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from hl7messages")))
        Assert.Equal(1L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from errorslog where errormessage like 'PID segment missing%'")))
    End Sub

    <Fact>
    Public Sub AnOBXCodedLocallyIsPlacedByTheLOINCCodeItCarriesAsItsAlternate()
        TestDatabase.StartProgram("searchterms=Mark")
        Dim file As String = Messages(0)
        ' Turns the OBX identifier into a local code that carries the final-diagnosis LOINC code
        ' as its alternate. The text must still land in the final diagnosis column.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("22637-3^Final Diagnosis^LN", "FD^Final Diagnosis^L^22637-3^Final Diagnosis^LN"))

        Assert.True(Process.Import(file, True))

        Assert.Contains("invasive adenocarcinoma", Convert.ToString(TestDatabase.Scalar(globals.g_con, "select pathfinaldiagnosis from obxcombinedtexts")))
    End Sub

    <Fact>
    Public Sub EachBatchOfAFileIsImported()
        TestDatabase.StartProgram("searchterms=Mark")
        Dim file As String = IO.Path.GetTempFileName()
        ' Wraps two messages in file and batch header and trailer segments, one message per batch.
        ' Both OBRs must be imported.
        IO.File.WriteAllText(file, "FHS|^~\&|LABSYS" & vbCr & "BHS|^~\&|LABSYS|Valley Pathology" & vbCr & IO.File.ReadAllText(Messages(0)) & "BTS|1" & vbCr &
            "BHS|^~\&|LABSYS|Valley Pathology" & vbCr & IO.File.ReadAllText(Messages(1)) & "BTS|1" & vbCr & "FTS|2")

        Assert.True(Process.Import(file, True))

        Assert.Equal(2L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from obr")))
    End Sub

    ''' <summary>
    ''' A second ORC/OBR group is searched and stored with its own text only: its benign nevus adds no
    ''' term to the first group's adenocarcinoma.
    ''' </summary>
    <Fact>
    Public Sub EachOBRGroupOfAMessageIsSearchedAndStoredWithItsOwnText()
        TestDatabase.StartProgram("searchterms=Mark", "IgnorePunctuationForSearch=yes", "text_sections_to_search=PathFinalDiagnosis")
        Dim file As String = Messages(0)
        ' Appends a second ORC/OBR group to the first message, with its own final-diagnosis OBX.
        IO.File.AppendAllText(file, "ORC|RE" & vbCr & "OBR|2||SP26-0009^VP" & vbCr & "OBX|1|TX|22637-3^Final Diagnosis^LN||Skin, shave biopsy: benign nevus.||||||F" & vbCr)

        Assert.True(Process.Import(file, True))

        ' The nevus adds no term, so the total stays at the first group's 1.
        Assert.Equal("1", Convert.ToString(TestDatabase.Scalar(globals.g_con, "select totalcancerterms from hl7messages")))
        ' Rows are ordered by pathid. Each group's text starts with CRLF and holds only its own
        ' OBX.
        Assert.Equal(vbCrLf & "Left breast, core biopsy: invasive adenocarcinoma, moderately differentiated.|" & vbCrLf & "Skin, shave biopsy: benign nevus.",
                     Convert.ToString(TestDatabase.Scalar(globals.g_con, "select group_concat(pathfinaldiagnosis, '|') from (select * from obxcombinedtexts order by pathid)")))
    End Sub

    ''' <summary>
    ''' A pathology study (OBR.4.1 33717-0) is coded behaviour 1 when "suspicious " stands within
    ''' the 20 characters before a term of its coded histology, whichever term comes first and
    ''' however near the start of the text.
    ''' </summary>
    <Fact>
    Public Sub APathologyStudyIsCodedUncertainWhenItsHistologyIsCalledSuspicious()
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")
        Dim study As String = Messages(0)
        ' Changes the OBR.4 code to the pathology study code. The diagnosis is then swapped for
        ' two texts, imported one after the other.
        Dim text As String = IO.File.ReadAllText(study).Replace("11529-5^Surgical pathology study", "33717-0^Pathology study")
        Dim diagnosis As String = "Left breast, core biopsy: invasive adenocarcinoma, moderately differentiated."
        ' The first text has the term at the very start with no "suspicious" before it.
        IO.File.WriteAllText(study, text.Replace(diagnosis, "Adenocarcinoma of the left breast."))
        Assert.True(Process.Import(study, True))
        ' In the second text "suspicious " stands within 20 characters before "adenocarcinoma",
        ' even though "Carcinoma" comes first.
        IO.File.WriteAllText(study, text.Replace(diagnosis, "Carcinoma of the left breast, suspicious for adenocarcinoma."))
        Assert.True(Process.Import(study, True))

        ' Column 305 of the stored abstract is the behavior digit, as "81403" at 301 in
        ' DataLayerTests shows. The plain text gives 3 and the suspicious one gives 1.
        Assert.Equal("8140|3,8140|1", Convert.ToString(TestDatabase.Scalar(globals.g_con, "select group_concat(histology || '|' || substr(abstract, 305, 1)) from (select * from abstract order by absrefid)")))
    End Sub

    <Fact>
    Public Sub AfterAMessageSkippedForAMissingItemTheNextIsAbstractedAndAutocoded()
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")
        ' Under setting 2 a message missing a required item is skipped. It is set before
        ' Initialize so that the import reads it.
        TestDatabase.Scalar(globals.g_con, "update exceptionhandler set missingrequireddataitems = 2")
        globals.Initialize()

        ' The colon message, which lacks its last name, comes first, followed by the breast
        ' message.
        Assert.True(Process.Import(Messages(2, 0), True))

        Assert.Equal("C509|8140", Convert.ToString(TestDatabase.Scalar(globals.g_con, "select site || '|' || histology from abstract where msgid = (select msgid from obr where pathreportnumber = 'SP26-0001')")))
        ' The skipped message gets no abstract, while the one after it is coded fully.
        Assert.Equal(0L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from abstract where msgid = (select msgid from obr where pathreportnumber = 'SP26-0003')")))
    End Sub

    <Fact>
    Public Sub AnEmptyItemUnderAnIsNotEmptyRuleAbortsTheBatchWhenSetTo()
        TestDatabase.StartProgram("searchterms=Mark")
        ' Setting 1 together with a required ISNOTEMPTY rule on PID.2 makes an empty PID.2 abort
        ' the batch. The import returns False and stores no message.
        TestDatabase.Scalar(globals.g_con, "update exceptionhandler set dataitemvalidation = 1")
        TestDatabase.Scalar(globals.g_con, "insert into validationrules (dataitem, validationfunction, functionparameter, itemusage) values ('PID.2', 'ISNOTEMPTY', '', 'R')")
        globals.Initialize()

        Assert.False(Process.Import(Messages(0, 1), True))

        Assert.Equal(0L, CLng(TestDatabase.Scalar(globals.g_con, "select count(*) from hl7messages")))
    End Sub
End Class
