Imports OleDb
Imports System.Data.SqlClient
Imports System.Web.UI
Imports Entities

Partial Public Class DataManager


#Region " Member Variables "


#End Region

#Region " Save Methods "
    
    ''' <summary>
    ''' Site, histology, behavior, grade and laterality are cut by 1-based position out of the
    ''' fixed-width abstract and stored as separate columns beside it. For example, characters 291
    ''' to 294 become site and 301 to 304 become histology. When IsNew is True, the AbsrefID
    ''' argument is ignored and a fresh id is used instead. The method returns the id of the row it
    ''' wrote.
    ''' </summary>
    Public Shared Function SaveAbstract(ByVal Abstract As String, ByVal Comment As String, ByVal MsgID As Integer, ByVal IsNew As Boolean, Optional ByVal AbsrefID As Integer = 0) As Integer
        Dim cmd As OleDbCommand
        Dim InsertStatement As String
        Dim Site As String
        Dim Behavior As String
        Dim Grade As String
        Dim Histology As String
        Dim Laterality As String

        Comment = Replace(Comment, "'", "''")
        ' The fields are cut before quotes are doubled. Doubling a quote lengthens the string and
        ' would shift every later column position.
        Site = Mid(Abstract, 291, 4)
        Histology = Mid(Abstract, 301, 4)
        Behavior = Mid(Abstract, 305, 1)
        Grade = Mid(Abstract, 306, 1)
        Laterality = Mid(Abstract, 295, 1)
        Abstract = Replace(Abstract, "'", "''")
        cmd = New OleDbCommand
        cmd.Connection = m_con
        ' When a transaction is open on the shared connection, the command is enlisted in it so
        ' the write commits or rolls back with the other work.
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        If IsNew Then
            ' The new id comes from GetUpdateAbsrefID and is both inserted and returned to the
            ' caller.
            AbsrefID = GetUpdateAbsrefID()

            cmd.CommandText = "insert into abstract(absrefid, abstract, msgid, [comment], histology, site, behavior, grade, laterality) " & _
            "values (" & AbsrefID & ", '" & Abstract & "', " & MsgID & ", '" & Comment & "', '" & Histology & "', '" & Site & "', '" & Behavior & "', '" & Grade & "', '" & Laterality & "')"
        Else
            cmd.CommandText = "update abstract set abstract =  '" & Abstract & "', " & _
                "[comment] = '" & Comment & "', " & _
                "histology = '" & Histology & "', " & _
                "site = '" & Site & "', " & _
                "behavior = '" & Behavior & "', " & _
                "grade = '" & Grade & "', " & _
                "laterality = '" & Laterality & "' " & _
                "where absrefid = " & AbsrefID
        End If
        cmd.ExecuteNonQuery()

        cmd.Dispose()
        Return AbsrefID
    End Function
    
#End Region

#Region " Methods for Viewing Logs "

    ''' <summary>
    ''' The where clause 1 = 2 matches no rows, so Fill returns an empty table that only carries the
    ''' errorslog columns. The caller adds rows to it and passes it to WriteToErrorsLog.
    ''' </summary>
    Public Shared Function GetErrorsTableForAdd() As DataTable
        Dim cb As OleDbCommandBuilder
        Dim dt As DataTable
        m_ad.SelectCommand = New OleDbCommand("select ErrorID, msgid, errormessage, stampdatetime, errorcode from errorslog where 1 = 2", m_con)
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        ' The command builder derives the insert statement from the select above. This is why the
        ' select must name exactly the columns the table carries.
        cb = New OleDbCommandBuilder(m_ad)
        m_ad.InsertCommand = cb.GetInsertCommand
        dt = New DataTable
        m_ad.Fill(dt)
        Return dt

    End Function

    ''' <summary>
    ''' This rebuilds the shared adapter's select and insert commands before updating. Update then
    ''' sends one insert for each row whose state is Added. The shared m_ad is overwritten here, so
    ''' calls that use it must not be interleaved.
    ''' </summary>
    Public Shared Sub WriteToErrorsLog(ByVal dt As DataTable)
        Dim cb As OleDbCommandBuilder
        m_ad.SelectCommand = New OleDbCommand("select ErrorID, msgid, errormessage, stampdatetime, errorcode from errorslog", m_con)
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        cb = New OleDbCommandBuilder(m_ad)
        m_ad.InsertCommand = cb.GetInsertCommand
        m_ad.Update(dt)
    End Sub

#End Region

    ''' <summary>
    ''' When no row matches, a message box is shown and an empty string is returned.
    ''' </summary>
    Public Shared Function GetHL7Message(ByVal MSGID As Integer) As String
        Dim cmd As New OleDbCommand
        Dim rdr As OleDbDataReader
        Dim Message As String = ""
        cmd.CommandText = "select [message] from hl7messages where msgid = " & MSGID
        cmd.Connection = m_con
        rdr = cmd.ExecuteReader
        If rdr.Read Then
            Message = rdr("Message")
        Else
            MsgBox("MSGID = " & MSGID & " not found.", MsgBoxStyle.OkOnly)
        End If
        rdr.Close()
        cmd.Dispose()
        Return Message
    End Function

#Region " Methods for Filtering "

    ''' <summary>
    ''' Only the first row of preferences is read. If the table is empty, the ByRef flags keep
    ''' whatever values the caller passed in.
    ''' </summary>
    Public Shared Sub ReadFilter(ByRef blnComplete As Boolean, ByRef blnReview As Boolean, ByRef blnConsult As Boolean, ByRef blnExported As Boolean, ByRef blnNonreportable As Boolean, ByRef blnNonRelevant As Boolean)
        Dim rdr As OleDbDataReader
        Dim cmd As New OleDbCommand("select * from preferences", m_con)
        rdr = cmd.ExecuteReader
        If rdr.Read Then
            blnComplete = rdr("filtercomplete")
            blnReview = rdr("filterreview")
            blnConsult = rdr("filterconsult")
            blnExported = rdr("filterexported")
            blnNonreportable = rdr("filternonreportable")
            blnNonRelevant = rdr("filternonrelevant")
        End If
        rdr.Close()
        cmd.Dispose()
    End Sub

    Public Shared Sub SaveFilter(ByRef blnComplete As Boolean, ByRef blnReview As Boolean, ByRef blnConsult As Boolean, ByRef blnExported As Boolean, ByRef blnNonreportable As Boolean, ByRef blnNonRelevant As Boolean)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        ' In VB, True is -1, so multiplying by -1 stores True as 1 and False as 0. The statement
        ' has no where clause, so every row of preferences receives the same flags.
        cmd.CommandText = "update preferences set filtercomplete = " & blnComplete * -1 & ", filterreview = " & blnReview * -1 & ", filterconsult = " & blnConsult * -1 & ", filterexported = " & blnExported * -1 & ", filternonreportable = " & blnNonreportable * -1 & ", filternonrelevant = " & blnNonRelevant * -1
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub


#End Region

#Region " Methods for Reading Data "

    ''' <summary>
    ''' Slot 0 is left at 0, and ids are stored from index 1, so UBound equals the number of
    ''' abstracts. For example, abstracts 17 and 18 give {0, 17, 18}, with UBound 2. With no
    ''' abstracts, the array is {0}, with UBound 0.
    ''' </summary>
    Public Shared Function GetAbsrefids(ByVal MsgID As Integer) As Integer()
        Dim rdr As OleDbDataReader
        Dim i As Integer
        Dim ids() As Integer
        Dim cmd As New OleDbCommand
        ReDim ids(0)

        cmd.CommandText = "select absrefid from abstract where msgid = " & MsgID
        cmd.Connection = m_con
        rdr = cmd.ExecuteReader
        Do While rdr.Read
            i = i + 1
            ' ReDim Preserve copies the array on every row to grow it by one slot.
            ReDim Preserve ids(i)
            ids(i) = rdr("absrefid")
        Loop
        rdr.Close()
        cmd.Dispose()
        Return ids

    End Function

        ''' <summary>
        ''' ExecuteScalar returns Nothing when no abstract has this id, so the caller receives
        ''' Nothing rather than an empty string.
        ''' </summary>
        Public Shared Function GetAbstracts(ByVal AbsrefID As Integer) As String
            Dim Abstract As String
            Dim cmd As New OleDbCommand
            cmd.CommandText = "select abstract from abstract where absrefid = " & AbsrefID
            cmd.Connection = m_con
            Abstract = cmd.ExecuteScalar
            cmd.Dispose()
            Return Abstract

        End Function


        ''' <summary>
        ''' This opens a separate connection from the given string and leaves m_con alone. Any
        ''' exception during Open yields False.
        ''' </summary>
        Public Shared Function CheckConection(ByVal CNS As String) As Boolean
            Dim con As OleDbConnection = New OleDbConnection

            con.ConnectionString = CNS
            Try
                con.Open()
                CheckConection = True

            Catch ex As Exception
                CheckConection = False
            Finally

                ' Close runs on both the success and failure paths. Closing a connection that
                ' never opened does nothing.
                con.Close()

            End Try

        End Function

    ''' <summary>
    ''' The argument is matched against Importlog.importid, so the result holds every logged error
    ''' for all messages of one import. It is returned in a table named loginfo.
    ''' </summary>
    Public Shared Function GetErrorLog(MSGID As Integer) As DataSet
        Dim da As New OleDbDataAdapter
        Dim ds As New DataSet
        ' The Jet provider needs cstr to turn the numeric error code into text. The other branch
        ' uses convert to do the same before joining the code to its description.
        If m_con.ConnectionString.Contains("Microsoft.Jet.OLEDB") Then
            da.SelectCommand = New OleDbCommand("select ErrorsLog.msgid as MessageID, LabName as ""Sending Facility"", ErrorMessage as Message, cstr(ErrorsLog.ErrorCode) +  ' - '  + ErrorCode.Description as ""Error Type"", ErrorsLog.StampDateTime as ""Stamp Date/Time"" from errorslog, errorcode, HL7Messages, Importlog where ErrorsLog.ErrorCode = ErrorCode.ErrCode and ErrorsLog.MsgID = HL7Messages.MsgID and HL7Messages.ImportID = ImportLog.ImportID and Importlog.importid = " & MSGID, m_con)
        Else
            da.SelectCommand = New OleDbCommand("select ErrorsLog.msgid as MessageID, LabName as ""Sending Facility"", ErrorMessage as Message, convert(varchar(11), ErrorsLog.ErrorCode) +  ' - '  + ErrorCode.Description as ""Error Type"", ErrorsLog.StampDateTime as ""Stamp Date/Time"" from errorslog, errorcode, HL7Messages, Importlog where ErrorsLog.ErrorCode = ErrorCode.ErrCode and ErrorsLog.MsgID = HL7Messages.MsgID and HL7Messages.ImportID = ImportLog.ImportID and Importlog.importid = " & MSGID, m_con)
        End If
        Try
            da.Fill(ds, "loginfo")
        Catch ex As Exception
            Throw ex
        Finally
            da.Dispose()
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Where is pasted into the statement as SQL text. It is wrapped in parentheses so that an OR
    ''' inside it cannot escape the join condition. For example, "a OR b" becomes "... =
    ''' abstract.msgid AND (a OR b)". An empty Where returns every abstract that has a matching
    ''' message.
    ''' </summary>
    Public Shared Function GetAbstractsByStatus(ByVal [Where] As String) As DataTable
        Dim SQL As String = ""
        Dim cmd As New OleDbCommand
        Dim da As OleDbDataAdapter
        Dim dt As New DataTable

        If [Where] = "" Then
            SQL = "select abstract.msgid, absrefid, abstract from abstract, hl7messages " & _
                "where hl7messages.msgid = abstract.msgid"
        Else
            SQL = "select abstract.msgid, absrefid, abstract from abstract, hl7messages " & _
                "where hl7messages.msgid = abstract.msgid " & _
                "AND (" & [Where] & ")"
        End If
        cmd.CommandText = SQL
        cmd.Connection = m_con
        da = New OleDbDataAdapter(cmd)
        da.Fill(dt)
        cmd.Dispose()
        da.Dispose()
        Return dt
    End Function


#End Region

#Region "Methods for Updating"

    ''' <summary>
    ''' Unlike most of the update methods, this one and the next two never enlist in m_oTran.
    ''' </summary>
    Public Shared Sub MarkPathReportComplete(ByVal MsgID As Integer)
        Dim cmd As New OleDbCommand("update HL7Messages set processingstatus = 1 where MsgID = " & MsgID)
        cmd.Connection = m_con
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Exported is a separate column, so marking a report exported leaves its processingstatus
    ''' unchanged.
    ''' </summary>
    Public Shared Sub MarkPathReportExported(ByVal MsgID As Integer)
        Dim cmd As New OleDbCommand("update HL7Messages set exported = 1 where MsgID = " & MsgID)
        cmd.Connection = m_con
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

Public Shared Sub MarkPathReportConsult(ByVal MsgID As Integer)
    Dim cmd As New OleDbCommand("update HL7Messages set processingstatus = 2 where MsgID = " & MsgID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()

End Sub

''' <summary>
''' One command object is reused for up to three statements, each run in turn within the same
''' transaction when one is open.
''' </summary>
Public Shared Sub MarkPathReportNonreportable(ByVal MsgID As Integer, ByVal Comment As String)
    Dim cmd As New OleDbCommand("update HL7Messages set processingstatus = 3 where MsgID = " & MsgID)
    cmd.Connection = m_con
    If Not m_oTran Is Nothing Then
        cmd.Transaction = m_oTran
    End If
    cmd.ExecuteNonQuery()

    cmd.CommandText = "update HL7Messages set reportabilitystatus = 3 where MsgID = " & MsgID
    cmd.ExecuteNonQuery()

    ' Notes are only overwritten when a comment is given. An empty comment keeps the existing
    ' notes.
    If Comment <> "" Then
        cmd.CommandText = "update HL7Messages set notes = '" & Replace(Comment, "'", "''") & "' where MsgID = " & MsgID
        cmd.ExecuteNonQuery()
    End If
    cmd.Dispose()
End Sub

''' <summary>
''' This matches MarkPathReportNonreportable except that reportabilitystatus is set to 5 instead of
''' 3.
''' </summary>
Public Shared Sub MarkPathReportNonreportableManually(ByVal MsgID As Integer, ByVal Comment As String)
    Dim cmd As New OleDbCommand("update HL7Messages set processingstatus = 3 where MsgID = " & MsgID)
    cmd.Connection = m_con
    If Not m_oTran Is Nothing Then
        cmd.Transaction = m_oTran
    End If
    cmd.ExecuteNonQuery()

    cmd.CommandText = "update HL7Messages set reportabilitystatus = 5 where MsgID = " & MsgID
    cmd.ExecuteNonQuery()

    If Comment <> "" Then
        cmd.CommandText = "update HL7Messages set notes = '" & Replace(Comment, "'", "''") & "' where MsgID = " & MsgID
        cmd.ExecuteNonQuery()
    End If
    cmd.Dispose()
End Sub


''' <summary>
''' The status columns are set in the opposite order to the other marking methods. Unlike them, the
''' notes are passed as a parameter, so the comment needs no quote doubling.
''' </summary>
Public Shared Sub MarkPathReportNocancer(ByVal MsgID As Integer, ByVal Comment As String)
    Dim cmd As New OleDbCommand("update HL7Messages set reportabilitystatus = 4 where MsgID = " & MsgID)
    cmd.Connection = m_con
    If Not m_oTran Is Nothing Then
        cmd.Transaction = m_oTran
    End If
    cmd.ExecuteNonQuery()

    cmd.CommandText = "update HL7Messages set processingstatus = 5 where MsgID = " & MsgID
    cmd.ExecuteNonQuery()

    If Comment <> "" Then
        cmd.CommandText = "update HL7Messages set notes = ? where MsgID = " & MsgID
        ' OleDb binds parameters by position to the ? marker, so the name given here is not used
        ' for matching.
        cmd.Parameters.AddWithValue("@notes", Comment)
        cmd.ExecuteNonQuery()
    End If
    cmd.Dispose()

End Sub

''' <summary>
''' This stores the two term counts passed in, replacing any counts already saved for the message.
''' </summary>
Public Shared Sub UpdateCancerTerms(ByVal MsgID As Integer, ByVal TotalTerms As Integer, _
                        ByVal TotalNegatedTerms As Integer)
    Dim cmd As OleDbCommand
    cmd = New OleDbCommand("update HL7Messages set totalcancerterms = " & TotalTerms & _
                           ", totalnegatedcancerterms = " & TotalNegatedTerms & " where MsgID = " & MsgID)
    If Not m_oTran Is Nothing Then
        cmd.Transaction = m_oTran
    End If
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
End Sub


''' <summary>
''' Both statements write the notes, so the comment replaces the stored notes even when it is empty,
''' clearing them.
''' </summary>
Public Shared Sub MarkPathReportReportable(ByVal MsgID As Integer, ByVal Comment As String)
    Dim cmd As New OleDbCommand("update HL7Messages set reportabilitystatus = 1, notes = '" & Replace(Comment, "'", "''") & "' where MsgID = " & MsgID)
    If Not m_oTran Is Nothing Then
        cmd.Transaction = m_oTran
    End If
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()

    cmd.CommandText = "update HL7Messages set processingstatus = 0, notes = '" & Replace(Comment, "'", "''") & "' where MsgID = " & MsgID
    cmd.ExecuteNonQuery()
    cmd.Dispose()

End Sub

    ''' <summary>
    ''' This is a single statement, so the status change and notes take effect together.
    ''' </summary>
    Public Shared Sub MarkPathReportReportableManually(ByVal MsgID As Integer, ByVal Comment As String)
        Dim cmd As New OleDbCommand("update HL7Messages set reportabilitystatus = 6, processingstatus = 0, notes = '" & Replace(Comment, "'", "''") & "' where MsgID = " & MsgID)
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.Connection = m_con
        cmd.ExecuteNonQuery()
        cmd.Dispose()

    End Sub

    ''' <summary>
    ''' No return type is declared, so under Option Strict Off the function returns Object holding a
    ''' Boolean. A missing message gives Nothing from ExecuteScalar, which compares as 0 and so
    ''' yields False.
    ''' </summary>
    Public Shared Function IsPathReportExported(ByVal MsgID As Integer)
        Dim ReturnValue As Boolean
        Dim cmd As New OleDbCommand("select exported from HL7Messages where MsgID = " & MsgID)
        cmd.Connection = m_con
        If cmd.ExecuteScalar = 1 Then
            ReturnValue = True
        Else
            ReturnValue = False
        End If
        cmd.Dispose()
        Return ReturnValue
    End Function

#End Region

#Region " Methods for Deleting "

    ''' <summary>
    ''' The message row is deleted first, then every abstract that refers to it.
    ''' </summary>
    Public Shared Sub DeletePathReport(ByVal MsgID As Integer, ByVal Comment As String)
        Dim cmd As New OleDbCommand("delete from HL7Messages where MsgID = " & MsgID)
        cmd.Connection = m_con
        cmd.ExecuteNonQuery()
        cmd.CommandText = "delete from abstract where msgid = " & MsgID
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

#End Region

#Region " Methods for Reading "

    ''' <summary>
    ''' A database null in notes is returned as an empty string.
    ''' </summary>
    Public Shared Function GetPathNotes(ByVal MsgID As Integer) As String
        Dim cmd As New OleDbCommand("select notes from HL7Messages where MsgID = " & MsgID)
        Dim Notes As Object
        cmd.Connection = m_con
        Notes = cmd.ExecuteScalar
        If IsDBNull(Notes) Then Notes = ""
        Return CStr(Notes)
    End Function

    ''' <summary>
    ''' When no message has this id, ExecuteScalar gives Nothing, which converts to 0.
    ''' </summary>
    Public Shared Function CheckReportStatus(ByVal MsgID As Integer) As Integer
        ' 0 = unprocessed, 1 = complete, 2 = consult, 3 = non-reportable
        Dim cmd As New OleDbCommand("select processingstatus from HL7Messages where msgid = " & MsgID)
        Dim ReportStatus As Integer
        cmd.Connection = m_con
        ReportStatus = cmd.ExecuteScalar
        cmd.Dispose()
        Return ReportStatus
    End Function
#End Region


    ''' <summary>
    ''' The dictionary keeps items numbered up to 9999 that have a column start. Three lookup
    ''' columns are then filled, one row at a time, with three further queries per row.
    ''' </summary>
    Public Shared Function GetNAACCRDictionary() As DataTable
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter
        Dim dr As DataRow
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "select * from naaccrtable where naaccr_item_no <= 9999 and " & _
            "columnstart is not null"

        da.SelectCommand = cmd
        cmd.Connection = m_con
        da.Fill(dt)
        dt.Columns.Add(New DataColumn("PathField"))
        dt.Columns.Add(New DataColumn("PipeField"))
        dt.Columns.Add(New DataColumn("PipeSeq"))
        For Each dr In dt.Rows
            dr("PathField") = GetPathFieldByNAACCRNumber(dr("NAACCR_Item_No"))
            dr("PipeField") = GetPipeFieldByNAACCRNumber(dr("NAACCR_Item_No"))
            dr("PipeSeq") = GetPipeSeqByNAACCRNumber(dr("NAACCR_Item_No"))
        Next


        ' AcceptChanges clears the Modified state that the filled columns left, so the cached
        ' table in m_Dictionary has no pending changes.
        dt.AcceptChanges()
        m_Dictionary = dt

        cmd.Dispose()

        Return dt

    End Function

    Public Shared Function GetNAACCRFields() As DataTable
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter
        ' m_datamap supplies the table name. Rows are kept only where the database's isnumeric
        ' reports the item number as numeric.
        cmd.CommandText = "select * from " & m_datamap & " where isnumeric(naaccritemno)=1"
        da.SelectCommand = cmd
        cmd.Connection = m_con
        da.Fill(dt)
        cmd.Dispose()
        da.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Returns True when at least one abstractfields row has this item number, and False when there
    ''' are none.
    ''' </summary>
    Public Shared Function IsUserSelectedField(ByVal Item As Integer) As Boolean
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        cmd.CommandText = "SELECT count(*) from abstractfields where naaccr_item_no = " & Item
        cmd.Connection = m_con
        Dim i As Integer = cmd.ExecuteScalar
        cmd.Dispose()
        If i > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when at least one pipepathdisplay row has this sequence, and False when there
    ''' are none.
    ''' </summary>
    Public Shared Function IsUserSelectedPipePathField(ByVal Item As Integer) As Boolean
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        cmd.CommandText = "SELECT count(*) from pipepathdisplay where pipesequence = " & Item
        cmd.Connection = m_con
        Dim i As Integer = cmd.ExecuteScalar
        cmd.Dispose()
        If i > 0 Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function GetPathFieldByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim Field As String = ""
        Dim i As Integer
        cmd.Connection = m_con
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "select datafieldname from " & m_datamap & " where datafieldname is not null and " & _
            "naaccritemno = " & NAACCRNumber
        Field = cmd.ExecuteScalar
        ' VB string comparison treats Nothing as equal to "", so a missing row also falls through
        ' to the obxtextmap lookup.
        If Field = "" Then
            cmd.CommandText = "select OBXTEXT from obxtextmap where naaccrtext = " & NAACCRNumber
            Field = cmd.ExecuteScalar
        End If

        ' When neither table has a match, the result becomes "" instead of Nothing.
        If Field Is Nothing Then Field = ""

        cmd.Dispose()
        Return Field

    End Function

    Public Shared Function GetPipeFieldByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim Field As String = ""
        Dim i As Integer
        cmd.Connection = m_con
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "select datafieldname from pipedelimitedmap where datafieldname is not null and " & _
            "naaccr_item_no = " & NAACCRNumber
        Field = cmd.ExecuteScalar
        ' A missing mapping returns "" instead of Nothing.
        If Field Is Nothing Then Field = ""
        cmd.Dispose()
        Return Field

    End Function

    Public Shared Function GetNAACCRNameByPipeSeq(ByVal Sequence As Integer) As String
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim Field As String = ""
        Dim i As Integer
        cmd.Connection = m_con
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "select naaccritemname from pipedelimitedmap where sequence = " & Sequence
        Field = cmd.ExecuteScalar
        ' A missing sequence returns "" instead of Nothing.
        If Field Is Nothing Then Field = ""
        cmd.Dispose()
        Return Field

    End Function


    Public Shared Function GetPipeSeqByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand

        Dim Sequence As Integer
        Dim i As Integer
        cmd.Connection = m_con
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "select sequence from pipedelimitedmap where naaccr_item_no = " & NAACCRNumber
        ' Sequence is an Integer, so a missing mapping becomes 0 and the function returns "0".
        Sequence = cmd.ExecuteScalar
        cmd.Dispose()
        Return CStr(Sequence)

    End Function

    ''' <summary>
    ''' This has no Nothing guard, so an item with no row returns Nothing.
    ''' </summary>
    Public Shared Function GetHL7ElementByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim Field As String = ""
        Dim i As Integer
        cmd.Connection = m_con

        cmd.CommandText = "select hl7element from " & m_datamap & " where " & _
            "naaccritemno = " & NAACCRNumber
        Field = cmd.ExecuteScalar
        cmd.Dispose()
        Return Field
    End Function


    ''' <summary>
    ''' As with the HL7 element lookup, an item missing from naaccrtable returns Nothing.
    ''' </summary>
    Public Shared Function GetFieldPromptByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim Field As String = ""
        Dim i As Integer
        cmd.Connection = m_con

        cmd.CommandText = "select prompting from naaccrtable where " & _
            "naaccr_item_no = " & NAACCRNumber
        Field = cmd.ExecuteScalar
        cmd.Dispose()
        Return Field
    End Function

    Public Shared Function GetLookupTable(ByVal Table As String, Optional ByVal Search As String = "", Optional ByVal blnCodeWithLabel As Boolean = True, Optional ByVal blnInsertBlankRow As Boolean = True) As DataTable
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        If blnCodeWithLabel Then
            ' The label column is built as the code, two spaces, and the label. For example, value
            ' 1 with label Left reads "1  Left".
            cmd.CommandText = "SELECT value as Code, value + '  ' + Label as label from " & Table
        Else
            cmd.CommandText = "SELECT value as Code, rtrim(Label) as Label from " & Table
        End If
        If Search <> "" Then
            ' The search text is passed as a parameter, wrapped in % wildcards, so it matches
            ' anywhere in the label.
            cmd.CommandText = cmd.CommandText & " where label like ?"
            cmd.Parameters.AddWithValue("@Search", "%" & Search & "%")

        End If
        da.SelectCommand = cmd
        cmd.Connection = m_con
        da.Fill(dt)
        If blnInsertBlankRow Then
            Dim dr As DataRow
            dr = dt.NewRow
            dr("Code") = ""
            ' DataTable column lookup ignores case, so "Label" also finds the lower-case alias
            ' from the code-with-label query. The blank row is inserted at index 0, so it comes
            ' first.
            dr("Label") = ""
            dt.Rows.InsertAt(dr, 0)
        End If
        cmd.Dispose()

        Return dt
    End Function

#Region "Delete Methods"

    Public Shared Sub DeleteAbstract(ByVal AbsrefID As Integer)
        Dim cmd As New OleDbCommand("delete from abstract where absrefid = " & AbsrefID)
        cmd.Connection = m_con

        ' The delete runs through ExecuteScalar, and no affected-row count is returned. An id that
        ' matches no row changes nothing.
        Dim ReturnValue As String = cmd.ExecuteScalar

        cmd.Dispose()

    End Sub

#End Region


End Class
