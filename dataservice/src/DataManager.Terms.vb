Imports OleDb

Partial Public Class DataManager

#Region "Variables"


#End Region

    Public Shared Function GetHistologyTermsEx() As DataTable
        Dim Command As New OleDbCommand
        Dim DAdapter As New OleDbDataAdapter
        Dim DTable As New DataTable
        Command.Connection = m_con
        ' OleDb refuses to run a command on a connection with a pending local transaction unless
        ' the command is enlisted in it. Every method here therefore copies m_oTran onto its
        ' command whenever it is set.
        If m_oTran Is Nothing = False Then Command.Transaction = m_oTran
        DAdapter.SelectCommand = Command

        'select all terms that have some kind of histology code having to do with filtering or reportability.
        'this will include terms with a behavior code as part of the histology, but no site, as well as all other histology
        'terms that would not have a site code
        Command.CommandText = "select eMaRCID as ID, SearchTerm, Histology_code as histology, Behavior from search_terms_combined " & _
                                "where histology_code <> '' order by length desc"
        Try
            DAdapter.Fill(DTable)
            Return DTable
        Catch ex As Exception
            ' Rethrowing keeps the caller informed of the failure while the Finally still disposes
            ' the command and adapter.
            Throw ex
        Finally
            Command.Dispose()
            DAdapter.Dispose()
        End Try
    End Function


    Public Shared Function GetSearchTerms() As DataTable
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable
        Dim DTSite As New DataTable
        Dim DR As DataRow

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        DA.SelectCommand = command

        Try
            ' The leading digit of Type matches the Type argument of DeleteSearchTerm and
            ' UpdateSearchTerm: 1 is search_terms_combined and 2 is search_terms_sites.
            command.CommandText = "select eMaRCID as ID, SearchTerm, Histology_code as Histology, Behavior, '' as Site, '1 - Flter/Reportability/Histology/Behavior' as Type from search_terms_combined order by length desc"
            DA.Fill(DT)
            ' Site rows are appended after all combined rows, so the length ordering only holds
            ' within each group, not across the whole result.
            command.CommandText = "select eMaRCID as ID, SearchTerm, '', '', SiteCode as Site, '2 - Site' as Type from search_terms_sites order by length desc"
            DA.Fill(DTSite)
            'copy the rows from DTSite to DT
            For Each DR In DTSite.Rows
                ' Rows are copied by position into the columns of the first query. The site query
                ' must keep the same six columns in the same order, with its two blank columns
                ' standing in for histology and behaviour.
                DT.Rows.Add(New Object() {DR(0), DR(1), DR(2), DR(3), DR(4), DR(5)})
            Next
            Return DT
        Catch ex As Exception
            Throw ex
        Finally
            command.Dispose()
            DA.Dispose()
        End Try
    End Function

    Public Shared Function GetReportableTermsEx() As DataTable
        'get all the terms, excluding the reportability indicators, that are reportable for registry or emarc
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        DA.SelectCommand = command

        command.CommandText = "select eMaRCID as ID, SearchTerm from search_terms_combined " & _
                                "where (emarc_reportability = 1 or registry_reportability = 1) order by length desc"
        Try
            DA.Fill(DT)
            Return DT
        Catch ex As Exception
            Throw ex
        Finally
            command.Dispose()
            DA.Dispose()
        End Try
    End Function

    Public Shared Function GetSiteTermsEx() As DataTable
        'get the site terms for site locater
        'create a command and a data adapter
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        'add the connection and transaction to the command
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        'set up the data adapter with its select statement
        DA.SelectCommand = command
        ' The site column is aliased to "site", and callers read it under that name.
        command.CommandText = "select eMaRCID as ID, SearchTerm, sitecode as site from search_terms_sites order by length desc"
        Try
            DA.Fill(DT)
            Return DT
        Catch ex As Exception
            Throw ex
        Finally
            command.Dispose()
            DA.Dispose()
        End Try
    End Function

    Public Shared Function GetBrainSites() As DataTable
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        'add the connection and transaction to the command
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        'set up the data adapter with its select statement
        DA.SelectCommand = command
        ' No ordering is applied here, unlike the other term lists.
        command.CommandText = "select ID, SearchTerm, ICDO3Code from brain_terms"
        DA.Fill(DT)
        command.Dispose()
        DA.Dispose()

        Return DT
    End Function

    Public Shared Function GetPreferredHistology(ByVal PairTable As String, ByVal Histology1 As Integer, ByVal Histology2 As Integer) As Integer
        'Given two histologies that have been algorithmically picked, determine from autocode_pairs which one is the more
        'prefered of the two. Return the more preferred histology. This is called when there are no words in the autocoded
        'string that would indicate a preference for one term over the other. See the autocode_pairs table for a description
        'of the fields in that table
        If Histology1 = 0 Or Histology2 = 0 Then
            'if there is no code at all, just return 0
            Return 0
        End If
        'the histologies are in a low-high pair, so the low one has to be the first. Note that some branches like
        'the melanoma branch and the Insitu branch will produce a single high code without a low code, so this error
        'message won't apply. It really applies to situations where both a low and a high should have been chosen but 
        'the low condition was not met.
        If Histology1 > Histology2 Then Throw New Exception("Histology1 should be less than Histology2. Histology1 = " & Histology1.ToString & ", Histology2 = " & Histology2.ToString)
        Dim command As New OleDbCommand
        ' Both codes are integers, so joining them into the text gives plain numbers such as
        ' "histo_pairs_low = 100".
        command.CommandText = "select histo_pairs_preferred from " & PairTable & " where histo_pairs_low = " & Histology1 & " and histo_pairs_high = " & Histology2
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        'the result of this query will be the most preferred of the two codes
        Return CType(command.ExecuteScalar(), Integer)
    End Function

    Public Shared Function GetPreferredSite(ByVal PairTable As String, ByVal Site1 As String, ByVal Site2 As String) As String
        'Given two site codes that have been algorithmically picked, determine from autocode_pairs which one is the more
        'prefered of the two. Return the more preferred site. This is called when there are no words in the autocoded
        'string that would indicate a preference for one site over the other. See the autocode_pairs table for a description
        'of the fields in that table
        Dim Temp As String

        ' A Nothing site also compares equal to "" in Visual Basic, so Nothing and empty both
        ' return "".
        If Site1 = "" Or Site2 = "" Then
            'if there is no site at all, just return ""
            Return ""
        End If
        'in the event that the sites are both not empty strings, but are also not in order, the low one has to be the first.
        If Site1 > Site2 Then
            Temp = Site2
            Site2 = Site1
            Site1 = Temp
        End If
        Dim command As New OleDbCommand
        ' OleDb binds "?" placeholders by position, not by name. The two AddWithValue calls must
        ' stay in placeholder order.
        command.CommandText = "select site_pair_preferred from " & PairTable & " where site_pair_low = ? and site_pair_high = ?"
        command.Parameters.AddWithValue("?", Site1)
        command.Parameters.AddWithValue("?", Site2)
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        'the result of this query will be the most preferred of the two codes
        Return CType(command.ExecuteScalar(), String)
    End Function

    Public Shared Sub DeleteSearchTerm(ByVal ID As Integer, ByVal Type As Integer)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        'Type will be 1 for the search terms combined table for filtering, reportability, histology/behavior, (site in some cases). 
        'Type will be 2 for sites when type 1 is just one of the codes for filtering, behavior, reportability
        If Type = 1 Then
            command.CommandText = "delete from search_terms_combined where eMaRCID = " & ID.ToString
        Else
            command.CommandText = "delete from search_terms_sites where eMaRCID = " & ID.ToString
        End If
        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            ' Errors are shown and swallowed, so callers never see a failure. Any transaction in
            ' m_oTran stays open and uncommitted.
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub

    Public Shared Sub DeleteAutocodeTerm(ByVal Term As String)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        ' Matching is on the term text, so duplicate texts are all removed together.
        command.CommandText = "delete from searchterms_autocode where searchterm = ?"
        command.Parameters.AddWithValue("?", If(Term, ""))
        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub

    Public Shared Sub UpdateSearchTerm(ByVal ID As Integer, ByVal ToTerm As String)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        ' The length column is recomputed from the new term because the Get methods sort by it.
        ' Len treats Nothing as 0, and "carcinoma" gives 9.
        command.CommandText = "update search_terms_combined set searchterm = ?, length = " & Len(ToTerm).ToString & " where emarcid = " & ID.ToString
        ' Nothing becomes an empty string so the parameter is always sent with a value.
        command.Parameters.AddWithValue("?", If(ToTerm, ""))

        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub

    Public Shared Sub UpdateSearchTerm(ByVal ID As Integer, ByVal ToTerm As String, ByVal Histology As String, ByVal Site As String, ByVal Behavior As String, ByVal Type As Integer)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        Try
            ' Only Type 1 or Type 2 changes anything. Any other Type runs no statement. The
            ' branches are exclusive, so the parameters of one never leak into the other.
            If Type = 1 Then
                command.CommandText = "update search_terms_combined set searchterm = ?, " & _
                    "histology_code = ?, " & _
                    "length = " & Len(ToTerm).ToString & ", behavior = ? where eMaRCID = " & ID.ToString
                ' The SET placeholders are term, histology, behaviour in that order, and the
                ' parameters must follow it.
                command.Parameters.AddWithValue("?", If(ToTerm, ""))
                command.Parameters.AddWithValue("?", If(Histology, ""))
                command.Parameters.AddWithValue("?", If(Behavior, ""))
                command.ExecuteNonQuery()
            End If
            If Type = 2 Then
                command.CommandText = "update search_terms_sites set searchterm = ?, " & _
                     "SiteCode = ?, " & _
                     "length = " & Len(ToTerm).ToString & " where emarcid = " & ID.ToString
                command.Parameters.AddWithValue("?", If(ToTerm, ""))
                command.Parameters.AddWithValue("?", If(Site, ""))
                command.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub


    Public Shared Sub UpdateAutocodeTerm(ByVal FromTerm As String, ByVal ToTerm As String, ByVal Histology As String, ByVal Site As String)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        ' FromTerm is added last because its placeholder is in the WHERE clause, after the three
        ' SET values.
        command.CommandText = "update searchterms_autocode set searchterm = ?, " & _
            "Histology = ?, " & _
            "Site = ?, " & _
            "length = " & Len(ToTerm).ToString & " where searchterm = ?"
        command.Parameters.AddWithValue("?", If(ToTerm, ""))
        command.Parameters.AddWithValue("?", If(Histology, ""))
        command.Parameters.AddWithValue("?", If(Site, ""))
        command.Parameters.AddWithValue("?", If(FromTerm, ""))
        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub


    Public Shared Sub AddSearchTerm(ByVal Term As String, ByVal Histology As String, _
                                    ByVal Site As String, ByVal Behavior As String, ByVal Type As String)

        Dim Command As New OleDbCommand
        Command.Connection = m_con
        If Not m_oTran Is Nothing Then
            Command.Transaction = m_oTran
        End If

        Try
            If Type = 1 Then
                Command.CommandText = "select count(*) from search_terms_combined where searchterm = ?"
            Else
                Command.CommandText = "select count(*) from search_terms_sites where searchterm = ?"
            End If
            ' This one parameter also serves the second count query below, which has the same
            ' single placeholder.
            Command.Parameters.AddWithValue("?", If(Term, ""))

            ' The count of existing rows is compared through late binding. Any match stops the add
            ' with a message, and nothing is inserted.
            If Command.ExecuteScalar > 0 Then
                MsgBox(Term & " already exists in the search table.")
                Exit Sub
            End If

            ' A term with a site must also be new to the site table, even when Type 1 already
            ' checked search_terms_combined.
            If Site <> "" Then
                Command.CommandText = "select count(*) from search_terms_sites where searchterm = ?"
                If Command.ExecuteScalar > 0 Then
                    MsgBox(Term & " already exists in the table for site autocoding.")
                    Exit Sub
                End If
            End If

            Dim ID As Integer

                ' Type 1 adds a combined row with only registry_filtering set. Type 2 adds a
                ' combined row with only Registry_Reportability set, plus a site row when a site
                ' is given. Any other Type only runs the duplicate checks.
                If Type = 1 Then
                    ID = GetUpdateSearchTermsCombinedID(m_con, Nothing)
                    Command.CommandText = "insert into search_terms_combined " & _
                        "(eMaRCID, NAACCR_TERM_TYPE, searchterm, histology_code, behavior, length, registry_filtering, eMaRC_Filtering, " & _
                        "eMaRC_Reportability, Registry_Reportability) " & _
                        "values (" & _
                        ID.ToString & ", " & _
                        "99999,?, " & _
                        "?, " & _
                        "?," & _
                        Len(Term).ToString & ",1,0,0,0)"
                    ' The count query left one parameter on the command. Clearing it first means
                    ' the three insert parameters line up with the three placeholders.
                    Command.Parameters.Clear()
                    Command.Parameters.AddWithValue("?", If(Term, ""))
                    Command.Parameters.AddWithValue("?", If(Histology, ""))
                    Command.Parameters.AddWithValue("?", If(Behavior, ""))
                    Command.ExecuteNonQuery()

                ElseIf Type = 2 Then
                    ' This check runs only for Type 2. A behaviour without a histology is rejected
                    ' there, while both blank is accepted.
                    If Histology = "" And Behavior <> "" Then
                        MsgBox("Histology/behavior code not supplied. The term was not added.")
                        Exit Sub
                    End If


                    ID = GetUpdateSearchTermsCombinedID(m_con, Nothing)
                    Command.CommandText = "insert into search_terms_combined " & _
                        "(eMaRCID, NAACCR_TERM_TYPE, searchterm, histology_code, behavior, length, registry_filtering, eMaRC_Filtering, " & _
                        "eMaRC_Reportability, Registry_Reportability) " & _
                        "values (" & _
                        ID.ToString & ", " & _
                        "99999,?, " & _
                        "?, " & _
                        "?," & _
                        Len(Term).ToString & ",0,0,0,1)"
                    Command.Parameters.Clear()
                    Command.Parameters.AddWithValue("?", If(Term, ""))
                    Command.Parameters.AddWithValue("?", If(Histology, ""))
                    Command.Parameters.AddWithValue("?", If(Behavior, ""))
                    Command.ExecuteNonQuery()

                    ' Site cannot be Nothing here, because Nothing <> "" is False. That is why it
                    ' is passed without a default.
                    If Site <> "" Then
                            ID = GetUpdateSearchTermsSiteID(m_con, Nothing)
                        Command.CommandText = "insert into search_terms_sites " & _
                                  "(eMaRCID, searchterm, sitecode, length) " & _
                                  "values (" & ID.ToString & ", ?, ?," & _
                                  Len(Term).ToString & ")"
                        Command.Parameters.Clear()
                        Command.Parameters.AddWithValue("?", If(Term, ""))
                        Command.Parameters.AddWithValue("?", Site)
                        Command.ExecuteNonQuery()
                    End If
                End If
        Catch ex As Exception
            ' The failure is shown and not rethrown. A combined row inserted before a failing site
            ' insert stays in place unless the caller rolls back m_oTran.
            MsgBox(ex.Message & vbCrLf & "AddSearchTerm")
        Finally
            Command.Dispose()
        End Try
    End Sub

    Public Shared Function GetPreNegationTerms() As DataTable
        'get all the terms from the prenegation table
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        DA.SelectCommand = command

        ' Longest terms come first. The length column has to be kept in step by the update and add
        ' methods below.
        command.CommandText = "select id, term, length from PreNegation order by length desc"
        DA.Fill(DT)
        command.Dispose()
        DA.Dispose()
        Return DT
    End Function

    Public Shared Function GetSiteNegationTerms() As DataTable
        'get all the terms from the SiteNegation table
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        DA.SelectCommand = command

        command.CommandText = "select * from SiteNegation order by length desc"
        DA.Fill(DT)
        command.Dispose()
        DA.Dispose()
        Return DT
    End Function

    Public Shared Sub DeletePreNegationTerm(ByVal Term As String)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        ' Deletes every row whose text matches exactly. An empty or Nothing term matches only rows
        ' with empty text.
        command.CommandText = "delete from prenegation where term = ?"
        command.Parameters.AddWithValue("?", If(Term, ""))
        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub

    Public Shared Sub UpdatePreNegationTerm(ByVal FromTerm As String, ByVal ToTerm As String)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        ' The row is found by its old text, so every prenegation row with that exact text is
        ' renamed.
        command.CommandText = "update prenegation set term = ?, length = " & Len(ToTerm).ToString & " where term = ?"
        command.Parameters.AddWithValue("?", If(ToTerm, ""))
        command.Parameters.AddWithValue("?", If(FromTerm, ""))

        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub

    Public Shared Sub AddPreNegationTerm(ByVal Term As String)
        Dim Command As New OleDbCommand
        Command.Connection = m_con
        If Not m_oTran Is Nothing Then
            Command.Transaction = m_oTran
        End If
        Dim ID As Integer = GetUpdatePrenegationID()
        ' The ID is built into the SQL text, and only the term goes through a parameter.
        Command.CommandText = "insert into prenegation (id, term, length) values (" & ID.ToString & ", ?," & Len(Term).ToString & ")"
        Command.Parameters.AddWithValue("?", If(Term, ""))
        Try
            Command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Command.Dispose()
        End Try
    End Sub

    Public Shared Function GetPostNegationTerms() As DataTable
        'get all the terms from the postnegation table
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        DA.SelectCommand = command

        command.CommandText = "select id, term, length from PostNegation order by length desc"
        DA.Fill(DT)
        command.Dispose()
        DA.Dispose()
        Return DT
    End Function

    Public Shared Sub DeletePostNegationTerm(ByVal Term As String)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If
        command.CommandText = "delete from postnegation where term = ?"
        command.Parameters.AddWithValue("?", If(Term, ""))
        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub

    Public Shared Sub UpdatePostNegationTerm(ByVal FromTerm As String, ByVal ToTerm As String)
        Dim command As New OleDbCommand
        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        command.CommandText = "update postnegation set term = ?, length = " & Len(ToTerm).ToString & " where term = ?"
        command.Parameters.AddWithValue("?", If(ToTerm, ""))
        command.Parameters.AddWithValue("?", If(FromTerm, ""))

        Try
            command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            command.Dispose()
        End Try
    End Sub

    Public Shared Sub AddPostNegationTerm(ByVal Term As String)
        Dim Command As New OleDbCommand
        Command.Connection = m_con
        If Not m_oTran Is Nothing Then
            Command.Transaction = m_oTran
        End If
        Dim ID As Integer = GetUpdatePostnegationID()
        ' The ID is built into the SQL text. A failed insert is only reported by message, so the
        ' caller cannot tell whether the term was added.
        Command.CommandText = "insert into postnegation (id, term, length) values (" & ID.ToString & ", ?, " & Len(Term).ToString & ")"
        Command.Parameters.AddWithValue("?", If(Term, ""))
        Try
            Command.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Command.Dispose()
        End Try
    End Sub


    Public Shared Function GetNonreportables() As DataTable
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        DA.SelectCommand = command

        ' There is no join condition, so the result is every skin_histology row paired with every
        ' skin_site_nonreportable row. The row count is the product of the two table sizes.
        command.CommandText = "select skin_histology.id as id, histology, site from skin_histology, skin_site_nonreportable"
        DA.Fill(DT)
        command.Dispose()
        DA.Dispose()
        Return DT
    End Function

    Public Shared Function GetNonreportableSites() As DataTable
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        DA.SelectCommand = command

        command.CommandText = "select * from skin_site_nonreportable"
        DA.Fill(DT)
        command.Dispose()
        DA.Dispose()
        Return DT
    End Function

    Public Shared Function GetNonreportableHistologies() As DataTable
        Dim command As New OleDbCommand
        Dim DA As New OleDbDataAdapter
        Dim DT As New DataTable

        command.Connection = m_con
        If m_oTran Is Nothing = False Then
            command.Transaction = m_oTran
        End If

        DA.SelectCommand = command

        command.CommandText = "select * from skin_histology"
        DA.Fill(DT)
        command.Dispose()
        DA.Dispose()
        Return DT
    End Function

End Class
