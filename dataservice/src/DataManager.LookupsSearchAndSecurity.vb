Option Strict Off

Imports OleDb
Imports Entities

Partial Public Class DataManager

#Region " Histology Code "

    ''' <summary>
    ''' Looks up a search term and returns histology_code and behavior joined by a slash, so a code
    ''' of 8140 with behavior 3 gives "8140/3". Single quotes in the term are doubled so it fits
    ''' inside the SQL string literal. Only rows with a non-null histology are considered, and when
    ''' several rows match, ExecuteScalar keeps the first column of the first row.
    ''' </summary>
    Public Function GetHistology(ByVal Term As String) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        ' On Jet, behavior is joined to the code as it is. On any other provider, behavior is
        ' first cast to char(1) before it is joined.
        If m_con.ConnectionString.Contains("Microsoft.Jet.OLEDB") Then
            cmd.CommandText = "select histology_code + '/' + behavior as code from search_terms_combined  where searchterm = '" + Replace(Term, "'", "''") + "' and histology is not null"
        Else
            cmd.CommandText = "select histology_code + '/' + cast(behavior as char(1)) as code from search_terms_combined where searchterm = '" + Replace(Term, "'", "''") + "' and histology is not null"
        End If

        ' A command on a connection with an open transaction has to be enlisted in it to run, and
        ' this also lets it see rows written earlier in that transaction. The same step recurs in
        ' the lookups below.
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        ' A NULL result becomes an empty string. When no row matches, ExecuteScalar returns
        ' Nothing, and the function returns Nothing rather than "".
        Dim obj As Object = cmd.ExecuteScalar

        If IsDBNull(obj) Then
            obj = ""
        End If
        Return obj
    End Function

    ''' <summary>
    ''' This is the reverse of GetHistology. It returns the search term stored for a numeric emarcid
    ''' in search_terms_combined.
    ''' </summary>
    Public Function GetHistologyTermByID(ByVal ID As String) As String
        If Not IsNumeric(ID) Then
            ' The message box does not stop execution. A non-numeric ID still reaches CDbl below,
            ' which throws InvalidCastException.
            MsgBox("Non-memeric value = " + ID + " found in GetHistologyTermByID")
        End If
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con

        cmd.CommandText = "select searchterm from search_terms_combined  where emarcid = ?"
        ' OLE DB matches the value to the ? placeholder by position. The string ID is sent as a
        ' Double.
        cmd.Parameters.AddWithValue("?", CDbl(ID))

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        Dim obj As Object = cmd.ExecuteScalar

        If IsDBNull(obj) Then
            obj = ""
        End If
        Return obj
    End Function

    ''' <summary>
    ''' This is the same reverse lookup as GetHistologyTermByID, but against search_terms_sites.
    ''' </summary>
    Public Function GetSiteTermByID(ByVal ID As String) As String
        If Not IsNumeric(ID) Then
            MsgBox("Non-numeric ID = " + ID + " found in GetSiteTermByID")
        End If
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con

        cmd.CommandText = "select searchterm from search_terms_sites  where emarcid = ?"
        cmd.Parameters.AddWithValue("?", CDbl(ID))

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        Dim obj As Object = cmd.ExecuteScalar

        If IsDBNull(obj) Then
            obj = ""
        End If
        Return obj
    End Function
    ''' <summary>
    ''' Unlike GetHistology, this filters on histology_code rather than histology and tolerates a
    ''' NULL behavior. A NULL behavior becomes an empty string, so the result ends in a bare slash,
    ''' for example "8140/".
    ''' </summary>
    Public Function GetHistologyByID(ByVal ID As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        If m_con.ConnectionString.Contains("Microsoft.Jet.OLEDB") Then
            ' Jet has no coalesce, so iif(isnull(...)) is used to do the same substitution.
            cmd.CommandText = "select histology_code + '/' + iif(isnull(behavior),'',behavior) as code from search_terms_combined where emarcid = " & ID & " and histology_code is not null"
        Else
            cmd.CommandText = "select histology_code + '/' + coalesce(behavior,'') as code from search_terms_combined  where emarcid = " & ID & " and histology_code is not null"
        End If
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        Dim obj As Object = cmd.ExecuteScalar
        If IsDBNull(obj) Then
            obj = ""
        End If
        Return obj
    End Function

#End Region

#Region " Primary Site "

    ''' <summary>
    ''' There is no null filter on sitecode here. A row with a NULL sitecode therefore gives "", and
    ''' a missing emarcid gives Nothing.
    ''' </summary>
    Public Function GetSiteByID(ByVal ID As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "select sitecode as code from search_terms_sites where emarcid = " & ID
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        Dim obj As Object = cmd.ExecuteScalar
        If IsDBNull(obj) Then
            obj = ""
        End If
        Return obj
    End Function

    ''' <summary>
    ''' Rows with a NULL sitecode are skipped. When several rows share the term, the first row
    ''' returned supplies the code.
    ''' </summary>
    Public Function GetSite(ByVal Term As String) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "select Sitecode from search_terms_sites where searchterm = '" + Replace(Term, "'", "''") + "' and sitecode is not null"

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        Dim obj As Object = cmd.ExecuteScalar

        If IsDBNull(obj) Then
            obj = ""
        End If
        Return obj
    End Function

#End Region

#Region " Maint Functions "

    ''' <summary>
    ''' This returns the whole siteconfirmation table as it stands. Fill opens and closes the
    ''' connection itself if it is closed.
    ''' </summary>
    Public Function GetSiteConfirmationTerms() As DataTable
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter

        cmd.Connection = m_con
        cmd.CommandText = "select * from siteconfirmation"
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        da.SelectCommand = cmd

        Dim results As New DataTable
        da.Fill(results)
        Return results
    End Function

#End Region

#Region " Physician texts "

    Public Function GetPathTexts(ByVal MsgID As Integer) As DataTable
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        ' Rows come back ordered by pathid and then spmid, so all specimens of one report are
        ' adjacent.
        cmd.CommandText = "select * from obxcombinedtexts where msgid = " & CStr(MsgID) & " order by pathid, spmid"
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        Dim dt As New DataTable()
        Dim oda As New OleDbDataAdapter
        oda.SelectCommand = cmd
        oda.Fill(dt)
        oda.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' This writes back edited rows of a DataTable that has the columns of OBXCombinedTexts, such
    ''' as one returned by GetPathTexts.
    ''' </summary>
    Public Sub SavePathHTMLTexts(ByVal dt As DataTable)
        Dim da As New OleDbDataAdapter
        Dim dbc As New OleDbCommandBuilder(da)
        Dim sel As New OleDbCommand
        sel.Connection = m_con
        ' The condition 1 = 2 matches no rows, so the select only supplies the table schema. The
        ' command builder derives the UPDATE statement from that schema, and to do so it needs the
        ' table's key columns.
        sel.CommandText = "select * from OBXCombinedTexts where 1 = 2"
        da.SelectCommand = sel
        da.UpdateCommand = dbc.GetUpdateCommand
        ' Update runs a statement for each row whose RowState is not Unchanged. The connection
        ' here is not enlisted in m_oTran.
        da.Update(dt)
        da.Dispose()
        sel.Dispose()
    End Sub

#End Region

#Region " Assign COC Batches "

    Public Sub AssignBatch(ByVal BatchID As Integer, ByVal UserID As String)
        ' Sets the owning user of an import batch. An unknown BatchID updates no rows and raises
        ' no error.
        Dim cmd As New OleDbCommand("update importlog set userid = '" & Replace(UserID, "'", "''") & "' where importid = " & BatchID)
        cmd.Connection = m_con
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

#End Region

#Region " Assign Report "

    ' Use this to assign a report to a user.  
    Public Sub AssignReport(ByVal MsgID As Integer, ByVal UserID As String)
        ' Same as AssignBatch, but sets the user on a single hl7messages row. It is not enlisted
        ' in m_oTran and does not check how many rows changed.
        Dim cmd As New OleDbCommand("update hl7messages set userid = '" & Replace(UserID, "'", "''") & "' where msgid = " & MsgID)
        cmd.Connection = m_con
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    Public Function GetImportID(ByVal MSGID As Integer) As Integer
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "select importid from hl7messages where msgid = " & MSGID

        Dim intImportID As Integer
        ' The scalar result is converted to Integer. When no message matches, ExecuteScalar
        ' returns Nothing, which converts to 0.
        intImportID = cmd.ExecuteScalar
        cmd.Dispose()
        Return intImportID
    End Function

#End Region

#Region " Auditing reports "

    ''' <summary>
    ''' Being Shared, this reads through the shared m_con and ignores m_oTran.
    ''' </summary>
    Public Shared Function GetAudit(ByVal DateFrom As Date, ByVal DateTo As Date) As DataTable

        ' Adding 24 hours makes the end bound inclusive of the whole last day. A DateTo at
        ' midnight becomes the following midnight.
        DateTo = DateTo.AddHours(24)

        Dim da As New OleDbDataAdapter
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        da.SelectCommand = cmd

        ' Jet date literals are wrapped in # and other providers take quoted strings. In both
        ' cases the Date is turned into text by the current culture's default conversion.
        If m_con.ConnectionString.IndexOf("Jet") > 1 Then
            da.SelectCommand.CommandText = "select LOGID, MSGID AS RECORDID, ABSREFID, USERID, COMMENT AS EVENT, DATETIMESTAMP from useractionlog where datetimestamp >= #" & DateFrom & "# and datetimestamp <= #" & DateTo & "#"
        Else
            da.SelectCommand.CommandText = "select LOGID, MSGID AS RECORDID, ABSREFID, USERID, COMMENT AS EVENT, DATETIMESTAMP from useractionlog where datetimestamp >= '" & DateFrom & "' and datetimestamp <= '" & DateTo & "'"
        End If

        Dim dt As New DataTable

        da.Fill(dt)
        da.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' This is the same range query as the overload above, narrowed to one userid. The delimiter is
    ''' picked once by the same Jet test.
    ''' </summary>
    Public Shared Function GetAudit(ByVal DateFrom As Date, ByVal DateTo As Date, ByVal UserID As String) As DataTable
        DateTo = DateTo.AddHours(24)
        Dim DateDelimiter As String = If(m_con.ConnectionString.IndexOf("Jet") > 1, "#", "'")
        Dim da As New OleDbDataAdapter("select LOGID, MSGID AS RECORDID, ABSREFID, USERID, COMMENT AS EVENT, DATETIMESTAMP from useractionlog where datetimestamp >= " & DateDelimiter & DateFrom & DateDelimiter & " and datetimestamp <= " & DateDelimiter & DateTo & DateDelimiter & " and userid = '" & Replace(UserID, "'", "''") & "'", m_con)
        Dim dt As New DataTable
        da.Fill(dt)
        da.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' This returns every audit row with no filter.
    ''' </summary>
    Public Shared Function GetAudit() As DataTable
        Dim da As New OleDbDataAdapter("select LOGID, MSGID AS RECORDID, ABSREFID, USERID, COMMENT AS EVENT, DATETIMESTAMP from useractionlog", m_con)
        Dim dt As New DataTable
        da.Fill(dt)
        da.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' A NULL userid gives "". A missing batch gives Nothing, because only DBNull is replaced.
    ''' </summary>
    Public Function GetBatchUser(ByVal BatchID As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "select userid from importlog where importid = " & BatchID

        Dim str As Object = cmd.ExecuteScalar
        cmd.Dispose()

        If IsDBNull(str) Then
            str = ""
        End If
        Return str
    End Function

    ''' <summary>
    ''' Same as GetBatchUser, for a single report in hl7messages.
    ''' </summary>
    Public Function GetReportUser(ByVal MsgID As Integer) As String
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "select userid from hl7messages where msgid = " & MsgID

        Dim str As Object = cmd.ExecuteScalar
        cmd.Dispose()

        If IsDBNull(str) Then
            str = ""
        End If
        Return str
    End Function

#End Region

#Region " Patient Search "

    ''' <summary>
    ''' Each non-empty argument appends its own " and ..." fragment, and empty arguments add
    ''' nothing. If every argument is empty, all joined rows are returned.
    ''' </summary>
    Public Function SearchPatient(ByVal LastName As String, ByVal FirstName As String, ByVal LabID As String, ByVal PathNumber As String, _
                                  ByVal SSN As String, ByVal Facility As String, ByVal Specdate As String) As DataTable
        Dim strWhere As String = ""
        If LastName <> "" Then
            ' Last name, first name and specimen date match as prefixes, facility matches anywhere
            ' in the name, and lab ID, report number and SSN must match exactly.
            strWhere = " and namelast like '" & Replace(LastName, "'", "''") & "%'"
        End If
        If FirstName <> "" Then
            If strWhere = "" Then
                strWhere = " and namefirst like '" & Replace(FirstName, "'", "''") & "%'"
            Else
                strWhere += " and namefirst like '" & Replace(FirstName, "'", "''") & "%'"
            End If
        End If
        If LabID <> "" Then
            If strWhere = "" Then
                strWhere = " and pathlabid = '" & Replace(LabID, "'", "''") & "'"
            Else
                strWhere += " and pathlabid = '" & Replace(LabID, "'", "''") & "'"
            End If
        End If
        If PathNumber <> "" Then
            If strWhere = "" Then
                strWhere = " and pathreportnumber = '" & Replace(PathNumber, "'", "''") & "'"
            Else
                strWhere += " and pathreportnumber = '" & Replace(PathNumber, "'", "''") & "'"
            End If
        End If
        If SSN <> "" Then
            If strWhere = "" Then
                strWhere = " and socialsecuritynumber = '" & Replace(SSN, "'", "''") & "'"
            Else
                strWhere += " and socialsecuritynumber = '" & Replace(SSN, "'", "''") & "'"
            End If
        End If
        If Facility <> "" Then
            If Facility = "" Then
                strWhere = " and pathordfacilityname like '%" & Replace(Facility, "'", "''") & "%'"
            Else
                strWhere += " and pathordfacilityname like '%" & Replace(Facility, "'", "''") & "%'"
            End If
        End If
        If Specdate <> "" Then
            If strWhere = "" Then
                strWhere = " and pathdatespeccollection like '" & Replace(Specdate, "'", "''") & "%'"
            Else
                strWhere += " and pathdatespeccollection like '" & Replace(Specdate, "'", "''") & "%'"
            End If
        End If

        ' The tables are joined by comma with equality conditions, which acts as an inner join. A
        ' message missing any of these rows is not listed, and a message with several OBR rows
        ' appears once per OBR.
        Dim da As New OleDbDataAdapter("select HL7Messages.Importid, PID.MsgID, PID.MedicalRecordNumber, PID.NameLast, PID.NameFirst, PID.BirthDate, PID.Sex, " & _
                                              " PID.AddrAtDxCity, PID.AddrAtDxState,  MSH.pathlabid, IMPORTLOG.importdatetime, socialsecuritynumber, pathordfacilityname, pathdatespeccollection, pathreportnumber   " & _
                                              " from PID, MSH, HL7MESSAGES, OBR, ORC, IMPORTLOG where  PID.MsgID = MSH.MsgID and MSH.MsgID = HL7MESSAGES.MsgID AND OBR.msgid = msh.msgid and ORC.msgid = OBR.msgid and " & _
                                              "IMPORTLOG.ImportID = HL7MESSAGES.ImportID " & strWhere, m_con)
        Dim dt As New DataTable
        da.Fill(dt)
        da.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Each criteria row supplies Field, SearchType, Value1 and Value2, and the conditions are
    ''' joined with AND. Field is placed in the SQL as a column name, while the values are quoted
    ''' with their single quotes doubled.
    ''' </summary>
    Public Function SearchPatient(ByVal dtCriteria As DataTable, ByVal StatusFlags As String) As DataTable
        Dim strCriteria As String = ""
        For Each row As DataRow In dtCriteria.Rows
            ' A row with an empty Value1 is skipped entirely, including range rows that have only
            ' Value2 set.
            If row("Value1") = "" Then
                Continue For
            End If
            If strCriteria <> "" Then strCriteria += " AND "
            Dim value1 As String = Replace(row("Value1").ToString(), "'", "''")
            Dim value2 As String = Replace(row("Value2").ToString(), "'", "''")
            Select Case CType(row("SearchType"), SearchType)
                Case SearchType.Exact
                    strCriteria = strCriteria & row("Field") & " = '" & value1 & "'"
                Case SearchType.StartsWith
                    ' As an example, Field namelast with StartsWith and value O'Neil becomes
                    ' "namelast LIKE 'O''Neil%'".
                    strCriteria = strCriteria & row("Field") & " LIKE '" & value1 & "%'"
                Case SearchType.EndsWith
                    strCriteria = strCriteria & row("Field") & " LIKE '%" & value1 & "'"
                Case SearchType.Contains
                    strCriteria = strCriteria & row("Field") & " LIKE '%" & value1 & "%'"
                Case SearchType.Range
                    ' Range compares the values as strings, so "9" sorts after "10".
                    strCriteria = strCriteria & "(" & row("Field") & " >= '" & value1 & "' And " & row("Field") & " <= '" & value2 & "'" & ")"
                Case SearchType.DateRange
                    ' DateRange compares only the first 8 characters of the column, which suits
                    ' values that begin with yyyyMMdd. Jet uses mid and other providers use
                    ' substring.
                    If m_con.ConnectionString.IndexOf("Jet") > 0 Then
                        strCriteria = strCriteria & "(mid(" & row("Field") & ",1,8)" & " >= '" & value1 & "' And mid(" & row("Field") & " ,1,8) <= '" & value2 & "'" & ")"
                    Else
                        strCriteria = strCriteria & "(substring(" & row("Field") & ",1,8)" & " >= '" & value1 & "' And substring(" & row("Field") & " ,1,8) <= '" & value2 & "'" & ")"
                    End If
            End Select
        Next

        If strCriteria <> "" Then
            strCriteria = " AND " + strCriteria
        End If

        ' StatusFlags is appended as it is. The text "()" means no status filter, so the caller
        ' must pass a complete parenthesised condition or that text.
        If StatusFlags <> "()" Then
            strCriteria = strCriteria + " AND " + StatusFlags
        End If
        ' Compared with the other overload, this adds OBXCombinedTexts and Abstract to the inner
        ' join. Messages without an abstract row drop out, and a report yields one row per
        ' combined-text row.
        Dim da As New OleDbDataAdapter("SELECT HL7Messages.Importid, PID.MsgID, PID.MedicalRecordNumber, PID.NameLast, PID.NameFirst, PID.BirthDate, PID.Sex, " & _
            " PID.AddrAtDxCity, PID.AddrAtDxState,  MSH.pathlabid, IMPORTLOG.importdatetime, socialsecuritynumber, pathordfacilityname, pathdatespeccollection, " & _
            "pathreportnumber, site, histology, behavior, grade, laterality   " & _
            " FROM PID, MSH, HL7MESSAGES, OBR, ORC, IMPORTLOG, OBXCombinedTexts, Abstract where  PID.MsgID = MSH.MsgID and MSH.MsgID = HL7MESSAGES.MsgID AND OBXCombinedTexts.MsgID = HL7Messages.MsgID and OBXCombinedTexts.PathID = OBR.PathID " & _
            " AND OBR.msgid = msh.msgid and ORC.msgid = OBR.msgid and IMPORTLOG.ImportID = HL7MESSAGES.ImportID " & _
            " AND Abstract.msgid = MSH.msgid " & strCriteria, m_con)
        Dim dt As New DataTable
        da.Fill(dt)
        da.Dispose()
        Return dt
    End Function
#End Region

#Region " Status Fixes "

    ''' <summary>
    ''' Fills in NULL status columns on hl7messages. All three updates touch only rows whose target
    ''' column is NULL, so running this again changes nothing.
    ''' </summary>
    Public Sub StatusFixes()
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        ' Rows with processing status 3 copy that value into reportabilitystatus. The next
        ' statement sets 1 for the remaining rows. A NULL processingstatus fails both tests, so
        ' its reportability status stays NULL.
        cmd.CommandText = "update hl7messages set reportabilitystatus = processingstatus where processingstatus = 3 and reportabilitystatus is null"
        cmd.ExecuteNonQuery()
        cmd.CommandText = "update hl7messages set reportabilitystatus = 1 where processingstatus <> 3 and reportabilitystatus is null"
        cmd.ExecuteNonQuery()
        cmd.CommandText = "update hl7messages set autocodingstatus = 0 where autocodingstatus is null"
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

#End Region

#Region " Security "

    ' User Administration

    Public Function isAuthorized(ByVal UserID As String, ByVal FunctionID As Integer) As Boolean
        ' Returns True on the first role of the user that has an applicationauthorization row for
        ' FunctionID. A user with no roles, or with no matching rows, gets False.
        Dim cmd As New OleDbCommand
        Dim dt As DataTable = GetUserRoles(UserID)
        cmd.Connection = m_con
        For Each r As Object In dt.Rows
            ' The Role column of each row from GetUserRoles is read as an Integer and used as a
            ' numeric literal.
            Dim role As Integer = r("Role")
            cmd.CommandText = "select count(*) from applicationauthorization where role = " & role & " and functionid = " & FunctionID
            If cmd.ExecuteScalar > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetFunctions() As DataTable
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter
        Dim dt As New DataTable

        cmd.Connection = m_con
        ' Brackets quote the table name function.
        cmd.CommandText = "select * from [function]"
        da.SelectCommand = cmd
        da.Fill(dt)
        Return dt
    End Function

    Public Function GetAuthorizedFunctions(ByVal RoleID As Integer) As DataTable
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter
        Dim dt As New DataTable

        cmd.Connection = m_con
        ' This returns only the role and functionid pairs for one role, with an empty table if
        ' none exist.
        cmd.CommandText = "select role, functionid from applicationauthorization where role = " & RoleID
        da.SelectCommand = cmd
        da.Fill(dt)
        Return dt
    End Function

    Public Sub DeleteFunctions(ByVal RoleID As Integer)
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        ' Removes every function grant for the role. Followed by one AddFunction call per
        ' function, this rewrites a role's set of functions.
        cmd.CommandText = "delete from applicationauthorization where role = " & RoleID
        cmd.ExecuteNonQuery()
        cmd.Dispose()

    End Sub

    Public Sub AddFunction(ByVal RoleID As Integer, ByVal FunctionID As Integer)
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        ' The id value comes from GetUpdateAuthorizationID, which is evaluated while this SQL text
        ' is built and before the insert runs. Nothing here checks whether the role and function
        ' pair already exists.
        cmd.CommandText = "insert into applicationauthorization (id, role, functionid) values ( " & GetUpdateAuthorizationID() & ", " & RoleID & ", " & FunctionID & ")"
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    'Password Policy
    Public Sub UpdatePasswordPolicy(ByVal policy As Entities.PasswordPolicy)
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        ' The statement has no WHERE clause, so every row of passwordpolicy gets these values.
        ' CInt of a Boolean gives -1 for True and 0 for False, and those are the numbers stored.
        cmd.CommandText = "update passwordpolicy set strongpassword = " & CInt(policy.StrongPassword) & ", validationexpression = '" & Replace(policy.ValidationRegularExpression, "'", "''") & "' , validationdescription = '" & Replace(policy.ValidationDescription, "'", "''") & "', passwordhistory = " & policy.PasswordHistory & ", passwordchangedays = " & policy.PasswordChangeDays & ", forcechangepasswordafterfirstlogin = " & CInt(policy.ForceChangePasswordAfterFirstLogin)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

#End Region

End Class
