' Finds histology, site, behavior and other database-listed terms in free text, wraps each hit in
' control-character markers, and records which hits fall inside a word window around a negation
' phrase. Initialize must run first: it loads the term tables through a late-bound data manager
' picked by the configured database type and sets up RTF styling. ParseTermsEx splits SearchText
' into lines and ". " fragments, can mark nonreportable site-histology combinations, marks search
' terms, then marks post- and pre-negation phrases per sentence and collects negated hit indexes
' into strNegatedTerms. GetRTFString and GetHTMLString turn the marked strings into colored
' output, using that index list to choose colors. Marker pairs are Chr(2)/Chr(3) for search terms,
' Chr(15)/Chr(16) for site terms, Chr(4)/Chr(5) and Chr(6)/Chr(7) for pre- and post-negation
' phrases, Chr(12)/Chr(14) for nonreportable combinations and Chr(17)/Chr(18) for behavior terms.
Imports System.Text.RegularExpressions
Public Class NegEx
    ''' <summary>
    ''' Term tables read row by row by the marking and lookup methods; most are filled by Initialize
    ''' from the data manager, and each method expects its own columns (SearchTerm, Term, ID, site,
    ''' histology or code) to exist in the table it reads.
    ''' </summary>
    Private dtPreNegation As New DataTable
    Private dtSiteNegation As New DataTable
    Private dtPostNegation As New DataTable
    Private dtPseudoNegation As New DataTable
    Private dtFilterTerms As New DataTable
    Private dtHistologyTerms As New DataTable
    Private dtSiteTerms As New DataTable
    Private dtReportableTerms As New DataTable
    Private dtNonreportablecombinations As New DataTable
    Private dtNonReportables As New DataTable
    Private dtBrainSites As New DataTable
    Private dtBehavior As New DataTable

    ''' <summary>
    ''' Text returned by ParseTermsEx: search-term markers of the form Chr(2) &amp; index &amp; ":"
    ''' &amp; ID &amp; Chr(3) (Chr(15)/Chr(16) for sites), and for ParseType 1 and 2 each Chr(11)
    ''' preceded by vbCrLf.
    ''' </summary>
    Private strIndexedString As String
    ''' <summary>
    ''' Per-sentence IndexSearchString results joined together, where each marker holds
    ''' index:description instead of index:ID; GetRTFString renders this string.
    ''' </summary>
    Private strIndexedSearchString As String
    Private strSearchText As String
    ''' <summary>
    ''' Negated hits, each entry written as Chr(1) &amp; index &amp; ":" &amp; ID, so a non-empty
    ''' list starts with Chr(1) and splitting it on Chr(1) gives an empty first element.
    ''' </summary>
    Private strNegatedTerms As String
    Private strNonreportablecombinations As String

    Private test As New RTF
    Private para As New RTFParagraph
    Private para2 As New RTFParagraph

    ''' <summary>
    ''' Running number given to each search-term hit; it is the part before the colon in every
    ''' marker and in strNegatedTerms, and ParseTermsEx and Reset set it back to 0, so the first hit
    ''' of a parse is 1.
    ''' </summary>
    Private SearchTermIndex As Integer
    Private TotalTermsFound As Integer
    Private TotalNegatedTerms As Integer

    ''' <summary>
    ''' Word windows for the pre- and post-negation scans, held as Int16 and set to 7 by Initialize.
    ''' </summary>
    Dim _PreNegDistance As Int16
    Dim _PostNegDistance As Int16

    ''' <summary>
    ''' Passed to FindString by MarkSearchTerms and MarkBehavior; when True, matching goes through
    ''' globals.FindStr with punctuation stripped from the term.
    ''' </summary>
    Dim m_ignorepunctuation As Boolean

    Dim m_blnBehaviorCoded As Boolean
    Private TotalNonreportables As Integer

    ''' <summary>
    ''' Late-bound data manager created in Initialize; every table load and description lookup is an
    ''' untyped call on it, so a missing member only shows up at run time.
    ''' </summary>
    Dim db As Object
    Private dtNonreportableSites As DataTable
    Private dtNonreportableHistologies As DataTable
    ''' <summary>
    ''' When True, ParseTermsEx with ParseType 1 tests each fragment for nonreportable
    ''' site-histology combinations before search terms are marked.
    ''' </summary>
    Public MakeMelanomaSkinNonreportable As Boolean = True

    Public Sub Initialize(ByVal ConfigFile As String)

        ' Logging goes to a fixed path, and configoption has to be initialized here before
        ' GetOption is read below.
        Logger.Setfile("c:\test.log")
        configoption.Initialize(ConfigFile)

        Dim dbAsm As Reflection.Assembly
        ' Picks the data-service assembly from the dbtype option, compared upper-cased; the
        ' MSSQLSERVER and MSACCESS options both load dataservice_oledb.
        Select Case UCase(configoption.GetOption("dbtype"))
            Case "SYBASEANYWHERE"
                dbAsm = Reflection.Assembly.Load("dataservice_sybase")
            Case "MSSQLSERVER"
                dbAsm = Reflection.Assembly.Load("dataservice_oledb")
            Case "MSACCESS"
                dbAsm = Reflection.Assembly.Load("dataservice_oledb")
            Case "ORACLE"
                dbAsm = Reflection.Assembly.Load("dataservice_oracle")
            ' An unrecognized type shows a message and returns early, leaving db as Nothing; any
            ' later call that reaches db, or the two nonreportable tables that start as Nothing,
            ' then raises an exception.
            Case Else
                MsgBox("Database type could not be recognized. Valid database types are SybaseAnywhere, MSSqlServer, and MSAccess. Exiting application.")
                Exit Sub

        End Select


        ' The loaded assembly must expose dataservice.DataManager; the search-terms table name is
        ' set on it before any term table is fetched.
        db = Activator.CreateInstance(dbAsm.GetType("dataservice.DataManager"))
        db.SetSearchTermsTable("Search_Terms_Combined")
        dtFilterTerms = db.GetfilterTermsEx
        dtHistologyTerms = db.gethistologytermsEx
        dtSiteTerms = db.getSiteTermsEx
        dtPreNegation = db.GetPreNegationTerms
        dtSiteNegation = db.GetSiteNegationTerms
        dtPostNegation = db.GetPostNegationTerms

        dtNonReportables = db.GetNonreportables
        dtBrainSites = db.getbrainsites
        dtBehavior = db.GetBehaviorTerms
        dtReportableTerms = db.GetReportableTermsEx
        dtNonreportableSites = db.getnonreportablesites
        dtNonreportableHistologies = db.getnonreportablehistologies

        ' Both negation windows start at seven words; GetWords shows how a window is cut.
        _PreNegDistance = 7
        _PostNegDistance = 7

        ' Paragraph settings handed to StartParagraph in GetRTFString.
        para.Justification = rtfJustify.Left
        para.LIndent = 400
        para.RIndent = 200
        para.FirstLineIndent = 0

        ' Registers the fonts and named colors that GetRTFString refers to by name, such as
        ' "Georgia", "Blue" and "Red".
        test.AddFont("Georgia")
        test.AddFont("Arial")
        test.AddColor("Red", "\red255\green0\blue0")
        test.AddColor("Green", "\red0\green255\blue0")
        test.AddColor("Blue", "\red0\green0\blue255")
    End Sub

    Public Sub Reset()
        ' Clears per-parse text and counters; TotalNonreportables is not cleared here, so it keeps
        ' adding up across parses.
        strIndexedString = ""
        strIndexedSearchString = ""
        strSearchText = ""
        strNegatedTerms = ""
        strNonreportablecombinations = ""
        TotalTermsFound = 0
        TotalNegatedTerms = 0
        SearchTermIndex = 0
    End Sub

    Public Sub ReloadTermsTable()
        ' Refreshes only the filter and histology tables, and the histology table now comes from
        ' getautocodetermsEx rather than the gethistologytermsEx call used in Initialize.
        dtFilterTerms = db.GetfilterTermsEx
        dtHistologyTerms = db.getautocodetermsEx
    End Sub
    Public Property SearchText() As String
        Get
            Return strSearchText
        End Get
        Set(ByVal Value As String)
            ' Input for ParseTermsEx; with ReportType 1 it must hold at least three Chr(11)
            ' separators, because the fourth section is read.
            strSearchText = Value
        End Set
    End Property
    Public ReadOnly Property IndexedSearchString() As String
        Get
            Return strIndexedSearchString
        End Get
    End Property
    Public ReadOnly Property SearchStringWithTermIDs() As String
        Get
            Return strIndexedString
        End Get
    End Property

    Public Property IgnorePunctuation() As Boolean
        Get
            Return m_ignorepunctuation
        End Get
        Set(ByVal Value As Boolean)
            m_ignorepunctuation = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs the whole pipeline on SearchText and returns strIndexedString. ParseType 1 marks
    ''' reportable terms, 2 histology terms and 3 site terms; only 1 and 2 go on to the negation
    ''' scan, whose results are read afterwards through GetNegatedTerms, NegatedTermsCount and
    ''' IndexedSearchString.
    ''' </summary>
    Public Function ParseTermsEx(ByVal ParseType As Integer, Optional ByVal ReportType As Integer = 1) As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim pos As Integer
        Dim endPos As Integer
        Dim termIndex As Integer


        Dim arrLines As String()
        Dim NumLines As Integer
        Dim Str As String
        Dim results As String = ""
        Dim ResultsAfterPreneg As String = ""
        Dim currentIndex As String
        Dim strtemp As String
        Dim strResults As String = ""
        Dim NormalizedText As String
        Dim strLine As String
        ' Normalize the text, expand abbreviations, etc
        SearchTermIndex = 0
        strIndexedString = ""
        strIndexedSearchString = ""
        strNegatedTerms = ""
        NormalizedText = NormalizeText(strSearchText)
        Dim part1 As String
        Dim part2 As String
        Dim part3 As String
        Dim part4 As String
        Dim Always As Boolean

        ' With ReportType 1 the text is treated as Chr(11)-separated sections; sections 0, 1 and 3
        ' become site text for the nonreportable checks, and fewer than four sections throws
        ' IndexOutOfRangeException.
        If ReportType = 1 Then

            part4 = strSearchText.Split(vbVerticalTab)(3)
            part1 = strSearchText.Split(vbVerticalTab)(0)
            part3 = strSearchText.Split(vbVerticalTab)(1)

        End If
        Dim ParsedText As String = ""
        strResults = ""
        ' First pass: split into lines and then on ". ", putting back the vbCrLf and ". " each
        ' split removed; every line including the last gets a vbCrLf, so "A" & vbCrLf & "B" comes
        ' back with a trailing vbCrLf.
        arrLines = Split(strSearchText, vbCrLf)
        For i = 0 To UBound(arrLines)
            arrLines(i) = arrLines(i) & vbCrLf
            Dim arrsentences1 = Split(arrLines(i), ". ")
            For k = 0 To UBound(arrsentences1)
                If k < UBound(arrsentences1) Then
                    NormalizedText = arrsentences1(k) & ". "
                Else
                    NormalizedText = arrsentences1(k)
                End If


                ' Fragments of ten characters or less are not tested. The checks run with no site
                ' text, then sections 3, 0 and 1; the first that reports a combination marks the
                ' fragment and adds one to TotalNonreportables, so a fragment counts once at most.
                ' When ReportType is not 1 the part variables are Nothing, which VB treats as
                ' equal to "", so those calls repeat the no-site test.
                If ParseType = 1 AndAlso MakeMelanomaSkinNonreportable AndAlso NormalizedText.Length > 10 Then
                    ' If the combined terms are not in the same site section, in can still be nonreportable
                    'check with no sectionname i.e. combine with filter terms
                    If IsNonReportableCombination(NormalizedText) Then
                        'mark and increment counter
                        TotalNonreportables += 1
                        ' MarkNonReportableCombination hands back the fragment with a leading
                        ' space added, so each marked fragment grows by one character in
                        ' strResults.
                        NormalizedText = MarkNonReportableCombination(NormalizedText)

                    Else
                        'if not a combination with no sitename, check with name found in each section

                        If IsNonReportableCombination(NormalizedText, part4) Then
                            NormalizedText = MarkNonReportableCombination(NormalizedText, part4)
                            TotalNonreportables += 1
                        Else

                            If IsNonReportableCombination(NormalizedText, part1) Then
                                NormalizedText = MarkNonReportableCombination(NormalizedText, part1)
                                TotalNonreportables += 1
                            Else
                                If IsNonReportableCombination(NormalizedText, part3) Then
                                    NormalizedText = MarkNonReportableCombination(NormalizedText, part3)
                                    TotalNonreportables += 1
                                End If
                            End If
                        End If

                    End If
                End If
                strResults = strResults & NormalizedText


            Next k
        Next i


        ' Second pass: marks search terms in the whole rebuilt text using the table for the chosen
        ' ParseType; any other ParseType leaves ParsedText empty.
        If ParseType = 1 Then
            ParsedText = MarkSearchTerms(strResults, dtReportableTerms, 1)
        ElseIf ParseType = 2 Then
            ParsedText = MarkSearchTerms(strResults, dtHistologyTerms, 2)
        ElseIf ParseType = 3 Then
            ParsedText = MarkSearchTerms(strResults, dtSiteTerms, 3)
            ' Site parsing returns from inside this branch with the Chr(15)/Chr(16)-marked text.
            strIndexedString = ParsedText


            'Parse for NegationTerms
            arrLines = Split(ParsedText, vbCrLf)
            strIndexedString = ParsedText
            strIndexedSearchString = ""
            For i = 0 To UBound(arrLines)
                arrLines(i) = arrLines(i) & vbCrLf
                Dim arrsentences1 = Split(arrLines(i), ". ")
                For k = 0 To UBound(arrsentences1)
                    If k < UBound(arrsentences1) Then
                        NormalizedText = arrsentences1(k) & ". "
                    Else
                        NormalizedText = arrsentences1(k)
                    End If


                    ResultsAfterPreneg = MarkNegationPhraseForSites(NormalizedText)
                    Dim arrTemp As Object = Split(ResultsAfterPreneg, Chr(4))
                    strtemp = ""

                Next k

            Next i
            Return strIndexedString
        End If


        'Change "Chr(11)" to "vbCrLf & Chr(11) to facilitate parahgraph marking pX<=>X
        ParsedText = Replace(ParsedText, Chr(11), vbCrLf & Chr(11))
        ' Each Chr(11) section now begins its own line, so the fragment split below never joins
        ' text from two sections.
        arrLines = Split(ParsedText, vbCrLf)
        ' The return value is fixed here, before the negation scan, so it carries search-term
        ' markers but none of the negation markers.
        strIndexedString = ParsedText
        strIndexedSearchString = ""


        For i = 0 To UBound(arrLines)
            'is a hack add the carriage return so when we parse for sentences, we do not accidently reatin one section carriage return to the 
            'next when splitting on ". ". we will remove it later
            arrLines(i) = arrLines(i) & vbCrLf
            Dim arrsentences = Split(arrLines(i), ". ")
            For k = 0 To UBound(arrsentences)
                ' A fragment that failed IsSentence stays in NormalizedText and the next fragment
                ' is appended to it, even across a line break, so a split after an initial such as
                ' "J. " is undone before scanning.
                If Always Then
                    If k < UBound(arrsentences) Then
                        NormalizedText = NormalizedText & arrsentences(k) & ". "
                    Else
                        NormalizedText = NormalizedText & arrsentences(k)
                    End If
                    Always = False
                ElseIf k < UBound(arrsentences) Then
                    NormalizedText = arrsentences(k) & ". "
                Else
                    NormalizedText = arrsentences(k)
                End If

                ' Fragments judged not to end a sentence skip all negation work and are carried
                ' into the next fragment.
                If IsSentence(NormalizedText) = False Then
                    Always = True
                    GoTo nextprenegationtext

                End If

                ' Post-negation phrases are marked first, so a phrase that is also a pre-negation
                ' term is already a Chr(6) marker and is not matched again.
                ResultsAfterPreneg = MarkPostNegationPhrases(NormalizedText)
                ResultsAfterPreneg = MarkPreNegationPhrases(ResultsAfterPreneg)
                ' VB evaluates the left operand first, so the text gathered so far is read before
                ' IndexSearchString overwrites strIndexedSearchString with this sentence alone,
                ' and the assignment stores both.
                strIndexedSearchString = strIndexedSearchString & IndexSearchString(NormalizedText, ParseType)
                ' Splitting on Chr(4) gives the text after each pre-negation phrase; splitting on
                ' Chr(6) gives the text before each post-negation phrase.
                Dim ArrTemp As Object = Split(ResultsAfterPreneg, Chr(4))
                Dim arrresults As Object = Split(ResultsAfterPreneg, Chr(6))

                'Parse for PostNegationTerms
                For j = 1 To UBound(arrresults)
                    ' Element j - 1 is the text leading up to the j-th post-negation phrase; the
                    ' element after the last phrase is not scanned here.
                    results = arrresults(j - 1)
                    ' GetWords direction 2 keeps text from the (distance + 1)-th space counted
                    ' back from the end; the extra one covers the space just before the phrase, so
                    ' with PostnegDistance 1 the segment "large tumor " is cut to " tumor ".
                    If PostnegDistance > 0 Then
                        results = GetWords(results, PostnegDistance + 1, 2)
                    End If

                    ' Each marker is Chr(2) & index & ":" & ID & Chr(3); the index goes into
                    ' termIndex and the ID is copied after it, so a hit adds for example Chr(1) &
                    ' "4:123" to strNegatedTerms.
                    pos = results.IndexOf(Chr(2))

                    Do While pos >= 0
                        termIndex = results.Substring(pos + 1, results.IndexOf(":", pos) - pos - 1)
                        pos = results.IndexOf(":", pos)
                        endPos = results.IndexOf(Chr(3), pos)
                        strNegatedTerms = strNegatedTerms & Chr(1) & termIndex & ":" & results.Substring(pos + 1, endPos - pos - 1)

                        ' A term inside both a post- and a pre-negation window is recorded and
                        ' counted twice.
                        TotalNegatedTerms += 1
                        pos = results.IndexOf(Chr(2), endPos)
                    Loop

                Next j

                'Parse for PreNegationTerms

                For j = 1 To UBound(ArrTemp)
                    ' Element j starts with the ID and Chr(5) left by the j-th pre-negation phrase
                    ' and runs to the next phrase; element 0, before any phrase, is skipped.
                    results = ArrTemp(j)
                    If results.IndexOf(Chr(2)) <> -1 Then
                        ' GetWords direction 1 keeps the first distance + 1 words, and the first
                        ' of them is the ID & Chr(5) token, so a distance of 7 keeps seven words
                        ' of text after the phrase.
                        If PrenegDistance > 0 Then
                            results = GetWords(results, PrenegDistance + 1, 1)
                        End If

                        pos = results.IndexOf(Chr(2))

                        Do While pos >= 0
                            termIndex = results.Substring(pos + 1, results.IndexOf(":", pos) - pos - 1)
                            pos = results.IndexOf(":", pos)
                            endPos = results.IndexOf(Chr(3), pos)
                            strNegatedTerms = strNegatedTerms & Chr(1) & termIndex & ":" & results.Substring(pos + 1, endPos - pos - 1)
                            pos = results.IndexOf(Chr(2), endPos)
                            TotalNegatedTerms += 1
                        Loop
                    End If
                Next j

nextprenegationtext:
            Next k

        Next i

        Return strIndexedString

    End Function

    ''' <summary>
    ''' Marks every accepted occurrence of each table term in Line and returns the marked text; Type
    ''' 3 uses Chr(15)/Chr(16), any other Type Chr(2)/Chr(3). Each hit takes the next
    ''' SearchTermIndex and adds one to TotalTermsFound.
    ''' </summary>
    Private Function MarkSearchTerms(ByVal Line As String, ByVal dtSearchTable As DataTable, ByVal Type As Integer) As String
        Dim Text As String = Line
        Dim i As Integer = 0
        Dim row As DataRow
        Dim blnFirstCharFound As Boolean = False
        Dim Search_Term_ID As String
        Dim NewText As String
        Dim FoundString As String = Line
        Dim srBuffer As String = ""
        Dim m As Integer
        Dim TextBefore As String
        Dim SearchTerm As String


        ' Each " <br/>" becomes one Chr(31), so a break is a single character while matching; it
        ' is put back before returning, and FindString applies the same mapping to its own copy.
        Text = Text.Replace(" <br/>", Chr(31))
        ' Collapses runs of spaces: each pass halves them, so four spaces become two and then one,
        ' and the loop ends when no double space is left.
        m = Text.IndexOf(Space(2))
        Do While m >= 0
            If Strings.Asc(Text.Substring(m, 1)) = 32 And Strings.Asc(Text.Substring(m + 1, 1)) = 32 Then
                Text = Text.Replace(Space(2), Space(1))
                m = Text.IndexOf(Space(2))
            Else
                m = Text.IndexOf(Space(2), m + 1)
            End If
        Loop

        ' Rows are applied in table order to text already marked by earlier rows, so a term marked
        ' earlier can hide part of a longer term that comes later.
        For Each row In dtSearchTable.rows
            blnFirstCharFound = True

            SearchTerm = Trim(CStr(row("SearchTerm")))
            If SearchTerm <> "" Then
                m = 1
                Do
                    ' FindString returns a 0-based index or -1; m is then made 1-based for the Mid
                    ' calls, and after a hit the next search resumes at that position, where the
                    ' marker now sits.
                    m = FindString(m, Text, SearchTerm, srBuffer, m_ignorepunctuation)
                    If m = -1 Then Exit Do
                    ' A hit inside or right after a URL ends the search for this term, later
                    ' occurrences included.
                    If IsURL(Text, m) Then Exit Do
                    m = m + 1


                    'OK so far, but if terms is less than 6 characters check if the entire word matches
                    If Len(SearchTerm) < 6 Then
                        'look back and ahead 

                        If m > 1 Then
                            ' Terms under six characters need a word delimiter on both sides; on a
                            ' failed check the search restarts one character further on, so "no"
                            ' inside "nose" is rejected because "s" follows.
                            If Not IsWordDelimiter(Mid(Text, m - 1, 1)) Then
                                blnFirstCharFound = False
                                If m = Len(Text) Then Exit Do
                                m += 1
                                GoTo NextMatch
                            End If
                        End If

                        ' The character after the hit is read at m + Len(SearchTerm), which
                        ' assumes the matched text has the term's length; past the end of Text,
                        ' Mid returns "".
                        If m < Len(Text) Then
                            If Not IsWordDelimiter(Mid(Text, m + Len(SearchTerm), 1)) Then
                                blnFirstCharFound = False

                                If m = Len(Text) Then Exit Do
                                m += 1
                                GoTo NextMatch
                            End If
                        End If
                    End If


                    SearchTermIndex = SearchTermIndex + 1
                    TotalTermsFound = TotalTermsFound + 1

                    Search_Term_ID = CStr(row("ID"))

                    Try

                        'find the term associated with this search term.

                        'replace the first character with the term ID

                        If Type = 3 Then
                            ' Site hits get Chr(15)/Chr(16) so GetHTMLString can tell them apart
                            ' from the Chr(2) markers.
                            If m > 1 Then
                                Text = Mid(Text, 1, m - 2) + Replace(Text, srBuffer, Chr(15) + CStr(SearchTermIndex) + ":" & row("ID") & Chr(16), m - 1, 1, CompareMethod.Text)
                            Else
                                Text = Replace(Text, srBuffer, Chr(15) + CStr(SearchTermIndex) + ":" & row("ID") & Chr(16), 1, 1, CompareMethod.Text)
                            End If
                        Else

                            ' VB Replace with a start position returns only the text from there
                            ' on, so the head is re-prepended with Mid. Example: "no tumor" with a
                            ' hit at m = 4: Mid gives "no", and Replace from position 3 turns "
                            ' tumor" into " " & Chr(2) & "1:ID" & Chr(3).
                            If m > 1 Then
                                Text = Mid(Text, 1, m - 2) + Replace(Text, srBuffer, Chr(2) + CStr(SearchTermIndex) + ":" & row("ID") & Chr(3), m - 1, 1, CompareMethod.Text)
                            Else
                                Text = Replace(Text, srBuffer, Chr(2) + CStr(SearchTermIndex) + ":" & row("ID") & Chr(3), 1, 1, CompareMethod.Text)
                            End If
                        End If

                    Catch ex As Exception
                        ' A failed replacement is reported in a message box and the search goes
                        ' on; the hit has already been counted.
                        MsgBox(ex.Message)

                    End Try

NextMatch:
                Loop
            End If
        Next

        ' Puts the line-break tags back before returning.
        MarkSearchTerms = Text.Replace(Chr(31), " <br/>")

    End Function


    ''' <summary>
    ''' Marks behavior terms and their spacing variants with Chr(17)/Chr(18), hands the marked text
    ''' back through MarkedText and returns the highest code seen, 3 whenever a matched row has code
    ''' 3, and 0 when nothing matched. The dtBehavior parameter hides the field of the same name, so
    ''' the caller's table is the one searched.
    ''' </summary>
    Public Function MarkBehavior(ByVal Text As String, ByVal dtBehavior As DataTable, ByRef MarkedText As String) As Integer
        Dim TextString As String = Text
        Dim i As Integer = 0
        Dim row As DataRow
        Dim blnFirstCharFound As Boolean = False
        Dim Search_Term_ID As String
        Dim FoundString As String = Text
        Dim srBuffer As String = ""
        Dim m As Integer
        Dim SearchTerm As String
        Dim MaxCode As String = ""


        Dim searchtermarray As String()
        Dim variationIndex As Integer
        m = TextString.IndexOf(Space(2))
        Do While m >= 0
            If Strings.Asc(TextString.Substring(m, 1)) = 32 And Strings.Asc(TextString.Substring(m + 1, 1)) = 32 Then
                TextString = TextString.Replace(Space(2), Space(1))
                m = TextString.IndexOf(Space(2))
            Else
                m = TextString.IndexOf(Space(2), m + 1)
            End If
        Loop
        Dim HasBehaviorTerms As Boolean = False
        For Each row In dtBehavior.rows
            blnFirstCharFound = True

            SearchTerm = Trim(CStr(row("SearchTerm")))
            ' Each row is tried under every form GetVariations returns, so a multiword term also
            ' matches with one gap closed up or with " <br/> " between its words.
            searchtermarray = GetVariations(SearchTerm)

            For variationIndex = 0 To searchtermarray.Length - 1

                SearchTerm = searchtermarray(variationIndex)
                m = 1
                Do
                    ' Unlike MarkSearchTerms there is no URL check and SearchTermIndex is not
                    ' advanced, so every behavior marker carries the current index.
                    m = FindString(m, TextString, SearchTerm, srBuffer, m_ignorepunctuation)
                    If m = -1 Then Exit Do
                    m = m + 1

                    'OK so far, but if terms is less than 6 characters check if the entire word matches
                    If Len(SearchTerm) < 6 Then
                        'look back and ahead 
                        If m > 1 Then
                            If Not IsWordDelimiter(Mid(TextString, m - 1, 1)) Then
                                blnFirstCharFound = False
                                ' Exit For here leaves the variation loop, so the remaining
                                ' variations of this row are skipped.
                                If m = Len(TextString) Then Exit For
                                m += 1
                                GoTo NextMatch
                            End If
                        End If

                        If m < Len(TextString) Then
                            If Not IsWordDelimiter(Mid(TextString, m + Len(SearchTerm), 1)) Then
                                blnFirstCharFound = False
                                If m = Len(TextString) Then Exit For
                                m += 1
                                GoTo NextMatch
                            End If
                        End If
                    End If


                    Search_Term_ID = CStr(row("ID"))


                    ' Code 3 is remembered separately and replaces whatever maximum was found once
                    ' the loop ends.
                    If row("code") = 3 Then
                        HasBehaviorTerms = True
                    End If


                    If row("code") > MaxCode Then
                        MaxCode = row("code")
                    End If
                    'find the term associated with this search term.
                    Try
                        'replace the first character with the term ID

                        If m > 1 Then
                            TextString = Mid(TextString, 1, m - 2) + Replace(TextString, srBuffer, Chr(17) + CStr(SearchTermIndex) + ":" & CStr(row("ID")) & Chr(18), m - 1, 1, CompareMethod.Text)
                        Else
                            TextString = Replace(TextString, srBuffer, Chr(17) + CStr(SearchTermIndex) + ":" & CStr(row("ID")) & Chr(18), 1, 1, CompareMethod.Text)
                        End If

                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
NextMatch:
                Loop
            Next variationIndex
        Next

        If HasBehaviorTerms Then MaxCode = 3

        MarkedText = TextString

        Return CInt(Val(MaxCode))
    End Function

    ''' <summary>
    ''' Replaces each whole-word, case-insensitive occurrence of a site-negation term with Chr(4)
    ''' &amp; ID &amp; Chr(5) and returns the result.
    ''' </summary>
    Public Function MarkNegationPhraseForSites(ByVal Line As String) As String
        Dim Text As String = Line
        Dim i As Integer = 0
        Dim row As DataRow
        Dim NegatedTermID As String
        Dim m As Integer
        Dim SearchTerm As String

        For Each row In dtSiteNegation.rows
            SearchTerm = Trim(CStr(row("Term")))
            m = 0
            Do
                ' InStr is 1-based and resumes one past the last hit; an accepted hit is replaced
                ' by its marker, so the same text is not matched twice.
                m = InStr(m + 1, Text, SearchTerm, CompareMethod.Text)

                If m = 0 Then Exit Do
                i = i + 1

                'Make sure the term returned is not part of a longer word. For example, 'infrequent' should not be mapped 
                'for the query term 'frequent'.
                If m > 1 Then
                    If (IsWordDelimiter(Mid(Text, m - 1, 1)) And IsWordDelimiter(Mid(Text, m + Len(SearchTerm), 1))) Then
                        GoTo replaceterm
                    Else
                        GoTo nextloop
                    End If
                Else
                    If Not IsWordDelimiter(Mid(Text, m + Len(SearchTerm), 1)) Then GoTo nextloop
                End If
replaceterm:

                ' Mid keeps the m - 1 characters before the hit, and Replace started at m returns
                ' the rest with the first occurrence swapped for the marker; "not seen" with term
                ' "not" at m = 1 becomes Chr(4) & ID & Chr(5) & " seen".
                NegatedTermID = row("ID")

                'replace the first character with the term ID
                Text = Mid(Text, 1, m - 1) + Replace(Text, SearchTerm, Chr(4) & row("ID") & Chr(5), m, 1, CompareMethod.Text)
nextloop:
            Loop

        Next
        MarkNegationPhraseForSites = Text

    End Function


    ''' <summary>
    ''' Same marking as MarkNegationPhraseForSites, using the pre-negation table and Chr(4)/Chr(5),
    ''' except that blank terms are skipped.
    ''' </summary>
    Public Function MarkPreNegationPhrases(ByVal Line As String) As String
        Dim Text As String = Line
        Dim i As Integer = 0
        Dim row As DataRow
        Dim NegatedTermID As String
        Dim m As Integer
        Dim SearchTerm As String

        For Each row In dtPreNegation.rows
            SearchTerm = Trim(CStr(row("Term")))

            If SearchTerm <> "" Then
                m = 0
                Do
                    m = InStr(m + 1, Text, SearchTerm, CompareMethod.Text)
                    If m = 0 Then Exit Do
                    i = i + 1

                    'Make sure the term returned is not part of a longer word. For example, 'infrequent' should not be mapped 
                    'for the query term 'frequent'.
                    If m > 1 Then
                        If (IsWordDelimiter(Mid(Text, m - 1, 1)) And IsWordDelimiter(Mid(Text, m + Len(SearchTerm), 1))) Then
                            GoTo replaceterm
                        Else
                            GoTo nextloop
                        End If
                    Else
                        If Not IsWordDelimiter(Mid(Text, m + Len(SearchTerm), 1)) Then GoTo nextloop
                    End If
replaceterm:

                    ' The marker takes the place of the phrase text, so ParseTermsEx can split on
                    ' Chr(4) and reach the words that follow each phrase.
                    NegatedTermID = row("ID")

                    'replace the first character with the term ID
                    Text = Mid(Text, 1, m - 1) + Replace(Text, SearchTerm, Chr(4) & row("ID") & Chr(5), m, 1, CompareMethod.Text)
nextloop:
                Loop
            End If
        Next
        Return Text


    End Function

    ''' <summary>
    ''' Marks post-negation terms with Chr(6) &amp; ID &amp; Chr(7). Each search starts from the
    ''' beginning of the line and replaces the first occurrence, which holds because an accepted hit
    ''' disappears into its marker; a first hit that is part of a longer word ends the search for
    ''' that term.
    ''' </summary>
    Public Function MarkPostNegationPhrases(ByVal Line As String) As String
        Dim Text As String = Line
        Dim i As Integer = 0
        Dim row As DataRow
        Dim NegatedTermID As String
        Dim m As Integer

        Dim SearchTerm As String
        For Each row In dtPostNegation.rows
            SearchTerm = Trim(CStr(row("Term")))
            If SearchTerm = "" Then GoTo nextloop
            Do
                m = InStr(Text, SearchTerm, CompareMethod.Text)
                If m = 0 Then Exit Do
                i = i + 1
                'Check if the term returned is not part of a longer word. For example, 'infrequent' should not be mapped 
                'for the query term 'frequent'.

                If m > 1 Then
                    If (IsWordDelimiter(Mid(Text, m - 1, 1)) And IsWordDelimiter(Mid(Text, m + Len(SearchTerm), 1))) Then
                        GoTo replaceterm
                    Else
                        Exit Do
                    End If
                Else
                    If Not IsWordDelimiter(Mid(Text, m + Len(SearchTerm), 1)) Then Exit Do
                End If
replaceterm:

                NegatedTermID = row("ID")


                'replace the first character with the term ID
                Text = Replace(Text, SearchTerm, Chr(6) & row("ID") & Chr(7), 1, 1, CompareMethod.Text)
            Loop
nextloop:
        Next
        Return Text

    End Function

    ''' <summary>
    ''' Direction 1 returns the text up to and including the count-th run of spaces: "a b c d" with
    ''' count 2 gives "a b ". Direction 2 walks back from the end counting single spaces and returns
    ''' from the count-th space to the end: "large tumor " with count 2 gives " tumor ". Text
    ''' shorter than the window comes back whole.
    ''' </summary>
    Function GetWords(ByVal Text As String, ByVal count As Integer, Optional ByVal Direction As Integer = 1) As String
        'Direction = 1 : Forward
        '          = 2 : Backwards

        Dim WordCount As Integer = 0
        Dim i As Integer = 0
        Dim ch As String
        Try


            If Direction = 1 Then
                While i < Len(Text)
                    ch = Text.Substring(i, 1)
                    If ch = " " Then
                        ' Consecutive spaces count as one word break in this direction, but each
                        ' space counts on its own in direction 2.
                        While ch = " "
                            'skip all the blank spaces after the delimiter
                            i = i + 1
                            If i >= Len(Text) Then
                                Exit While
                            End If
                            ch = Text.Substring(i, 1)
                        End While
                        WordCount = WordCount + 1
                        If WordCount = count Then Exit While
                    End If
                    i = i + 1
                End While
                Dim results As String
                If i >= Len(Text) Then
                    results = Text
                Else
                    results = Text.Substring(0, i)
                End If
                Return results

            End If

            Dim Length As Integer = Len(Text)
            If Length = 0 Then
                Return Text
            End If
            i = Length - 1
            If Direction = 2 Then
                While i <> 0
                    ch = Text.Substring(i, 1)

                    If ch = " " Then
                        WordCount = WordCount + 1

                        If WordCount = count Then Exit While
                    End If
                    i = i - 1
                End While
                Return Text.Substring(i, Length - i)

            End If
        Catch ex As Exception
            ' The parameters are shown in a message box before the exception is rethrown to the
            ' caller.
            MsgBox("Error in GetWords. Parameters: Direction = " & Direction & ", Start = " & i & ", WordCount = " & WordCount & ", Text = " & Text)
            Throw ex
        End Try

    End Function

    Function GetWordsBackwards(ByVal Text As String, ByVal count As Integer) As String
        Dim WordCount As Integer
        Dim i As Integer
        Dim ch As String
        WordCount = 0
        i = Len(Text) - 1
        While i <> 0
            ch = Text.Substring(i, 1)

            If ch = " " Then
                WordCount = WordCount + 1

                If WordCount = count Then
                    Exit While
                End If
            End If
            i = i - 1
        End While

        GetWordsBackwards = Text.Substring(0, i)

    End Function
    Function IsURL(ByVal test As String, ByVal Location As Integer) As Boolean
        Try
            Dim i As Integer
            i = Location
            Do While Asc(test.Substring(i, 1)) > 32 And i > 0
                i -= 1
            Loop
            Dim str1 As String = GetWordsBackwards(test.Substring(0, i + 1), 1)
            If Len(str1) > 5 AndAlso str1.Substring(str1.Length - 5, 5) = "http:" Then
                Return True
            End If
            If i < test.Length Then
                If (test.Substring(i + 1).StartsWith("http:", StringComparison.Ordinal) Or test.Substring(i + 1).StartsWith("www.", StringComparison.Ordinal)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            MsgBox("IsURL" & vbCrLf & ex.Message)
            Throw ex
        End Try

    End Function
    Public Function IsWordDelimiter(ByVal ch As String) As Boolean
        ' Control characters used as markers in this class, such as Chr(2), Chr(3), Chr(4) and
        ' Chr(31), are not in the list, so a term directly beside a marker can fail the whole-word
        ' checks.
        Dim Delimiter As String = ".;-:,()""[]{}#@*&%'<>\/?! " & Chr(10) & Chr(13) & Chr(9)

        ' Any character with code above 128 counts as a delimiter, as do an empty or missing
        ' character, the listed punctuation, space, tab, LF and CR; everything else gives False.
        If String.IsNullOrEmpty(ch) OrElse Strings.Asc(ch) > 128 Then
            Return True
        End If

        If ch Is Nothing Then Return True

        If InStr(Delimiter, ch, CompareMethod.Binary) > 0 Then
            Return True
        End If
    End Function

    Public Function IsWord(ByVal str As String) As Boolean

        ' Builds \b<tail>\b from str minus its first character and tests it against str itself, so
        ' " cat" gives True while "xcat" gives False; characters in str are read as regex syntax.
        Dim pattern As String = "\b" & Mid(str, 2, Len(str) - 1) & "\b"
        Dim result As Boolean = System.Text.RegularExpressions.Regex.IsMatch(str, pattern)

        Return result
    End Function

    Function GetFilterTerm(ByVal Index As Integer) As String
        ' Description lookups passed late-bound to db with a term ID; IndexSearchString and
        ' GetHTMLString use these to put readable text into the output.
        Return db.GetFilterTerm(Index)
    End Function
    Function GetHistologyTerm(ByVal Index As Integer) As String
        Return db.GetHistologyTerm(Index)
    End Function
    Function GetSiteTerm(ByVal Index As Integer) As String
        Return db.GetSiteTerm(Index)
    End Function
    Function GetNonreportableTerm(ByVal Index As Integer) As String
        Return db.GetNonreportableTerm(Index)
    End Function


    ''' <summary>
    ''' Rewrites each Chr(2) marker in Line from index:ID to index:description by inserting the
    ''' looked-up term before Chr(3) and then removing the ID and its space: "4:123" with
    ''' description "tumor" becomes "4:tumor". Type 1 looks up filter terms, 2 histology terms, and
    ''' any other Type shows a message and returns "". The result is also left in
    ''' strIndexedSearchString.
    ''' </summary>
    Function IndexSearchString(ByVal Line As String, ByVal Type As Integer) As String
        Dim arr As Object
        Dim pipestr As String
        Dim pipePos As Integer
        Dim i, j As Integer
        Dim Termstr As String
        arr = Split(Line, Chr(2))
        For i = 1 To UBound(arr)
            pipestr = arr(i)
            pipePos = pipestr.IndexOf(Chr(3))
            j = pipestr.IndexOf(":")    'Search Term Id...
            If Type = 1 Then
                arr(i) = pipestr.Insert(pipePos, " " & GetFilterTerm(pipestr.Substring(j + 1, pipePos - j - 1)))
            ElseIf Type = 2 Then
                arr(i) = pipestr.Insert(pipePos, " " & GetHistologyTerm(pipestr.Substring(j + 1, pipePos - j - 1)))
            Else
                MsgBox("Error in IndexSearchString funtion. Invalid Type parameter")
                Return ""
            End If
            ' The first space in the piece has to be the inserted one, so this relies on the ID
            ' holding no space.
            arr(i) = arr(i).Remove(arr(i).IndexOf(":") + 1, arr(i).IndexOf(" ") - arr(i).IndexOf(":"))
        Next i

        strIndexedSearchString = Join(arr, Chr(2))
        Return strIndexedSearchString
    End Function

    ''' <summary>
    ''' Renders strIndexedSearchString as RTF: text outside markers in plain Georgia, and each
    ''' marker's description in Blue when its index is in strNegatedTerms, Red otherwise.
    ''' ParseTermsEx must have run first for both strings to be filled.
    ''' </summary>
    Function GetRTFString() As String
        Dim results As String
        Dim arr As Object
        Dim tempArray As Object
        arr = Split(strNegatedTerms, Chr(1))
        If strNegatedTerms <> "" Then
            Dim i As Integer
            Dim j As Integer
            Dim strTemp As String

            For i = 0 To UBound(arr)
                strTemp = arr(i)
                If strTemp <> "" Then

                    ' Slots for empty entries, including the empty first one, stay Nothing; Mid up
                    ' to the colon keeps just the index, so "12:345" gives "12".
                    ReDim Preserve tempArray(i)

                    tempArray(i) = Mid(strTemp, 1, strTemp.IndexOf(":"))
                End If
            Next i
        End If

        test.StartParagraph(para)
        results = strIndexedSearchString
        ' Line feeds become the RTF \line control word.
        results = results.Replace(Chr(10), "\line ")
        test.Clear()
        Dim cx As Integer = 1
        Dim i1 As Integer

        Dim i2 As Integer
        Dim sPos As Integer = 0
        Dim j1 As Integer

        Do
            cx = results.IndexOf(Chr(2), sPos)
            If cx >= 0 Then


                i1 = results.IndexOf(":", cx)

                ' The text between Chr(2) and the colon is the hit index, checked against the
                ' negated indexes collected above.
                If IsNegated(tempArray, results.Substring(cx + 1, i1 - cx - 1)) Then
                    test.AddText(results.Substring(sPos, cx - sPos), "Georgia", False, False, False, "")

                    cx = results.IndexOf(Chr(3), i1)
                    test.AddText(results.Substring(i1 + 1, cx - i1 - 1), "Georgia", False, False, False, "Blue")
                Else
                    test.AddText(results.Substring(sPos, cx - sPos), "Georgia", False, False, False, "")
                    cx = results.IndexOf(Chr(3), i1)
                    test.AddText(results.Substring(i1 + 1, cx - i1 - 1), "Georgia", False, False, False, "Red")
                End If
            Else
                test.AddText(results.Substring(sPos), "Georgia", False, False, False, "")
                Exit Do
            End If
            ' Scanning resumes after the Chr(3) that closed the marker.
            sPos = cx + 1
        Loop

        test.EndParagraph()
        Return test.ToString()
    End Function

    ''' <summary>
    ''' Builds HTML from ParsedText in three passes: nonreportable markers become anchored text in
    ''' negatedcolor, Chr(2) markers become font tags in negatedcolor or Positivecolor depending on
    ''' NegatedTerms, and Chr(15) site markers become magenta site descriptions. NegatedTerms is
    ''' expected in the Chr(1)-separated index:ID form kept in strNegatedTerms.
    ''' </summary>
    Function GetHTMLString(ByVal ParsedText As String, ByVal NegatedTerms As String, Optional ByVal Positivecolor As String = "red", Optional ByVal negatedcolor As String = "blue") As String
        Dim i As Integer, NegationIndicatorPos As Integer, i1 As Integer, i2 As Integer
        Dim arr As Object, NonrepTermIndex As Integer
        Dim sPos As Integer = 0, j As Integer, j1 As Integer, k As Integer
        Dim Str As String
        Dim tempArray As Object
        Dim NonreportableTerm As String = ""
        ' Chr(12) & id & Chr(14) markers come from MarkNonReportableCombination; each id is looked
        ' up and shown inside an anchor whose id attribute is that id.
        i = InStr(ParsedText, Chr(12))

        Do While i > 0

            i2 = InStr(i, ParsedText, Chr(14))
            NonrepTermIndex = Mid(ParsedText, i + 1, i2 - i - 1)
            NonreportableTerm = GetNonreportableTerm(NonrepTermIndex)
            If i > 1 Then
                ParsedText = Mid(ParsedText, 1, i - 1) & Replace(ParsedText, Chr(12) & NonrepTermIndex & Chr(14), "<a id=" & NonrepTermIndex & "> " & "<font color = '" & negatedcolor & "'> " & NonreportableTerm & "</font></a>", i, 1, CompareMethod.Text)
            Else
                ParsedText = Replace(ParsedText, Chr(12) & NonrepTermIndex & Chr(14), "<a id=" & NonrepTermIndex & "> " & "<font color = '" & negatedcolor & "'> " & NonreportableTerm & "</font></a>", 1, 1, CompareMethod.Text)
            End If

            ' The next search starts after the old Chr(14) position; the inserted HTML is longer
            ' than the marker, so that point lies inside the new tag and no later marker is passed
            ' over.
            i = InStr(i2 + 1, ParsedText, Chr(12))

        Loop

        arr = Split(NegatedTerms, Chr(1))


        If NegatedTerms <> "" Then
            Dim u As Integer


            For u = 0 To UBound(arr)
                Str = arr(u)
                If Str <> "" Then

                    ReDim Preserve tempArray(u)

                    tempArray(u) = Mid(Str, 1, Str.IndexOf(":"))
                End If
            Next u

        End If


        ' Line feeds become <br> before the marker passes.
        ParsedText = ParsedText.Replace(Chr(10), "<br>")

        i1 = 1
        k = 0
        Dim htmlstring As String = ""
        Do
            i1 = ParsedText.IndexOf(Chr(2), k)
            If i1 >= 0 Then


                j = ParsedText.IndexOf(":", i1)

                ' The colored text is whatever sits between the colon and Chr(3): an ID when
                ' ParsedText comes from strIndexedString, a description when it comes from
                ' strIndexedSearchString.
                If IsNegated(tempArray, ParsedText.Substring(i1 + 1, j - i1 - 1)) Then
                    htmlstring += ParsedText.Substring(k, i1 - k)
                    i1 = ParsedText.IndexOf(Chr(3), j)
                    htmlstring += "<font color='" & negatedcolor & "'>" & ParsedText.Substring(j + 1, i1 - j - 1) & "</font>"
                Else
                    htmlstring += ParsedText.Substring(k, i1 - k)
                    i1 = ParsedText.IndexOf(Chr(3), j)
                    htmlstring += "<font color='" & Positivecolor & "'>" & ParsedText.Substring(j + 1, i1 - j - 1) & "</font>"

                End If
            Else
                htmlstring += ParsedText.Substring(k)
                Exit Do
            End If
            k = i1 + 1
        Loop
        Dim parsedtext2 As String = htmlstring
        ParsedText = parsedtext2
        i = 0
        Dim finalsearchstring As String = ""
        Do
            i1 = ParsedText.IndexOf(Chr(15), i)
            If i1 >= 0 Then


                j = ParsedText.IndexOf(":", i1)

                finalsearchstring += ParsedText.Substring(i, i1 - i)
                i1 = ParsedText.IndexOf(Chr(16), j)
                Dim id As String = ParsedText.Substring(j + 1, i1 - j - 1)

                ' A site marker whose ID is not numeric is dropped along with its contents.
                If IsNumeric(id) Then

                    Dim description As String = GetSiteTerm(id)
                    finalsearchstring += "<font color='magenta'>" & description & "</font>"
                End If
            Else
                finalsearchstring += ParsedText.Substring(i)
                Exit Do
            End If
            i = i1 + 1
        Loop
        Return finalsearchstring

   End Function

    ''' <summary>
    ''' Linear search of the index array built from the negated-term list; Nothing, meaning no
    ''' negated terms, gives False. Elements and Index are compared late-bound, so the string "12"
    ''' matches 12.
    ''' </summary>
    Private Function IsNegated(ByVal NegatedIndices As Object, ByVal Index As Integer) As Boolean
        If NegatedIndices Is Nothing Then Return False
        Dim i As Integer

        For i = 0 To UBound(NegatedIndices)
            If NegatedIndices(i) = Index Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Line-level test with no word window: True when Term is not found at all, or when any pre- or
    ''' post-negation phrase occurs anywhere in Line, and False otherwise.
    ''' </summary>
    Public Function IsTermNegated(ByVal Line As String, ByVal Term As String) As Boolean
        Dim searchBuffer As String
        ' Buffers are reset before each FindString call because FindString overwrites its
        ' MatchedString argument.
        searchBuffer = Space(200)
        If FindString(0, Line, Term, searchBuffer, True) < 0 Then Return True
        'Look for pre negation terms
        Dim row As DataRow
        Dim TextString As String


        For Each row In dtPreNegation.rows
            TextString = row("term")
            searchBuffer = Space(200)
            If FindString(0, Line, TextString, searchBuffer, True) >= 0 Then
                Return True
            End If
        Next

        'look for post negation terms
        For Each row In dtPostNegation.rows
            searchBuffer = Space(200)
            TextString = row("term")
            If FindString(0, Line, TextString, searchBuffer, True) >= 0 Then
                Return True
            End If
        Next

    End Function
    ''' <summary>
    ''' Returns the highest code among behavior terms found in Line that IsTermNegated does not
    ''' reject, "3" whenever such a term has code 3, and "" when none qualify; one negation phrase
    ''' anywhere in Line therefore excludes every term.
    ''' </summary>
    Function GetBehaviorCode(ByVal Line As String) As String
        Dim row As DataRow
        Dim SearchBuffer As String
        Dim MaxCode As String
        Dim i As Integer
        Dim BehaviorCodeFound As Boolean
        BehaviorCodeFound = False
        SearchBuffer = Space(20)
        MaxCode = ""
        i = 0
        Dim SearchTerm As String
        Try


            For Each row In dtBehavior.rows
                SearchTerm = row("SearchTerm")
                If FindString(0, Line, SearchTerm, SearchBuffer, True) >= 0 Then
                    If Not IsTermNegated(Line, SearchTerm) Then


                        If row("code") = 3 Then
                            BehaviorCodeFound = True
                        End If
                        If row("code") > MaxCode Then
                            MaxCode = row("code")
                        End If

                    End If
                End If
                i = i + 1
            Next
            If (BehaviorCodeFound) Then MaxCode = 3
            GetBehaviorCode = MaxCode
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function GetNegatedTerms() As String
        GetNegatedTerms = strNegatedTerms
    End Function

    ReadOnly Property NegatedTermsCount() As Integer
        Get
            NegatedTermsCount = TotalNegatedTerms
        End Get
    End Property

    ReadOnly Property TotalSearchTerms() As Integer
        Get
            Return TotalTermsFound
        End Get
    End Property

    ReadOnly Property TotalNonreportableTerms() As Integer
        Get
            Return TotalNonreportables
        End Get
    End Property
    ''' <summary>
    ''' With SiteText, True when any nonreportable histology is in Text and any nonreportable site
    ''' appears in SiteText either space-bounded or running to its end; without SiteText, True when
    ''' any site and any histology from the two tables both occur in Text. Sites and histologies are
    ''' not paired here, unlike in MarkNonReportableCombination, so this can be True where marking
    ''' finds no pair.
    ''' </summary>
    Function IsNonReportableCombination(ByVal Text As String, Optional ByVal SiteText As String = "") As Boolean
        Dim searchBuffer As String
        Dim row As DataRow
        Dim SearchTerm As String
        Dim siteSearchTerm As String
        Dim histoSearchTerm As String
        searchBuffer = Space(200)
        Dim i As Integer

        ' The leading space puts every real match at index 1 or more, which the > 0 tests below
        ' depend on, and gives a space before a match at the start.
        Text = " " & Text

        If SiteText <> "" Then
            SiteText = " " & SiteText
            'Site section exist. for every section positive histology find, look for matching site combo
            For Each row In dtNonreportableHistologies.rows
                histoSearchTerm = row("histology")

                searchBuffer = Space(200)

                If FindString(1, Text, histoSearchTerm, searchBuffer, True) > 0 Then
                    'histology found

                    For Each row1 As DataRow In dtNonreportableSites.rows
                        siteSearchTerm = row1("site")

                        searchBuffer = Space(200)
                        i = FindString(1, SiteText, siteSearchTerm, searchBuffer, True)
                        If i > 0 Then
                            ' i is 0-based and SiteText starts with a space, so i - 1 is the
                            ' character before the site match and i + its length the one after.
                            ' Example: SiteText " skin of back" with site "skin" gives i = 1,
                            ' length 4, and spaces at 0 and 5, so True.
                            If (i + searchBuffer.Length) < SiteText.Length Then


                                If SiteText.Substring(i - 1, 1) = " " And SiteText.Substring(i + searchBuffer.Length, 1) = " " Then
                                    Return True
                                End If
                            Else
                                ' A match reaching the end of SiteText counts without the space
                                ' checks.
                                Return True

                            End If
                        End If
                    Next
                End If
            Next

        Else
            For Each row1 As DataRow In dtNonreportableSites.rows
                siteSearchTerm = row1("site")

                searchBuffer = Space(200)
                If FindString(1, Text, siteSearchTerm, searchBuffer, True) > 0 Then
                    'site found

                    For Each row In dtNonreportableHistologies.rows
                        histoSearchTerm = row("histology")

                        searchBuffer = Space(200)
                        If FindString(1, Text, histoSearchTerm, searchBuffer, True) > 0 Then

                            Return True

                        End If
                    Next
                End If

            Next
        End If

    End Function

    ''' <summary>
    ''' For each paired site/histology row found, replaces every occurrence of a space followed by
    ''' the matched histology text with Chr(12) &amp; id &amp; Chr(14). The site is looked for in
    ''' Line, or in Sitesection when one is given; the returned line keeps the leading space added
    ''' here.
    ''' </summary>
    Function MarkNonReportableCombination(ByVal Line As String, Optional ByVal Sitesection As String = "") As String
        Dim row As DataRow
        Dim SearchBuffer As String
        Dim SearchTerm As String
        Dim HistoSearchTerm As String
        SearchBuffer = Space(200)
        Line = " " & Line
        If Sitesection = "" Then

            For Each row In dtNonReportables.rows
                SearchBuffer = Space(200)
                SearchTerm = row("site")
                HistoSearchTerm = row("histology")

                ' And evaluates both calls left to right, so SearchBuffer ends up holding the
                ' histology match, which is what gets replaced; the site text stays in place.
                If (FindString(1, Line, SearchTerm, SearchBuffer, True) > 0 And FindString(1, Line, HistoSearchTerm, SearchBuffer, True) > 0) Then
                    Line = Replace(Line, " " & SearchBuffer, Chr(12) & row("id") & Chr(14), 1, -1, CompareMethod.Text)
                End If
            Next

        Else
            For Each row In dtNonReportables.rows
                SearchBuffer = Space(200)
                SearchTerm = row("site")
                HistoSearchTerm = row("histology")

                If (FindString(1, Sitesection, SearchTerm, SearchBuffer, True) > 0 And FindString(1, Line, HistoSearchTerm, SearchBuffer, True) > 0) Then
                    Line = Replace(Line, " " & SearchBuffer, Chr(12) & row("id") & Chr(14), 1, -1, CompareMethod.Text)
                End If
            Next
        End If
        Return Line
    End Function

    Property PrenegDistance() As Integer
        Get
            Return _PreNegDistance
        End Get
        Set(ByVal Value As Integer)
            ' Stored as Int16, so a value above 32767 throws OverflowException; zero or less turns
            ' off the pre-negation window cut in ParseTermsEx.
            _PreNegDistance = Value
        End Set
    End Property


    Property PostnegDistance() As Integer
        Get
            Return _PostNegDistance
        End Get
        Set(ByVal Value As Integer)
            ' Stored as Int16, so a value above 32767 throws OverflowException; zero or less turns
            ' off the post-negation window cut in ParseTermsEx.
            _PostNegDistance = Value
        End Set
    End Property

    ' Get all the variations of a multiword term.
    ' For example, ["Dominant left bundle", "Dominant bundle left", "Dominant left bundle of his"]
    '
    Private Function GetVariations(ByVal Term As String) As String()
        ' For n words this returns 2n strings: each one-gap join in turn, ending with the plain
        ' term, then the same joins with " <br/> " in every open gap. Example: "a b c" gives "ab
        ' c", "a bc", "a b c", "ab <br/> c", "a <br/> bc", "a <br/> b <br/> c"; a single word
        ' comes back twice.
        Term = Trim(Term)
        Dim term_arr() As String = Split(Term, " ")
        Dim ctr As Integer = 0
        Dim ctr1 As Integer = 0
        Dim ctr2 As Integer = 0
        Dim ctr3 As Integer = 0
        Dim arrResults() As String

        For ctr = 0 To UBound(term_arr)
            ReDim Preserve arrResults(ctr2)
            arrResults(ctr2) = term_arr(0)

            For ctr1 = 0 To UBound(term_arr) - 1
                If ctr2 = ctr1 Then
                    arrResults(ctr2) = arrResults(ctr2) & term_arr(ctr1 + 1)
                Else
                    arrResults(ctr2) = arrResults(ctr2) & " " & term_arr(ctr1 + 1)
                End If
            Next ctr1

            ctr2 = ctr2 + 1
        Next ctr

        For ctr = 0 To UBound(term_arr)
            ReDim Preserve arrResults(ctr2)
            arrResults(ctr2) = term_arr(0)

            For ctr1 = 0 To UBound(term_arr) - 1
                If ctr = ctr1 Then
                    arrResults(ctr2) = arrResults(ctr2) & term_arr(ctr1 + 1)
                Else
                    arrResults(ctr2) = arrResults(ctr2) & " <br/> " & term_arr(ctr1 + 1)
                End If
            Next ctr1

            ctr2 = ctr2 + 1
        Next ctr

        Return arrResults
    End Function

    ''' <summary>
    ''' Keeps ASCII letters, digits, space, '.', Chr(11), LF and CR and turns each other character
    ''' into one space, so the result has the input's length and positions still line up: "T-cell
    ''' (CD4)" becomes "T cell  CD4 ".
    ''' </summary>
    Private Function RemovePunctuation(ByVal Text As String) As String
        Dim i As Integer
        Dim ascii As Integer
        Dim results As String = ""

        For i = 0 To Len(Text) - 1
            ascii = Strings.Asc(Text.Substring(i, 1))
            If (ascii >= 48 And ascii <= 57) Or (ascii >= 65 And ascii <= 90) Or (ascii >= 97 And ascii <= 122) Or ascii = 32 Or ascii = 46 Or ascii = 11 Or ascii = 10 Or ascii = 13 Then
                'add alphanumeric characters, space, dot, vertical tab and line breaks as is
                results = results & Strings.Chr(ascii)
            Else
                'for any other characters, add a space
                results = results & " "
            End If
        Next i

        Return results
    End Function

    ' Get all the variations of a multiword term.
    ' For example, ["Dominant left bundle", "Dominant bundle left", "Dominant left bundle of his"]
    Private Function GetVariationsEx(ByVal Term As String) As System.Collections.Hashtable
        ' Builds a set of spacing variants as Hashtable keys, which drops duplicates. From each
        ' word start it removes the first 1, 2, and so on spaces onward, then adds each one-gap
        ' join as in GetVariations. Example: "a b c" gives the keys "ab c", "abc", "a bc" and "a b
        ' c".
        Term = Trim(Term)
        Dim term_arr() As String = Split(Term, " ")
        Dim ctr As Integer = 0
        Dim ctr1 As Integer = 0
        Dim ctr2 As Integer = 0
        Dim ctr3 As Integer
        Dim arrResults() As String
        Dim outStr As String

        Dim hashtable As New System.Collections.Hashtable


        Dim arrSpaceLocation() As Integer
        Dim SpaceCtr As Integer

        ctr = 0
        ReDim Preserve arrSpaceLocation(0)
        ' Entries are 1-based positions of each word start: 1 for the first word and space index +
        ' 2 for the rest, so 1, 3, 5 for "a b c".
        arrSpaceLocation(0) = 1

        'For quick execution of subsequent code, store the location of every space occurance in an array.
        Do While ctr < Strings.Len(Term)
            If Term.Substring(ctr, 1) = Strings.Space(1) Then
                SpaceCtr = SpaceCtr + 1
                ReDim Preserve arrSpaceLocation(SpaceCtr)
                arrSpaceLocation(SpaceCtr) = ctr + 2

            End If
            ctr = ctr + 1
        Loop

        For ctr = 0 To UBound(arrSpaceLocation)
            ctr1 = 1
            ctr3 = 0
            Do While (Term.IndexOf(" ", ctr1)) > 0
                ctr1 = Term.IndexOf(" ", ctr1) + 1
                ctr3 = ctr3 + 1
                If arrSpaceLocation(ctr) > 1 Then
                    ' Replace from a start position returns only the tail, so the head before that
                    ' word is re-prepended; ctr3 is how many spaces have been passed so far.
                    outStr = Term.Substring(0, arrSpaceLocation(ctr) - 1) & Replace(Term, " ", "", arrSpaceLocation(ctr), ctr3, CompareMethod.Binary)
                Else
                    outStr = Replace(Term, " ", "", arrSpaceLocation(ctr), ctr3, CompareMethod.Binary)
                End If

                If Not hashtable.ContainsKey(outStr) Then
                    hashtable.Add(outStr, "")

                End If
                ctr1 = ctr1 + 1
            Loop
        Next ctr

        For ctr = 0 To UBound(term_arr)
            outStr = term_arr(0)
            For ctr1 = 0 To UBound(term_arr) - 1
                If ctr2 = ctr1 Then
                    outStr = outStr & term_arr(ctr1 + 1)
                Else
                    outStr = outStr & " " & term_arr(ctr1 + 1)
                End If
            Next ctr1

            If Not hashtable.ContainsKey(outStr) Then
                hashtable.Add(outStr, "")
            End If

            ctr2 = ctr2 + 1
        Next ctr

        Return hashtable
    End Function
    Public Function BrainSitesExist(ByVal Text As String) As Boolean
        Dim row As DataRow

        For Each row In dtBrainSites.rows
            ' Each term must have a space on both sides, so a term at the very start or end of
            ' Text is found only if the caller pads it; the function gives False when no row
            ' matches.
            If InStr(Text, " " & row("searchterm") & " ") > 0 Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the 0-based index of Find in Text at or after StartAt, or -1, and sets MatchedString
    ''' to the text a caller should replace. Without IgnorePunctuation it is a case-insensitive
    ''' InStr, StartAt is 1-based and must be at least 1, and MatchedString is just Find. With it,
    ''' both strings are upper-cased, " &lt;BR/&gt;" becomes Chr(31) as in MarkSearchTerms, Find
    ''' loses - ( ) , : and *, and globals.FindStr fills a 1000-space buffer that is cleared of null
    ''' characters and trimmed on a hit.
    ''' </summary>
    Function FindString(ByVal StartAt As Integer, ByVal Text As String, ByVal Find As String, ByRef MatchedString As String, Optional ByVal IgnorePunctuation As Boolean = False) As Integer
        Dim szTarget As String
        Dim retVal As Integer
        If IgnorePunctuation = False Then

            MatchedString = Find
            Return InStr(StartAt, Text, Find, CompareMethod.Text) - 1

        Else
            Text = UCase(Text)
            Text = Text.Replace(" <BR/>", Chr(31))
            'This function replaces any punctuation and space characters in the Text with mask characters (chr(0)). It uses a 
            'compiled binary build to very quickly search for a string using a regular expression.
            ', and then replaces a positive match with the original string from the  text
            'array, using the index.
            Find = UCase(Find)
            Find = Replace(Find, "-", "")
            Find = Replace(Find, "(", "")
            Find = Replace(Find, ")", "")
            Find = Replace(Find, ",", "")
            Find = Replace(Find, ":", "")
            Find = Replace(Find, "*", "")
            MatchedString = Space(1000)
            retVal = globals.FindStr(StartAt, Text, Find, MatchedString, 1)

            If retVal = -1 Then
                retVal = globals.FindStr(StartAt, Text, Find, MatchedString, 1)

            End If

            'replace the null characters in matchedstring with ""
            If retVal >= 0 Then
                MatchedString = Trim(MatchedString.Replace(vbNullChar, ""))
            End If

            Return retVal

        End If
    End Function

    Function IsPunctuationChar(ByVal ch As Char) As Boolean
        ' True for , - ( ) : ; and *, that is the characters FindString strips from a term plus
        ' the semicolon; any other character gives False.
        If ch = "," Or ch = "-" Or ch = "(" Or ch = ")" Or ch = ":" Or ch = ";" Or ch = "*" Then
            Return True
        End If
    End Function
    Function isRelevant(ByVal Text As String) As Boolean
        ' True as soon as any filter term is found in Text with punctuation ignored; False when
        ' none is.
        For Each Row As DataRow In dtFilterTerms.rows
            Dim searchterm As String = Row("searchterm")
            Dim searchbuffer As String = Space(200)
            If FindString(1, Text, searchterm, searchbuffer, True) >= 0 Then
                Return True
            End If
        Next

    End Function
    ''' <summary>
    ''' Decides whether a ". "-split fragment may be scanned alone. Fragments of five characters or
    ''' less give False. If the fourth-last character is a space and the third-last is not, it gives
    ''' True only when "&lt;br/&gt;" starts within the last nine characters; otherwise True.
    ''' Example: "seen by J. " ends in " J. ", so with no nearby break it gives False and
    ''' ParseTermsEx joins it to the next fragment.
    ''' </summary>
    Private Function IsSentence(ByVal Line As String) As Boolean
        Dim i As Integer

        i = Len(Line)

        If i > 5 Then
            If (Line.Substring(i - 4, 1) = " ") And Not (Line.Substring(i - 3, 1) = " ") Then
                IsSentence = True
            Else
                IsSentence = False
            End If
        Else
            Return False
        End If

        If IsSentence Then

            If Line.LastIndexOf("<br/>") > Line.Length - 10 Then
                Return True
            Else
                Return False
            End If

        Else
            Return True

        End If

    End Function
    Private Function NormalizeText(ByVal Text As String) As String
        ' Returns Text unchanged.
        Return Text
    End Function


End Class
