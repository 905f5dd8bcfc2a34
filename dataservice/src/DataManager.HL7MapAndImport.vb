Option Strict Off
Option Explicit On

Imports Entities
Imports OleDb
Imports System.IO


Partial Public Class DataManager

    ''' <summary>
    ''' Gets the datatable containing the data type 
    ''' </summary>
    ''' <param name="strItemSpecifier">The specific element we will be getting the datatype for. E.g OBR.4.1 gets the first component of the 4th field
    ''' of the obr segment</param>
    ''' <param name="blnShowFullPath">whether or not to 'explode' the path provided. We will assume that a datatype will be provided in the literal file
    ''' so this will not be exploded</param>
    ''' <returns>the datatable containing the data type for the specified element</returns>
    Public Shared Function GetHL7DataElementAttributes(ByVal strItemSpecifier As String, Optional ByVal blnShowFullPath As Boolean = False) As DataTable
        ' Splits the specifier only to read the segment name and field number, then looks up the
        ' whole specifier in the map table named by m_datamap and returns a one-row table. A match
        ' fills the data type, the NAACCR columns and Field. When no row matches, an error is
        ' raised instead of returning a table. The specifier needs at least a segment and a
        ' numeric field, e.g. "OBR.4". A specifier with no dot makes st(1) out of range, and a
        ' non-numeric field fails the conversion into path.
        Dim cmd As New OleDbCommand
        Dim componentindex As Integer
        Dim subcomponentindex As Integer
        Dim path As Integer
        Dim col As DataColumn
        Dim dr As DataRow
        Dim dt As DataTable
        Dim dic As SortedList
        Dim st
        Dim k As Integer
        Dim max As Integer
        Dim rd As OleDbDataReader
        Dim elementnameindex As Integer
        Dim elementname As String
        Dim segmentname As String
        Dim HL7ElementName As String
        Dim datatype As String

        Dim DefaultLength As Integer
        Dim Optionality As String
        Dim NaaccrItemNo As String
        Dim NaaccrItemName As String
        Dim NaaccrDefault As String
        Dim optionalcolumn As String

        ' -1 marks a part of the specifier that was not supplied; the component and the fourth
        ' part are set only when the split yields that many pieces.
        cmd.Connection = m_con
        subcomponentindex = -1
        componentindex = -1
        path = -1
        elementnameindex = -1
        dt = New DataTable
        col = New DataColumn("Segment")
        ' Asked for once up front because the same column name is used both in the SELECT list and
        ' to read the reader by name.
        optionalcolumn = GetOptionalColumn()
        dt.Columns.Add(col)
        col = New DataColumn("Field")
        dt.Columns.Add(col)
        col = New DataColumn("Component")
        dt.Columns.Add(col)
        col = New DataColumn("DataType")
        dt.Columns.Add(col)
        col = New DataColumn("Subcomponent")
        dt.Columns.Add(col)
        col = New DataColumn("NAACCROptionality")
        dt.Columns.Add(col)
        col = New DataColumn("NAACCRItemNo")
        dt.Columns.Add(col)
        col = New DataColumn("NAACCRItemName")
        dt.Columns.Add(col)
        col = New DataColumn("NAACCRDefault")
        dt.Columns.Add(col)
        ' Worked example: "OBX.5.5.3.1" splits into five parts, so max = 4, segmentname = "OBX",
        ' path = 5, componentindex = 5 and elementnameindex = 3; the fifth part is not read.
        st = Split(strItemSpecifier, ".")
        max = UBound(st)
        segmentname = st(0)
        path = st(1)
        If max >= 2 Then componentindex = CInt(st(2))
        If max >= 3 Then elementnameindex = CInt(st(3))
        ' Every column starts as an empty string so the returned row has no null cells; Component
        ' and Subcomponent stay empty on every path.
        dr = dt.NewRow()
        dr("DataType") = ""
        dr("segment") = st(0)
        dr("NAACCROptionality") = ""
        dr("NAACCRItemNo") = ""
        dr("NAACCRItemName") = ""
        dr("NAACCRDefault") = ""
        dr("field") = ""
        dr("component") = ""
        dr("subcomponent") = ""

        ' st looks something like the following:
        'OBX.5.5.3.1
        cmd.CommandText = "select hl7elementname, hl7datatype, " & optionalcolumn & ", naaccritemno, naaccritemname, naaccrdefault, " & _
                "fieldlength from " & m_datamap & " where hl7element = ?"
        ' The database is matched on the full specifier text, not on the split parts, so "OBR.4"
        ' and "OBR.4.1" are separate map rows; only the first matching row is read.
        cmd.Parameters.AddWithValue("?", If(strItemSpecifier, ""))
        rd = cmd.ExecuteReader()
        If rd.Read() = True Then
            dr("DataType") = rd("hl7datatype")
            HL7ElementName = rd("hl7elementname")
            dr("segment") = st(0)
            ' Null NAACCR columns become empty strings so callers can treat the row as plain text.
            dr("NAACCROptionality") = IIf(IsDBNull(rd(optionalcolumn)) = True, "", rd(optionalcolumn))
            dr("NAACCRItemNo") = IIf(IsDBNull(rd("NAACCRItemNo")) = True, "", rd("NAACCRItemNo"))
            dr("NAACCRItemName") = IIf(IsDBNull(rd("NAACCRItemName")) = True, "", rd("NAACCRItemName"))
            dr("NAACCRDefault") = IIf(IsDBNull(rd("NAACCRDefault")) = True, "", rd("NAACCRDefault"))
            ' Field receives the element's descriptive name from the map, not the field number
            ' that was parsed from the specifier.
            dr("Field") = rd("HL7Elementname")
            rd.Close()
        Else
            dr("DataType") = ""
            dr("segment") = st(0)
            dr("NAACCROptionality") = ""
            dr("NAACCRItemNo") = ""
            dr("NAACCRItemName") = ""
            dr("NAACCRDefault") = ""
            rd.Close()
            ' Err.Raise throws, so the row is never added and the caller gets an exception with
            ' code baseerror + 10 rather than a table.
            Err.Raise(baseerror + 10, "parser", "element not found in the segment")
        End If
        dt.Rows.Add(dr)

        rd.Close()
        cmd.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Returns the dt column of segmentdefs for one segment and field position. ExecuteScalar
    ''' yields Nothing when there is no matching row, so the result is Nothing. FieldPosition is an
    ''' Integer, so only digits are joined into the SQL text.
    ''' </summary>
    Public Shared Function GetHL7FieldType(ByVal Segment As String, ByVal FieldPosition As Integer) As String
        Dim cmd As New OleDbCommand
        Dim element As String

        cmd.Connection = m_con
        ' OleDb binds "?" placeholders by position, so each added parameter fills the next "?" in
        ' order; here there is only one.
        cmd.CommandText = "select dt from segmentdefs where seq = " & FieldPosition & " and segment = ?"
        cmd.Parameters.AddWithValue("?", If(Segment, ""))
        element = cmd.ExecuteScalar()
        cmd.Dispose()
        Return element
    End Function

#Region "HL7"
    ''' <summary>
    ''' iSeq picks one of several mapping rows that share the same HL7 element. The first column of
    ''' the first matching row is returned, or Nothing when none matches.
    ''' </summary>
    Public Shared Function GetNAACCRItemByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Dim cmd As New OleDbCommand
        Dim dt As DataTable
        Dim item As String

        cmd.Connection = m_con
        cmd.CommandText = "select naaccritemno from naaccrhl7mapping where hl7element = ? and seq = " & iSeq
        cmd.Parameters.AddWithValue("?", If(ElementSpecifier, ""))
        item = cmd.ExecuteScalar
        cmd.Dispose()
        Return item
    End Function

    ''' <summary>
    ''' Looks up the description for a NAACCR item number in naaccrtable; an unknown number gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetNAACCRNameByItemNumber(ByVal NAACCRItemNo As String) As String
        Dim cmd As New OleDbCommand
        Dim dt As DataTable
        Dim Name As String

        cmd.Connection = m_con
        cmd.CommandText = "select description from naaccrtable where naaccr_item_no = ?"
        cmd.Parameters.AddWithValue("?", If(NAACCRItemNo, ""))
        Name = cmd.ExecuteScalar
        cmd.Dispose()
        Return Name
    End Function

    ''' <summary>
    ''' Joins the mapping row chosen by element and iSeq to nccrdictionary on the item number. This
    ''' is a different description table from the one GetNAACCRNameByItemNumber reads.
    ''' </summary>
    Public Shared Function GetNAACCRNameByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Dim cmd As New OleDbCommand
        Dim dt As DataTable
        Dim name As String

        cmd.Connection = m_con
        cmd.CommandText = "select description from naaccrhl7mapping, nccrdictionary where naaccrhl7mapping.naaccritemno = nccrdictionary.naaccr_item_no and hl7element = ? and seq = " & iSeq
        cmd.Parameters.AddWithValue("?", If(ElementSpecifier, ""))
        name = cmd.ExecuteScalar
        cmd.Dispose()
        Return name
    End Function
    ''' <summary>
    ''' Reads from whichever map table m_datamap names at call time, so the result follows that
    ''' shared setting.
    ''' </summary>
    Public Shared Function GetHL7NameByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Dim cmd As New OleDbCommand
        Dim dt As DataTable
        Dim name As String

        cmd.Connection = m_con
        cmd.CommandText = "select hl7elementname from " & m_datamap & " where hl7element = ? and seq = " & iSeq
        cmd.Parameters.AddWithValue("?", If(ElementSpecifier, ""))
        name = cmd.ExecuteScalar
        cmd.Dispose()
        Return name
    End Function

    ''' <summary>
    ''' Returns every map row in mapid order. The optional column chosen by GetOptionalColumn is
    ''' aliased to itemusage so callers read one fixed name whichever column was picked. This
    ''' command is not given m_oTran, unlike the segment overload.
    ''' </summary>
    Public Shared Function GetMapTable() As DataTable
        Dim da As OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt As DataTable
        Dim optionalcolumn As String

        dt = New DataTable
        da = New OleDbDataAdapter(cmd)
        cmd.Connection = m_con
        optionalcolumn = GetOptionalColumn()
        cmd.CommandText = "select hl7element, hl7elementname, datafieldname, datatablename, hl7datatype, " & optionalcolumn & " as itemusage, naaccritemno, naaccritemname, naaccrdefault," & _
        "seq, [print], fieldlength from " & m_datamap & " order by mapid"
        da.Fill(dt)
        cmd.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Limits the rows to one segment and to entries with a non-empty datafieldname, and adds
    ''' fieldselection. Here the optional column keeps its own name, so callers must read it by the
    ''' name GetOptionalColumn returns.
    ''' </summary>
    Public Shared Function GetMapTable(ByVal Segment As String) As DataTable
        Dim da As OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt As DataTable
        Dim optionalcolumn As String

        dt = New DataTable
        da = New OleDbDataAdapter(cmd)
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.Connection = m_con
        optionalcolumn = GetOptionalColumn()
        cmd.CommandText = "select hl7element, hl7elementname, datafieldname, datatablename, hl7datatype, " & optionalcolumn & ", naaccritemno, " & _
        "naaccritemname, naaccrdefault,seq, [print], fieldlength, fieldselection from " & m_datamap & " where hl7segment = ? and datafieldname <> '' order by mapid"
        cmd.Parameters.AddWithValue("?", If(Segment, ""))
        da.Fill(dt)
        da.Dispose()
        cmd.Dispose()
        Return dt
    End Function


    ''' <summary>
    ''' Returns True when reportelements holds at least one row for the element. The result is set
    ''' by assigning to the function name, and the Object from ExecuteScalar is compared late-bound
    ''' under Option Strict Off.
    ''' </summary>
    Public Shared Function ShowHL7Element(element As String) As Boolean
        Dim cmd As New OleDbCommand
        Dim iCount As Integer

        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.Connection = m_con
        cmd.CommandText = "select count(*) from reportelements where dataelement = ?"
        cmd.Parameters.AddWithValue("?", If(element, ""))
        If cmd.ExecuteScalar() > 0 Then
            ShowHL7Element = True
        Else
            ShowHL7Element = False
        End If
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Stores the transaction in the shared m_oTran. Every method below that checks m_oTran then
    ''' attaches its command, so their writes commit or roll back together.
    ''' </summary>
    Public Shared Sub BeginTransaction()
        m_oTran = m_con.BeginTransaction
    End Sub


    Public Shared Sub CommitTransaction()
        ' Requires BeginTransaction to have run first; with m_oTran still Nothing this call
        ' throws.
        m_oTran.Commit()
    End Sub


    Public Shared Sub RollbackTransaction()
        m_oTran.Rollback()
    End Sub

    'Set the HL7 message status
    Public Shared Sub SetHL7MessageStatus(ByVal MSGID As Integer, ByVal Status As String)
        ' Writes processingstatus, the column IsBatchComplete and GetHL7MessageStatus read;
        ' SetHL7MessageErrorStatus writes the separate status column.
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "update hl7messages set processingstatus = ? where msgid = " & MSGID
        cmd.Parameters.AddWithValue("?", If(Status, ""))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' All four arguments are Integers, so the statement text holds only numeric literals; each
    ''' flag is written as given.
    ''' </summary>
    Public Shared Sub SetAutocodingStatus(ByVal MSGID As Integer, ByVal SiteStatus As Integer, ByVal HistologyStatus As Integer, ByVal BehaviorStatus As Integer)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "update hl7messages set histologyautocoded = " & HistologyStatus & ", siteautocoded = " & SiteStatus & ", behaviorautocoded = " & BehaviorStatus & " where msgid = " & MSGID
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Updates the status column, not processingstatus, so this does not affect IsBatchComplete.
    ''' </summary>
    Public Shared Sub SetHL7MessageErrorStatus(ByVal MSGID As Integer, ByVal Status As String)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "update hl7messages set status = ? where msgid = " & MSGID
        cmd.Parameters.AddWithValue("?", If(Status, ""))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' When no message has this id, ExecuteScalar returns Nothing, which converts to 0. That result
    ''' cannot be told apart from a stored status of 0.
    ''' </summary>
    Public Shared Function GetHL7MessageStatus(ByVal MSGID As Integer) As Integer
        Dim cmd As New OleDbCommand
        Dim status As Integer

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "select processingstatus from hl7messages where msgid = " & MSGID
        status = cmd.ExecuteScalar
        cmd.Dispose()
        Return status
    End Function

    ''' <summary>
    ''' A batch counts as complete when none of its messages has processingstatus 0, 2, 3 or 4.
    ''' Example: statuses {1, 5} give a count of 0, so True; statuses {1, 0} give 1, so False. A
    ''' batch with no messages at all also returns True. ret defaults to False.
    ''' </summary>
    Public Shared Function IsBatchComplete(ByVal BatchID As Integer) As Boolean
        Dim cmd As New OleDbCommand
        Dim ret As Boolean

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "select count(*) from hl7messages where (processingstatus = 2 or processingstatus = 3 or processingstatus =4 or processingstatus =0) and importid = " & BatchID
        If cmd.ExecuteScalar() = 0 Then
            ret = True
        End If
        cmd.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Writes the batch-level status in importlog, separate from the per-message statuses in
    ''' hl7messages.
    ''' </summary>
    Public Shared Sub SetBatchStatus(ByVal BatchID As Integer, ByVal Status As Integer)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.CommandText = "update importlog set status = " & Status & " where importid = " & BatchID
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Takes the id from GetUpdateMsgID and stores the message text as a literal with quotes
    ''' doubled, e.g. O'Brien becomes 'O''Brien'. New rows start with processingstatus 0, which
    ''' IsBatchComplete counts as unfinished. The generated id is returned so the caller can set
    ''' statuses later.
    ''' </summary>
    Public Shared Function AddHL7Message(ByVal ImportID As Integer, ByVal Message As String) As Integer
        Dim cmd As New OleDbCommand
        Dim MsgID As Integer

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        MsgID = GetUpdateMsgID()

        cmd.CommandText = "insert into hl7messages(importid, msgid, [message], processingstatus, status, exported) values (" & ImportID & ", " & MsgID & ", '" & Replace(Message, "'", "''") & "',0,0,0)"

        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Return MsgID
    End Function

    ''' <summary>
    ''' Same insert as AddHL7Message, with the extra type column written from Type.
    ''' </summary>
    Public Shared Function AddRawPathReport(ByVal ImportID As Integer, ByVal Message As String, ByVal Type As Integer) As Integer
        Dim cmd As New OleDbCommand
        Dim MsgID As Integer

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        MsgID = GetUpdateMsgID()

        cmd.CommandText = "insert into hl7messages(importid, msgid, [message], processingstatus, status, exported, type) values (" & ImportID & ", " & MsgID & ", '" & Replace(Message, "'", "''") & "',0,0,0, " & Type & ")"

        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Return MsgID
    End Function

    ''' <summary>
    ''' Filename goes in as the single positional parameter, and Labname is embedded with its quotes
    ''' doubled. The import time is the local clock, formatted yyyy-MM-dd HH:mm:ss. Each batch
    ''' starts with status 0.
    ''' </summary>
    Public Shared Sub AddImportLog(ByVal ImportID As Integer, ByVal Filename As String, ByVal Labname As String, ByVal MessageCount As Integer, Optional ByVal Type As Integer = 1)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        Labname = Replace(Labname, "'", "''")
        cmd.CommandText = "insert into importlog (importid, filename, labname, messagecount, importdatetime, type, status) values (" & ImportID & "," & _
        "?, '" & Labname & "', " & MessageCount & ", '" & _
        Format(Date.Now(), "yyyy-MM-dd HH:mm:ss") & "', " & Type & ", 0)"
        cmd.Parameters.AddWithValue("?", If(Filename, ""))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' "where 1 = 2" matches no rows, so Fill returns only the table's columns as an empty schema
    ''' for new rows. The DataTable is named after the segment because SaveSegmentTable rebuilds its
    ''' SELECT from TableName. The shared adapter m_ad gets a new SelectCommand on each call, so
    ''' these calls must not overlap.
    ''' </summary>
    Public Shared Function GetSegmentTableForAdd(ByVal Segment As String) As DataTable
        Dim dt As DataTable
        Dim cmd As New OleDbCommand

        dt = New DataTable(Segment)
        cmd.Connection = m_con
        cmd.CommandText = "select * from " & Segment & " where 1 = 2"
        m_ad.SelectCommand = cmd
        If m_oTran IsNot Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        m_ad.Fill(dt)
        cmd.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Same empty-schema pattern as GetSegmentTableForAdd; SavePipeTable relies on the table name
    ''' set here.
    ''' </summary>
    Public Shared Function GetPipeTableForAdd(ByVal Table As String) As DataTable
        Dim dt As DataTable
        Dim cmd As New OleDbCommand

        dt = New DataTable(Table)
        cmd.Connection = m_con
        cmd.CommandText = "select * from " & Table & " where 1 = 2"
        m_ad.SelectCommand = cmd
        If m_oTran IsNot Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        m_ad.Fill(dt)
        cmd.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Unlike the two methods above, the DataTable has no name; SaveOBXCombinedTexts uses the fixed
    ''' table name instead.
    ''' </summary>
    Public Shared Function GetOBXCombinedTextsTableForAdd() As DataTable
        Dim dt As DataTable
        Dim cmd As New OleDbCommand

        dt = New DataTable
        cmd.Connection = m_con
        cmd.CommandText = "select * from OBXCombinedTexts where 1 = 2"
        m_ad.SelectCommand = cmd
        If m_oTran IsNot Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        m_ad.Fill(dt)
        cmd.Dispose()
        Return dt
    End Function

    Public Shared Sub SaveOBXCombinedTexts(ByVal dt As DataTable)
        ' The command builder works from m_ad's SelectCommand, so the select must be set before
        ' GetInsertCommand is called.
        Dim cmdb As New OleDbCommandBuilder(m_ad)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        cmd.CommandText = "select * from OBXCombinedTexts where 1 = 2"
        m_ad.SelectCommand = cmd
        If m_oTran IsNot Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        
        m_ad.InsertCommand = cmdb.GetInsertCommand
        
        Try
            ' Update sends the rows whose state is Added, i.e. those added to the table since
            ' GetOBXCombinedTextsTableForAdd.
            m_ad.Update(dt) 'Execute the update
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block disposes the command and builder whether or not Update throws.
            cmd.Dispose()
            cmdb.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' dt.TableName must name the database table, as GetSegmentTableForAdd sets it; the insert
    ''' statement is derived from that table's schema.
    ''' </summary>
    Public Shared Sub SaveSegmentTable(ByVal dt As DataTable)
        Dim cmdb As New OleDbCommandBuilder(m_ad)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        cmd.CommandText = "select * from " & dt.TableName & " where 1 = 2"
        m_ad.SelectCommand = cmd
        If m_oTran IsNot Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        m_ad.InsertCommand = cmdb.GetInsertCommand
        m_ad.Update(dt)
        'Execute the update
        cmd.Dispose()
        cmdb.Dispose()
    End Sub

    ''' <summary>
    ''' Same flow as SaveSegmentTable, used with tables from GetPipeTableForAdd.
    ''' </summary>
    Public Shared Sub SavePipeTable(ByVal dt As DataTable)
        Dim cmdb As New OleDbCommandBuilder(m_ad)
        Dim cmd As New OleDbCommand

        cmd.Connection = m_con
        cmd.CommandText = "select * from " & dt.TableName & " where 1 = 2"
        m_ad.SelectCommand = cmd
        If m_oTran IsNot Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        m_ad.InsertCommand = cmdb.GetInsertCommand
        m_ad.Update(dt)
        'Execute the update
        cmd.Dispose()
        cmdb.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the file at the given full path and inserts its text as one row into the named queue
    ''' table on the m_conPhinms connection. That connection is separate from m_con, so the insert
    ''' is not part of m_oTran.
    ''' </summary>
    Public Shared Sub WriteContentToPHINMSQueue(ByVal queue As String, ByVal ServiceCode As String, ByVal Filename As String)
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter(cmd)
        Dim dr As DataRow
        Dim dt As New DataTable
        Dim Message As String
        Dim i As Integer
        Dim sr As StreamReader
        Dim cb As OleDbCommandBuilder
        Dim fullpath As String

        'The filename coming into this method will be a fully qualified filepath. we need to extract the filename
        'from the path so we can insert it as the phinms filename. this makes the debugging easier when looking
        'at the aux_data table in phinms.
        i = InStr(Filename, ":\")
        fullpath = Filename
        Do Until i = 0
            Filename = Mid(Filename, i + 1) 'when we are done Filename should be just that, no path info 
            i = InStr(Filename, "\")
        Loop

        ' fullpath holds the untouched input, because Filename has been cut down to the bare name
        ' by now.
        sr = New StreamReader(fullpath)
        Message = sr.ReadToEnd
        sr.Close()
        cmd.Connection = m_conPhinms
        cmd.CommandText = "select recordid, localfilename, service, payloadtextcontent from " & queue
        da.SelectCommand = cmd
        cb = New OleDbCommandBuilder(da)
        m_ad.InsertCommand = cb.GetInsertCommand
        ' Fill loads the queue's existing rows. Only the row added below has Added state, so
        ' Update inserts just that one.
        da.Fill(dt)
        dr = dt.NewRow
        dr.Item("recordid") = 1

        dr.Item("localfilename") = Filename
        dr.Item("payloadtextcontent") = Message
        dr.Item("service") = ServiceCode
        dt.Rows.Add(dr)
        ' Update uses the insert command generated by the builder cb that is attached to da.
        da.Update(dt)
        da.Dispose()
        cmd.Dispose()
        cb.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a new section
    ''' </summary>
    ''' <param name="Section">the section to be added</param>
    ''' <returns>a boolean value indicating whether or not the section was added</returns>
    Public Shared Function AddSection(ByVal Section As String) As Boolean
        Dim cmd As New OleDbCommand
        Dim b As Boolean = True

        cmd.Connection = m_con
        ' Quotes are doubled before the name is embedded in both statements below.
        Section = Replace(Section, "'", "''")
        cmd.CommandText = "select count(*) from abstractsections where sectionname = '" & Section & "'"
        ' A duplicate name shows a message box and returns False without inserting.
        If cmd.ExecuteScalar() > 0 Then
            MsgBox(Section & " already exists. ")
            Return False
        End If

        ' The insert gives no column list, so it relies on abstractsections having a single
        ' column.
        cmd.CommandText = "insert into abstractsections values ('" & Section & "')"
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Return True
    End Function

    ''' <summary>
    '''  Removes a section from the configured list of sections
    ''' </summary>
    ''' <param name="Section">the section to be removed</param>
    Public Shared Sub RemoveSection(ByVal Section As String)
        ' Deletes every row with this name; a name that is not present changes nothing.
        Section = Replace(Section, "'", "''")
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "delete from abstractsections where sectionname= '" & Section & "'"
        cmd.ExecuteNonQuery()
        cmd.Dispose()

    End Sub

    ''' <summary>
    ''' Gets the list of search terms
    ''' </summary>
    ''' <returns>the list of search terms</returns>
    Public Shared Function GetFilterTerms() As DataTable
        Dim da As New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt As DataTable

        dt = New DataTable
        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        da.SelectCommand = cmd
        ' The "is null" test is needed because a comparison with NULL is never true, so rows
        ' without a category would otherwise be dropped. Ordering by length descending puts longer
        ' terms first, so a caller that stops at the first match in order gets the longest term.
        cmd.CommandText = "select ID, SearchTerm, Histology, Site from searchterms where (category <> 'Treatment' and category <> 'Not Reportable') or category is null order by length desc"
        da.Fill(dt)
        cmd.Dispose()
        da.Dispose()

        Return dt
    End Function

    Public Shared Function GetBehaviorTerms() As DataTable
        Dim da As New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt As DataTable

        dt = New DataTable
        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        da.SelectCommand = cmd
        ' Returns every column and row of behaviorautocode, with no transaction filter or
        ' ordering.
        cmd.CommandText = "select * from behaviorautocode"
        da.Fill(dt)
        cmd.Dispose()
        da.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Gets the list of search terms
    ''' </summary>
    ''' <returns>the list of search terms</returns>
    Public Shared Function GetFilterTermsEx() As DataTable
        Dim da As New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt As DataTable

        dt = New DataTable
        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        da.SelectCommand = cmd
        ' EmarcID is aliased to ID so the result has the same ID and SearchTerm columns as
        ' GetFilterTerms. A term is kept when either filtering flag equals 1.
        cmd.CommandText = "select EmarcID as ID, SearchTerm from search_terms_combined where (emarc_filtering = 1 or registry_filtering = 1) order by length desc"
        da.Fill(dt)
        cmd.Dispose()
        da.Dispose()

        Return dt
    End Function

    Public Shared Function GetSearchTermsEx() As DataTable
        Dim da As New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt As DataTable

        dt = New DataTable
        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        da.SelectCommand = cmd
        ' Same columns and order as GetFilterTermsEx, but without the filtering-flag condition, so
        ' every combined term is returned.
        cmd.CommandText = "select EmarcID as ID, SearchTerm from search_terms_combined order by length desc"
        da.Fill(dt)
        cmd.Dispose()
        da.Dispose()

        Return dt
    End Function


    ''' <summary>
    ''' Gets the list of search terms
    ''' </summary>
    ''' <returns>the list of search terms</returns>
    Public Shared Function GetAutocodeTerms() As DataTable
        Dim da As New OleDbDataAdapter
        Dim cmd As New OleDbCommand
        Dim dt As DataTable

        dt = New DataTable
        cmd.Connection = m_con
        If m_oTran IsNot Nothing Then
            cmd.Transaction = m_oTran
        End If
        da.SelectCommand = cmd
        ' Returns the same four columns and longest-first order as GetFilterTerms, but from the
        ' autocode term table and with no category filter.
        cmd.CommandText = "select ID, SearchTerm, Histology, Site from searchterms_autocode order by length desc"
        da.Fill(dt)
        cmd.Dispose()
        da.Dispose()
        Return dt
    End Function

#End Region

End Class
