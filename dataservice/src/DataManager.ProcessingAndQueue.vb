' Reads and writes the records that turn HL7 pathology messages into fixed-width abstracts, and
' moves payloads in and out of a separate message-queue database. Every method works on the shared
' connections m_con or m_conPhinms. Methods on m_con join the open transaction m_oTran when one
' exists, so their changes commit or roll back with the caller's other work.
' ReadPathIdentifiersPosition has to run before either AddAbstract method, because it loads the
' column positions (m_ColPathReportNo, m_ColLabIDNo) that they write into. Translate applies the
' per-field conversion rules that both abstract builders use for each dictionary field.
Option Strict Off
Option Explicit On 

Imports Entities
Imports OleDb
Imports System.Math


Partial Public Class DataManager


#Region " HL7 message processing "

    ''' <summary>
    ''' Deletes a message by id, inside m_oTran when one is open, so a rollback restores the row.
    ''' </summary>
    Public Shared Sub DeleteHL7Message(ByVal MSGID As Integer)
        Dim mcomm As New OleDbCommand
        mcomm.Connection = m_con

        If Not m_oTran Is Nothing Then
            mcomm.Transaction = m_oTran
        End If
        mcomm.CommandText = "delete from HL7Messages where msgid = " & MSGID
        mcomm.ExecuteNonQuery()
        mcomm.Dispose()
    End Sub

    ' 200604 This function is no longer being used.
    Public Shared Function GetColumnHeader(ByVal itemno As Integer) As String
        Dim mcomm As New OleDbCommand("select description from naaccrtable where naaccr_item_no = " & itemno)
        mcomm.Connection = m_con
        Dim res As String = mcomm.ExecuteScalar
        mcomm.Dispose()
        Return res
    End Function

    ''' <summary>
    ''' Looks up the conversion rule for Field in maptable and applies it to Value. Rules are an
    ''' action name, optionally followed by arguments in parentheses.
    ''' </summary>
    Public Shared Function Translate(ByVal Value As String, ByVal Field As String, Optional ByVal maptable As String = "datamap") As String
        Dim mcomm As OleDbCommand = New OleDbCommand("select conversion from " & maptable & " where datafieldname = ?")
        Dim action As String = ""
        Dim values As String = ""
        Dim params() As String

        mcomm.Connection = m_con
        If Not m_oTran Is Nothing Then
            mcomm.Transaction = m_oTran
        End If
        mcomm.Parameters.AddWithValue("?", If(Field, ""))

        Dim res As Object = mcomm.ExecuteScalar

        ' A mapping row whose conversion is null leaves the value untouched.
        If IsDBNull(res) Then
            Return Value
        End If

        ' When no row matches, ExecuteScalar gives Nothing, which compares equal to "" here. The
        ' action then stays "", no case runs and Value is returned unchanged.
        If res <> "" Then
            'Parse action and values
            If res.IndexOf("(") > 0 Then
                action = Trim(res.Substring(0, res.IndexOf("(")))
                values = Trim(res.Substring(res.IndexOf("(") + 1))
                values = values.Substring(0, values.Length - 1)
                params = GetParameters(values)
            Else
                action = res
            End If
        End If
        Select Case action
            Case "NAACCRDATE"
                ' Reorders an 8-character value, taking characters 5-6, then 7-8, then 1-4. For
                ' example, "12345678" becomes "56781234". Values of any other length pass through
                ' unchanged.
                If Len(Value) = 8 Then
                    Value = Mid(Value, 5, 2) & Mid(Value, 7, 2) & Mid(Value, 1, 4)
                End If
            Case "REPLACE"
                Value = Replace(Value, params(0), params(1))
            ' Reuses the same command against the table named in params(0). A code with no match
            ' yields Nothing, which the check below turns into "".
            Case "LOOKUP"
                mcomm.CommandText = "select NAACCRCODE from " & params(0) & " where HL7CODE = ?"
                mcomm.Parameters.Clear()
                mcomm.Parameters.AddWithValue("?", If(Value, ""))
                Value = mcomm.ExecuteScalar
        End Select

        If Value Is Nothing Then
            Value = ""
        End If

        mcomm.Dispose()
        Return Value
    End Function

    ''' <summary>
    ''' Writes one audit row. The log id comes from GetUpdateLogID, and the timestamp is the current
    ''' time converted to text.
    ''' </summary>
    Public Shared Sub LogUserAction(ByVal MsgID As Integer, ByVal AbsrefID As Integer, ByVal BatchID As Integer, ByVal ActionCode As Int16, ByVal UserID As String, ByVal Comment As String)
        Dim cmd As OleDbCommand = _
        New OleDbCommand("insert into useractionlog (logid, actioncode, userid, msgid, absrefid, datetimestamp, [comment]) " & _
                        "values (" & GetUpdateLogID(m_con, Nothing) & ", " & ActionCode & ", ?, " & MsgID & ", " & AbsrefID & ", '" & CStr(Now) & "', ?)")
        ' OleDb binds "?" markers by position, so UserID must be added before Comment to match the
        ' SQL.
        cmd.Parameters.AddWithValue("?", If(UserID, ""))
        cmd.Parameters.AddWithValue("?", If(Comment, ""))
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If


        cmd.Connection = m_con
        Try
            cmd.ExecuteScalar()
            cmd.Dispose()
        Catch ex As Exception
            MsgBox("Error logging user action: " & Chr(13) & Chr(10) & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Fills the shared m_obxmaptable and returns that same instance, so every caller sees the same
    ''' table object.
    ''' </summary>
    Public Shared Function LoadOBXTextMap() As DataTable
        'Load OBX textmap, this is no longer limited to pathology.
        Dim adapter As New OleDbDataAdapter("select * from obxtextmap", m_con)
        adapter.Fill(m_obxmaptable)
        Return m_obxmaptable
    End Function

    ''' <summary>
    ''' Returns optionalcolumn from the first preferences row the provider gives back.
    ''' </summary>
    Public Shared Function GetOptionalColumn() As String
        Dim cmd As New OleDbCommand

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        cmd.CommandText = "select optionalcolumn from preferences"
        cmd.Connection = m_con
        Return cmd.ExecuteScalar
    End Function

   
    ''' <summary>
    ''' Reads both position columns from the first preferences row and copies them into the shared
    ''' fields. If the table is empty, the values passed in by reference are kept and copied
    ''' instead.
    ''' </summary>
    Public Shared Sub ReadPathIdentifiersPosition(ByRef Lab As Integer, ByRef report As Integer)
        Dim cmd As New OleDbCommand("select * from preferences")
        cmd.Connection = m_con
        Dim rst As OleDbDataReader = cmd.ExecuteReader
        If rst.Read Then
            report = rst.Item("PathReportNumberPosition")
            Lab = rst.Item("pathlabidposition")
        End If
        m_ColPathReportNo = report
        m_ColLabIDNo = Lab
        rst.Close()
        cmd.Dispose()
    End Sub

    ' 200604 This function is no longer being used.
    Public Shared Function AddAbstract(ByVal msgid As Integer, ByVal UserID As String) As Integer
        Dim cmd As New OleDbCommand
        Dim r As DataRow
        'Added for new pathology structure.
        Dim rst As OleDbDataReader

        Dim absttxt As String
        Dim sfield As String
        Dim val As String
        Dim lez As String
        Dim pathologyreport As String
        Dim seqno As Integer
        Dim labid As String
        Dim start As Integer
        Dim ending As Integer
        Dim absrefID As Integer

        Try
            cmd.Connection = m_con
            If Not m_oTran Is Nothing Then
                cmd.Transaction = m_oTran
            End If

            'Getting pathology fields


            cmd.CommandText = "select * from msh, pid, orc, obr, pv1, obxcombinedtexts where msh.msgid = pid.msgid and pid.msgid = obr.msgid and obr.pathid = orc.pathid and pv1.msgid = msh.msgid and obxcombinedtexts.msgid = msh.msgid and msh.msgid = " & msgid
            rst = cmd.ExecuteReader

            val = ""
            sfield = ""

            ' The abstract is a fixed-width record of spaces. Each field is overlaid at its own
            ' column, so the positions in m_Dictionary must fall inside this length.
            absttxt = Space(6694)  'pathAware
            If rst.Read Then
                'Add pathreport id, alab code text filed C67*5368+19 B filed C67+18 'A' record A67


                For Each r In m_Dictionary.Rows

                    sfield = r("NAACCR_Item_No")
                    sfield = r("PathField")
                    If sfield <> "" Then
                        If Not IsDBNull(rst(sfield)) Then
                            val = Translate(rst(sfield), sfield)
                            ' The Mid statement never changes the string's length. A value longer
                            ' than fieldlength is cut off. A shorter value replaces only its own
                            ' length, so with columnstart 10, fieldlength 3 and "AB", columns
                            ' 10-11 change and column 12 stays a space.
                            Mid(absttxt, r("columnstart"), r("fieldlength")) = val
                        End If
                    End If

                Next

                If Not IsDBNull(rst("pathlabid")) Then
                    labid = rst("pathlabid")
                End If
                Dim ind1 As Integer, ind2 As Integer
                ' Keeps the text between the first two carets. For example, "x^LAB^y" gives ind1 =
                ' 2 and ind2 = 6, so Mid(labid, 3, 3) = "LAB". With fewer than two carets the
                ' whole value is kept.
                If labid <> "" Then
                    ind1 = InStr(labid, "^")
                    ind2 = InStr(ind1 + 1, labid, "^")
                    If ind1 > 0 And ind2 > 0 Then
                        labid = Mid(labid, ind1 + 1, ind2 - ind1 - 1)
                    End If
                End If

                'Obtaining pathology report number and lab id from module fields
                If IsDBNull(rst("PATHREPORTNUMBER")) Then
                    MsgBox("Path report number cannot be null.")
                    Throw New Exception("Path report number cannot be null. AddAbstract.")
                Else
                    pathologyreport = rst("PATHREPORTNUMBER")
                End If

                'Adding Lab ID

                Mid(absttxt, m_ColPathReportNo, 15) = pathologyreport
                Mid(absttxt, m_ColLabIDNo, 15) = labid
                Mid(absttxt, 1, 1) = "A"
                Mid(absttxt, 19, 1) = "B"

                rst.Close()
                'Adding UserID and date
                Mid(absttxt, 413, 3) = UserID
                ' Single quotes are doubled only after every overlay, because the text is embedded
                ' in a quoted SQL literal. Doubling lengthens the string, so the column positions
                ' are only valid before this step.
                absttxt = Replace(absttxt, "'", "''") 'pathAware
                absrefID = GetUpdateAbsrefID() 'pathAware

                cmd.CommandText = "insert into abstract(absrefid, abstract, msgid) values (" & absrefID & ", '" & absttxt & "', " & msgid & ")"

                cmd.ExecuteNonQuery()
                rst.Close()
            Else 'If it doesn't read value, it should not be here
                cmd.Dispose()
                Throw New Exception("No record selected to create abstract.") 'pathAware
            End If
            cmd.Dispose()
            Return absrefID

        Catch ex As Exception
            If Not rst Is Nothing AndAlso Not rst.IsClosed Then rst.Close()
            cmd.Dispose()
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a one-way schema and data migration when the stored version is older than "4.00.01".
    ''' The steps run on m_con without m_oTran.
    ''' </summary>
    Public Shared Sub UpgradeDB()
        Dim cmd As New OleDbCommand
        Dim adp As OleDbDataAdapter
        Dim selcmd As OleDbCommand
        Dim usrs As DataTable
        Dim usr As DataRow


        cmd.Connection = m_con

        Try
            cmd.CommandText = "SELECT VERSION FROM DBVERSION"
            Dim version As String = cmd.ExecuteScalar
            ' This is an ordinal string comparison, so it orders versions correctly only when
            ' their parts have equal widths. For example, "4.00.00" < "4.00.01" is true.
            If version < "4.00.01" Then
                'Updating ROLEID
                cmd.CommandText = "UPDATE BASEID SET ROLEID = 4, SEARCHTERMSCOMBINEDID = 10000, SEARCHTERMSSITEID = 10000, AUTHORIZATIONID = 200, PRENEGATIONID = 1000, POSTNEGATIONID = 1000;"
                cmd.ExecuteNonQuery()

                'Setting autocodingstatus to default 0
                cmd.CommandText = "UPDATE HL7MESSAGES SET SITEAUTOCODED =0, HISTOLOGYAUTOCODED = 0, BEHAVIORAUTOCODED = 0; "
                cmd.ExecuteNonQuery()

                'Geting codingstatus from 3 values and setting autocoding status to 1.  If coding status 1, site, histo 2, histo, behavior 3 behavior & site. 
                cmd.CommandText = "UPDATE HL7MESSAGES SET SITEAUTOCODED = 1 WHERE AUTOCODINGSTATUS = 1;"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE HL7MESSAGES SET HISTOLOGYAUTOCODED = 1  WHERE AUTOCODINGSTATUS = 2;"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE HL7MESSAGES SET BEHAVIORAUTOCODED = 1 WHERE AUTOCODINGSTATUS = 3;"
                cmd.ExecuteNonQuery()

                'Updating Speciment SPMID FIELD
                cmd.CommandText = "UPDATE OBX SET SPMID = 0 WHERE SPMID IS NULL;"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE OBXCOMBINEDTEXTS SET SPMID = 0 WHERE SPMID IS NULL;"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "UPDATE PREFERENCES SET FILTERNONRELEVANT = 0 WHERE FILTERNONRELEVANT IS NULL;"
                cmd.ExecuteNonQuery()

                'Resetting indexedtexts, negatedterms to null

                cmd.CommandText = "UPDATE OBXCOMBINEDTEXTS SET SITEINDEXEDTEXT = '', HISTOLOGYINDEXEDTEXT  = '', FILTERINDEXEDTEXT = '', NEGATEDSITES = '', NEGATEDHISTOLOGIES = '', NEGATEDFILTERS = '';"
                cmd.ExecuteNonQuery()

                cmd.CommandText = "INSERT INTO ROLE(ROLEID, DESCRIPTION) VALUES (3, 'System Administrator');"
                cmd.ExecuteNonQuery()

                usrs = New DataTable
                selcmd = New OleDbCommand
                adp = New OleDbDataAdapter
                ' The adapter reads through cmd, so the CommandText set next is the query Fill
                ' runs. The inserts therefore use a separate command, selcmd.
                adp.SelectCommand = cmd

                selcmd.Connection = m_con
                'changing all coder admin roles into role id 3
                cmd.CommandText = "select distinct userid from userrole where role = 2"
                adp.Fill(usrs)
                ' Adds a role 3 row for each user holding role 2. The existing role 2 rows stay in
                ' place.
                For Each usr In usrs.Rows
                    selcmd.CommandText = "insert into userrole(userid, role) values (?, 3)"
                    selcmd.Parameters.Clear()
                    selcmd.Parameters.AddWithValue("?", usr("userid"))
                    selcmd.ExecuteNonQuery()
                Next

                ' The version is written last, so a run that fails partway leaves the old version
                ' stored and the whole block runs again on the next start.
                cmd.CommandText = "UPDATE DBVERSION SET VERSION = '" & "4.00.01" & "'"
                cmd.ExecuteNonQuery()

                adp.Dispose()
                cmd.Dispose()
                selcmd.Dispose()
            End If

        Catch ex As Exception
            MsgBox("UpgradeDB " & vbCrLf & "Error upgrading the database, application cannot continue." & vbCrLf & Err.Description, MsgBoxStyle.Critical, "eMaRC Plus")
            Throw ex
        End Try

    End Sub


    ' 200604 This function is no longer being used.
    Public Shared Function AddAbstractFromPipeDelimited(ByVal Message() As String, ByVal MsgID As Integer, ByVal UserID As String) As Integer
        Dim cmd As New OleDbCommand
        Dim r As DataRow
        Dim absttxt As String
        Dim sfield As String
        Dim pathfield As String
        Dim val As String
        Dim lez As String
        Dim pathologyreport As String
        Dim seqno As Integer
        Dim labid As String
        Dim start As Integer
        Dim ending As Integer
        Dim absrefID As Integer

        Try
            cmd.Connection = m_con
            If Not m_oTran Is Nothing Then
                cmd.Transaction = m_oTran
            End If

            'Getting pathology fields

            val = ""
            sfield = ""

            absttxt = Space(6694) 'pathAware
            'Add pathreport id, alab code text filed C67*5368+19 B filed C67+18 'A' record A67


            For Each r In m_Dictionary.Rows

                sfield = r("NAACCR_Item_No")
                pathfield = r("pathfield")
                ' PipeSeq is 1-based while Message is 0-based. Entries whose position falls
                ' outside the array are skipped, leaving spaces in their columns.
                seqno = r("PipeSeq") - 1
                If seqno >= 0 And seqno <= UBound(Message) Then
                    ' Uses the pipedelimitedmap rules, keyed on the dictionary's pathfield rather
                    ' than on the NAACCR item number.
                    val = Translate(Message(seqno), pathfield, "pipedelimitedmap")
                    Mid(absttxt, r("columnstart"), r("fieldlength")) = val
                End If
            Next
            ' Indices 2 and 22 are read directly, so Message must hold at least 23 elements or an
            ' IndexOutOfRangeException is thrown.
            labid = Message(2)

            'Obtaining pathology report number and lab id from module fields
            pathologyreport = Message(22)

            'Adding Lab ID
            Mid(absttxt, m_ColPathReportNo, 15) = pathologyreport
            Mid(absttxt, m_ColLabIDNo, 15) = labid
            Mid(absttxt, 1, 1) = "A"
            Mid(absttxt, 19, 1) = "B"
 
            'Adding UserID and date
            Mid(absttxt, 413, 3) = UserID
            absttxt = Replace(absttxt, "'", "''") 'pathaware
            absrefID = GetUpdateAbsrefID() 'pathAware

            cmd.CommandText = "insert into abstract(absrefid, abstract, msgid) values (" & absrefID & ", '" & absttxt & "', " & MsgID & ")"

            cmd.ExecuteNonQuery()
            cmd.Dispose()

            Return absrefID

        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " PHINMS Related Functions "

    ''' <summary>
    ''' Lists the rows of the queue table named by queuename whose service matches servicecode,
    ''' oldest ReceivedTime first. The table name is concatenated into the SQL, and only the service
    ''' is bound as a parameter.
    ''' </summary>
    Public Shared Function GetPHINMSQueue(ByVal queuename As String, ByVal servicecode As String) As DataTable
        Dim mcomm As New OleDbCommand
        Dim res As New DataTable
        Dim adapter As OleDbDataAdapter

        mcomm.Connection = m_conPhinms
        '201202 Added the columns  
        'Added column 28Feb2012 pathaware
        mcomm.CommandText = "select RecordID, MessageID, PayloadName, Service, Action, " & _
                            "Arguments, FromPartyID, MessageRecipient, " & _
                            "ErrorCode, ErrorMessage, " & _
                            "ApplicationStatus, Encryption, ReceivedTime, LastUpdateTime " & _
                            "from " & queuename & " where service = ? order by ReceivedTime"
        mcomm.Parameters.AddWithValue("?", If(servicecode, ""))

        adapter = New OleDbDataAdapter(mcomm)
        adapter.Fill(res)
        mcomm.Dispose()
        adapter.Dispose()
        Return res
    End Function

    ''' <summary>
    ''' Returns "" when the stored content is null. If no row has this id, or the query fails after
    ''' the message is shown, Nothing is returned.
    ''' </summary>
    Public Shared Function GetFileContentFromPHINMSQueue(ByVal RecordID As Integer, ByVal Queue As String) As String
        Dim cmd As New OleDbCommand
        Dim res As Object
        cmd.CommandText = "select payloadtextcontent from " & Queue & " where recordid = " & RecordID
        cmd.Connection = m_conPhinms

        Try
            res = cmd.ExecuteScalar
            If IsDBNull(res) Then
                res = ""
            End If

        Catch ex As Exception
            MsgBox("Error getting file content from the PHINMS Queue." & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        End Try
        cmd.Dispose()
        Return res
    End Function

    ''' <summary>
    ''' Takes the first row still pending (null applicationstatus), optionally limited to one
    ''' service. There is no ORDER BY, so the provider decides which pending row comes first.
    ''' </summary>
    Public Shared Function GetFileContentFromPHINMSQueue(ByVal Queue As String, ByVal ServiceCode As String, ByRef Payloadname As String, ByRef ID As Integer) As String
        Dim cmd As New OleDbCommand
        Dim rst As OleDbDataReader

        If ServiceCode <> "" Then
            cmd.CommandText = "select recordid, payloadtextcontent, payloadname from " & Queue & " where applicationstatus is null and service = ?"
            cmd.Parameters.AddWithValue("?", ServiceCode)
        Else
            cmd.CommandText = "select recordid, payloadtextcontent, payloadname from " & Queue & " where applicationstatus is null"
        End If
        cmd.Connection = m_conPhinms

        rst = cmd.ExecuteReader
        ' With nothing pending it returns "" and leaves Payloadname and ID as the caller passed
        ' them.
        If Not rst.Read Then
            rst.Close()
            Return ""
        End If

        ' A null payload name falls back to "test.txt", so callers always get a name with content.
        Payloadname = If(IsDBNull(rst("PayloadName")), "test.txt", rst("PayloadName"))
        ID = rst("RecordID")

        GetFileContentFromPHINMSQueue = rst("PayloadTextContent")
        rst.Close()


    End Function

    ''' <summary>
    ''' Any non-null status takes the row out of the pending set read by the overload above. A
    ''' Status of Nothing is stored as "".
    ''' </summary>
    Public Shared Sub SetPHINMSApplicationStatus(ByVal RecordID As Integer, ByVal Queue As String, ByVal Status As String)
        Dim cmd As New OleDbCommand
        cmd.Connection = m_conPhinms

        cmd.CommandText = "update " & Queue & " set applicationstatus = ? where recordid = " & RecordID
        cmd.Parameters.AddWithValue("?", If(Status, ""))
        cmd.ExecuteNonQuery()

        cmd.Dispose()

    End Sub

#End Region

#Region "HL7 Metadata and Templates"
#Region " Get HL7 Metadata "
    ''' <summary>
    ''' Returns the element name at position seq of the given segment, or Nothing when no definition
    ''' matches.
    ''' </summary>
    Public Shared Function GetHL7FieldName(ByVal seq As Integer, ByVal segment As String) As String
        Dim cmd As New OleDbCommand
        Dim name As String
        cmd.Connection = m_con
        cmd.CommandText = "select elementname from segmentdefs where seq = " & seq & " and segment = ?"
        cmd.Parameters.AddWithValue("?", If(segment, ""))
        name = cmd.ExecuteScalar
        cmd.Dispose()
        Return name
    End Function

    ''' <summary>
    ''' Returns the datatype's component names in seq order, so row index matches component
    ''' position.
    ''' </summary>
    Public Shared Function GetHL7Components(ByVal datatype As String) As DataTable
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "select componentname from datatype where datatype = ? order by seq"
        cmd.Parameters.AddWithValue("?", If(datatype, ""))
        Dim tb As New DataTable
        Dim adp As New OleDbDataAdapter(cmd)
        adp.Fill(tb)
        cmd.Dispose()
        adp.Dispose()
        Return tb
    End Function

    ''' <summary>
    ''' The seq found is held as an Integer and returned as text. No match gives Nothing, which
    ''' becomes 0, so the caller gets "0".
    ''' </summary>
    Public Shared Function GetHL7FieldOrdinal(ByVal Segment As String, ByVal FieldName As String) As String
        Dim cmd As New OleDbCommand
        Dim name As Integer
        cmd.Connection = m_con
        cmd.CommandText = "select seq from segmentdefs where elementname = ? and segment = ?"
        cmd.Parameters.AddWithValue("?", If(FieldName, ""))
        cmd.Parameters.AddWithValue("?", If(Segment, ""))
        name = cmd.ExecuteScalar
        cmd.Dispose()
        Return name
    End Function
#End Region

#End Region

End Class
