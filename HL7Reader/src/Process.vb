' Imports pathology reports into the database, either HL7 files through Import or pipe-delimited
' files through ImportPipeFormattedPathReports, with each file inside one database transaction
' that commits at the end or rolls back. For each HL7 message, Import normalizes the text, splits
' it into batches and messages, validates it and builds the parser with ParseMessage. WriteToDB
' then runs the cancer-term search over each report group's text sections, marks or discards the
' message, and writes segment rows through WriteRecord and section texts through
' WriteCombinedText. Optional autocoding writes site, histology and behavior codes into the
' fixed-width abstract. Much state is shared through module and global variables (g_objHL7Parser,
' g_oNegEx, g_Group1Text, g_Group2Text, the g_s* arrays and dtErrors), so the order of these calls
' matters.
Imports Entities
Imports System.IO
Imports System.Threading

Module Process
    Event ImportedMessage(ByVal counter As Integer)
    ''' <summary>
    ''' Filter mode read from the "searchterms" option at the start of each import. "NoSearch" skips
    ''' the term search, "Discard" deletes messages whose nonreportable total equals their
    ''' cancer-term total, and "Mark" flags each message as no-cancer, nonreportable or reportable.
    ''' </summary>
    Private m_SearchTerms As String

    ''' <summary>
    ''' Progress form shared by both import routines. Each routine creates a new one when it is
    ''' Nothing or disposed, and disposes it when it finishes.
    ''' </summary>
    Private frm As HL7Reader.Import
    ''' <summary>
    ''' Error rows gathered during an import by the validation calls, WriteRecord and the piped
    ''' length checks. They go to the error log with one WriteToErrorsLog call just before commit,
    ''' so a rollback drops them along with the imported data.
    ''' </summary>
    Private dtErrors As DataTable
    Dim obj As Importer
    Private Thread1 As Thread

    ''' <summary>
    ''' Handles one parsed message. It searches and classifies the text of each GROUP1 report,
    ''' writes the MSH, PID and PV1 rows, then writes the ORC, OBR, OBX and combined-text rows for
    ''' each group. It returns False when the message is discarded, or marked no-cancer or
    ''' nonreportable; Import uses that result to skip autocoding. ErrorHandle returns the abort or
    ''' skip choice that WriteRecord set.
    ''' </summary>
    Private Function WriteToDB(ByVal objHL7Parser As HL7Parser, ByVal frm As HL7Reader.Import, ByVal strfile As String, ByVal MSGID As Long, ByRef ErrorHandle As ExceptionHandler) As Boolean
        Dim retVal As Boolean
        Dim blnError As Boolean
        Dim i As Integer, j As Integer, ihist As Integer, isite As Integer, k As Integer
        retVal = True
        ' Number of GROUP1 report groups. Both the search loop and the write loop run 0 to
        ' iCount-1 and pass i+1 to the parser, whose group index starts at 1.
        Dim iCount As Integer = objHL7Parser.GetGroupCount("GROUP1")
        ' Summed over all groups of the message. Each group adds its total terms plus its
        ' nonreportable terms, and the other total adds negated plus nonreportable terms.
        Dim TotalCancerTerms As Integer = 0
        Dim TotalNonreportableTerms As Integer = 0
        Dim Nonreportables As Integer
        Dim sbder As New Text.StringBuilder
        Dim PathFinalDx, PathTextDx, PathClinicalHx, PathNatureOfSpec As String
        Dim Grosspathology, Micropathology, CommentSection, SupplReports As String
        Dim batchcode As String = ""
        ' Each message starts with no pending error handling.
        ErrorHandle = Nothing
        ihist = 0
        isite = 0
        Nonreportables = 0

        ' One slot per group, indexed i = group-1, is needed for WriteCombinedText. These two
        ' arrays are reallocated empty for each message.
        ReDim g_sParsedTextWithIDs(iCount)
        ReDim g_sParsedTextWithoutIDs(iCount)

        ReDim Preserve g_sNegatedFilterTerms(iCount)
        ' With "NoSearch" no text is parsed, both totals stay 0, and only the Mark check and
        ' updatecancerterms below still apply before the segments are written.
        If m_SearchTerms <> "NoSearch" Then

            For i = 0 To iCount - 1
                ' GetCombinedText appends, so each group starts from empty sections.
                PathFinalDx = ""
                PathTextDx = ""
                PathClinicalHx = ""
                PathNatureOfSpec = ""
                Grosspathology = ""
                Micropathology = ""
                CommentSection = ""
                SupplReports = ""
                batchcode = objHL7Parser.GetDataElementValue("OBR.3.1", 1, 1, 1, "", "")
                ' GetCombinedText appends each OBX value to the matching section by its
                ' observation code, so the section variables must be empty when the call starts.
                GetCombinedText(objHL7Parser, "GROUP1", i + 1, PathFinalDx, PathTextDx, PathClinicalHx, PathNatureOfSpec, Grosspathology, Micropathology, CommentSection, SupplReports)

                ' The eight sections are joined in a fixed order with a vertical tab and a space
                ' between them: final diagnosis, text diagnosis, clinical history, nature of
                ' specimen, gross, micro, comment, supplemental. Split positions 0 to 7 elsewhere
                ' in this module rely on this order.
                g_Group1Text = PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
                       & vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports

                ' A synoptic report (CWE as the type of its first OBX) is marked reportable
                ' outright. The jump to L0 leaves the search loop, skips the Discard, Mark and
                ' term-count steps, and goes straight to writing the segments.
                If IsSynoptic() Then
                    DataService.MarkPathReportreportable(MSGID, "")
                    GoTo L0
                End If
                ' A group is only parsed when g_oNegEx reports the combined text as relevant.
                ' Otherwise its slots in the parsed-text arrays are left as they are and its
                ' counts add nothing.
                If g_oNegEx.isRelevant(g_Group1Text) Then
                    ' Copies of all eight sections, so that any section blanked for the search can
                    ' be put back afterwards.
                    Dim SaveFinaldx, SaveTextDx, SaveClinicalHx, SaveNatureOfSpec, SaveGrosspathology, SaveMicropathology, SaveCommentsSection, SaveSupplReports As String
                    SaveFinaldx = PathFinalDx
                    SaveTextDx = PathTextDx
                    SaveClinicalHx = PathClinicalHx
                    SaveNatureOfSpec = PathNatureOfSpec
                    SaveGrosspathology = Grosspathology
                    SaveMicropathology = Micropathology
                    SaveCommentsSection = CommentSection
                    SaveSupplReports = SupplReports
                    ' Each section that ReportableTextSection excludes is emptied. Its separator
                    ' stays in the joined string, so the parse still sees eight positions but
                    ' finds no terms in excluded sections.
                    If Not ReportableTextSection("PathFinalDiagnosis") Then
                        SaveFinaldx = PathFinalDx
                        PathFinalDx = ""
                    End If
                    If Not ReportableTextSection("PathTextDiagnosis") Then
                        SaveTextDx = PathTextDx
                        PathTextDx = ""
                    End If
                    If Not ReportableTextSection("PathNatureOfSpecimen") Then
                        SaveNatureOfSpec = PathNatureOfSpec
                        PathNatureOfSpec = ""
                    End If
                    If Not ReportableTextSection("PathGrossPathology") Then
                        SaveGrosspathology = Grosspathology
                        Grosspathology = ""
                    End If
                    If Not ReportableTextSection("PathMicroPathology") Then
                        SaveMicropathology = Micropathology
                        Micropathology = ""
                    End If
                    If Not ReportableTextSection("PathCommentSection") Then
                        SaveCommentsSection = CommentSection
                        CommentSection = ""
                    End If
                    If Not ReportableTextSection("PathSupplReports") Then
                        SaveSupplReports = SupplReports
                        SupplReports = ""
                    End If
                    If Not ReportableTextSection("PathClinicalHistory") Then
                        SaveClinicalHx = PathClinicalHx
                        PathClinicalHx = ""
                    End If

                    g_Group1Text = PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
                    & vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports
                    ' Reset clears the previous parse before the new search text is set.
                    ' ParseTermsEx then fills IndexedSearchString, SearchStringWithTermIDs, the
                    ' term counts and the negated terms read below.
                    g_oNegEx.Reset()
                    g_oNegEx.SearchText = g_Group1Text
                    g_oNegEx.ParseTermsEx(1, 1)
                    Dim parsedstrings(7) As String
                    ' Splitting the indexed text on the vertical tab gives back the eight sections
                    ' in join order. The restore steps below write positions 0 to 7, so this
                    ' relies on IndexedSearchString keeping all seven separators.
                    parsedstrings = Split(g_oNegEx.IndexedSearchString, vbVerticalTab)
                    ' Excluded sections get their original text back in the result, so they are
                    ' stored and displayed without term markup. They still add nothing to the
                    ' counts, because those came from the blanked parse.
                    If Not ReportableTextSection("PathFinalDiagnosis") Then
                        PathFinalDx = SaveFinaldx
                        parsedstrings(0) = PathFinalDx
                    End If
                    If Not ReportableTextSection("PathTextDiagnosis") Then
                        PathTextDx = SaveTextDx
                        parsedstrings(1) = PathTextDx
                    End If

                    If Not ReportableTextSection("PathClinicalHistory") Then
                        PathClinicalHx = SaveClinicalHx
                        parsedstrings(2) = PathClinicalHx
                    End If

                    If Not ReportableTextSection("PathNatureOfSpecimen") Then
                        PathNatureOfSpec = SaveNatureOfSpec
                        parsedstrings(3) = PathNatureOfSpec
                    End If

                    If Not ReportableTextSection("PathGrossPathology") Then
                        Grosspathology = SaveGrosspathology
                        parsedstrings(4) = Grosspathology
                    End If


                    If Not ReportableTextSection("PathMicroPathology") Then
                        Micropathology = SaveMicropathology
                        parsedstrings(5) = Micropathology
                    End If


                    If Not ReportableTextSection("PathCommentSection") Then
                        CommentSection = SaveCommentsSection
                        parsedstrings(6) = CommentSection
                    End If
                    If Not ReportableTextSection("PathSupplReports") Then
                        SupplReports = SaveSupplReports
                        parsedstrings(7) = SupplReports
                    End If

                    ' The full text is joined again with the excluded sections restored. The
                    ' counts below are still taken from the parse above and not from this string.
                    g_Group1Text = PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
& vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports
                    ' GetCancerTermsCounts reads the counters of the last ParseTermsEx call, so it
                    ' has to follow the parse of this group. Here ihist receives the total terms,
                    ' isite the negated terms and Nonreportables the nonreportable terms.
                    GetCancerTermsCounts(g_Group1Text, ihist, isite, Nonreportables)
                    ' Example: 5 terms, 2 negated and 1 nonreportable add 6 to TotalCancerTerms
                    ' and 3 to TotalNonreportableTerms. If all 5 were negated, both totals would
                    ' rise by 6.
                    TotalCancerTerms = TotalCancerTerms + ihist + Nonreportables
                    TotalNonreportableTerms = TotalNonreportableTerms + isite + Nonreportables
                    ' These three slots for group i are read by WriteCombinedText with index
                    ' iPathReport-1. They hold the text with term IDs, the eight sections with
                    ' excluded ones restored, and the negated-term list.
                    g_sParsedTextWithIDs(i) = g_oNegEx.SearchStringWithTermIDs
                    g_sParsedTextWithoutIDs(i) = parsedstrings(0) & vbVerticalTab & parsedstrings(1) & vbVerticalTab & parsedstrings(2) & vbVerticalTab & parsedstrings(3) & vbVerticalTab & parsedstrings(4) & vbVerticalTab & parsedstrings(5) & vbVerticalTab & parsedstrings(6) & vbVerticalTab & parsedstrings(7)
                    g_sNegatedFilterTerms(i) = g_oNegEx.GetNegatedTerms()

                End If

            Next

            ' Combined text for the GROUP2 groups. After this loop g_Group2Text holds the text of
            ' the last one, and WriteCombinedText splits it into the GROUP2 rows.
            Dim iBrs As Integer = objHL7Parser.GetGroupCount("GROUP2")
            For i = 0 To iBrs - 1
                k = objHL7Parser.GetSegmentsCount("OBX", "GROUP2", i)
                GetCombinedText(objHL7Parser, "GROUP2", i + 1, PathFinalDx, PathTextDx, PathClinicalHx, PathNatureOfSpec, Grosspathology, Micropathology, CommentSection, SupplReports)
                g_Group2Text = PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
                & vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports

            Next
        End If


        ' Discard applies when the two totals are equal. That includes 0 = 0, so a message with no
        ' cancer terms, or one with search off, is deleted and nothing of it is written.
        If m_SearchTerms = "Discard" And TotalNonreportableTerms = TotalCancerTerms Then
            DataService.DeleteHL7Message(MSGID)
            Return False
        End If

        ' Mark: no terms at all means no cancer. Otherwise the message is nonreportable when the
        ' nonreportable total reaches the cancer total, and reportable when it is lower. Example:
        ' 6 against 3 is reportable; 6 against 6 is nonreportable.
        If m_SearchTerms = "Mark" Then
            If TotalCancerTerms = 0 Then
                'No cancer terms
                DataService.MarkPathReportNoCancer(MSGID, "")
                retVal = False
            Else
                If TotalNonreportableTerms >= TotalCancerTerms Then
                    DataService.MarkPathReportNonreportable(MSGID, "")
                    retVal = False
                Else
                    DataService.MarkPathReportreportable(MSGID, "")
                End If
            End If

        End If

        ' The totals are stored for every message that was not discarded. Synoptic messages jump
        ' past this step.
        DataService.updatecancerterms(MSGID, TotalCancerTerms, TotalNonreportableTerms)
' Target of the synoptic shortcut. Every path that reaches this point writes the message's segment
' rows.
L0:
        Dim j1 As Integer, j2 As Integer
        ' MSH, PID and PV1 are written once per message with MSGID as their key. A False result
        ' only sets blnError, so writing goes on and the message's status records the failure.
        If Not WriteRecord("MSH", 1, 1, datamap_msh, objHL7Parser, MSGID, -1, MSGID, ErrorHandle) Then
            blnError = True
        End If

        If Not WriteRecord("PID", 1, 1, datamap_pid, objHL7Parser, MSGID, -1, MSGID, ErrorHandle) Then
            blnError = True
        End If

        If Not WriteRecord("PV1", 1, 1, datamap_pv1, objHL7Parser, MSGID, -1, MSGID, ErrorHandle) Then
            blnError = True
        End If

        For i = 0 To iCount - 1
            ' Each report group gets a new PathID. ORC and OBR store it as their key, and every
            ' OBX of the group stores it as its parent.
            j1 = DataService.GetUpdatePathID
            If Not WriteRecord("ORC", i + 1, 1, datamap_orc, objHL7Parser, j1, MSGID, MSGID, ErrorHandle) Then
                blnError = True
            End If
            If Not WriteRecord("OBR", i + 1, 1, datamap_obr, objHL7Parser, j1, MSGID, MSGID, ErrorHandle) Then
                blnError = True
            End If

            ' The OBX rows of the group are written in order. Each gets a fresh OBXID, with the
            ' group's PathID as foreign key and MSGID.
            k = objHL7Parser.GetSegmentsCount("OBX", "GROUP1", i + 1)
            For j = 0 To k - 1
                j2 = DataService.GetUpdateOBXID
                If Not WriteRecord("OBX", i + 1, j + 1, datamap_obx, objHL7Parser, j2, j1, MSGID, ErrorHandle) Then
                    blnError = True
                End If

            Next

            ' WriteCombinedText reads the group's text again from the parser, and the module globals
            ' filled above: g_Group1Text, g_Group2Text and the parsed-text arrays.
            WriteCombinedText(objHL7Parser, i + 1, j1, MSGID)
        Next
        ' The message status is "Error" if any WriteRecord call reported a missing required item,
        ' and "Ok" otherwise.
        If blnError Then
            DataService.SetHL7MessageErrorStatus(MSGID, "Error")
        Else
            DataService.SetHL7MessageErrorStatus(MSGID, "Ok")
        End If
        ' True for Discard-free messages that were marked reportable, or when Mark is not the
        ' mode; False after a deletion or a no-cancer or nonreportable mark.
        Return retVal
    End Function
    ''' <summary>
    ''' Reads OBX-2 of the first OBX in the module's g_objHL7Parser rather than a parser passed in.
    ''' Import sets that global to the current message's parser before WriteToDB and autocoding call
    ''' this.
    ''' </summary>
    Public Function IsSynoptic() As Boolean
        'Get the first OBX
        If g_objHL7Parser.GetDataElementValue("OBX.2", 1, 1, 1, "", "") = "CWE" Then
            'Synoptic report
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Imports one HL7 file. Returns True after a commit and False when the file is rejected, an
    ''' error rolls the import back, or the user aborts. blnPoll chooses user-action logging and
    ''' e-mail reporting instead of message boxes on error.
    ''' </summary>
    Public Function Import(ByVal strFile As String, ByVal blnPoll As Boolean) As Boolean
        Dim importRet As Boolean

        Dim sr As TextReader
        Dim r As Integer
        Dim j As Integer
        Dim imax As Integer, jmax As Integer
        Dim objText As String

        Dim HL7Version As String
        Dim dtCodes As DataTable

        Dim blnAutocode As Boolean
        Dim ErrorHandle As ExceptionHandler
        Dim strbatch As String
        Dim filesize As Long
        Dim objstartup As New startup

        ' Lets the length and required-item pop-ups show again for this run, after a user turned
        ' them off in an earlier one.
        globals.g_blnHideErrors = False
        If GetOption("Autocode") = "yes" Then blnAutocode = True
        dtCodes = DataService.getvalidationrules

        ' Reuses the form across imports unless it was disposed, which the Finally block below
        ' does at the end of every run.
        If frm Is Nothing Then
            frm = New Import
        Else
            If frm.IsDisposed = True Then
                frm = New Import
            End If

        End If
        frm.Show(globals.frmStartup)
        frm.btnAbort.Text = "Abort"
        frm.btnAbort.Refresh()
        Dim MSGID As Long
        Dim ImportID As Long
        Dim ierror As Integer

        ierror = 1


        m_SearchTerms = GetOption("searchterms")


        ' The reader stays open until the Finally block, or the early return below, closes it.
        sr = New StreamReader(strFile, System.Text.Encoding.UTF8)
        objText = sr.ReadToEnd()

        ' Every character outside 0 to 127 becomes a space, so later splits and Mid positions work
        ' on plain ASCII.
        objText = System.Text.RegularExpressions.Regex.Replace(objText, "[^\u0000-\u007F]", " ")
        ' Leading control characters, such as a byte-order mark turned into a space or other bytes
        ' below 32, are removed so the header check sees the first segment name.
        While Asc(Mid(objText, 1, 1)) < 32
            objText = Mid(objText, 2)
        End While
        ' Line endings are first folded to CR, then expanded to CRLF. Example: "A" CRLF "B" CR "C"
        ' becomes "A" CR "B" CR "C" and then "A" CRLF "B" CRLF "C". The message splits below look
        ' for CRLF followed by "MSH|".
        objText = Replace(objText, vbCrLf, vbCr)
        objText = Trim(Replace(objText, vbCr, vbCrLf))

        ' Only files whose first segment is FHS, BHS or MSH are accepted. No transaction has
        ' started yet, so returning here needs no rollback.
        If Left(LTrim(objText), 3) <> "FHS" And Left(LTrim(objText), 3) <> "BHS" And Left(LTrim(objText), 3) <> "MSH" Then

            MsgBox("File " & strFile & " does not appear to be a HL7 file.", MsgBoxStyle.Information, "eMaRC Plus")
            frm.Dispose()
            sr.Close()
            Return False
        End If

        filesize = Len(objText)
        ' A trailing NUL character is dropped. Control characters other than space survive the
        ' earlier Trim.
        If Asc(Mid(objText, Len(objText), 1)) = 0 Then
            objText = Left(objText, Len(objText) - 1)
        End If

        frm.lblFile.Text = "Currently processing: " & strFile
        frm.lblStart.Text = Now()
        Dim objMessages As Object

        ' Piece 0 is whatever comes before the first "BHS|", such as an FHS header. The batch loop
        ' starts at 1, so that piece is never imported.
        objMessages = Split(objText, "BHS|")
        imax = UBound(objMessages)
        ' Without any BHS the whole text becomes batch 1, so a file of bare MSH messages goes
        ' through the same loop.
        If imax = 0 Then
            'take one message
            imax = 1
            ReDim Preserve objMessages(2)
            objMessages(1) = objText
        End If
        ' The loop below splits each batch into objMessages, so the batches are kept apart.
        Dim objBatches As Object = objMessages
        ' Everything from here to the commit runs in one transaction. Any exception, including
        ' those thrown for abort settings, rolls back every batch of the file.
        Try
            DataService.BeginTransaction()
            dtErrors = DataService.GetErrorsTableForAdd
            ImportID = DataService.GetUpdateImportID
            If Not ValidationRules.isValidBatch(objText) Then
                Throw New Exception("Invalid batch.")
            End If

            ' One pass per batch. Each pass logs the batch with its lab name and message count at
            ' L2.
            For r = 1 To imax
                ' The leading CRLF lets the first MSH also match the CRLF "MSH|" separator. Piece
                ' 0 is then the batch header text and pieces 1 to jmax are the messages without
                ' their "MSH|" prefix.
                objText = vbCrLf & objBatches(r)
                objMessages = Split(objText, vbCrLf & "MSH|")
                jmax = UBound(objMessages)
                ' The lab name comes from field 2 of the first header line, counting from 0 after
                ' the removed "BHS|". When it is empty it is later taken from MSH-4 of the
                ' message.
                strbatch = objMessages(0)
                strbatch = Split(strbatch, vbCr)(0)
                If strbatch <> "" Then
                    strbatch = Split(strbatch, "|")(2)
                End If
                frm.lblLab.Text = "Lab: " & strbatch
                frm.lblFile.Text = "File: " & strFile
                ' Single quotes are doubled before the name goes into the import log.
                strbatch = Replace(strbatch, "'", "''")
                frm.lblMessages.Refresh()
                frm.lblLab.Refresh()
                frm.lblFile.Refresh()
                frm.Refresh()

                ' The last message is cut at "BTS|" so the batch trailer is not parsed as part of
                ' it.
                objMessages(jmax) = Split(objMessages(jmax), "BTS|")(0)
                ' A batch with exactly one message is handled here in full, and then jumps to L2
                ' past the loop.
                If jmax = 1 Then
                    objText = "MSH|" & objMessages(1)
                    ' Split index 11 is MSH-12, the version ID, because index 0 is "MSH" and index
                    ' 1 holds the encoding characters. "2.5.1" selects DATAMAP_2_5_1; every other
                    ' value uses DATAMAP.
                    HL7Version = Trim(objText.Split("|"c)(11))
                    If HL7Version = "2.5.1" Then
                        g_maptable = "DATAMAP_2_5_1"
                    ElseIf HL7Version = "2.3.1" Then
                        g_maptable = "DATAMAP"
                    Else
                        g_maptable = "DATAMAP"
                    End If
                    DataService.m_datamap = g_maptable
                    Loadmaptables()
                    ' The raw message is stored before parsing and validation, so the errors they
                    ' log can refer to its MSGID.
                    MSGID = DataService.AddHL7Message(ImportID, objText)
                    g_objHL7Parser = ParseMessage(objText)
                    If strbatch = "" Then
                        strbatch = g_objHL7Parser.GetDataElementValue("MSH.4", 1, 1, 1, "", "")
                    End If
                    'Invalid message
                    If Not ValidationRules.isValidMessage(MSGID, objText, dtErrors) Then
                        ' Setting 1 aborts the whole import through the Catch, and setting 2 skips
                        ' to the batch log. For other values the message is still imported.
                        Select Case g_ExceptionHandler.InvalidSegmentError
                            Case 1 ' ExceptionHandler.AbortBatch
                                Throw New Exception("Invalid message")
                            Case 2 'ExceptionHandler.SkipMessage
                                GoTo L2
                        End Select
                    End If
                    If Not ValidationRules.ValidateMessage(MSGID, g_objHL7Parser, dtCodes, dtErrors) Then
                        Select Case g_ExceptionHandler.DataItemValidationError
                            Case 1 ' ExceptionHandler.AbortBatch
                                Throw New ExceptionInvalidDataItem("Invalid data item")

                            Case 2 ' ExceptionHandler.SkipMessage
                                GoTo L2
                        End Select
                    End If

                    ' ErrorHandle comes back from WriteRecord through WriteToDB. AbortBatch throws
                    ' so the Catch rolls back, SkipMessage only logs, and any other value goes on
                    ' to create the abstract.
                    importRet = WriteToDB(g_objHL7Parser, frm, strFile, MSGID, ErrorHandle)
                    Select Case ErrorHandle
                        Case ExceptionHandler.AbortBatch
                            Throw New Exception("Batch aborted. See ErrorLog for detail.")
                        Case ExceptionHandler.SkipMessage
                            DataService.loguseraction(0, 0, ImportID, UserAction.MessageSkipped, g_UserID, "Message : " & j & " skipped from batch: " & strFile)
                        Case Else
                            Dim msgaddok As Integer
                            ' The abstract is created for every message that was not aborted or
                            ' skipped. The ID returned is what autocoding and saveabstract use.
                            msgaddok = DataService.AddAbstract(MSGID, g_UserID)
                            ' Autocoding runs only when the Autocode option is "yes", WriteToDB
                            ' returned True, and the message is not synoptic.
                            If blnAutocode And importRet And Not IsSynoptic() Then
                                ' ierror holds the last checkpoint reached and is shown as "trace"
                                ' in the error box, which shows how far the import got.
                                ierror = 9992
                                Dim blnSiteCoded As Boolean = False, blnBehaviorCoded As Boolean = False, blnHistologyCoded As Boolean = False
                                Dim strAbstract As String
                                ierror = 9993
                                strAbstract = AutocodeSiteHistologyandBehavior(msgaddok, MSGID, 1, blnSiteCoded, blnHistologyCoded, blnBehaviorCoded)
                                ierror = 9994
                                Dim commenttext As String = "System Comment: "
                                If blnSiteCoded Then
                                    commenttext = commenttext & "Site autocoded. "

                                End If
                                If blnHistologyCoded Then
                                    commenttext = commenttext & "Histology autocoded. "
                                End If
                                If blnBehaviorCoded Then
                                    commenttext = commenttext & "Behavior autocoded. "
                                End If
                                ierror = 9995
                                ' The abstract and its system comment are saved only if at least
                                ' one code was set. The status row is written in every case.
                                If blnSiteCoded Or blnBehaviorCoded Or blnHistologyCoded Then
                                    DataService.saveabstract(strAbstract, commenttext, MSGID, False, msgaddok)
                                End If
                                DataService.SetAutocodingStatus(MSGID, blnSiteCoded, blnHistologyCoded, blnBehaviorCoded)

                                ierror = 9996
                                ierror = 9998
                            End If
                            GoTo L2
                    End Select
                End If

L0:
                ' Main path for batches with several messages. After each one the form is pumped
                ' and its abort flag is checked.
                For j = 1 To jmax

                    objText = "MSH|" & objMessages(j)

                    frm.lblMessages.Text = "Importing ...." & j & " of " & jmax
                    frm.lblMessages.Refresh()
                    ' Percent done. Example: message 3 of 4 gives 75.
                    frm.ProgressBar1.Value = j / jmax * 100

                    ' The version of the batch's first message picks the map table for the whole
                    ' batch.
                    If j = 1 Then

                        HL7Version = Trim(objText.Split("|"c)(11))
                        If HL7Version = "2.5.1" Then
                            g_maptable = "DATAMAP_2_5_1"
                        ElseIf HL7Version = "2.3.1" Then
                            g_maptable = "DATAMAP"
                        Else
                            g_maptable = "DATAMAP"
                        End If
                        DataService.m_datamap = g_maptable
                        Loadmaptables()
                    End If
                    ' As in the single-message path, the message is stored before it is parsed and
                    ' validated, so errors can refer to its MSGID.
                    MSGID = DataService.AddHL7Message(ImportID, objText)
                    g_objHL7Parser = ParseMessage(objText)
                    'Invalid message
                    If Not ValidationRules.isValidMessage(MSGID, objText, dtErrors) Then
                        Select Case g_ExceptionHandler.InvalidSegmentError
                            Case 1 'ExceptionHandler.AbortBatch
                                Throw New ExceptionInvalidDataItem("")
                            Case 2 ' ExceptionHandler.SkipMessage
                                GoTo L1
                        End Select
                    End If

                    ' Checkpoints 3, 4, 999, 9992 to 9998 and 5 mark the stages of a message for
                    ' the trace value shown in the error box.
                    ierror = 3
                    If Not ValidationRules.ValidateMessage(MSGID, g_objHL7Parser, dtCodes, dtErrors) Then
                        Select Case g_ExceptionHandler.DataItemValidationError
                            Case 1 'ExceptionHandler.AbortBatch
                                Throw New ExceptionInvalidDataItem("")
                            Case 2 ' ExceptionHandler.SkipMessage
                                DataService.loguseraction(0, 0, ImportID, UserAction.MessageSkipped, g_UserID, "Message : " & j & " skipped from batch: " & strFile)

                                GoTo L1
                        End Select
                    End If
                    ierror = 4
                    ' The lab name from MSH-4 is taken from the first message only while the batch
                    ' header gave none, with quotes doubled for the log.
                    If strbatch = "" Then
                        strbatch = g_objHL7Parser.GetDataElementValue("MSH.4", 1, 1, 1, "", "")
                        strbatch = Replace(strbatch, "'", "''")
                        frm.lblLab.Text = "Lab: " & strbatch
                    End If
                    importRet = WriteToDB(g_objHL7Parser, frm, strFile, MSGID, ErrorHandle)

                    ' Same outcomes as the single-message path, except that SkipMessage moves on
                    ' to the next message without logging.
                    Select Case ErrorHandle
                        Case ExceptionHandler.AbortBatch
                            Throw New Exception("")
                        Case ExceptionHandler.SkipMessage
                            GoTo L1
                        Case Else
                            Dim msgaddok As Integer
                            ierror = 999

                            msgaddok = DataService.AddAbstract(MSGID, g_UserID)

                            If blnAutocode And importRet And Not IsSynoptic() Then
                                ierror = 9992

                                Dim blnSiteCoded As Boolean = False, blnBehaviorCoded As Boolean = False, blnHistologyCoded As Boolean = False

                                Dim strAbstract As String
                                ierror = 9993
                                strAbstract = AutocodeSiteHistologyandBehavior(msgaddok, MSGID, 1, blnSiteCoded, blnHistologyCoded, blnBehaviorCoded)

                                ierror = 9994
                                Dim commenttext As String = "System Comment: "
                                If blnSiteCoded Then
                                    commenttext = commenttext & "Site autocoded. "

                                End If
                                If blnHistologyCoded Then
                                    commenttext = commenttext & "Histology autocoded. "
                                End If
                                If blnBehaviorCoded Then
                                    commenttext = commenttext & "Behavior autocoded. "
                                End If
                                ierror = 9995
                                If blnSiteCoded Or blnBehaviorCoded Or blnHistologyCoded Then
                                    DataService.saveabstract(strAbstract, commenttext, MSGID, False, msgaddok)
                                End If

                                DataService.SetAutocodingStatus(MSGID, blnSiteCoded, blnHistologyCoded, blnBehaviorCoded)

                                ierror = 9996
                                ierror = 9998
                            End If

                    End Select
                    ierror = 5

                    ' DoEvents lets the Abort button's click run. On abort, the transaction is
                    ' rolled back and the jump to L3 leaves the Try; the Finally block still runs,
                    ' and Import returns its default False.
                    Application.DoEvents()
                    If frm.blnAbort Then
                        DataService.RollbackTransaction()
                        MsgBox("Import aborted by the user", MsgBoxStyle.Information, "eMaRC Plus")
                        GoTo L3
                    End If

' Target of the skip paths. The message's rows that were already written stay in the transaction.
L1:
                Next
                frm.ProgressBar1.Value = 100

L2:

                ' Single quotes are doubled before the file name goes into the import log.
                strFile = Replace(strFile, "'", "''")
                ' One import-log row per batch. jmax is the batch's message count, skipped
                ' messages included.
                DataService.AddImportLog(ImportID, strFile, strbatch, jmax)


            Next

            frm.lblMessages.Text = "Finished importing: " & strFile & vbCrLf & "Please wait while the changes are committed to the database. It may take a few minutes depending on the size of the file imported."
            ' The gathered error rows are written inside the transaction, so they commit together
            ' with the data.
            DataService.WriteToErrorsLog(dtErrors)
            DataService.CommitTransaction()
            ' A manual import and a polled import are logged as different user actions.
            If Not blnPoll Then
                DataService.loguseraction(0, 0, ImportID, UserAction.ImportBatchManually, g_UserID, "Imported batch: " & strFile)
            Else
                DataService.loguseraction(0, 0, ImportID, UserAction.ImportBatchFromPHINMS, g_UserID, "Imported from PHINMS Queue: " & strFile)
            End If


            ' The success notice is sent after commit, so getbatchinfo can read this import's log
            ' rows.
            SendEmail(True, ImportID)
            ierror = 6
            frm.lblMessages.Text = "Finished importing: " & strFile
            frm.lblStart.Text = Now()

            frm.btnAbort.Text = "Close"
            ' Tells the batch list to reload and asks its form to repaint.
            g_blnReloadBatch = True
            If frmBatches IsNot Nothing Then
                frmBatches.Refresh()
                frmBatches.Invalidate()
            End If
            Import = True
        Catch ex As Exception
            Try
                ' A failing rollback is ignored so that the original error is still reported
                ' below.
                DataService.RollbackTransaction()
            Catch inneex As Exception
                'Do nothing
            End Try
            ' A manual import shows the error with its trace checkpoint and message number. A
            ' polled import logs it as a user action and sends the failure notice.
            If Not blnPoll Then
                MsgBox("Error occurred: Transaction rolled back." & vbNewLine & ex.Message & vbCrLf & "trace=" & ierror & ", message = " & j, MsgBoxStyle.Critical, "eMaRC Plus")
            Else
                DataService.loguseraction(0, 0, ImportID, UserAction.ImportError, g_UserID, "Error importing batch from PHINMS Queue: " & strFile & vbCrLf & Replace(Err.Description, "'", "''"))
                SendEmail(False, ImportID, "Error importing batch from PHINMS Queue: " & strFile & vbCrLf & Err.Description)
            End If
            Import = False
        Finally
            ' Runs on success, on error and on the abort jump, so the form is disposed and the
            ' file closed on every path that reaches the Try.
            frm.Dispose()
            sr.Close()
        End Try
L3:
    End Function
    ''' <summary>
    ''' Imports a file of pipe-delimited path reports, one per line, in one transaction. Each
    ''' relevant record is searched like an HL7 group, stored as a raw report and classified. Its
    ''' mapped fields go into one ParsedPipedPathReport row, and an abstract is created for it.
    ''' Errors either abort the whole file with a rollback or, after the user agrees, skip the
    ''' record.
    ''' </summary>
    Public Sub ImportPipeFormattedPathReports(ByVal File As String, ByVal Dateformat As Integer, ByVal ErrorHandle As ExceptionHandler)
        Dim dtpipedmap As DataTable = DataService.getpipemap
        Dim CancerCounts As Integer, nonreportableCancerCounts As Integer
        Dim TotalCancerTerms As Integer, TotalNonreportableTerms As Integer
        Dim PathFinalDx, PathTextDx, PathClinicalHx, PathNatureOfSpec As String
        Dim Grosspathology, Micropathology, CommentSection, SupplReports As String
        Dim PipedMessage As String
        Dim i As Integer, l As Integer
        Dim MSGID As Long, ImportID As Long
        Dim objMessages, PathMessage

        Dim iMax As Integer
        Dim iTotal As Integer
        Dim iCount As Integer
        Dim abstractID As Integer
        ' The second argument lets the reader detect the encoding from a byte-order mark.
        Dim sr As New StreamReader(File, True)
        Dim records As String = sr.ReadToEnd()

        ' Records are separated by CRLF. The loop runs to iMax-1, so the last piece, which is the
        ' empty remainder when the file ends with a line break, is not read.
        objMessages = Split(records, vbCrLf)
        iMax = UBound(objMessages)

        If frm Is Nothing Then
            frm = New Import
        Else
            If frm.IsDisposed = True Then
                frm = New Import
            End If
        End If

        DataService.BeginTransaction()
        dtErrors = DataService.GetErrorsTableForAdd
        ImportID = DataService.GetUpdateImportID

        Dim dtParsedPipedPathReport As DataTable = DataService.getpipetableforadd("ParsedPipedPathReport")
        Dim patientname As String


        m_SearchTerms = GetOption("searchterms")

        frm.lblStart.Text = Now()

        frm.lblFile.Text = "Currently processing: " & File
        frm.Show()
        iTotal = iMax
        ' Empty lines and lines without a pipe are skipped.
        For i = 0 To iMax - 1
            If objMessages(i) <> "" Then
                PathMessage = Split(objMessages(i), "|")
                If UBound(PathMessage) > 0 Then
                    ' Fields 2 and 3 form the label shown on the form. The last record's value is
                    ' also used as the lab name in the import log.
                    patientname = PathMessage(2) + ":" & PathMessage(3)
                    frm.lblLab.Text = "Lab: " & patientname
                    frm.lblFile.Text = "File: " & File

                    frm.lblMessages.Text = "Importing ...." & i + 1 & " of " & iTotal
                    frm.lblMessages.Refresh()
                    ' Example: record index 49 of 200 lines shows 24 percent, since i counts from
                    ' 0.
                    frm.ProgressBar1.Value = i / iTotal * 100
                    frm.lblMessages.Refresh()
                    frm.lblLab.Refresh()
                    frm.lblFile.Refresh()
                    frm.Refresh()

                    ' Totals and sections are reset for each record, because each record is
                    ' classified on its own, unlike WriteToDB, which sums over groups.
                    TotalCancerTerms = 0
                    TotalNonreportableTerms = 0
                    PathFinalDx = ""
                    PathTextDx = ""
                    PathClinicalHx = ""
                    PathNatureOfSpec = ""
                    Grosspathology = ""
                    Micropathology = ""
                    CommentSection = ""
                    SupplReports = ""
                    PipedMessage = ""


                    If m_SearchTerms <> "NoSearch" Then
                        Try
                            ' The eight sections come from fixed field positions 53 to 60, and are
                            ' joined in the same order as WriteToDB's group text. Example: field
                            ' 58 becomes section 0 (final diagnosis) and field 53 becomes section
                            ' 1 (text diagnosis). A record with too few fields throws here, and
                            ' the Catch below handles it.
                            PathFinalDx = PathMessage(58)
                            PathTextDx = PathMessage(53)
                            PathClinicalHx = PathMessage(54)
                            PathNatureOfSpec = PathMessage(55)
                            Grosspathology = PathMessage(56)
                            Micropathology = PathMessage(57)
                            CommentSection = PathMessage(59)
                            SupplReports = PathMessage(60)
                            PipedMessage = PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
    & vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports
                            ' An irrelevant record is skipped entirely: no raw report, parsed row
                            ' or abstract is stored for it.
                            If Not g_oNegEx.isRelevant(PipedMessage) Then Continue For

                            Dim SaveFinaldx, SaveTextDx, SaveClinicalHx, SaveNatureOfSpec, SaveGrosspathology, SaveMicropathology, SaveCommentsSection, SaveSupplReports As String
                            SaveFinaldx = PathFinalDx
                            SaveTextDx = PathTextDx
                            SaveClinicalHx = PathClinicalHx
                            SaveNatureOfSpec = PathNatureOfSpec
                            SaveGrosspathology = Grosspathology
                            SaveMicropathology = Micropathology
                            SaveCommentsSection = CommentSection
                            SaveSupplReports = SupplReports
                            ' Excluded sections are blanked for the parse and restored afterwards,
                            ' the same way as in WriteToDB.
                            If Not ReportableTextSection("PathFinalDiagnosis") Then
                                SaveFinaldx = PathFinalDx
                                PathFinalDx = ""
                            End If
                            If Not ReportableTextSection("PathTextDiagnosis") Then
                                SaveTextDx = PathTextDx
                                PathTextDx = ""
                            End If
                            If Not ReportableTextSection("PathNatureOfSpecimen") Then
                                SaveNatureOfSpec = PathNatureOfSpec
                                PathNatureOfSpec = ""
                            End If
                            If Not ReportableTextSection("PathGrossPathology") Then
                                SaveGrosspathology = Grosspathology
                                Grosspathology = ""
                            End If
                            If Not ReportableTextSection("PathMicroPathology") Then
                                SaveMicropathology = Micropathology
                                Micropathology = ""
                            End If
                            If Not ReportableTextSection("PathCommentSection") Then
                                SaveCommentsSection = CommentSection
                                CommentSection = ""
                            End If
                            If Not ReportableTextSection("PathSupplReports") Then
                                SaveSupplReports = SupplReports
                                SupplReports = ""
                            End If

                            If Not ReportableTextSection("PathClinicalHistory") Then
                                SaveClinicalHx = PathClinicalHx
                                PathClinicalHx = ""
                            End If

                            PipedMessage = PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
                        & vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports
                            ' Reset, text and parse must come in this order. The term counts, IDs
                            ' and negated terms read below all come from this parse.
                            g_oNegEx.Reset()
                            g_oNegEx.SearchText = PipedMessage
                            g_oNegEx.ParseTermsEx(1, 1)
                            ' As in WriteToDB, each blanked section gets its original text back in
                            ' parsedstrings, so the stored sections keep it without markup.
                            Dim parsedstrings() As String = Split(g_oNegEx.IndexedSearchString, vbVerticalTab)
                            If Not ReportableTextSection("PathFinalDiagnosis") Then
                                PathFinalDx = SaveFinaldx
                                parsedstrings(0) = PathFinalDx
                            End If
                            If Not ReportableTextSection("PathTextDiagnosis") Then
                                PathTextDx = SaveTextDx
                                parsedstrings(1) = PathTextDx
                            End If

                            If Not ReportableTextSection("PathNatureOfSpecimen") Then
                                PathNatureOfSpec = SaveNatureOfSpec
                                parsedstrings(3) = PathNatureOfSpec
                            End If
                            If Not ReportableTextSection("PathGrossPathology") Then
                                Grosspathology = SaveGrosspathology
                                parsedstrings(4) = Grosspathology
                            End If
                            If Not ReportableTextSection("PathMicroPathology") Then
                                Micropathology = SaveMicropathology
                                parsedstrings(5) = Micropathology
                            End If
                            If Not ReportableTextSection("PathCommentSection") Then
                                CommentSection = SaveCommentsSection
                                parsedstrings(6) = CommentSection
                            End If
                            If Not ReportableTextSection("PathSupplReports") Then
                                SupplReports = SaveSupplReports
                                parsedstrings(7) = SupplReports
                            End If
                            If Not ReportableTextSection("PathClinicalHistory") Then
                                PathClinicalHx = SaveClinicalHx
                                parsedstrings(2) = PathClinicalHx
                            End If


                            PipedMessage = PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
& vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports

                            ' CancerCounts gets the total terms, nonreportableCancerCounts the
                            ' negated ones and iCount the nonreportable ones. The sums match
                            ' WriteToDB's, for example 5, 2 and 1 give 6 and 3.
                            GetCancerTermsCounts(PipedMessage, CancerCounts, nonreportableCancerCounts, iCount)
                            TotalCancerTerms = TotalCancerTerms + CancerCounts + iCount
                            TotalNonreportableTerms = TotalNonreportableTerms + nonreportableCancerCounts + iCount

                            ' Only slot 0 is used. It carries this record's parse results to the
                            ' field loop below, where the text-section cases split them.
                            ReDim Preserve g_sParsedTextWithIDs(1)
                            ReDim Preserve g_sParsedTextWithoutIDs(1)
                            ReDim Preserve g_sNegatedFilterTerms(1)

                            g_sParsedTextWithIDs(0) = g_oNegEx.SearchStringWithTermIDs
                            g_sParsedTextWithoutIDs(0) = Join(parsedstrings, vbVerticalTab)
                            g_sNegatedFilterTerms(0) = g_oNegEx.GetNegatedTerms()

                            ' The raw line is stored as report type 2 before the Discard check, so
                            ' a discarded record is stored and then deleted.
                            MSGID = DataService.Addrawpathreport(ImportID, objMessages(i), 2)


                            If m_SearchTerms = "Discard" And TotalNonreportableTerms = TotalCancerTerms Then
                                DataService.DeleteHL7Message(MSGID)
                                Continue For
                            End If

                            ' Unlike WriteToDB, a record is marked nonreportable only when the two
                            ' totals are exactly equal.
                            If m_SearchTerms = "Mark" Then
                                If TotalCancerTerms = 0 Then
                                    'No cancer terms
                                    DataService.MarkPathReportNoCancer(MSGID, "")

                                ElseIf TotalNonreportableTerms = TotalCancerTerms Then
                                    DataService.MarkPathReportNonreportable(MSGID, "")

                                Else
                                    DataService.MarkPathReportreportable(MSGID, "")
                                End If
                            End If


                            DataService.updatecancerterms(MSGID, TotalCancerTerms, TotalNonreportableTerms)

                        Catch ex As Exception
                            ' Any error in the search block, often an index past the end of a
                            ' short record, asks the user. "No" rolls the whole file back and ends
                            ' the import; "Yes" moves on to the next record.
                            If MsgBox("Error: " & ex.Message & "Record: " & (i + 1) & " may not be formatted right or it may not have enough number of pipes, expected at least 62 pipes.Do you want to skip this record and continue?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                DataService.rollbacktransaction()
                                frm.Dispose()
                                Exit Sub
                            End If
                            Continue For
                        End Try

                    End If
                    Dim dtrow As DataRow = dtParsedPipedPathReport.NewRow()


                    For Each drv As DataRow In dtpipedmap.Rows
                        ' Sequence in the pipe map counts from 1 and the split fields from 0. Only
                        ' positions below UBound are mapped, so the last field of a record is
                        ' never stored.
                        l = drv("Sequence") - 1
                        If l < UBound(PathMessage) Then
                            If l = 2 Then
                                '  patno, patname, sitetext and csno can be accessed using patno
                                patientname = PathMessage(2)
                            End If
                            ' A date field must be exactly 8 characters after trimming. Anything
                            ' else aborts the whole import with a rollback.
                            If drv("datatype") = "D" Then
                                If Len(Trim(PathMessage(l))) = 8 Then
                                    Select Case Dateformat
                                        Case 1  'YYYYMMDD
                                            ' Format 1 moves characters 5 to 8 to the front.
                                            ' Example: "03152021" becomes "20210315". Formats 2
                                            ' and 3 leave the value unchanged.
                                            PathMessage(l) = Mid(PathMessage(l), 5, 4) & Mid(PathMessage(l), 1, 2) & Mid(PathMessage(l), 3, 2)
                                        Case 2  'MMDDYYYY
                                        Case 3 'DD-MMM-YYYY'
                                    End Select
                                Else
                                    MsgBox("Misformatted date: " & PathMessage(l) & " found in " & drv("datafieldname") & vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                    DataService.rollbacktransaction()
                                    frm.Dispose()
                                    Exit Sub
                                End If
                            End If

                            ' Positions 53 to 61 must match fixed column names in the pipe map. A
                            ' mismatch means the map and the parsing above disagree on the layout,
                            ' so the import is rolled back and stopped.
                            Select Case l
                                Case 53, 54, 55, 56, 57, 58, 59, 60, 61
                                    If (l = 53 And drv("datafieldname") <> "PATHTEXTDIAGNOSIS") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHTEXTDIAGNOSIS not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()

                                        Exit Sub
                                    ElseIf (l = 54 And drv("datafieldname") <> "PATHCLINICALHISTORY") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHCLINICALHISTORY not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()
                                        Exit Sub

                                    ElseIf (l = 55 And drv("datafieldname") <> "PATHNATUREOFSPECIMEN") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHNATUREOFSPECIMEN not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()
                                        Exit Sub

                                    ElseIf (l = 56 And drv("datafieldname") <> "PATHGROSSPATHOLOGY") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHGROSSPATHOLOGY not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()
                                        Exit Sub

                                    ElseIf (l = 57 And drv("datafieldname") <> "PATHMICROPATHOLOGY") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHMICROPATHOLOGY not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()

                                        Exit Sub

                                    ElseIf (l = 58 And drv("datafieldname") <> "PATHFINALDIAGNOSIS") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHFINALDIAGNOSIS not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()
                                        Exit Sub

                                    ElseIf (l = 59 And drv("datafieldname") <> "PATHCOMMENTSECTION") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHCOMMENTSECTION not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()
                                        Exit Sub

                                    ElseIf (l = 60 And drv("datafieldname") <> "PATHSUPPLREPORTS") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "PATHSUPPLREPORTS not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()
                                        Exit Sub
                                    ElseIf (l = 61 And drv("datafieldname") <> "TEXTSTAGING") Then
                                        MsgBox("Mis-formatted report found at record no: " & (i + 1) & _
                                     vbCrLf & "TEXTSTAGING not found at sequence = " & l & _
                                     vbCrLf & "Import aborted", MsgBoxStyle.Critical, "eMaRC Plus")
                                        DataService.rollbacktransaction()
                                        frm.Dispose()
                                        Exit Sub

                                    End If

                                    ' Each text column gets HTML markup of its own section, taken
                                    ' from slot 0 split on Chr(11). The position order is the join
                                    ' order above, so field 58 reads part 0 and field 53 reads
                                    ' part 1.
                                    Select Case l
                                        Case 53
                                            'text diagnosis
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(1), g_sNegatedFilterTerms(0), "HTML")
                                        Case 54
                                            'clinical history
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(2), g_sNegatedFilterTerms(0), "HTML")
                                        Case 55
                                            'nature of specimen
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(3), g_sNegatedFilterTerms(0), "HTML")
                                        Case 56
                                            'gross pathology
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(4), g_sNegatedFilterTerms(0), "HTML")
                                        Case 57
                                            'micropathology
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(5), g_sNegatedFilterTerms(0), "HTML")
                                        Case 58
                                            'final diagnosis
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(0), g_sNegatedFilterTerms(0), "HTML")
                                        Case 59
                                            'comment section
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(6), g_sNegatedFilterTerms(0), "HTML")
                                        Case 60
                                            'supplemental reports
                                            dtrow(drv("datafieldname")) = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(0).Split(Chr(11))(7), g_sNegatedFilterTerms(0), "HTML")
                                        Case 61
                                            'text staging, not a searched section
                                            dtrow(drv("datafieldname")) = Trim(PathMessage(l))
                                    End Select


                                Case Else
                                    ' A map row with no length leaves the column unset in this
                                    ' row.
                                    If IsDBNull(drv("fieldlength")) Then
                                    ElseIf Len(PathMessage(l)) > drv("fieldlength") Then
                                        Dim strvalue As String, dr2 As DataRow
                                        strvalue = Trim(PathMessage(l))
                                        dr2 = dtErrors.NewRow
                                        dr2("ErrorID") = DataService.GetUpdateErrorID
                                        dr2("MsgID") = MSGID
                                        dr2("ErrorMessage") = "Field Value was larger than expected: Field: " & drv("datafieldname") & ", Expected: " & drv("fieldlength") & ", Got: " & Len(strvalue)
                                        dr2("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                                        dr2("ErrorCode") = ErrType.LengthValidation
                                        dtErrors.Rows.Add(dr2)

                                        Select Case g_ExceptionHandler.InvalidDataLengthError
                                            Case 1 'ExceptionHandler.AbortBatch
                                                ErrorHandle = ExceptionHandler.AbortBatch
                                            Case 2 ' ExceptionHandler.SkipMessage
                                                ErrorHandle = ExceptionHandler.SkipMessage
                                            Case 3  'ExceptionHandler.TruncateData
                                                strvalue = ""
                                            Case 5
                                                strvalue = Mid(strvalue, 1, drv("fieldlength"))
                                        End Select
                                        ' While messages are enabled, the user can answer No to
                                        ' hide further pop-ups. WriteRecord shares the same flag.
                                        If g_ExceptionHandler.ShowMessage Then
                                            If g_blnHideErrors = False Then
                                                If MsgBox(dr2("ErrorMessage") & vbCrLf & "Continue to show other error messages?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                    g_blnHideErrors = True
                                                End If
                                            End If
                                        End If
                                        dtrow(drv("datafieldname")) = strvalue
                                    Else
                                        dtrow(drv("datafieldname")) = Trim(PathMessage(l))
                                    End If

                            End Select
                        End If
                    Next
                    ' MSGID links the parsed row to the raw report stored for this record.
                    dtrow("MsgID") = MSGID
                    dtParsedPipedPathReport.Rows.Add(dtrow)

                    ' An abstract is created from the raw fields of each record that reaches this
                    ' point.
                    abstractID = DataService.addabstractfrompipedelimited(PathMessage, MSGID, g_UserID)

                End If
            End If
        Next

        Try
            ' All parsed rows are saved at once after the loop. A failure rolls back the whole
            ' file.
            DataService.savepipetable(dtParsedPipedPathReport)

        Catch ex As Exception
            DataService.rollbacktransaction()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "eMaRC Plus")
            Exit Sub
        End Try

        DataService.WriteToErrorsLog(dtErrors)
        patientname = Replace(patientname, "'", "''")
        ' iMax is the number of pieces from the line split, not the number of records imported.
        DataService.AddImportLog(ImportID, File, patientname, iMax, 2)

        DataService.committransaction()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' A new parser for each message. It reads g_maptable, so Import must set the map for the
    ''' message's version before calling this.
    ''' </summary>
    Private Function ParseMessage(ByVal strMessage As String) As HL7Parser
        Dim xmlPars As New HL7Parser(g_OptionalColumn, g_maptable)
        xmlPars.NewParse(strMessage)
        Return (xmlPars)
    End Function
    ''' <summary>
    ''' Returns total search terms minus negated ones from a fresh parse in mode 1, 2. Example: 4
    ''' terms with 1 negated gives 3. The call resets g_oNegEx, so any earlier parse results are
    ''' lost.
    ''' </summary>
    Function HasNonnegatedCancerTerms(ByVal strText As String, ByVal blnQuitEarly As Boolean) As Integer
        Dim ret As Integer
        g_oNegEx.Reset()
        g_oNegEx.SearchText = strText
        g_oNegEx.ParseTermsEx(1, 2)
        ret = g_oNegEx.TotalSearchTerms - g_oNegEx.NegatedTermsCount
        Return ret
    End Function
    ''' <summary>
    ''' Copies three counters from g_oNegEx's most recent parse; strText is not read. Callers must
    ''' parse the intended text first.
    ''' </summary>
    Public Sub GetCancerTermsCounts(ByVal strText As String, ByRef totalterms As Integer, ByRef totalnegated As Integer, ByRef TotalNonreportables As Integer)
        totalterms = g_oNegEx.TotalSearchTerms
        totalnegated = g_oNegEx.NegatedTermsCount
        TotalNonreportables = g_oNegEx.TotalNonreportableTerms
    End Sub

    ''' <summary>
    ''' The HTML path asks g_oNegEx to mark up the parsed text using its negated-term list and the
    ''' colors red and blue. Every call in this module passes "HTML".
    ''' </summary>
    Public Function MarkupCancerTermsEx(ByVal ParsedText As String, ByVal NegatedTerms As String, Optional ByVal Style As String = "RTF") As String
        Dim ostr As String
        ostr = ""

        If Style = "RTF" Then


        Else
            ostr = g_oNegEx.GetHTMLString(ParsedText, NegatedTerms, "red", "blue")
        End If
        ' CRLF line breaks become HTML breaks so the markup shows on separate lines.
        ostr = Replace(ostr, vbCrLf, "<BR/>")
        Return ostr
    End Function
    ''' <summary>
    ''' Builds and saves one row of the segment's table from the map rows, reading each element at
    ''' the given group and segment repeat. Returns False if a required item is missing or could not
    ''' be read. PK and FK become the row's keys, depending on the segment.
    ''' </summary>
    Private Function WriteRecord(ByVal Segment As String, ByVal GroupRepeat As Integer, ByVal SegmentRepeat As Integer, ByVal maptable As DataTable, ByVal objHL7Parser As HL7Parser, ByVal PK As Integer, ByVal FK As Integer, ByVal MSGID As Integer, ByRef ErrorHandle As ExceptionHandler) As Boolean

        Dim msh10 As String
        Dim dr As DataRow
        Dim itemvalue As String, fieldname As String
        Dim j As Integer, imax As Integer
        Dim dr2 As DataRow
        Dim Dtable As New DataTable
        Dim findsegment As String
        Dim sendingapp As String
        WriteRecord = True

        msh10 = objHL7Parser.GetDataElementValue("MSH.10", 1, 1, 1, "", "")
        sendingapp = objHL7Parser.GetDataElementValue("MSH.4", 1, 1, 1, "", "")
        ' One pass per map row. Each pass reads a value, checks required items, then stores the
        ' value if the row belongs to this segment's table.
        imax = maptable.Rows.Count - 1

        Dtable = DataService.GetSegmentTableForAdd(Segment)
        dr = Dtable.NewRow()
        dr.BeginEdit()
        For j = 0 To imax

            itemvalue = ""
            ' A failing read is ignored and leaves itemvalue empty, so it is reported as a missing
            ' required item instead of stopping the write.
            On Error Resume Next
            itemvalue = objHL7Parser.GetDataElementValue(maptable.Rows(j)("HL7Element"), GroupRepeat, SegmentRepeat, maptable.Rows(j)("seq"), maptable.Rows(j)("FieldSelection"), "")
            ' Only map rows whose NAACCROptionality is "R" or "R*" can fail the record. An empty
            ' value or a parser error message on such a row records an error and picks the
            ' handler's action.
            If ((objHL7Parser.ItemValueErr <> "") Or (itemvalue = "")) And (maptable.Rows(j)("NAACCROptionality") = "R" Or maptable.Rows(j)("NAACCROptionality") = "R*") Then
                WriteRecord = False
                Dim error_message As String
                If itemvalue = "" Then
                    error_message = "Missing required data item " & maptable.Rows(j)("HL7Element")

                Else
                    error_message = objHL7Parser.ItemValueErr
                End If
                dr2 = dtErrors.NewRow
                dr2("ErrorID") = DataService.GetUpdateErrorID
                dr2("MsgID") = MSGID
                dr2("ErrorMessage") = error_message
                dr2("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                dr2("ErrorCode") = ErrType.MissingRequiredDataItem
                dtErrors.Rows.Add(dr2)

                ' Setting 1 makes the caller abort the import and setting 2 makes it skip the
                ' message; 3 keeps the blank value. The result goes back to Import through
                ' ErrorHandle.
                Select Case g_ExceptionHandler.MissingRequiredDataItem
                    Case 1 'ExceptionHandler.AbortBatch
                        ErrorHandle = ExceptionHandler.AbortBatch
                    Case 2 ' ExceptionHandler.SkipMessage
                        ErrorHandle = ExceptionHandler.SkipMessage
                    Case 3  'ExceptionHandler.BlankValue
                        'Do nothing.
                End Select

                If g_ExceptionHandler.ShowMessage Then
                    If Not g_blnHideErrors Then
                        If MsgBox(error_message & vbCrLf & "Continue to show other error messages?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                            g_blnHideErrors = True
                        End If
                    End If
                End If
            End If
            ' From here on, any runtime error jumps to L0, which shows a message box and returns
            ' the result so far without saving the row.
            On Error GoTo L0
            If itemvalue Is Nothing Then itemvalue = ""

            findsegment = ""


            ' The required check above runs for every map row, but only rows of this segment's
            ' table are stored.
            If maptable.Rows(j)("DataTableName") <> Segment Then Continue For

            fieldname = maptable.Rows(j)("DataFieldName")

            ' Values are stored only for map rows with a positive FieldLength. A value within the
            ' length is stored as it is.
            If maptable.Rows(j)("FieldLength") > 0 Then
                If Len(itemvalue) <= maptable.Rows(j)("FieldLength") Then
                    dr(fieldname) = itemvalue

                Else
                    Dim strvalue As String


                    strvalue = itemvalue
                    dr2 = dtErrors.NewRow
                    dr2("ErrorID") = DataService.GetUpdateErrorID
                    dr2("MsgID") = MSGID
                    dr2("ErrorMessage") = "Field Value was larger than expected: Field: " & fieldname & ", Expected: " & maptable.Rows(j)("FieldLength") & ", Got: " & Len(strvalue)
                    dr2("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                    dr2("ErrorCode") = ErrType.LengthValidation
                    dtErrors.Rows.Add(dr2)

                    ' The same length handling as the piped import: setting 3 stores an empty
                    ' value, setting 5 truncates, and settings 1 and 2 set the abort or skip
                    ' result but keep the full value in the row.
                    Select Case g_ExceptionHandler.InvalidDataLengthError
                        Case 1 'ExceptionHandler.AbortBatch
                            ErrorHandle = ExceptionHandler.AbortBatch
                        Case 2 ' ExceptionHandler.SkipMessage
                            ErrorHandle = ExceptionHandler.SkipMessage
                        Case 3  'ExceptionHandler.TruncateData
                            strvalue = ""
                        Case 5
                            strvalue = Mid(strvalue, 1, maptable.Rows(j)("FieldLength"))
                    End Select
                    dr(fieldname) = strvalue

                    If g_ExceptionHandler.ShowMessage Then
                        If Not g_blnHideErrors Then
                            If MsgBox(dr2("ErrorMessage") & vbCrLf & "Continue to show other error messages?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                g_blnHideErrors = True
                            End If
                        End If
                    End If
                End If

            End If

        Next

        ' The keys depend on the segment: MSH, PID and PV1 are keyed by the message, ORC and OBR
        ' by PathID with MSGID as parent, and OBX by OBXID with PathID as parent.
        Select Case Segment

            Case "MSH"
                dr("MSGID") = PK

            Case "PID"
                dr("MSGID") = PK

            Case "PV1"
                dr("MSGID") = PK

            Case "ORC"
                dr("PATHID") = PK
                dr("MSGID") = FK

            Case "OBR"
                dr("PATHID") = PK
                dr("MSGID") = FK

            Case "OBX"
                dr("OBXID") = PK
                dr("PATHID") = FK
                dr("MSGID") = MSGID
                dr("SPMID") = 0

        End Select
        dr.EndEdit()
        Dtable.Rows.Add(dr)

        ' Each call saves its single row straight away, within the import's transaction.
        DataService.SaveSegmentTable(Dtable)

        Exit Function
L0:
        MsgBox("Error in WriteRecord: " & Err.Description, MsgBoxStyle.Critical, "eMaRC Plus")
    End Function

    ''' <summary>
    ''' Writes the combined-text row for one GROUP1 report group, and rows for the GROUP2 groups. It
    ''' stores the plain sections, the parsed text and, when terms were found, HTML markup of each
    ''' section. The parsed values come from the arrays WriteToDB filled, indexed by iPathReport-1.
    ''' </summary>
    Public Sub WriteCombinedText(ByVal objHL7Parser As HL7Parser, ByVal iPathReport As Integer, ByVal PathID As Integer, ByVal MSGID As Integer)

        Dim imax As Integer, j As Integer, strtemp As String, temp As String
        Dim tempparsedstring() As String
        Dim PathFinalDx, PathTextDx, PathClinicalHx, PathNatureOfSpec As String
        Dim Grosspathology, Micropathology, CommentSection, SupplReports As String
        ' Only errors before the Resume Next below reach L0.
        On Error GoTo L0
        PathFinalDx = ""
        PathTextDx = ""
        PathClinicalHx = ""
        PathNatureOfSpec = ""
        Grosspathology = ""
        Micropathology = ""
        CommentSection = ""
        SupplReports = ""

        Dim dtCombinedText As New DataTable
        Dim dr2 As DataRow
        Dim cmd As New OleDb.OleDbCommand
        Dim sqlstr1 As New OleDb.OleDbCommand
        Dim msh10 As String
        Dim OBRTextArray() As String
        Dim OBXTextArray() As String
        Dim sendingapp As String
        dtCombinedText = DataService.GetOBXCombinedTextsTableForAdd
        msh10 = objHL7Parser.GetDataElementValue("MSH.10", 1, 1, 1, "", "")
        sendingapp = objHL7Parser.GetDataElementValue("MSH.4", 1, 1, 1, "", "")
        imax = objHL7Parser.GetSegmentsCount("OBX", "GROUP1", iPathReport)

        ' From here on, runtime errors are ignored and execution goes on at the next statement.
        On Error Resume Next
        ' g_Group1Text holds the last group's text, so each group's own is read here.
        GetCombinedText(objHL7Parser, "GROUP1", iPathReport, PathFinalDx, PathTextDx, PathClinicalHx, PathNatureOfSpec, Grosspathology, Micropathology, CommentSection, SupplReports)
        ' The eight sections, split on Chr(11), which is the vertical tab. Every part after the
        ' first starts with the space added by the join, for example "A", " B".
        OBRTextArray = Split(PathFinalDx & vbVerticalTab & " " & PathTextDx & vbVerticalTab & " " & PathClinicalHx & vbVerticalTab & " " & PathNatureOfSpec & vbVerticalTab & " " & Grosspathology _
               & vbVerticalTab & " " & Micropathology & vbVerticalTab & " " & CommentSection & vbVerticalTab & " " & SupplReports, Chr(11))

        ' The check is on the global group text, while the row itself is built from this group's
        ' own text above.
        If g_Group1Text <> "" Then
            dr2 = dtCombinedText.NewRow
            dr2("PathFinalDiagnosis") = OBRTextArray(0)
            dr2("PathTextDiagnosis") = OBRTextArray(1)
            dr2("PathClinicalHistory") = OBRTextArray(2)
            dr2("PathNatureOfSpecimen") = OBRTextArray(3)
            dr2("PathGrossPathology") = OBRTextArray(4)
            dr2("PathMicroPathology") = OBRTextArray(5)
            dr2("PathCommentSection") = OBRTextArray(6)
            dr2("PathSupplReports") = OBRTextArray(7)
            ' An empty ID text means the group had no parse in WriteToDB. The row then keeps the
            ' plain sections and parsed fields, without HTML columns or search-term IDs.
            strtemp = g_sParsedTextWithIDs(iPathReport - 1)
            dr2("filterindexedtext") = g_sParsedTextWithoutIDs(iPathReport - 1)
            dr2("negatedfilters") = g_sNegatedFilterTerms(iPathReport - 1)
            If strtemp <> "" Then
                ' The whole parsed text is marked up at once and split back into sections.
                ' Anything other than exactly eight parts shows a message and stops without saving
                ' the row.
                temp = MarkupCancerTermsEx(g_sParsedTextWithoutIDs(iPathReport - 1), (g_sNegatedFilterTerms(iPathReport - 1)), "HTML")
                tempparsedstring = Split(temp, Chr(11))
                If UBound(tempparsedstring) <> 7 Then
                    MsgBox("No of text sections assertion failed on message = " & MSGID)
                    Exit Sub
                End If
                PathFinalDx = tempparsedstring(0)
                PathTextDx = tempparsedstring(1)
                PathClinicalHx = tempparsedstring(2)
                PathNatureOfSpec = tempparsedstring(3)
                Grosspathology = tempparsedstring(4)
                Micropathology = tempparsedstring(5)
                CommentSection = tempparsedstring(6)
                SupplReports = tempparsedstring(7)
                ' Excluded sections show their plain text in the HTML columns, matching their
                ' unsearched state.
                If Not ReportableTextSection("PathFinalDiagnosis") Then
                    PathFinalDx = OBRTextArray(0)
                End If
                If Not ReportableTextSection("PathTextDiagnosis") Then
                    PathTextDx = OBRTextArray(1)
                End If
                If Not ReportableTextSection("PathClinicalHistory") Then
                    PathClinicalHx = OBRTextArray(2)
                End If
                If Not ReportableTextSection("PathNatureOfSpecimen") Then
                    PathNatureOfSpec = OBRTextArray(3)
                End If
                If Not ReportableTextSection("PathGrossPathology") Then
                    Grosspathology = OBRTextArray(4)
                End If
                If Not ReportableTextSection("PathMicroPathology") Then
                    Micropathology = OBRTextArray(5)
                End If
                If Not ReportableTextSection("PathCommentSection") Then
                    CommentSection = OBRTextArray(6)
                End If
                If Not ReportableTextSection("PathSupplReports") Then
                    SupplReports = OBRTextArray(7)
                End If
                dr2("PathFinalDiagnosis_html") = PathFinalDx
                dr2("PathTextDiagnosis_html") = PathTextDx
                dr2("PathClinicalHistory_html") = PathClinicalHx
                dr2("PathNatureOfSpecimen_html") = PathNatureOfSpec
                dr2("PathGrossPathology_html") = Grosspathology
                dr2("PathMicroPathology_html") = Micropathology
                dr2("PathCommentSection_html") = CommentSection
                dr2("PathSupplReports_html") = SupplReports
                dr2("searchtermid") = strtemp

            End If

            ' The report row carries the group's PathID and SPMID 0. GROUP2 rows below use SPMID
            ' 1, 2 and so on.
            dr2("PathID") = PathID
            dr2("MSGID") = MSGID
            dr2("SPMID") = 0
            dtCombinedText.Rows.Add(dr2)
            DataService.SaveOBXCombinedTexts(dtCombinedText)

        End If

        imax = objHL7Parser.GetGroupCount("GROUP2")
        For j = 1 To imax

            ' Each GROUP2 row splits the same g_Group2Text, which WriteToDB last set. Only the
            ' SPMID differs between them.
            OBXTextArray = Split(g_Group2Text, Chr(11))

            dr2 = dtCombinedText.NewRow
            dr2("PathFinalDiagnosis") = OBXTextArray(0)
            dr2("PathTextDiagnosis") = OBXTextArray(1)
            dr2("PathClinicalHistory") = OBXTextArray(2)
            dr2("PathNatureOfSpecimen") = OBXTextArray(3)
            dr2("PathGrossPathology") = OBXTextArray(4)
            dr2("PathMicroPathology") = OBXTextArray(5)
            dr2("PathCommentSection") = OBXTextArray(6)
            dr2("PathSupplReports") = OBXTextArray(7)
            dr2("PathID") = PathID
            dr2("MSGID") = MSGID
            dr2("SPMID") = j

            dtCombinedText.Rows.Add(dr2)
            DataService.SaveOBXCombinedTexts(dtCombinedText)

        Next

        Exit Sub


L0:
        MsgBox("Error in WriteCombinedText" & vbCrLf & Err.Description, MsgBoxStyle.Critical, "eMaRC Plus")


    End Sub
    ''' <summary>
    ''' Appends the OBX values of group iOBR to the eight ByRef sections, choosing a section by its
    ''' observation code. Callers must pass empty strings for a clean result. Synoptic (CWE) rows
    ''' are skipped, and text-typed rows trigger escape conversion.
    ''' </summary>
    Public Sub GetCombinedText(ByVal objHL7Parser As HL7Parser, ByVal Group As String, ByVal iOBR As Integer, ByRef PathFinalDx As String, ByRef PathTextDx As String, _
    ByRef PathClinicalHx As String, ByRef PathNatureOfSpec As String, ByRef Grosspathology As String, ByRef Micropathology As String, ByRef CommentSection As String, _
    ByRef SupplReports As String, Optional ByVal formatted As Boolean = True)
        Dim imax As Integer, j As Integer, strtemp As String
        Dim ObservationID, AlternateCodingSystem As String
        Dim CodingSystem, AlternateID As String
        Dim iMax1 As Integer, j1 As Integer
        ObservationID = ""
        AlternateID = ""
        CodingSystem = ""
        AlternateCodingSystem = ""

        Dim dtCombinedText As New DataTable
        Dim cmd As New OleDb.OleDbCommand
        Dim sqlstr1 As New OleDb.OleDbCommand
        Dim msh10 As String
        Dim sendingapp As String
        Dim tmpValue As String

        dtCombinedText = DataService.GetOBXCombinedTextsTableForAdd
        msh10 = objHL7Parser.GetDataElementValue("MSH.10", 1, 1, 1, "", "")
        sendingapp = objHL7Parser.GetDataElementValue("MSH.4", 1, 1, 1, "", "")

        ' One outer pass for GROUP1. For any other group name there is one pass per GROUP2 group,
        ' and each pass reads group iOBR.
        If Group = "GROUP1" Then
            imax = 1
        Else
            imax = objHL7Parser.GetGroupCount("GROUP2")
        End If

        ' Read errors inside the loops are ignored and leave values as they were.
        On Error Resume Next
        For j = 1 To imax
            iMax1 = objHL7Parser.GetSegmentsCount("OBX", Group, iOBR)

            For j1 = 0 To iMax1 - 1

                Dim isSynoptic As Boolean = False
                strtemp = ""
                ObservationID = ""
                AlternateID = ""
                CodingSystem = ""
                AlternateCodingSystem = ""

                ' OBX-4 (observation sub-ID) is passed to IndentText for rows without a known
                ' coding system.
                tmpValue = objHL7Parser.GetDataElementValue("OBX.4", iOBR, j1 + 1, 1, "", "")
                CodingSystem = objHL7Parser.GetDataElementValue("OBX.3.3", iOBR, j1 + 1, 1, "", "")
                AlternateCodingSystem = objHL7Parser.GetDataElementValue("OBX.3.6", iOBR, j1 + 1, 1, "", "")
                ObservationID = objHL7Parser.GetDataElementValue("OBX.3.1", iOBR, j1 + 1, 1, "", "")
                AlternateID = objHL7Parser.GetDataElementValue("OBX.3.4", iOBR, j1 + 1, 1, "", "")
                strtemp = objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                ' CWE rows are the coded synoptic entries; only narrative rows are combined.
                If objHL7Parser.GetDataElementValue("OBX.2", iOBR, j1 + 1, 1, "", "") = "CWE" Then
                    isSynoptic = True
                    'Synoptic text is not combined
                End If

                If isSynoptic = True Then
                    Continue For
                End If


                ' With "LN" in OBX-3.3, OBX-3.1 picks the section. Each value is added with a
                ' leading CRLF, so every section starts with a line break. Example: one row with
                ' "22637-3" and value "X" gives PathFinalDx = CRLF & "X".
                If CodingSystem = "LN" Then
                    Select Case ObservationID
                        Case "22637-3"
                            PathFinalDx = PathFinalDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "33746-9"
                            PathTextDx = PathTextDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22636-5"
                            PathClinicalHx = PathClinicalHx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22633-2"
                            PathNatureOfSpec = PathNatureOfSpec & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22634-0"
                            Grosspathology = Grosspathology & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                        Case "22635-7"
                            Micropathology = Micropathology & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                        Case "22638-1"
                            CommentSection = CommentSection & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                        Case "22639-9"
                            SupplReports = SupplReports & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                        ' An unlisted code with "LN" in OBX-3.3 still keeps its text, adding it to
                        ' the text diagnosis.
                        Case Else

                            If PathTextDx <> "" Then
                                PathTextDx = PathTextDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                            Else
                                PathTextDx = PathTextDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                            End If

                    End Select
                ElseIf AlternateCodingSystem = "LN" Then
                    ' With "LN" in OBX.3.6 the alternate code in OBX.3.4 picks the section the same
                    ' way, but a row with an unknown code is dropped.
                    Select Case AlternateID
                        Case "22637-3"
                            PathFinalDx = PathFinalDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "33746-9"
                            PathTextDx = PathTextDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22636-5"
                            PathClinicalHx = PathClinicalHx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22633-2"
                            PathNatureOfSpec = PathNatureOfSpec & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22634-0"
                            Grosspathology = Grosspathology & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22635-7"
                            Micropathology = Micropathology & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")


                        Case "22638-1"
                            CommentSection = CommentSection & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                        Case "22639-9"
                            SupplReports = SupplReports & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")

                    End Select
                Else

                    ' Rows with no "LN" coding in either position go into the text diagnosis.
                    If PathTextDx <> "" Then
                        PathTextDx = PathTextDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")
                    Else
                        PathTextDx = PathTextDx & vbCrLf & objHL7Parser.GetDataElementValue("OBX.5", iOBR, j1 + 1, 1, "", "")
                    End If
                    IndentText(PathTextDx, tmpValue)
                End If


                ' After each FT, ST or TX row, all eight sections are converted in full, so escape
                ' sequences from any earlier row are converted too.
                If objHL7Parser.GetDataElementValue("OBX.2", iOBR, j1 + 1, 1, "", "") = "FT" Or objHL7Parser.GetDataElementValue("OBX.2", iOBR, j1 + 1, 1, "", "") = "ST" Or _
                    objHL7Parser.GetDataElementValue("OBX.2", iOBR, j1 + 1, 1, "", "") = "TX" Then
                    PathTextDx = FormatText(PathTextDx)
                    SupplReports = FormatText(SupplReports)
                    CommentSection = FormatText(CommentSection)
                    Micropathology = FormatText(Micropathology)
                    Grosspathology = FormatText(Grosspathology)
                    PathNatureOfSpec = FormatText(PathNatureOfSpec)
                    PathClinicalHx = FormatText(PathClinicalHx)
                    PathFinalDx = FormatText(PathFinalDx)
                End If

            Next

        Next
        Exit Sub


L0:
        MsgBox("Error in GetCombinedText" & vbCrLf & Err.Description, MsgBoxStyle.Critical, "eMaRC Plus")

    End Sub


    ''' <summary>
    ''' Counts the dots in GroupCode and puts a paragraph tag with a left margin of twice that count
    ''' in em at the start of the text. Example: "1.2.3" has 2 dots, giving margin-left:4em. The new
    ''' string is returned; the ByVal argument is not changed.
    ''' </summary>
    Private Function IndentText(ByVal Text As String, ByVal GroupCode As String) As String
        Dim indentlevel As Integer
        Dim idx As Integer
        idx = GroupCode.IndexOf(".")
        While idx >= 0
            indentlevel = indentlevel + 1
            idx = GroupCode.IndexOf(".", idx + 1)
        End While

        Dim istart As String
        istart = ""
        istart = "<p style=""margin-top:0em;margin-left:" & 2 * indentlevel & "em"">"
        idx = idx + 5
        Text = Text.Insert(0, istart)

        Return Text

    End Function

    Public Sub ImportedRecordEventHandler(ByVal Count As Integer)
        frm.lblMessages.Text = "Imported " & Count
        frm.lblMessages.Refresh()
        Application.DoEvents()
        MsgBox(frm.blnAbort)
    End Sub
    ''' <summary>
    ''' Turns HL7 escape sequences into display text: hex CR, LF and tab become HTML breaks and
    ''' spaces, the separator escapes become their characters, and \.br\ becomes a break.
    ''' </summary>
    Private Function FormatText(ByVal str As String) As String
        'To handle conversion of characters 0x0D, 0x0A
        'HL7 v 2.5.1 adds \X0D\\X0A\ 	Hexadecimal -	\.(XX)+\  - This escape combination represents hexadecimal data.
        'Line breaks may be arbitrary, so they are only represented as <br/> for display in the browser
        str = Replace(str, "\X0D\\X0A\", " <br/> ")

        ' The CR LF pair was replaced first, so a line break gives one break tag instead of two.
        ' Lone CR or LF escapes are handled here.
        str = Replace(str, "\X0D\", " <br/> ")

        str = Replace(str, "\X0A\", " <br/> ")

        ' A hex tab becomes a run of non-breaking spaces so the indent shows in the browser.
        str = Replace(str, "\X09\", "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp ")

        'HL7 V2.3
        'Field separator |					\F\ 
        'Component separator ^				\S\ 
        'Subcomponent separator &			\T\ 
        'Repetition separator ~				\R\ 
        'Escape character \					\E\

        str = Replace(str, "\F\", "|")

        str = Replace(str, "\S\", "^")
        str = Replace(str, "\T\", "&")
        str = Replace(str, "\R\", "~")
        ' The \.br\ formatting command becomes a break like the hex line endings.
        str = Replace(str, "\.br\", " <br/> ")


        Return str
    End Function
    ''' <summary>
    ''' Autocodes one stored report: histology from the parsed text, behavior from that histology
    ''' and from a sentence scan, and site from the filter-indexed text. It writes the codes into
    ''' the fixed-width abstract read by AbsrefID. The ByRef flags tell Import which codes were set,
    ''' and it saves the returned abstract only then. Only the first data row is processed.
    ''' </summary>
    Private Function AutocodeSiteHistologyandBehavior(ByVal AbsrefID As Integer, ByVal MsgID As Integer, ByVal ReportType As Integer, ByRef blnSiteCoded As Boolean, ByRef blnHistologyCoded As Boolean, ByRef blnBehaviorCoded As Boolean) As String
        Dim Abstract As String
        Dim Texts As String
        Dim Histcode As String
        Dim Behcode As String = ""
        Dim SiteCode As String = ""
        Dim i As Integer
        Dim Dt As DataTable
        Dim behreturnterm As String
        Dim prefhist() As String
        Dim bhspairs() As String
        Dim HistCodes As Object
        Dim histquestionablecode As String = ""
        Dim OBRID As Integer, OBXID As Integer
        Dim OBR3 As String
        Dim SF As Integer, ST As Integer, laststring As String
        Dim IDString As String
        Dim IDPairs() As String

        ' Type 1 reads the HL7 path texts. Their first row's PathID becomes OBXID for the
        ' indexed-text saves, and OBRID stays 0. An empty result throws, which Import's Catch
        ' turns into a rollback.
        If ReportType = 1 Then
            Dt = DataService.GetPathtexts(MsgID)
            OBXID = Dt.Rows(0)("PathID")
            MsgID = Dt.Rows(0)("MsgID")
        Else
            Dt = DataService.Getpipedpathdata(MsgID)
        End If

        For Each dr As DataRow In Dt.Rows
            ' These texts are joined in a different order from elsewhere: text diagnosis, final
            ' diagnosis, nature, clinical history, gross, micro, comment, supplemental.
            ' IsBrainSite reads the split parts by this order.
            Texts = IIf(IsDBNull(dr("PATHTEXTDIAGNOSIS")), "", dr("PATHTEXTDIAGNOSIS"))
            Texts = Texts & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHFINALDIAGNOSIS")), "", dr("PATHFINALDIAGNOSIS"))
            Texts = Texts & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHNATUREOFSPECIMEN")), "", dr("PATHNATUREOFSPECIMEN"))
            Texts = Texts & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHCLINICALHISTORY")), "", dr("PATHCLINICALHISTORY"))
            Texts = Texts & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHGROSSPATHOLOGY")), "", dr("PATHGROSSPATHOLOGY"))
            Texts = Texts & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHMICROPATHOLOGY")), "", dr("PATHMICROPATHOLOGY"))
            Texts = Texts & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHCOMMENTSECTION")), "", dr("PATHCOMMENTSECTION"))
            Texts = Texts & vbVerticalTab & " " & IIf(IsDBNull(dr("PathSupplReports")), "", dr("PathSupplReports"))


            ' Mode 2, 1 parses for histology terms. The result is saved and its term IDs and
            ' negated terms are passed to GetHistcodesEx.
            g_oNegEx.SearchText = Texts
            g_oNegEx.ParseTermsEx(2, 1)

            DataService.savehistologyindexedtext(OBXID, OBRID, g_oNegEx.SearchStringWithTermIDs, g_oNegEx.GetNegatedTerms)

            'Step 2 Autocode aggregate histology

            HistCodes = Split(GetHistcodesEx(MsgID, ReportType, g_oNegEx.SearchStringWithTermIDs, g_oNegEx.GetNegatedTerms), ":")

            ' The colon-separated histology codes are sorted before the preferred pair is chosen.
            HistCodes = SortHistcodes(HistCodes, True)

            If IsBrainSite(MsgID, Texts) Then
                For i = 0 To UBound(HistCodes)
                    ' Brain sites use a pair table keyed without the slash. Example: "9440/3"
                    ' becomes "94403" for the lookup, and the loop below turns the result back
                    ' into "9440/3".
                    HistCodes(i) = Replace(HistCodes(i), "/", "")
                Next

                prefhist = GetPreferredHistologies(HistCodes, "bb_histo_pairs")

                If prefhist Is Nothing Then
                    MsgBox("Error processing autocoding, record no: " & MsgID, MsgBoxStyle.Critical, "eMaRC Plus")

                End If
                For i = 0 To UBound(prefhist)
                    prefhist(i) = Mid(prefhist(i), 1, 4) & "/" & Mid(prefhist(i), 5)
                Next


            Else

                prefhist = GetPreferredHistologies(HistCodes, "general_histo_pairs")
            End If

            'Step 3 Autocode behavior

            Histcode = ""
            behreturnterm = ""

            ' Behavior is only coded when exactly one preferred histology remains and it is not
            ' empty. Otherwise behavior stays blank.
            If UBound(prefhist) = 0 Then
                If prefhist(0) <> "" Then
                    Histcode = prefhist(0)

                    ' A code of the form "hist/beh" gives a 4-digit histology and the first
                    ' character of the behavior part. Example: "8140/3" gives "8140" and "3". An
                    ' empty or space behavior defaults to "3".
                    If UBound(Split(Histcode, "/")) = 1 Then
                        histquestionablecode = Split(Histcode, "/")(0)
                        Behcode = Split(Histcode, "/")(1)
                        If Len(Behcode) > 0 Then
                            Behcode = Behcode.Substring(0, 1)
                        Else
                            Behcode = 3
                        End If
                        If Behcode.Substring(0, 1) = " " Then
                            Behcode = 3
                        End If
                    End If
                    Dim checks As String

                    ' The behavior scan only covers text diagnosis, final diagnosis, comment and
                    ' supplemental reports. Any code it returns replaces the one taken from the
                    ' histology pair.
                    checks = IIf(IsDBNull(dr("PATHTEXTDIAGNOSIS")), "", dr("PATHTEXTDIAGNOSIS"))
                    checks = checks & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHFINALDIAGNOSIS")), "", dr("PATHFINALDIAGNOSIS"))
                    checks = checks & vbVerticalTab & " " & IIf(IsDBNull(dr("PATHCOMMENTSECTION")), "", dr("PATHCOMMENTSECTION"))
                    checks = checks & vbVerticalTab & " " & IIf(IsDBNull(dr("PathSupplReports")), "", dr("PathSupplReports"))

                    behreturnterm = AutocodeBehavior(MsgID, ReportType, checks)
                    If behreturnterm <> "" Then
                        Behcode = behreturnterm
                    End If
                Else
                    Behcode = ""
                End If
            Else
                Behcode = ""

            End If
            ' For the two listed OBR-4.1 codes, terms of the chosen histology preceded by
            ' "suspicious " change behavior to "1".
            OBR3 = g_objHL7Parser.GetDataElementValue("OBR.4.1", 1, 1, 1, "", "")
            If OBR3 = "33716-2" Or OBR3 = "33717-0" Then
                IDString = g_oNegEx.SearchStringWithTermIDs
                ' Terms in the ID text are wrapped in Chr(2) and Chr(3). The text after the last
                ' colon between them is the term ID passed to GetHistologyByID.
                ST = IDString.IndexOf(Chr(2))

                While ST >= 0
                    SF = IDString.IndexOf(Chr(3), ST)
                    If SF >= 0 Then
                        laststring = IDString.Substring(ST + 1, SF - ST - 1)
                        laststring = laststring.Substring(laststring.IndexOf(":") + 1)
                        If DataService.GetHistologyByID(laststring).Substring(0, 4) = histquestionablecode Then
                            laststring = IDString.Substring(0, ST)
                            ' The text is cut at the marker, so the search for "suspicious "
                            ' covers the 20 characters before the term (fewer near the start).
                            ' A match sets behavior "1"; else the next marker is looked at.
                            If laststring.IndexOf("suspicious ", Math.Max(ST - 20, 0), StringComparison.OrdinalIgnoreCase) >= 0 Then
                                Behcode = "1"
                                Exit While
                            End If

                        End If


                    End If
                    ST = IDString.IndexOf(Chr(2), SF + 1)
                End While

            End If

            ' The histology is taken again from the single preferred pair, so the lymph-node check
            ' below uses it even when the behavior branch did not set it.
            SiteCode = ""
            If UBound(prefhist) = 0 Then
                If prefhist(0) <> "" Then
                    Histcode = prefhist(0)
                    histquestionablecode = Split(Histcode, "/")(0)

                End If
            End If

            ' The site search runs in mode 3, 1 over the stored filter-indexed text, not over the
            ' joined sections. Its result is saved for OBXID and OBRID.
            g_oNegEx.SearchText = DataService.getfilterindexedtext(OBXID, OBRID)
            g_oNegEx.ParseTermsEx(3, 1)
            DataService.savesiteindexedtext(OBXID, OBRID, g_oNegEx.SearchStringWithTermIDs, g_oNegEx.GetNegatedTerms)

            IDPairs = GetSitecodesEx(MsgID, ReportType, g_oNegEx.SearchStringWithTermIDs, g_oNegEx.GetNegatedTerms).Split(":"c)
            ' Exactly two parts means one site. Its first four characters are used if it has at
            ' least four. With more parts the preferred-site lookup must return exactly two
            ' elements, and its first one is used.
            If UBound(IDPairs) = 1 Then

                If Len(IDPairs(1)) >= 4 Then
                    SiteCode = Mid(IDPairs(1), 1, 4)
                End If
            ElseIf UBound(IDPairs) > 0 Then
                bhspairs = GetPreferredSites(IDPairs, "sitepairs")
                If UBound(bhspairs) = 1 Then
                    SiteCode = bhspairs(0)
                End If
            Else
                SiteCode = ""
            End If

            'Lymph node sites are not accepted for histologies below 9590
            If SiteCode >= "C770" And SiteCode <= "C779" And histquestionablecode < "9590" Then
                ' Plain string comparison: site "C771" with histology "8140" is cleared, while
                ' "9680" keeps it. An empty histology also compares below "9590", so the site is
                ' cleared.
                SiteCode = ""

            End If

            Dim absDT As DataTable
            ' The abstract must already exist, since Import creates it with AddAbstract. A missing
            ' one throws inside Import's Try.
            absDT = DataService.getabstract(AbsrefID)
            If absDT.Rows.Count > 0 Then
                Abstract = absDT.Rows(0)("abstract")
            Else
                Throw New Exception("Error getting abstract for abstract reference id = " & AbsrefID)
            End If

            If SiteCode <> "" Then
                ' Fixed positions in the abstract, counting from 1: site 291 to 294, histology 301
                ' to 304, behavior 305. The Mid statement overwrites in place and keeps the
                ' length.
                Mid(Abstract, 291, 4) = SiteCode
                blnSiteCoded = True

            End If
            If Behcode <> "" Then
                Mid(Abstract, 305, 1) = Behcode
                blnBehaviorCoded = True

            End If
            If histquestionablecode <> "" Then
                Mid(Abstract, 301, 4) = histquestionablecode
                blnHistologyCoded = True
            End If


            AutocodeSiteHistologyandBehavior = Abstract
            ' Only the first row is coded, and its abstract is returned. With no rows the function
            ' returns Nothing and no flags are set.
            Exit For

        Next
    End Function
    ''' <summary>
    ''' Returns the behavior code for the text, checked one sentence at a time. Any sentence scoring
    ''' "3" makes the result "3"; otherwise the result is the largest code by string comparison, or
    ''' "" if none is found.
    ''' </summary>
    Public Function AutocodeBehavior(ByVal MsgID As Integer, ByVal reporttype As Integer, ByVal Texts As String) As String
        Dim behsearchterm As String, bheaviorOn As Boolean
        Dim lines() As String
        Dim searchstrings() As String
        Dim i As Integer, j As Integer
        Dim maxreturncode As String
        Dim returncode As String
        ' The text is cut at CRLF and each line gets its CRLF back. The line is then cut at ". ",
        ' and every part except the last gets its ". " back, so each piece keeps its original
        ' ending.
        lines = Split(Texts, vbCrLf)
        maxreturncode = ""
        returncode = ""
        For j = 0 To UBound(lines)
            lines(j) = lines(j) & vbCrLf

            searchstrings = Split(lines(j), ". ")
            For i = 0 To UBound(searchstrings)
                If i < UBound(searchstrings) Then
                    behsearchterm = searchstrings(i) & ". "
                Else
                    behsearchterm = searchstrings(i)
                End If
                returncode = g_oNegEx.GetBehaviorCode(behsearchterm)

                If returncode = "3" Then
                    bheaviorOn = True
                End If
                ' String comparison works for single-digit codes. Example: "1" then "2" gives "2";
                ' "2", "6" and "3" give "3" because of the override below.
                If returncode > maxreturncode Then
                    maxreturncode = returncode
                End If
            Next
        Next
        If bheaviorOn Then maxreturncode = "3"

        Return maxreturncode

    End Function

    ''' <summary>
    ''' Sends the import success or failure notice when the "Notify" option is set, using the admin,
    ''' sender and server options. The success body reads the first batch-info row of ImportID.
    ''' </summary>
    Private Sub SendEmail(ByVal Success As Boolean, ByVal ImportID As Integer, Optional ByVal msg As String = "")

        ' The option "Notify" turns the e-mail after an import on or off.
        ' The option "smtpserver" holds the name of the smtp server.

        If GetOption("Notify") = "" Then Exit Sub
        ' A non-empty Notify value is used as a Boolean; False ends here without sending.
        If GetOption("Notify") Then
        Else
            Exit Sub
        End If
        Dim msgmail As RPMail
        msgmail = New RPMail
        msgmail.Receipents = GetOption("adminemail")
        msgmail.Server = GetOption("smtpserver")
        msgmail.Sender = GetOption("systememail")
        Dim dt As DataTable
        ' The success notice lists file, lab, message count and time from the import log written
        ' before commit.
        If Success Then
            msgmail.Subject = "eMaRC Plus - Import Success"
            dt = DataService.getbatchinfo(ImportID)
            msgmail.Body = "The following import was successful" & vbCrLf
            msgmail.Body = msgmail.Body & "Import ID: " & ImportID & vbCrLf
            msgmail.Body = msgmail.Body & "File name:" & dt.Rows(0)("Filename") & vbCrLf
            msgmail.Body = msgmail.Body & "Lab: " & dt.Rows(0)("Labname") & vbCrLf
            msgmail.Body = msgmail.Body & "Total records: " & dt.Rows(0)("MessageCount") & vbCrLf
            msgmail.Body = msgmail.Body & "Import date and time: " & dt.Rows(0)("ImportDateTime")


        Else
            ' The failure notice carries the import ID and the caller's text.
            msgmail.Subject = "eMaRC Plus - Import Failed"
            Dim dt2 As DataTable
            dt2 = DataService.getbatchinfo(ImportID)

            msgmail.Body = "The following import failed " & vbCrLf
            msgmail.Body = msgmail.Body & "Import ID: " & ImportID & vbCrLf

            msgmail.Body = msgmail.Body + msg

        End If
        msgmail.Send()
    End Sub

    'Determines if the site is a brain site to enforce different autocoding rules
    Public Function IsBrainSite(ByVal MsgID As Integer, ByVal Texts As String) As Boolean
        ' Checks the sections enabled by AutocodeTextSection in text order and returns True on the
        ' first brain-site match. Only the first six parts are checked, so the comment and
        ' supplemental sections never count. With no match the function returns False.
        Dim paraText() As String
        paraText = Split(Texts, Chr(11))
        If AutocodeTextSection("PATHTEXTDIAGNOSIS") Then
            If g_oNegEx.BrainSitesExist(paraText(0)) Then Return True
        End If
        If AutocodeTextSection("PATHFINALDIAGNOSIS") Then
            If g_oNegEx.BrainSitesExist(paraText(1)) Then Return True
        End If
        If AutocodeTextSection("PATHNATUREOFSPECIMEN") Then
            If g_oNegEx.BrainSitesExist(paraText(2)) Then Return True
        End If
        If AutocodeTextSection("PATHCLINICALHISTORY") Then
            If g_oNegEx.BrainSitesExist(paraText(3)) Then Return True
        End If
        If AutocodeTextSection("PATHGROSSPATHOLOGY") Then
            If g_oNegEx.BrainSitesExist(paraText(4)) Then Return True
        End If
        If AutocodeTextSection("PATHMICROPATHOLOGY") Then
            If g_oNegEx.BrainSitesExist(paraText(5)) Then Return True
        End If
    End Function

    'Selects the text fields used for autocoding and excludes any unwanted text fields from the config option "Texts_for_Autocode"
    'For example, the comment section can be left out of autocoding for some registries
    Private Function AutocodeTextSection(ByVal Section As String) As Boolean
        Dim i As Integer
        Dim texts_for_autocode As String
        texts_for_autocode = GetOption("texts_for_autocode")

        Dim AutocodeSec As Object
        ' The option is read again on every call. Names are compared without case. Example:
        ' "PathFinalDiagnosis;PathTextDiagnosis" enables "PATHFINALDIAGNOSIS". An empty option
        ' matches nothing.
        AutocodeSec = Split(texts_for_autocode, ";")
        For i = 0 To UBound(AutocodeSec)
            If UCase(Section) = UCase(AutocodeSec(i)) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Loads the six segment map tables used by WriteRecord from g_objHL7Parser, and the
    ''' dictionary. Import calls it when the map for a batch's first message is chosen.
    ''' </summary>
    Public Sub Loadmaptables()
        datamap_pid = g_objHL7Parser.GetMapTable("PID")
        datamap_msh = g_objHL7Parser.GetMapTable("MSH")
        datamap_pv1 = g_objHL7Parser.GetMapTable("PV1")
        datamap_orc = g_objHL7Parser.GetMapTable("ORC")
        datamap_obr = g_objHL7Parser.GetMapTable("OBR")
        datamap_obx = g_objHL7Parser.GetMapTable("OBX")
        g_Dictionary = DataService.GetNAACCRDictionary
    End Sub

End Module
