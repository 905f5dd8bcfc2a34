Imports System.IO
Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types

''' <summary>
''' Every member reads m_con or m_conPhinms, and none of them opens a connection, so the caller must
''' assign and open both shared connections before calling in. Most members are Shared; the ones
''' from GetNonreportableReasons onward are instance members, but the class declares no instance
''' fields.
''' </summary>
Public Class DataManager
  ''' <summary>
  ''' BeginTransaction sets this field and CommitTransaction or RollbackTransaction end it. Nothing
  ''' here sets it back to Nothing afterwards, so after a commit it still points at the finished
  ''' transaction.
  ''' </summary>
  Public Shared m_oTran As OracleTransaction
  Public Shared m_con As OracleConnection

  Public Shared m_conPhinms As OracleConnection
  ''' <summary>
  ''' One adapter is shared by the ForAdd and Save helpers and by the errors-log pair. Each of them
  ''' replaces its SelectCommand and InsertCommand, so calls that rely on it must not interleave.
  ''' </summary>
  Private Shared m_ad As New OracleDataAdapter
  ''' <summary>
  ''' GetHL7DataElementAttributes adds 10 to this base when it raises its not-found error, so that
  ''' error carries number 20010.
  ''' </summary>
  Private Shared baseerror As Integer = 20000
  ''' <summary>
  ''' GetNAACCRDictionary fills this table. AddAbstract and AddAbstractFromPipeDelimited walk its
  ''' rows, so the dictionary must be loaded before either of them is called.
  ''' </summary>
  Public Shared m_Dictionary As System.Data.DataTable
  ''' <summary>
  ''' ReadPathIdentifiersPosition sets this value. The abstract builders use it as a 1-based start
  ''' position for the Mid statement, which throws for a start below 1.
  ''' </summary>
  Public Shared m_ColPathReportNo As Integer 'which column from path file contains pathreportnumber
  Public Shared m_ColLabIDNo As Integer 'which column from path file contains lab id
  ''' <summary>
  ''' LoadOBXTextMap fills this one table in place and returns it, so every caller shares the same
  ''' instance.
  ''' </summary>
  Public Shared m_obxmaptable As New DataTable 'obx mapping table
  Public Shared m_OptionalColumn As String 'which column of the mapping table is optional: hl7appendix, current version tables and etc.
  ''' <summary>
  ''' The returned connection has no connection string and is not open. The caller must configure
  ''' and open it.
  ''' </summary>
  Public Shared Function GetConnectionObject() As OracleConnection
    Return New OracleConnection
  End Function

  ''' <summary>
  ''' The ID handed out is the value read before the increment. A counter at 41 returns 41 and
  ''' leaves 42 for the next caller. An empty baseid gives Nothing, which CLng turns into 0, while a
  ''' null column makes CLng throw. The update touches every row of baseid, so the table is expected
  ''' to hold a single row.
  ''' </summary>
  Public Shared Function GetUpdateMsgID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select MSGID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set msgid = msgid + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' Unlike the other counters, this one runs on the connection passed in, not on m_con.
  ''' LogUserAction passes m_con. It uses the same read-then-increment pattern on the LOGID column.
  ''' </summary>
  Public Shared Function GetUpdateLogID(ByVal con As OracleConnection, Optional ByVal oTrans As OracleTransaction = Nothing) As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = con

    cmd.CommandText = "select LOGID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set LOGID = LOGID + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' Read-then-increment on ErrorID, as in GetUpdateMsgID.
  ''' </summary>
  Public Shared Function GetUpdateErrorID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select ErrorID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set ErrorID = ErrorID + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' Supplies the absrefid for SaveAbstract, AddAbstract and AddAbstractFromPipeDelimited. Each
  ''' call consumes one value, whether or not the insert that follows succeeds.
  ''' </summary>
  Public Shared Function GetUpdateAbsrefID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select absrefid from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set absrefid = absrefid + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' Read-then-increment on ImportID. The value read is returned and the stored counter moves one
  ''' ahead.
  ''' </summary>
  Public Shared Function GetUpdateImportID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select ImportID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set importid = importid + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' Read-then-increment on OBXID, as in GetUpdateMsgID.
  ''' </summary>
  Public Shared Function GetUpdateOBXID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select OBXID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set OBXID = OBXID + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' Read-then-increment on PathID, as in GetUpdateMsgID.
  ''' </summary>
  Public Shared Function GetUpdatePathID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select PathID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set pathid = pathid + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' AddSearchTerm draws its row id from this counter.
  ''' </summary>
  Public Shared Function GetUpdateSearchID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select SearchID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set SearchID = SearchID + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function

  ''' <summary>
  ''' AddPreNegationTerm draws its id from this counter.
  ''' </summary>
  Public Shared Function GetUpdatePrenegationID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select PrenegationID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set PrenegationID = PrenegationID + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function
  ''' <summary>
  ''' AddPostNegationTerm draws its id from this counter.
  ''' </summary>
  Public Shared Function GetUpdatePostnegationID() As Long
    Dim cmd As New OracleCommand

    Dim NewID As Long
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    cmd.CommandText = "select PostnegationID from baseid"
    NewID = CLng(cmd.ExecuteScalar())

    cmd.CommandText = "update baseid set PostnegationID = PostnegationID + 1"
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewID
  End Function
  ''' <summary>
  ''' Replaces the whole reportelements list, which ShowHL7Element later consults. There is no
  ''' transaction, so an insert that fails leaves only the earlier rows. A DBNull field makes CStr
  ''' throw.
  ''' </summary>
  Public Shared Sub SaveSelectedPathFields(ByVal dt As DataTable)
    Dim cmd As New OracleCommand

    cmd.Connection = m_con
    cmd.CommandText = "delete from reportelements"
    cmd.ExecuteNonQuery()

    For Each row As DataRow In dt.Rows
      Dim fieldname As String = CStr(row("field"))
      ' The command is reused for every row, so the previous row's parameter has to be cleared
      ' first. Otherwise a second value would pile up against the single placeholder.
      cmd.Parameters.Clear()
      cmd.CommandText = "insert into reportelements(dataelement) values (:fieldname)"
      cmd.Parameters.Add("fieldname", fieldname)
      cmd.ExecuteNonQuery()
    Next

    cmd.Dispose()

  End Sub

  ''' <summary>
  ''' The filters sit in the ON clause, so every naaccrtable row comes back, and the datamap columns
  ''' are null unless the item is below 9000, has a positive columnstart and has a non-blank
  ''' datafieldname. Oracle treats an empty string as null, so ltrim of an all-space name is null
  ''' and fails the test.
  ''' </summary>
  Public Shared Function GetAllAbstractFields() As System.Data.DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter

    cmd.CommandText = "SELECT fieldname, naaccr_item_no, description, prompting, columnstart, columnstop, justification, datatablename, datafieldname, hl7element  FROM naaccrtable a left JOIN datamap p ON a.naaccr_item_no = p.naaccritemno and a.naaccr_item_no < 9000 and a.columnstart > 0 and ltrim(p.datafieldname) is not null order by description"
    da.SelectCommand = cmd
    cmd.Connection = m_con

    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function

  Public Shared Function GetUserSelectedAbstractFields() As System.Data.DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter

    ' Both tables share naaccr_item_no. When the star brings a duplicate column name, the adapter
    ' renames the second copy by adding a number. A selected field with no naaccrtable entry is
    ' dropped by the join.
    cmd.CommandText = "SELECT * from abstractfields, naaccrtable where abstractfields.naaccr_item_no = naaccrtable.naaccr_item_no order by sequence"
    da.SelectCommand = cmd
    cmd.Connection = m_con

    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt

  End Function

  Public Shared Function GetUserSelectedPipePathFields() As System.Data.DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter

    ' Display rows whose pipesequence has no matching SEQUENCE in pipedelimitedmap are dropped by
    ' the join.
    cmd.CommandText = "SELECT NAACCR_ITEM_NO, NAACCRITEMNAME, PIPESEQUENCE, DISPLAYSEQUENCE, DATAFIELDNAME FROM PIPEPATHDISPLAY, PIPEDELIMITEDMAP WHERE PIPEPATHDISPLAY.PIPESEQUENCE = PIPEDELIMITEDMAP.SEQUENCE ORDER BY DISPLAYSEQUENCE"
    da.SelectCommand = cmd
    cmd.Connection = m_con

    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt

  End Function

  Public Shared Function GetAllPipePathFields() As System.Data.DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter

    cmd.CommandText = "SELECT NAACCR_ITEM_NO, NAACCRITEMNAME, SEQUENCE FROM PIPEDELIMITEDMAP ORDER BY SEQUENCE"
    da.SelectCommand = cmd
    cmd.Connection = m_con

    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt

  End Function
  ''' <summary>
  ''' A missing importlog row makes ExecuteScalar return Nothing. IsDBNull is False for Nothing and
  ''' CInt(Nothing) is 0, so a missing row and a null type both return 0.
  ''' </summary>
  Public Shared Function GetBatchType(ByVal ImportID As Integer) As Integer
    Dim cmd As New OracleCommand

    cmd.CommandText = "select type from importlog where importid = " + ImportID.ToString
    cmd.Connection = m_con
    Dim res As Object = cmd.ExecuteScalar()

    cmd.Dispose()

    If IsDBNull(res) Then
      Return 0
    End If
    Return CInt(res)

  End Function

  Public Shared Function GetAbstractSections() As DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    cmd.CommandText = "select * from abstractsections"
    cmd.Connection = m_con
    Dim da As New OracleDataAdapter(cmd)
    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function

  ''' <summary>
  ''' Deletes the whole selection and inserts it again, with no transaction. Item number, sequence
  ''' and critical are written into the SQL text, while section, default value and the two colors
  ''' are bound parameters. A null critical becomes 0 and a null default value becomes an empty
  ''' string.
  ''' </summary>
  Public Shared Sub SaveAbstractFields(ByVal dtSelectedFields As DataTable)

    Dim cmd As New OracleCommand

    cmd.Connection = m_con

    cmd.CommandText = "delete from abstractfields"
    cmd.ExecuteNonQuery()
    Dim command As String
    For Each row As DataRow In dtSelectedFields.Rows
      cmd.Parameters.Clear()
      cmd.CommandText = "insert into abstractfields(naaccr_item_no, sequence, section, defaultvalue, critical, backcolor, forecolor) values (" & row("NAACCR_Item_No") & "," & row("Sequence") & ", :section, :defaultvalue, " & IIf(IsDBNull(row("critical")), 0, row("critical")) & ", :backcolor, :forecolor)"
      ' ODP.NET binds by position unless BindByName is set, so these four Adds must stay in the
      ' order of their placeholders in the statement.
      cmd.Parameters.Add("section", row("Section"))
      cmd.Parameters.Add("defaultvalue", IIf(IsDBNull(row("DefaultValue")), "", row("DefaultValue")))
      cmd.Parameters.Add("backcolor", row("BackColor"))
      cmd.Parameters.Add("forecolor", row("ForeColor"))
      cmd.ExecuteNonQuery()
    Next
    cmd.Dispose()
  End Sub

  ''' <summary>
  ''' Replaces every pipepathdisplay row. Both numbers are concatenated into the statement text, and
  ''' there is no transaction, so a failing row leaves the earlier rows saved.
  ''' </summary>
  Public Shared Sub SavePathPipeFields(ByVal dtSelectedFields As DataTable)

    Dim cmd As New OracleCommand

    cmd.Connection = m_con

    cmd.CommandText = "delete from pipepathdisplay"
    cmd.ExecuteNonQuery()
    Dim command As String
    For Each row As DataRow In dtSelectedFields.Rows
      cmd.CommandText = "insert into pipepathdisplay(pipesequence, displaysequence) values (" & row("pipesequence") & "," & row("DisplaySequence") & ")"
      cmd.ExecuteNonQuery()
    Next
    cmd.Dispose()
  End Sub

  ''' <summary>
  ''' Lists batches whose status is not 3, newest first. A null status counts as 0 and is kept.
  ''' DeleteBatch sets status 3 before removing a batch, so a batch being deleted disappears from
  ''' this list.
  ''' </summary>
  Public Shared Function GetAllBatchesStatus() As DataTable
    Dim dt As New DataTable

    Dim da As New OracleDataAdapter("select * from importlog where coalesce(status,0) <> 3 order by ImportDateTime DESC", m_con)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    da.Fill(dt)
    Dim dr As DataRow
    Dim dtr As OracleDataReader

    ' Columns added with no type are String columns, so the counts are stored as text. Errors is
    ' added but never filled here, so it stays DBNull.
    dt.Columns.Add("Review")
    dt.Columns.Add("Complete")
    dt.Columns.Add("Nonreportable")
    dt.Columns.Add("Consult")
    dt.Columns.Add("Exported")
    dt.Columns.Add("Errors")
    ' Runs one grouped count per batch. Each count starts at 0, so a status with no messages shows
    ' 0. For example, five messages in status 0 and two in status 4 give Review 5, Complete 0,
    ' Consult 0, Nonreportable 0 and Exported 2.
    For Each dr In dt.Rows
      cmd.CommandText = "select count(*) as recordcount, processingstatus from hl7messages where importid = " & dr("importid") & " group by processingstatus"
      dtr = cmd.ExecuteReader

      dr("Review") = 0
      dr("Complete") = 0
      dr("Consult") = 0
      dr("Nonreportable") = 0
      dr("Exported") = 0

      While dtr.Read

        ' Status codes match the Mark functions: 1 Complete, 2 Consult, 3 Nonreportable. Codes
        ' outside 0 to 4 are ignored.
        Select Case CInt(dtr("processingstatus"))
          Case 0
            dr("Review") = dtr("recordcount")
          Case 1
            dr("Complete") = dtr("recordcount")
          Case 2
            dr("Consult") = dtr("recordcount")
          Case 3
            dr("Nonreportable") = dtr("recordcount")
          Case 4
            dr("Exported") = dtr("recordcount")
        End Select
      End While
      ' The same command is executed again for the next batch, so the reader is closed first.
      dtr.Close()
    Next
    cmd.Dispose()
    Return dt

  End Function

  ''' <summary>
  ''' The inner join drops messages without both a PID and an OBR row. A message with several OBR
  ''' rows appears once per OBR. If the fill fails, the error is shown and the table is returned as
  ''' it stands.
  ''' </summary>
  Public Shared Function GetMessageList(ByVal ImportID As Integer) As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)
    Dim dt As New DataTable
    cmd.Connection = m_con

    Try
      cmd.CommandText = "select PID.MSGID, ImportLog.ImportID, FileName, LabName, PathReportNumber, PATHDATESPECCOLLECTION, pathid, ImportDateTime, hl7messages.processingstatus as status, processingstatus, namelast, namefirst, sex from hl7messages, importlog, PID, OBR where hl7messages.importid = importlog.importid and PID.msgid = hl7messages.msgid and obr.msgid = PID.msgid and importlog.importid = " & ImportID & " order by pid.msgid, pathreportnumber"

      da.Fill(dt)
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function

  ''' <summary>
  ''' Lists consult messages (processingstatus 2) assigned to one user through AssignReport. The two
  ''' DateTime columns are added after the fill so a grid can sort on them as dates.
  ''' </summary>
  Public Shared Function GetConsultMessageList(ByVal UserID As String) As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)
    Dim dt As New DataTable
    cmd.Connection = m_con
    Dim dtFormat As String = "yyyyMMdd"
    Try
      cmd.CommandText = "select PID.MSGID, ImportLog.ImportID, FileName, LabName, PathReportNumber, PATHDATESPECCOLLECTION, pathid, ImportDateTime, hl7messages.processingstatus as status, processingstatus, namelast, namefirst, sex from hl7messages, importlog, PID, OBR where hl7messages.importid = importlog.importid and hl7messages.processingstatus = 2 and hl7messages.userid = :userid and PID.msgid = hl7messages.msgid and obr.msgid = PID.msgid order by pid.msgid, pathreportnumber"
      cmd.Parameters.Add("userid", UserID)

      da.Fill(dt)

      dt.Columns.Add(New DataColumn("fDxDate", System.Type.GetType("System.DateTime")))
      dt.Columns.Add(New DataColumn("fImportDate", System.Type.GetType("System.DateTime")))
      ' Only the first eight characters are parsed, as yyyyMMdd. A shorter value, or one that does
      ' not parse, leaves fDxDate DBNull because the inner catch swallows the error. A DBNull
      ' collection date makes CStr throw into the outer catch, which stops the loop and leaves
      ' later rows unconverted.
      For Each row As DataRow In dt.Rows
        Dim DxDate As String = CStr(row("PATHDATESPECCOLLECTION"))
        DxDate = Mid(DxDate, 1, 8)
        Try
          If Len(DxDate) = 8 Then
            row("fDxDate") = DateTime.ParseExact(DxDate, dtFormat, Nothing)
          End If
        Catch ex As Exception
        End Try
        row("fImportDate") = row("ImportDateTime")
      Next
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function

  Public Shared Function GetMessageListForPipePath(ByVal ImportID As Integer) As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)
    Dim dt As New DataTable
    cmd.Connection = m_con

    Try
      ' The constant 0 pathid gives pipe-delimited reports a pathid column, so the result has the
      ' same column names as GetMessageList.
      cmd.CommandText = "select PARSEDPIPEDPATHREPORT.MSGID, 0 as pathid, ImportLog.ImportID, FileName, LabName, PathReportNumber, PATHDATESPECCOLLECTION, ImportDateTime, hl7messages.processingstatus as status, processingstatus, namelast, namefirst, sex from hl7messages, importlog,  PARSEDPIPEDPATHREPORT where hl7messages.importid = importlog.importid and PARSEDPIPEDPATHREPORT.msgid = hl7messages.msgid and importlog.importid =" & ImportID & " order by PARSEDPIPEDPATHREPORT.msgid, pathreportnumber"
      da.Fill(dt)
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function

  ''' <summary>
  ''' Segment is pasted in as a table name, so it must name an existing segment table. Every row of
  ''' that table for the message is returned.
  ''' </summary>
  Public Shared Function GetSegmentData(ByVal Segment As String, ByVal MSGID As Integer) As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)
    Try
      cmd.Connection = m_con

      cmd.CommandText = "select * from " & Segment & " where msgid = " & MSGID

      Dim dt As New DataTable
      da.Fill(dt)
      da.Dispose()
      Return dt
    Catch ex As Exception
      Throw ex
    Finally
      cmd.Dispose()
    End Try
  End Function

  Public Shared Function GetPathData(ByVal MSGID As Integer) As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)
    Try
      cmd.Connection = m_con

      ' Joins ORC, OBR, OBX and the combined texts on pathid. The result has one row per OBX row,
      ' and a path with no OBXCombinedTexts row returns nothing. Repeated column names such as
      ' msgid and pathid get numbered copies.
      cmd.CommandText = "select * from ORC, OBR, OBX, OBXCombinedTexts where ORC.msgid = OBR.msgid and ORC.pathid = OBR.pathid and OBR.pathid = OBXCombinedTexts.PathID and OBR.pathid = OBX.pathid and ORC.msgid = " & MSGID

      Dim dt As New DataTable
      da.Fill(dt)
      Return dt
    Catch ex As Exception
      Throw ex
    Finally
      da.Dispose()
      cmd.Dispose()
    End Try
  End Function

  Public Shared Function GetPipedPathData(ByVal MSGID As Integer) As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)
    cmd.Connection = m_con
    cmd.CommandText = "select * from PARSEDPIPEDPATHREPORT where msgid = " & MSGID

    Dim dt As New DataTable
    da.Fill(dt)
    da.Dispose()
    cmd.Dispose()
    Return dt
  End Function

  Public Shared Function GetCompletePathData(ByVal MSGID As Integer) As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)
    cmd.Connection = m_con
    ' This is the same six-table inner join that AddAbstract reads. A message missing any one of
    ' these segments, or the combined text, yields an empty table.
    cmd.CommandText = "select * from msh, pid, orc, obr, pv1, obxcombinedtexts where msh.msgid = pid.msgid and pid.msgid = obr.msgid and obr.pathid = orc.pathid and pv1.msgid = msh.msgid and msh.msgid = obxcombinedtexts.msgid and msh.msgid = " & MSGID

    Dim dt As New DataTable
    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function

  Public Shared Function GetAbstract(ByVal AbsrefID As Integer) As DataTable
    ' COMMENT is quoted so that Oracle reads it as a column name and not as a keyword.
    Dim cmd As New OracleCommand("select abstract, ""COMMENT"" from abstract where absrefid = " & AbsrefID)
    Dim dt As New DataTable
    Dim da As New OracleDataAdapter(cmd)
    cmd.Connection = m_con
    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt

  End Function

  ''' <summary>
  ''' With IsNew, a new absrefid comes from the counter and a row is inserted. Otherwise the row
  ''' with the given AbsrefID is updated, and an unmatched id changes nothing while that id is still
  ''' returned. Either way the return value is the absrefid used.
  ''' </summary>
  Public Shared Function SaveAbstract(ByVal [Abstract] As String, ByVal Comment As String, ByVal MsgID As Integer, ByVal IsNew As Boolean, Optional ByVal AbsrefID As Integer = 0) As Integer
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    If IsNew Then
      AbsrefID = CInt(GetUpdateAbsrefID())

      Dim strSQL As String = String.Empty
      ' The statement is an anonymous PL/SQL block. The abstract text is bound as a CLOB and the
      ' comment as a plain value, and they match :1 and :2 by position.
      strSQL = " BEGIN " & _
          " INSERT INTO ABSTRACT (absrefid, abstract, msgid, ""COMMENT"") values (" & AbsrefID & ", :1, " & MsgID & ", :2); END;"
      cmd.CommandText = strSQL
      cmd.CommandType = CommandType.Text

      Dim paramTarget As OracleParameter = cmd.Parameters.Add("clobtodb", OracleDbType.Clob)
      paramTarget.Direction = ParameterDirection.Input
      paramTarget.Value = [Abstract]
      cmd.Parameters.Add("comment", Comment)

      cmd.ExecuteNonQuery()

    Else
      Dim strSQL As String = String.Empty
      strSQL = " BEGIN " & _
          " UPDATE ABSTRACT SET abstract = :1, ""COMMENT"" = :2 WHERE absrefid = " & AbsrefID & "; END;"
      cmd.CommandText = strSQL
      cmd.CommandType = CommandType.Text

      Dim paramTarget As OracleParameter = cmd.Parameters.Add("clobtodb", OracleDbType.Clob)
      paramTarget.Direction = ParameterDirection.Input
      paramTarget.Value = [Abstract]
      cmd.Parameters.Add("comment", Comment)

      cmd.ExecuteNonQuery()

    End If

    cmd.Dispose()

    Return AbsrefID
  End Function

  Public Shared Function GetErrorsTableForAdd() As DataTable
    ' Because 1 = 2 is never true, the select returns no rows but gives the adapter the errorslog
    ' schema. The caller adds rows to the empty table and passes it to WriteToErrorsLog.
    m_ad.SelectCommand = New OracleCommand("select ErrorID, msgid, errormessage, stampdatetime from errorslog where 1 = 2", m_con)
    Dim tran As OracleTransaction = m_oTran
    Dim cmdB As New OracleCommandBuilder(m_ad)
    m_ad.InsertCommand = cmdB.GetInsertCommand
    Dim dt As New DataTable
    m_ad.Fill(dt)
    Return dt
  End Function

  ''' <summary>
  ''' The command builder derives the insert from this select, and Update sends each row in the
  ''' Added state as an insert into errorslog.
  ''' </summary>
  Public Shared Sub WriteToErrorsLog(ByVal dt As DataTable)
    m_ad.SelectCommand = New OracleCommand("select ErrorID, msgid, errormessage, stampdatetime from errorslog", m_con)
    Dim tran As OracleTransaction = m_oTran
    Dim cmdB As New OracleCommandBuilder(m_ad)
    m_ad.InsertCommand = cmdB.GetInsertCommand
    m_ad.Update(dt)
  End Sub

  Public Shared Function GetHL7Message(ByVal MSGID As Integer) As String
    Dim strReturn As String = ""
    Dim cmd As New OracleCommand
    cmd.CommandText = "select message from hl7messages where msgid = " & MSGID
    cmd.Connection = m_con
    'no SingleRow behavior here: oracle does not like the combination of single row and clob.
    Dim dtr As OracleDataReader = cmd.ExecuteReader
    ' A missing message shows a message box and returns an empty string. A null message column
    ' makes CStr throw.
    If (dtr.Read) Then
      strReturn = CStr(dtr("Message"))
    Else
      MsgBox("MSGID = " & MSGID & " not found.")
    End If
    dtr.Close()
    cmd.Dispose()
    Return strReturn
  End Function

  ''' <summary>
  ''' Reads the first preferences row. Any nonzero value converts to True. With no row, the ByRef
  ''' flags keep the values the caller passed in.
  ''' </summary>
  Public Shared Sub ReadFilter(ByRef blnComplete As Boolean, ByRef blnReview As Boolean, ByRef blnConsult As Boolean, ByRef blnExported As Boolean, ByRef blnNonreportable As Boolean)
    Dim cmd As New OracleCommand("select * from preferences", m_con)

    Dim dtr As OracleDataReader = cmd.ExecuteReader
    If dtr.Read Then
      blnComplete = CBool(dtr("filtercomplete"))
      blnReview = CBool(dtr("filterreview"))
      blnConsult = CBool(dtr("filterconsult"))
      blnExported = CBool(dtr("filterexported"))
      blnNonreportable = CBool(dtr("filternonreportable"))
    End If
    dtr.Close()
    cmd.Dispose()

  End Sub

  Public Shared Sub SaveFilter(ByRef blnComplete As Boolean, ByRef blnReview As Boolean, ByRef blnConsult As Boolean, ByRef blnExported As Boolean, ByRef blnNonreportable As Boolean)

    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    ' CInt(True) is -1 in Visual Basic, so True is stored as -1 and False as 0, and ReadFilter
    ' reads -1 back as True. The update has no WHERE clause and sets every preferences row.
    cmd.CommandText = "update preferences set filtercomplete = " & CInt(blnComplete) & ", filterreview = " & CInt(blnReview) & ", filterconsult = " & CInt(blnConsult) & ", filterexported = " & CInt(blnExported) & ", filternonreportable = " & CInt(blnNonreportable)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub
  Public Shared Function GetAbsrefids(ByVal MsgID As Integer) As Integer()
    Dim ids() As Integer
    Dim cmd As New OracleCommand
    ' Slot 0 is reserved and left at 0, and real ids start at index 1. Two abstracts with ids 7
    ' and 9 give {0, 7, 9}, and a message with no abstract gives {0}.
    ReDim Preserve ids(0)

    cmd.CommandText = "select absrefid from abstract where msgid = " & MsgID
    cmd.Connection = m_con

    Dim cn As Integer
    Dim dtr As OracleDataReader = cmd.ExecuteReader

    While dtr.Read

      cn += 1
      ReDim Preserve ids(cn)
      ids(cn) = CInt(dtr("absrefid"))
    End While
    dtr.Close()
    cmd.Dispose()
    Return ids

  End Function

  Public Shared Function GetAbstracts(ByVal AbsrefID As Integer) As String
    Dim cmd As New OracleCommand
    cmd.CommandText = "select abstract from abstract where absrefid = " & AbsrefID
    cmd.Connection = m_con
    Dim res As Object = cmd.ExecuteScalar()
    cmd.Dispose()
    ' A missing row yields Nothing, because CStr(Nothing) is Nothing. A null abstract makes CStr
    ' throw.
    Return CStr(res)
  End Function

  ''' <summary>
  ''' Opens a throwaway connection with the given string and reports whether that worked. Finally
  ''' closes it in both cases.
  ''' </summary>
  Public Shared Function CheckConection(ByVal CNS As String) As Boolean
    Dim con As New OracleConnection
    con.ConnectionString = CNS
    Try
      con.Open()
      Return True
    Catch ex As Exception
      Return False
    Finally
      con.Close()
    End Try
  End Function

  Public Shared Function GetErrorLog(ByVal MSGID As Integer) As DataSet

    ' Column aliases that contain spaces or slashes are quoted. Errors whose message or import row
    ' is gone are dropped by the join. The result is a DataSet with one table, loginfo.
    Dim da As New OracleDataAdapter("select ErrorsLog.msgid as MessageID, LabName as ""Sending Facility"", ErrorMessage as Message, ErrorsLog.StampDateTime as ""Stamp Date/Time"" from errorslog, HL7Messages, Importlog where ErrorsLog.MsgID = HL7Messages.MsgID and HL7Messages.ImportID = ImportLog.ImportID and ErrorsLog.msgid = " & MSGID, m_con)

    Dim dsInfo As New DataSet
    da.Fill(dsInfo, "loginfo")
    da.Dispose()
    Return dsInfo

  End Function
  Public Shared Function GetAbstractsByStatus(ByVal Where As String) As DataTable

    Dim cmd As New OracleCommand
    Dim SQL As String = ""
    Dim da As OracleDataAdapter
    Dim dt As New DataTable

    ' An empty Where returns every abstract whose message still exists. Otherwise the caller's
    ' condition is wrapped in parentheses, so an OR inside it cannot escape the join condition.
    If Where = "" Then
      SQL = "select abstract.msgid, absrefid, abstract from abstract, hl7messages where hl7messages.msgid = abstract.msgid"
    Else
      SQL = "select abstract.msgid, absrefid, abstract from abstract, hl7messages where hl7messages.msgid = abstract.msgid AND (" & Where & ")"

    End If
    cmd.CommandText = SQL
    cmd.Connection = m_con

    da = New OracleDataAdapter(cmd)
    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()

    Return dt

  End Function

  Public Shared Sub MarkPathReportComplete(ByVal MsgID As Integer)

    ' Processing status 1 is what GetAllBatchesStatus counts as Complete.
    Dim cmd As New OracleCommand("update HL7Messages set processingstatus = 1 where MsgID = " & MsgID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub
  Public Shared Sub MarkPathReportExported(ByVal MsgID As Integer)

    ' Sets the separate exported flag that IsPathReportExported reads. The processing status is
    ' left unchanged.
    Dim cmd As New OracleCommand("update HL7Messages set exported = 1 where MsgID = " & MsgID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Sub MarkPathReportConsult(ByVal MsgID As Integer)

    ' Status 2 puts the report into consult, where GetConsultMessageList picks it up for its
    ' assigned user.
    Dim cmd As New OracleCommand("update HL7Messages set processingstatus = 2 where MsgID = " & MsgID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Sub MarkPathReportNonreportable(ByVal MsgID As Integer, ByVal Comment As String)
    ' Status 3 is counted as Nonreportable.
    Dim cmd As New OracleCommand("update HL7Messages set processingstatus = 3 where MsgID = " & MsgID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Sub MarkPathReportReportable(ByVal MsgID As Integer, ByVal Comment As String)
    ' Sets status 1 and stores the comment in notes, which GetPathNotes returns.
    Dim cmd As New OracleCommand("update HL7Messages set processingstatus = 1, notes = :notes where MsgID = " & MsgID)
    cmd.Parameters.Add("notes", Comment)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub
  ''' <summary>
  ''' With no declared type, the function returns Object. It is True only when exported equals 1,
  ''' and a missing message compares Nothing with 1, which gives False.
  ''' </summary>
  Public Shared Function IsPathReportExported(ByVal MsgID As Integer)
    Dim cmd As New OracleCommand("select exported from HL7Messages where MsgID = " & MsgID)
    cmd.Connection = m_con

    If cmd.ExecuteScalar = 1 Then
      IsPathReportExported = True
    Else
      IsPathReportExported = False
    End If
    cmd.Dispose()

  End Function

  Public Shared Sub DeletePathReport(ByVal MsgID As Integer, ByVal Comment As String)
    ' Only the hl7messages row is deleted. Segment rows, abstracts and logs in other tables are
    ' left as they are, whereas DeleteBatch clears them for a whole batch.
    Dim cmd As New OracleCommand("delete from HL7Messages where MsgID = " & MsgID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()

  End Sub

  Public Shared Function GetPathNotes(ByVal MsgID As Integer) As String
    Dim cmd As New OracleCommand("select notes from HL7Messages where MsgID = " & MsgID)
    cmd.Connection = m_con
    Dim res As Object = cmd.ExecuteScalar

    ' A null note becomes an empty string, but a missing message returns Nothing.
    If IsDBNull(res) Then
      res = ""
    End If

    Return CStr(res)
  End Function
  Public Shared Function CheckReportStatus(ByVal MsgID As Integer) As Integer
    Dim cmd As New OracleCommand("select processingstatus from HL7Messages where msgid = " & MsgID)
    cmd.Connection = m_con
    ' CInt(Nothing) is 0, so an unknown message reads as status 0. A null status makes CInt throw.
    Dim status As Integer = CInt(cmd.ExecuteScalar)
    cmd.Dispose()
    Return status
  End Function

  Public Shared Function GetNAACCRDictionary() As DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter
    Dim dr As DataRow

    ' Only items up to 9999 that have a column start are loaded, since only these can be placed in
    ' the fixed-width abstract.
    cmd.CommandText = "select * from naaccrtable where naaccr_item_no <= 9999 and columnstart is not null"
    da.SelectCommand = cmd
    cmd.Connection = m_con

    da.Fill(dt)

    dt.Columns.Add(New DataColumn("PathField"))
    dt.Columns.Add(New DataColumn("PipeField"))
    dt.Columns.Add(New DataColumn("PipeSeq"))
    ' Three lookups run per dictionary row, so loading costs three queries for every item. PipeSeq
    ' holds "0" for items with no pipe mapping.
    For Each dr In dt.Rows
      dr("PathField") = GetPathFieldByNAACCRNumber(CInt(dr("NAACCR_Item_No")))
      dr("PipeField") = GetPipeFieldByNAACCRNumber(CInt(dr("NAACCR_Item_No")))
      dr("PipeSeq") = GetPipeSeqByNAACCRNumber(CInt(dr("NAACCR_Item_No")))
    Next

    ' AcceptChanges marks the filled-in lookup values as unchanged. The table is then kept in
    ' m_Dictionary for the abstract builders.
    dt.AcceptChanges()
    m_Dictionary = dt
    cmd.Dispose()
    Return dt
  End Function

  Public Shared Function GetNAACCRFields() As DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter

    ' Filtering relies on a database function named isnumeric returning 1 for numeric item
    ' numbers.
    cmd.CommandText = "select * from datamap where isnumeric(naaccritemno)=1"
    da.SelectCommand = cmd
    cmd.Connection = m_con

    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt

  End Function
  Public Shared Function IsUserSelectedField(ByVal Item As Integer) As Boolean

    Dim dt As New DataTable
    Dim cmd As New OracleCommand

    ' True when the item appears in abstractfields at least once.
    cmd.CommandText = "SELECT count(*) from abstractfields where naaccr_item_no = " & Item
    cmd.Connection = m_con


    Dim res As Integer = CInt(cmd.ExecuteScalar)
    cmd.Dispose()

    If res > 0 Then
      Return True
    End If
    Return False

  End Function

  Public Shared Function IsUserSelectedPipePathField(ByVal Item As Integer) As Boolean

    Dim dt As New DataTable
    Dim cmd As New OracleCommand

    ' Matches on the pipe sequence, not on the NAACCR item number.
    cmd.CommandText = "SELECT count(*) from pipepathdisplay where pipesequence = " & Item
    cmd.Connection = m_con


    Dim res As Integer = CInt(cmd.ExecuteScalar)
    cmd.Dispose()

    If res > 0 Then
      Return True
    End If
    Return False

  End Function
  Public Shared Function GetPathFieldByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim retval As String = ""

    cmd.Connection = m_con

    ' Tries datamap first. If that gives no row (Nothing, which compares equal to "") or an empty
    ' name, it falls back to the OBX text map. For example, an item mapped in datamap returns its
    ' datafieldname, one listed only in obxtextmap returns its OBXTEXT, and one in neither returns
    ' "".
    cmd.CommandText = "select datafieldname from datamap where datafieldname is not null and naaccritemno = " & NAACCRNumber
    retval = CStr(cmd.ExecuteScalar)

    If retval = "" Then
      cmd.CommandText = "select OBXTEXT from obxtextmap where naaccrtext = " & NAACCRNumber
      retval = CStr(cmd.ExecuteScalar)
    End If

    If retval Is Nothing Then
      retval = ""
    End If
    cmd.Dispose()
    Return retval
  End Function
  Public Shared Function GetHL7ElementByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
    Dim dt As New DataTable
    Dim cmd As New OracleCommand

    cmd.Connection = m_con

    cmd.CommandText = "select hl7element from datamap where naaccritemno = " & NAACCRNumber

    ' Returns Nothing when the item has no datamap row.
    Dim retval As String = CStr(cmd.ExecuteScalar)

    cmd.Dispose()
    Return retval
  End Function

  Public Shared Function GetPipeFieldByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim retval As String = ""

    cmd.Connection = m_con

    cmd.CommandText = "select datafieldname from pipedelimitedmap where datafieldname is not null and naaccr_item_no = " & NAACCRNumber
    ' A missing row gives Nothing, which is turned into an empty string.
    retval = CStr(cmd.ExecuteScalar)

    If retval Is Nothing Then
      retval = ""
    End If

    cmd.Dispose()
    Return retval
  End Function
  Public Shared Function GetNAACCRNameByPipeSeq(ByVal Sequence As Integer) As String
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim retval As String = ""

    cmd.Connection = m_con

    cmd.CommandText = "select naaccritemname from pipedelimitedmap where sequence = " & Sequence
    retval = CStr(cmd.ExecuteScalar)

    If retval Is Nothing Then
      retval = ""
    End If

    cmd.Dispose()
    Return retval
  End Function
  Public Shared Function GetPipeSeqByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
    Dim dt As New DataTable
    Dim cmd As New OracleCommand


    cmd.Connection = m_con

    ' A missing row gives CInt(Nothing) = 0, so the result is "0". AddAbstractFromPipeDelimited
    ' subtracts 1 from that and skips the resulting index -1.
    cmd.CommandText = "select sequence from pipedelimitedmap where naaccr_item_no = " & NAACCRNumber
    Dim retval As Integer = CInt(cmd.ExecuteScalar)

    cmd.Dispose()
    Return CStr(retval)
  End Function

  Public Shared Function GetFieldPromptByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
    Dim dt As New DataTable
    Dim cmd As New OracleCommand

    cmd.Connection = m_con

    cmd.CommandText = "select prompting from naaccrtable where naaccr_item_no = " & NAACCRNumber
    ' Returns Nothing when the item is not in naaccrtable.
    Dim retval As String = CStr(cmd.ExecuteScalar)

    cmd.Dispose()
    Return retval

  End Function
  ''' <summary>
  ''' Table is pasted in as a table name and needs value and label columns. With blnCodeWithLabel,
  ''' the label becomes the value, two spaces and the label, so value 01 with label Left reads "01
  ''' Left". Search is bound and wrapped in % for a substring match.
  ''' </summary>
  Public Shared Function GetLookupTable(ByVal Table As String, Optional ByVal Search As String = "", Optional ByVal blnCodeWithLabel As Boolean = True, Optional ByVal blnInsertBlankRow As Boolean = True) As DataTable
    Dim dt As New DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter


    If blnCodeWithLabel Then
      cmd.CommandText = "SELECT value as code, value || '  ' || label as label from " & Table
    Else
      cmd.CommandText = "select value as code, rtrim(label) as label from " & Table
    End If

    If Search <> "" Then
      cmd.CommandText = cmd.CommandText & " where label like '%' || :search || '%'"
      cmd.Parameters.Add("search", Search)
    End If
    da.SelectCommand = cmd
    cmd.Connection = m_con
    da.Fill(dt)

    ' The blank row goes first so that a list bound to this table can show no selection. The code
    ' and label aliases are matched here case-insensitively by the DataRow indexer.
    If blnInsertBlankRow Then
      Dim row As DataRow = dt.NewRow
      row("Code") = ""
      row("Label") = ""
      dt.Rows.InsertAt(row, 0)
    End If
    cmd.Dispose()
    Return dt
  End Function

  Public Shared Sub DeleteAbstract(ByVal AbsrefID As Integer)
    ' Removes one abstract. The absrefid counter does not move back.
    Dim cmd As New OracleCommand("delete from abstract where absrefid = " & AbsrefID)
    cmd.Connection = m_con
    Dim res As String = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
  End Sub

  Public Shared Sub DeleteHL7Message(ByVal MSGID As Integer)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "delete from HL7Messages where msgid = " & MSGID
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Function GetColumnHeader(ByVal itemno As Integer) As String
    Dim cmd As New OracleCommand("select description from naaccrtable where naaccr_item_no = " & itemno)
    cmd.Connection = m_con
    Dim retvalue As String = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
    Return retvalue

  End Function

  ''' <summary>
  ''' Looks up the conversion rule for Field in maptable and applies it to Value. A null rule
  ''' returns Value untouched. A missing row gives Nothing, which equals "", so action stays empty
  ''' and Value also passes through. Unknown actions leave Value unchanged.
  ''' </summary>
  Public Shared Function Translate(ByVal Value As String, ByVal Field As String, Optional ByVal maptable As String = "datamap") As String
    Dim cmd As New OracleCommand("select conversion from " & maptable & " where datafieldname = :field")
    Dim action As String = ""
    Dim parameter As String = ""
    cmd.Connection = m_con
    cmd.Parameters.Add("field", Field)
    Dim res As Object = cmd.ExecuteScalar
    Dim param() As String
    If IsDBNull(res) Then
      Return Value
    ElseIf res <> "" Then
      ' A rule written as action(args) is split at the first "(". The last character of the
      ' remainder is dropped as the closing bracket, and GetParameters splits the rest. A rule
      ' whose "(" is at position 0 is treated as having no arguments.
      If res.IndexOf("(") > 0 Then
        action = Trim(res.Substring(0, res.IndexOf("(")))
        parameter = Trim(res.Substring(res.IndexOf("(") + 1))
        parameter = parameter.Substring(0, parameter.Length - 1)
        param = GetParameters(parameter)
      Else
        action = CStr(res)
      End If
    End If

    Select Case action
      Case "NAACCRDATE"
        ' Reorders eight characters from yyyymmdd to mmddyyyy, so 12345678 becomes 56781234.
        ' Values of any other length are left as they are.
        If Len(Value) = 8 Then  'Value is date in format yyyymmdd
          Value = Mid(Value, 5, 2) & Mid(Value, 7, 2) & Mid(Value, 1, 4)
        End If
      Case "REPLACE"
        ' Uses the first two quoted arguments. For REPLACE("-","") every hyphen is removed.
        Value = Replace(Value, param(0), param(1))
      Case "LOOKUP"
        cmd.Parameters.Clear()
        ' The first argument names the code table. An HL7 code with no match gives Nothing, and
        ' that becomes an empty string below.
        cmd.CommandText = "select NAACCRCODE from " & param(0) & " where HL7CODE = :code"
        cmd.Parameters.Add("code", Value)
        Value = CStr(cmd.ExecuteScalar)
    End Select
    If Value Is Nothing Then
      Value = ""
    End If
    cmd.Dispose()
    Return Value
  End Function

  Public Shared Sub LogUserAction(ByVal MsgID As Integer, ByVal AbsrefID As Integer, ByVal BatchID As Integer, ByVal ActionCode As Short, ByVal UserID As String, ByVal Comment As String)
    Dim cmd As New OracleCommand

    Dim dtNow As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
    ' The log id is drawn from the counter while the statement is being built. The time is
    ' formatted on the client and parsed with TO_DATE using a matching mask, so the session date
    ' format does not matter.
    cmd.CommandText = "insert into useractionlog (logid, actioncode, userid, msgid, absrefid, datetimestamp, ""COMMENT"") values (" & GetUpdateLogID(m_con) & ", " & ActionCode & ", :userid, " & MsgID & ", " & AbsrefID & ", TO_DATE('" & dtNow & "', 'yyyy-mm-dd hh24:mi:ss'), :comment)"
    cmd.Parameters.Add("userid", UserID)
    cmd.Parameters.Add("comment", Comment)
    cmd.Connection = m_con
    cmd.ExecuteScalar()
    cmd.Dispose()
  End Sub

  Public Shared Function LoadOBXTextMap() As DataTable
    ' Fills the shared m_obxmaptable in place, so any previous contents remain in it.
    Dim da As New OracleDataAdapter("select * from obxtextmap", m_con)
    da.Fill(m_obxmaptable)
    Return m_obxmaptable
  End Function
  Public Shared Function GetOptionalColumn() As String
    Dim cmd As New OracleCommand
    cmd.CommandText = "select optionalcolumn from preferences"
    cmd.Connection = m_con
    ' The returned column name is pasted into the select lists of GetHL7DataElementAttributes and
    ' GetMapTable. No preferences row gives Nothing.
    Return CStr(cmd.ExecuteScalar)
  End Function
  ''' <summary>
  ''' Reads the first preferences row and also stores both positions in the shared fields. With no
  ''' row, the ByRef values passed in are what gets stored.
  ''' </summary>
  Public Shared Sub ReadPathIdentifiersPosition(ByRef Lab As Integer, ByRef report As Integer)
    Dim cmd As New OracleCommand("select * from preferences")
    Dim dtr As OracleDataReader
    cmd.Connection = m_con

    dtr = cmd.ExecuteReader
    If (dtr.Read) Then
      report = CInt(dtr("PathReportNumberPosition"))
      Lab = CInt(dtr("pathlabidposition"))
    End If

    m_ColPathReportNo = report
    m_ColLabIDNo = Lab
    dtr.Close()
    cmd.Dispose()
  End Sub

  Public Shared Sub AddAbstract(ByVal msgid As Integer, ByVal UserID As String)
    Dim cmd As New OracleCommand
    Try
      cmd.Connection = m_con
      Dim tran As OracleTransaction = m_oTran
      'create abstract record with patient's name, Sex, address, and path info(date of specimen collection, path report number, lab )
      cmd.CommandText = "select * from msh, pid, orc, obr, pv1, obxcombinedtexts where msh.msgid = pid.msgid and pid.msgid = obr.msgid and obr.pathid = orc.pathid and pv1.msgid = msh.msgid and obxcombinedtexts.msgid = msh.msgid and msh.msgid = " & msgid
      Dim dtr As OracleDataReader = cmd.ExecuteReader
      Dim Abstract As String
      Dim value As String = ""
      Dim target As String = ""
      ' The abstract is a fixed-width record of 6694 characters. Fields are written into it with
      ' the Mid statement, which never changes the string's length. With columnstart 10 and
      ' fieldlength 3, the value ABCDE fills positions 10 to 12 with ABC, while AB fills 10 and 11
      ' and leaves 12 as a space.
      Abstract = Space(6694)


      Dim row As DataRow
      If dtr.Read Then

        ' For each dictionary row with a path field, that name must be a column of the joined
        ' result, or the reader's indexer throws. Null values are skipped. Other values are
        ' converted by Translate against datamap before being placed.
        For Each row In m_Dictionary.Rows
          target = CStr(row("NAACCR_Item_No"))
          target = CStr(row("PathField"))

          If target <> "" Then
            If Not IsDBNull(dtr(target)) Then
              value = Translate(CStr(dtr(target)), target, "datamap")
              Mid(Abstract, CInt(row("columnstart")), CInt(row("fieldlength"))) = value
            End If
          End If

        Next
        Dim patid As String
        If Not IsDBNull(dtr("pathlabid")) Then
          patid = CStr(dtr("pathlabid"))
        End If
        Dim a, b As Integer
        'Accession No and Lab Code may be null.
        'Then Lab Code and Accession No have to come from MSH2 (MSH03-Sending App could be used also as lab code) and PID2.
        ' PathLabID may contain Accession No and Lab Code.
        a = InStr(patid, "^")
        ' When pathlabid holds at least two carets, only the text between the first and second
        ' caret is kept, so X^123^Y becomes 123. Otherwise the value is used whole.
        b = InStr(a + 1, patid, "^")
        If a > 0 And b > 0 Then
          patid = Mid(patid, a + 1, b - a - 1)
        End If

        Dim pathrep As String = CStr(dtr("PATHREPORTNUMBER"))

        ' Each identifier gets a 15-character slot at the position read by
        ' ReadPathIdentifiersPosition. Longer values are cut to 15 characters.
        Mid(Abstract, m_ColPathReportNo, 15) = pathrep
        Mid(Abstract, m_ColLabIDNo, 15) = patid

      End If
      ' If the join returned no row, the steps above are skipped, and an abstract holding only
      ' these markers and the user id is still inserted.
      Mid(Abstract, 1, 1) = "A" 'Import Code
      Mid(Abstract, 19, 1) = "B" 'Export Blank
      dtr.Close()
      ' Only the first three characters of UserID fit into this slot.
      Mid(Abstract, 413, 3) = UserID
      dtr.Close()

      'Insert a new abstract
      Dim strSQL As String = String.Empty
      strSQL = " BEGIN " & _
          " INSERT INTO abstract (absrefid, abstract, msgid) VALUES (" & GetUpdateAbsrefID() & ", :1, " & msgid & "); END;"
      cmd.CommandText = strSQL
      cmd.CommandType = CommandType.Text

      Dim paramTarget As OracleParameter = cmd.Parameters.Add("clobtodb", OracleDbType.Clob)
      paramTarget.Direction = ParameterDirection.Input
      paramTarget.Value = Abstract

      cmd.ExecuteNonQuery()

      dtr.Close()
      cmd.Dispose()

    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Message is a pipe-delimited report already split into fields. Each dictionary item is placed
  ''' by its PipeSeq, which is 1-based, so PipeSeq 5 reads Message(4). Items with PipeSeq "0" or
  ''' beyond the end of the array are skipped. Returns the new absrefid.
  ''' </summary>
  Public Shared Function AddAbstractFromPipeDelimited(ByVal Message() As String, ByVal MsgID As Integer, ByVal UserID As String) As Integer
    Dim cmd As New OracleCommand
    Try
      Dim row As DataRow
      Dim field, value As String
      cmd.Connection = m_con
      Dim AbsrefID As Integer

      Dim target, x, col7, col8, patid As String
      Dim obxsegmentstart As Integer
      Dim Abstract As String
      value = ""
      target = ""
      Abstract = Space(6694)
      For Each row In m_Dictionary.Rows
        target = CStr(row("NAACCR_Item_No"))
        field = CStr(row("pathfield"))
        obxsegmentstart = CInt(row("PipeSeq") - 1) 'array indexing starts with zero in .net
        If obxsegmentstart >= 0 And obxsegmentstart <= UBound(Message) Then
          ' The conversion rule is looked up in pipedelimitedmap under the item's path field name.
          value = Translate(Message(obxsegmentstart), field, "pipedelimitedmap")
          Mid(Abstract, CInt(row("columnstart")), CInt(row("fieldlength"))) = value
        End If
      Next

      'Accession No and Lab Code may be null.
      'Then Lab Code and Accession No have to come from MSH2 (or MSH3) and PID2.

      x = Message(2)
      ' Fixed indices 2 and 22 are read, so Message must hold at least 23 fields or this throws.
      patid = Message(22)
      Mid(Abstract, m_ColPathReportNo, 15) = patid
      Mid(Abstract, m_ColLabIDNo, 15) = x
      Mid(Abstract, 1, 1) = "A" 'Import Code
      Mid(Abstract, 19, 1) = "B" 'Export Blank
      Mid(Abstract, 413, 3) = UserID


      'Insert a new abstract
      AbsrefID = CInt(GetUpdateAbsrefID())
      Dim strSQL As String = String.Empty
      strSQL = " BEGIN " & " INSERT INTO abstract (absrefid, abstract, msgid) VALUES (" & AbsrefID & ", :1, " & MsgID & "); END;"
      cmd.CommandText = strSQL
      cmd.CommandType = CommandType.Text

      Dim paramTarget As OracleParameter = cmd.Parameters.Add("clobtodb", OracleDbType.Clob)
      paramTarget.Direction = ParameterDirection.Input
      paramTarget.Value = Abstract
      cmd.ExecuteNonQuery()

      cmd.Dispose()
      Return AbsrefID
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' queuename is pasted in as a table on the PHINMS connection. Rows come back oldest received
  ''' first.
  ''' </summary>
  Public Shared Function GetPHINMSQueue(ByVal queuename As String) As DataTable
    Dim cmd As New OracleCommand
    cmd.Connection = m_conPhinms
    cmd.CommandText = "select RecordID, MessageID, PayloadName, Service, Action, Arguments, FromPartyID, MessageRecipient, ErrorCode, ErrorMessage, ApplicationStatus, Encryption, ReceivedTime, LastUpdateTime from " & queuename & " order by ReceivedTime"
    Dim dt As New DataTable

    Dim da As New OracleDataAdapter(cmd)
    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()

    Return dt
  End Function

  ''' <summary>
  ''' A PL/SQL block selects the payload into an output CLOB. A null payload marks the record with
  ''' an error status and returns Nothing. If the record does not exist, the SELECT INTO raises
  ''' no-data-found and this throws.
  ''' </summary>
  Public Shared Function GetFileContentFromPHINMSQueue(ByVal RecordID As Integer, ByVal Queue As String) As String
    Dim sqlstmt As String

    Dim cmd As New OracleCommand
    Dim param As OracleParameter
    Dim target As String

    sqlstmt = "BEGIN" & " select payloadTextContent into :1 from " & Queue & " where recordid = " & RecordID.ToString & " ;end ;"
    cmd.CommandText = sqlstmt
    cmd.Connection = m_conPhinms
    cmd.CommandType = CommandType.Text
    param = cmd.Parameters.Add("blobfromdb", OracleDbType.Clob)
    param.Direction = ParameterDirection.Output

    cmd.ExecuteNonQuery()
    Dim ic As OracleClob
    If Not IsDBNull(cmd.Parameters(0).Value) Then
      ic = CType(cmd.Parameters(0).Value, OracleClob)
    Else
      cmd.CommandText = "update " & Queue & " set applicationstatus = 'error: textpayload is null' where recordid = " & RecordID.ToString
      cmd.ExecuteNonQuery()
      Exit Function
    End If

    target = ic.Value
    cmd.Dispose()
    Return target
  End Function


  ''' <summary>
  ''' Picks the lowest recordid whose status is null (or the literal text null) for the given
  ''' service. It reports that record's id and payload name through the ByRef arguments and returns
  ''' its text. With no pending record, it returns Nothing and leaves the ByRef values unchanged.
  ''' </summary>
  Public Shared Function GetFileContentFromPHINMSQueue(ByVal Queue As String, ByVal ServiceCode As String, ByRef Payloadname As String, ByRef RecordID As Integer) As String
    Dim sqlstmt As String

    Dim cmd As New OracleCommand
    Dim param As OracleParameter
    Dim target As String

    Dim strsqlGet As String = "Select ewq.recordid, ewq.payloadname "
    strsqlGet &= " FROM " & Queue & " ewq "
    strsqlGet &= " WHERE coalesce(ewq.APPLICATIONSTATUS,'null') = 'null' AND "
    strsqlGet &= " SERVICE = :service1 AND "
    strsqlGet &= " ewq.RECORDID = (SELECT MIN(ewq1.RECORDID) "
    strsqlGet &= " FROM " & Queue & " ewq1 "
    strsqlGet &= " WHERE coalesce(ewq1.APPLICATIONSTATUS,'null') = 'null' AND "
    strsqlGet &= " ewq1.SERVICE = :service2)"


    cmd.Connection = m_conPhinms
    cmd.CommandText = strsqlGet
    ' The same value is bound twice because positional binding needs one parameter per
    ' placeholder.
    cmd.Parameters.Add("service1", ServiceCode)
    cmd.Parameters.Add("service2", ServiceCode)
    Dim drReader As OracleDataReader
    drReader = cmd.ExecuteReader
    If drReader.Read = False Then
      drReader.Close()
      cmd.Dispose()
      Exit Function
    Else
      RecordID = CInt(drReader("RecordID"))
      Payloadname = CStr(drReader("payloadname"))
      drReader.Close()

      ' The record's status is not changed here, so it stays pending and is picked again until its
      ' status is set, for example through SetPHINMSApplicationStatus.
      If ServiceCode <> "" Then
        sqlstmt = "BEGIN" & " select payloadTextContent into :1 from " & Queue & " where recordid = " & RecordID.ToString & " ;end ;"
      Else
        sqlstmt = "BEGIN" & " select payloadTextContent into :1 from " & Queue & " where applicationStatus is null;end ;"
      End If
      cmd.Parameters.Clear()
      cmd.CommandText = sqlstmt
      cmd.Connection = m_conPhinms
      cmd.CommandType = CommandType.Text
      param = cmd.Parameters.Add("blobfromdb", OracleDbType.Clob)
      param.Direction = ParameterDirection.Output

      cmd.ExecuteNonQuery()
      Dim ic As OracleClob
      If Not IsDBNull(cmd.Parameters(0).Value) Then
        ic = CType(cmd.Parameters(0).Value, OracleClob)
      Else
        cmd.CommandText = "update " & Queue & " set applicationstatus = 'error: textpayload is null' where recordid = " & RecordID.ToString
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Exit Function
      End If

      target = ic.Value
      cmd.Dispose()
      Return target
    End If
  End Function

  ''' <summary>
  ''' Returns False after a message box when the record is missing. Otherwise it writes the bound
  ''' status text and returns True.
  ''' </summary>
  Public Shared Function SetPHINMSApplicationStatus(ByVal RecordID As Integer, ByVal Queue As String, ByVal Status As String) As Boolean
    Dim cmd As New OracleCommand
    Dim res As Object

    cmd.Connection = m_conPhinms
    cmd.CommandText = "select count(*) from " & Queue & " where recordid = " & RecordID.ToString
    If cmd.ExecuteScalar = 0 Then
      MsgBox("RecordID = " & RecordID & " not found.")
      Return False
    End If
    Try
      cmd.CommandText = "update " & Queue & " set applicationstatus = :status where recordid = " & RecordID.ToString
      cmd.Parameters.Add("status", Status)
      cmd.ExecuteNonQuery()
      Return True

    Catch ex As Exception
      Throw ex
    Finally
      cmd.Dispose()
    End Try

  End Function


  Public Shared Function GetHL7FieldName(ByVal seq As Integer, ByVal segment As String) As String
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    Dim res As String

    cmd.CommandText = "select elementname from segmentdefs where seq = " & seq & " and segment = :segment"
    cmd.Parameters.Add("segment", segment)
    res = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
    Return res
  End Function


  Public Shared Function GetHL7Components(ByVal datatype As String) As DataTable
    Dim cmd As New OracleCommand

    cmd.Connection = m_con
    cmd.CommandText = "select componentname from datatype where datatype = :datatype order by seq"
    cmd.Parameters.Add("datatype", datatype)
    Dim dt As New DataTable

    Dim da As New OracleDataAdapter(cmd)

    da.Fill(dt)
    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function


  ''' <summary>
  ''' Returns the ordinal as text, and "0" when segmentdefs has no such element.
  ''' </summary>
  Public Shared Function GetHL7FieldOrdinal(ByVal Segment As String, ByVal FieldName As String) As String
    Dim cmd As New OracleCommand
    Dim res As Integer
    cmd.Connection = m_con

    cmd.CommandText = "select seq from segmentdefs where elementname = :fieldname and segment = :segment"
    cmd.Parameters.Add("fieldname", FieldName)
    cmd.Parameters.Add("segment", Segment)
    res = CInt(cmd.ExecuteScalar)
    cmd.Dispose()
    Return CStr(res)

  End Function

  ''' <summary>
  ''' strItemSpecifier is a dotted path: a segment name, then a field number and optional component
  ''' and subcomponent numbers, such as PID.5.1. At least two parts are required, or CInt on the
  ''' second part fails.
  ''' </summary>
  Public Shared Function GetHL7DataElementAttributes(ByVal strItemSpecifier As String, Optional ByVal blnShowFullPath As Boolean = False) As DataTable
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    Dim dr As DataRow
    Dim retvalue As DataTable
    Dim Column As DataColumn
    Dim fieldID As Integer = -1
    Dim componentID As Integer = -1
    Dim subcomponentID As Integer = -1
    Dim dtr As OracleDataReader
    Dim ElementName As String
    Dim ElementID As Integer
    Dim ElementSpecifier As String
    Dim optionality As String

    retvalue = New DataTable
    Column = New DataColumn("Segment")
    'originally this function was called by control only. so this parameter was resolved in iteem control. moved Here cause it is used to display value as tooltip text.
    optionality = GetOptionalColumn()
    retvalue.Columns.Add(Column)
    Column = New DataColumn("Field")
    retvalue.Columns.Add(Column)
    Column = New DataColumn("Component")
    retvalue.Columns.Add(Column)
    Column = New DataColumn("DataType")
    retvalue.Columns.Add(Column)
    Column = New DataColumn("Subcomponent")
    retvalue.Columns.Add(Column)
    Column = New DataColumn("NAACCROptionality")
    retvalue.Columns.Add(Column)
    Column = New DataColumn("NAACCRItemNo")
    retvalue.Columns.Add(Column)
    Column = New DataColumn("NAACCRItemName")
    retvalue.Columns.Add(Column)
    Column = New DataColumn("NAACCRDefault")
    retvalue.Columns.Add(Column)

    Dim strElements As Object = Split(strItemSpecifier, ".")
    Dim idLastElement As Integer = UBound(strElements)
    Dim segment As String = CStr(strElements(0))
    Dim SeqElement As Integer = CInt(strElements(1))
    If idLastElement >= 2 Then
      fieldID = CInt(strElements(2))
    End If
    If idLastElement >= 3 Then
      componentID = CInt(strElements(3))
    End If
    dr = retvalue.NewRow
    dr("DataType") = ""
    dr("segment") = strElements(0)
    dr("NAACCROptionality") = ""
    dr("NAACCRItemNo") = ""
    dr("NAACCRItemName") = ""
    dr("NAACCRDefault") = ""
    dr("field") = ""
    dr("component") = ""
    dr("subcomponent") = ""


    ' The optional column is named by preferences. An element not found in datamap raises error
    ' baseerror + 10.
    cmd.CommandText = "select hl7elementname, hl7datatype, " & optionality & ", naaccritemno, naaccritemname, naaccrdefault, fieldlength from datamap where hl7element = :element"
    cmd.Parameters.Add("element", strItemSpecifier)
    dtr = cmd.ExecuteReader
    If dtr.Read Then
      dr("DataType") = dtr("hl7datatype")
      ElementSpecifier = CStr(dtr("hl7elementname"))
      dr("segment") = strElements(0)
      dr("NAACCROptionality") = IIf(IsDBNull(dtr(optionality)), "", dtr(optionality))
      dr("NAACCRItemNo") = IIf(IsDBNull(dtr("NAACCRItemNo")), "", dtr("NAACCRItemNo"))
      dr("NAACCRItemName") = IIf(IsDBNull(dtr("NAACCRItemName")), "", dtr("NAACCRItemName"))
      dr("NAACCRDefault") = IIf(IsDBNull(dtr("NAACCRDefault")), "", dtr("NAACCRDefault"))

      dtr.Close()
    Else 'not found
      dr("DataType") = ""
      dr("segment") = strElements(0)
      dr(optionality) = ""
      dr("NAACCRItemNo") = ""
      dr("NAACCRItemName") = ""
      dr("NAACCRDefault") = ""
      dtr.Close()
      Err.Raise(baseerror + 10, "parser", "element not found in the segment")
    End If



    ' Each level's name is looked up by its prefix. For PID.5.1, the field name comes from PID.5
    ' and the component name from PID.5.1. The subcomponent is looked up only when a fourth part
    ' exists.
    cmd.Parameters.Clear()
    cmd.CommandText = "select hl7elementname from datamap where hl7element = :element"
    cmd.Parameters.Add("element", CStr(strElements(0) & "." & strElements(1)))
    dr("field") = cmd.ExecuteScalar
    If idLastElement > 1 Then
      cmd.Parameters.Clear()
      cmd.CommandText = "select hl7elementname from datamap where hl7element = :element"
      cmd.Parameters.Add("element", CStr(strElements(0) & "." & strElements(1) & "." & strElements(2)))
      dr("component") = cmd.ExecuteScalar
    End If

    If idLastElement > 2 Then
      cmd.Parameters.Clear()
      cmd.CommandText = "select hl7elementname from datamap where hl7element = :element"
      cmd.Parameters.Add("element", CStr(strElements(0) & "." & strElements(1) & "." & strElements(2) & "." & strElements(3)))
      dr("subcomponent") = cmd.ExecuteScalar
    End If

    retvalue.Rows.Add(dr)
    dtr.Close()
    cmd.Dispose()
    Return retvalue
  End Function

  Public Shared Function GetHL7FieldType(ByVal Segment As String, ByVal FieldPosition As Integer) As String
    Dim cmd As New OracleCommand
    Dim res As String
    cmd.Connection = m_con

    cmd.CommandText = "select dt from segmentdefs where seq = " & FieldPosition & " and segment = :segment"
    cmd.Parameters.Add("segment", Segment)
    res = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
    Return res

  End Function
  Public Shared Function GetNAACCRItemByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
    'to establish naaccr item # we need hl7code and data element.
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    ' The element and the sequence number are both needed to identify the NAACCR item.
    cmd.CommandText = "select naaccritemno from naaccrhl7mapping where hl7element = :element and seq = " & iSeq
    cmd.Parameters.Add("element", ElementSpecifier)
    Dim retvalue As String = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
    Return retvalue
  End Function
  Public Shared Function GetNAACCRNameByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
    'to establish naaccr item # we need hl7code and data element.
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    ' Joins the mapping to nccrdictionary to return the item's description, not its number.
    cmd.CommandText = "select description from naaccrhl7mapping, nccrdictionary where naaccrhl7mapping.naaccritemno = nccrdictionary.naaccr_item_no and hl7element = :element and seq = " & iSeq
    cmd.Parameters.Add("element", ElementSpecifier)
    Dim retvalue As String = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
    Return retvalue
  End Function
  Public Shared Function GetHL7NameByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    cmd.CommandText = "select hl7elementname from datamap where hl7element = :element and seq = " & iSeq
    cmd.Parameters.Add("element", ElementSpecifier)
    Dim retvalue As String = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
    Return retvalue

  End Function

  Public Shared Function GetNAACCRNameByItemNumber(ByVal NAACCRItemNo As String) As String

    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    cmd.CommandText = "select description from naaccrtable where naaccr_item_no = :itemno"
    cmd.Parameters.Add("itemno", NAACCRItemNo)
    Dim retvalue As String = CStr(cmd.ExecuteScalar)
    cmd.Dispose()
    Return retvalue

  End Function

  Public Shared Function GetMapTable() As DataTable

    Dim cmd As New OracleCommand
    Dim dt As New DataTable
    Dim da As New OracleDataAdapter(cmd)
    cmd.Connection = m_con

    ' The optional column comes from preferences, and the constant 'print' adds a fixed text
    ' column to every row. Rows keep datamap's mapid order.
    cmd.CommandText = "select hl7element, hl7elementname, datafieldname, datatablename, hl7datatype, " & GetOptionalColumn() & ", naaccritemno, naaccritemname, naaccrdefault,seq, 'print', fieldlength from datamap order by mapid"

    da.Fill(dt)
    cmd.Dispose()
    Return dt

  End Function

  Public Shared Function GetMapTable(ByVal Segment As String) As DataTable

    Dim cmd As New OracleCommand
    Dim dt As New DataTable
    Dim da As New OracleDataAdapter(cmd)
    cmd.Connection = m_con

    ' Restricts the map to one segment and to rows that have a data field name, and adds
    ' fieldselection.
    cmd.CommandText = "select hl7element, hl7elementname, datafieldname, datatablename, hl7datatype, " & GetOptionalColumn() & ", naaccritemno, naaccritemname, naaccrdefault,seq, 'print', fieldlength, fieldselection from datamap where hl7segment = :segment and datafieldname is not null order by mapid"
    cmd.Parameters.Add("segment", Segment)


    da.Fill(dt)
    da.Dispose()
    cmd.Dispose()
    Return dt
  End Function
  Public Shared Function ShowHL7Element(ByVal element As String) As Boolean
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    ' True when SaveSelectedPathFields stored this element in reportelements.
    cmd.CommandText = "select count(*) from reportelements where dataelement = :element"
    cmd.Parameters.Add("element", element)
    If cmd.ExecuteScalar > 0 Then
      ShowHL7Element = True
    Else
      ShowHL7Element = False
    End If
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Only one transaction at a time is tracked, on m_con. Commit or rollback without a prior begin
  ''' throws a NullReferenceException.
  ''' </summary>
  Public Shared Sub BeginTransaction()
    m_oTran = m_con.BeginTransaction
  End Sub
  Public Shared Sub CommitTransaction()
    m_oTran.Commit()
  End Sub

  Public Shared Sub RollbackTransaction()
    m_oTran.Rollback()
  End Sub
  Public Shared Sub SetHL7MessageStatus(ByVal MSGID As Integer, ByVal Status As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    ' Writes the status column, not processingstatus, which is the column the review lists and
    ' counts read.
    cmd.CommandText = "update hl7messages set status = :status where msgid = " & MSGID
    cmd.Parameters.Add("status", Status)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub
  Public Shared Sub SetHL7MessageErrorStatus(ByVal MSGID As Integer, ByVal Status As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    cmd.CommandText = "update hl7messages set status = :status where msgid = " & MSGID
    cmd.Parameters.Add("status", Status)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Function GetHL7MessageStatus(ByVal MSGID As Integer) As Integer

    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    cmd.CommandText = "select processingstatus from hl7messages where msgid = " & MSGID
    ' A missing message reads as 0 because CInt(Nothing) is 0.
    Dim res As Integer = CInt(cmd.ExecuteScalar)
    cmd.Dispose()
    Return res

  End Function



  Public Shared Function IsBatchComplete(ByVal BatchID As Integer) As Boolean

    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    ' True when no message in the batch is in review (0) or consult (2). An empty batch is
    ' complete. Otherwise the function returns the default False.
    cmd.CommandText = "select count(*) from hl7messages where (processingstatus = 0 or processingstatus = 2) and importid = " & BatchID
    If cmd.ExecuteScalar = 0 Then
      IsBatchComplete = True
    End If
    cmd.Dispose()

  End Function
  Public Shared Sub SetBatchStatus(ByVal BatchID As Integer, ByVal Status As Integer)

    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    ' Status 3 hides the batch from GetAllBatchesStatus.
    cmd.CommandText = "update importlog set status = " & CStr(Status) & " where importid = " & BatchID
    cmd.ExecuteNonQuery()
    cmd.Dispose()

  End Sub
  Public Shared Function AddHL7Message(ByVal ImportID As Integer, ByVal Message As String) As Integer
    Dim sqlstr As String
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran
    ' The new msgid is drawn from the counter before the insert. The message goes in as a CLOB,
    ' with processing status, status and exported all starting at 0.
    Dim NewMSGID As Integer = CInt(GetUpdateMsgID())
    Dim param As OracleParameter
    sqlstr = "INSERT INTO hl7messages (importid, msgid, message, processingstatus, status, exported) VALUES (" & ImportID & ", " & NewMSGID & ", :1, 0,0,0)"
    cmd.CommandText = sqlstr
    cmd.Connection = m_con
    cmd.CommandType = CommandType.Text

    param = cmd.Parameters.Add("clobtodb", OracleDbType.Clob)
    param.Direction = ParameterDirection.Input
    param.Value = Message

    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return NewMSGID
  End Function
  Public Shared Function AddRawPathReport(ByVal ImportID As Integer, ByVal Message As String, ByVal Type As Integer) As Integer
    Dim cmd As New OracleCommand

    cmd.Connection = m_con

    Dim NewMSGID As Integer = CInt(GetUpdateMsgID())

    ' The message is written into the SQL text as a literal, with each quote doubled, so it's
    ' becomes 'it''s'.
    cmd.CommandText = "insert into hl7messages(importid, msgid, message, processingstatus, status, exported, type) values (" & ImportID & ", " & NewMSGID & ", '" & Replace(Message, "'", "''") & "',0,0,0, " & Type & ")"
    cmd.ExecuteNonQuery()
    cmd.Dispose()
    Return NewMSGID
  End Function
  Public Shared Sub AddImportLog(ByVal ImportID As Integer, ByVal Filename As String, ByVal Labname As String, ByVal MessageCount As Integer, Optional ByVal Type As Integer = 1)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    Dim tran As OracleTransaction = m_oTran

    ' The caller supplies the import id. Status 0 makes the batch visible in GetAllBatchesStatus.
    ' The timestamp is built the same way as in LogUserAction.
    cmd.CommandText = "insert into importlog (importid, filename, labname, messagecount, importdatetime, type, status) values (" & ImportID & ", :filename, :labname, " & MessageCount & ", TO_DATE('" & Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "', 'yyyy-mm-dd hh24:mi:ss'), " & Type & ", 0)"
    cmd.Parameters.Add("filename", Filename)
    cmd.Parameters.Add("labname", Labname)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Function GetSegmentTableForAdd(ByVal Segment As String) As DataTable

    Dim cmd As New OracleCommand
    ' The table is named after the segment because SaveSegmentTable uses dt.TableName as the
    ' target table. The name must therefore survive until the save.
    Dim dt As New DataTable(Segment)

    cmd.Connection = m_con
    ' The where clause is never true, so Fill brings back the schema with no rows.
    cmd.CommandText = "select * from " & Segment & " where 1 = 2"
    m_ad.SelectCommand = cmd

    Dim tran As OracleTransaction = m_oTran

    m_ad.Fill(dt)

    cmd.Dispose()

    Return dt

  End Function

  Public Shared Function GetPipeTableForAdd(ByVal Table As String) As DataTable

    Dim cmd As New OracleCommand
    ' Named after the target table for the same reason, since SavePipeTable uses dt.TableName.
    Dim dt As New DataTable(Table)

    cmd.Connection = m_con
    cmd.CommandText = "select * from " & Table & " where 1 = 2"
    m_ad.SelectCommand = cmd

    m_ad.Fill(dt)

    cmd.Dispose()

    Return dt

  End Function

  Public Shared Function GetOBXCombinedTextsTableForAdd() As DataTable

    Dim cmd As New OracleCommand
    ' The table is unnamed because SaveOBXCombinedTexts always writes to OBXCombinedTexts.
    Dim dt As New DataTable

    cmd.Connection = m_con
    cmd.CommandText = "select * from OBXCombinedTexts where 1 = 2"
    m_ad.SelectCommand = cmd

    Dim tran As OracleTransaction = m_oTran

    m_ad.Fill(dt)

    cmd.Dispose()

    Return dt
  End Function
  ''' <summary>
  ''' The builder reads the schema from the empty select and generates the insert. Rows added to the
  ''' table are then inserted by Update.
  ''' </summary>
  Public Shared Sub SaveOBXCombinedTexts(ByVal dt As DataTable)
    Dim cmdB As New OracleCommandBuilder(m_ad)

    Dim cmd As New OracleCommand

    cmd.Connection = m_con
    cmd.CommandText = "select * from OBXCombinedTexts where 1 = 2"
    m_ad.SelectCommand = cmd

    Dim tran As OracleTransaction = m_oTran
    m_ad.InsertCommand = cmdB.GetInsertCommand

    m_ad.Update(dt)

    cmd.Dispose()
    cmdB.Dispose()
  End Sub
  Public Shared Sub SaveSegmentTable(ByVal dt As DataTable)
    Dim cmdB As New OracleCommandBuilder(m_ad)

    Dim cmd As New OracleCommand

    cmd.Connection = m_con
    ' dt.TableName selects the target table, so the table must come from GetSegmentTableForAdd or
    ' carry the same name.
    cmd.CommandText = "select * from " & dt.TableName & " where 1 = 2"
    m_ad.SelectCommand = cmd

    Dim tran As OracleTransaction = m_oTran
    m_ad.InsertCommand = cmdB.GetInsertCommand

    m_ad.Update(dt)

    cmd.Dispose()
    cmdB.Dispose()
  End Sub
  Public Shared Sub SavePipeTable(ByVal dt As DataTable)
    Dim cmdB As New OracleCommandBuilder(m_ad)

    Dim cmd As New OracleCommand

    cmd.Connection = m_con
    cmd.CommandText = "select * from " & dt.TableName & " where 1 = 2"
    m_ad.SelectCommand = cmd
    m_ad.InsertCommand = cmdB.GetInsertCommand

    m_ad.Update(dt)

    cmd.Dispose()
    cmdB.Dispose()

  End Sub
  ''' <summary>
  ''' The file at the path in Filename is read whole and sent as the CLOB payload of one row in
  ''' testworkerqueue. All the other columns of that row are literals in the statement.
  ''' </summary>
  Public Shared Sub WriteContentToPHINMSQueue(ByVal queue As String, ByVal ServiceCode As String, ByVal Filename As String)

    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter(cmd)

    Dim dt As New DataTable

    Dim sqlstmt As String
    Dim col As Integer = InStr(Filename, ":\")
    Dim msg As String = Filename
    Do While col > 0
      Filename = Mid(Filename, col + 1)
      col = InStr(Filename, "\")

    Loop
    'reads file content
    Dim sr As StreamReader
    sr = New StreamReader(msg)
    Dim param As OracleParameter
    Dim message As String = sr.ReadToEnd
    sr.Close()

    sqlstmt = " BEGIN " & _
        " INSERT INTO testworkerqueue (recordid, messageid, payloadname, payloadtextcontent, service, action, arguments, frompartyid, messagerecipient, errorcode, errormessage, processingstatus, applicationstatus, encryption) VALUES (2, 1, 'test1', :1, 'ELR_HL7231', 'test', 'noarguments', '123', '234', '0','no error', '0', NULL, 'yes') ; end ;"

    cmd.CommandText = sqlstmt


    cmd.Connection = m_conPhinms
    cmd.CommandType = CommandType.Text

    param = cmd.Parameters.Add("clobtodb", OracleDbType.Clob)
    param.Direction = ParameterDirection.Input
    param.Value = message

    cmd.ExecuteNonQuery()
    cmd.Dispose()

  End Sub
  Public Shared Function AddSection(ByVal Section As String) As Boolean

    Dim cmd As New OracleCommand
    Dim retval As Boolean = True
    cmd.Connection = m_con

    ' Quotes are doubled before the name is pasted into both statements.
    Section = Replace(Section, "'", "''")
    cmd.CommandText = "select count(*) from abstractsections where sectionname = '" & Section & "'"

    If cmd.ExecuteScalar > 0 Then
      MsgBox(Section & " already exists. ")
      Return False

    End If


    ' The insert has no column list, so abstractsections must have exactly one column.
    cmd.CommandText = "insert into abstractsections values ('" & Section & "')"
    cmd.ExecuteNonQuery()
    cmd.Dispose()
    Return True

  End Function
  Public Shared Sub RemoveSection(ByVal Section As String)

    Section = Replace(Section, "'", "''")

    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    cmd.CommandText = "delete from abstractsections where sectionname= '" & Section & "'"
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Function GetSearchTerms() As DataTable


    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter
    Dim dt As New DataTable

    cmd.Connection = m_con
    Dim tran As OracleTransaction = m_oTran
    da.SelectCommand = cmd
    ' Terms come back ordered by the stored length column, largest first.
    cmd.CommandText = "select id, searchterm, histology, site from SearchTerms order by length desc"
    da.Fill(dt)

    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function
  Public Shared Sub DeleteSearchTerm(ByVal Term As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    ' Removes every row carrying this exact term.
    cmd.CommandText = "delete from SearchTerms where searchterm = :term"
    cmd.Parameters.Add("term", Term)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Sub UpdateSearchTerm(ByVal FromTerm As String, ByVal ToTerm As String, ByVal Histology As String, ByVal Site As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    cmd.CommandText = "update searchterms set searchterm = :toterm, Histology = :histology, Site = :site where searchterm = :fromterm"
    ' These four Adds must follow the placeholder order, because the parameters bind by position.
    cmd.Parameters.Add("toterm", ToTerm)
    cmd.Parameters.Add("histology", Histology)
    cmd.Parameters.Add("site", Site)
    cmd.Parameters.Add("fromterm", FromTerm)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Shared Sub AddSearchTerm(ByVal Term As String, ByVal Histology As String, ByVal Site As String)

    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    Dim NewID As Integer = CInt(GetUpdateSearchID)
    cmd.CommandText = "insert into searchterms (id, searchterm, histology, site) values (" & NewID & ", :term, :histology, :site)"
    cmd.Parameters.Add("term", Term)
    cmd.Parameters.Add("histology", Histology)
    cmd.Parameters.Add("site", Site)

    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub
  Public Shared Function GetPreNegationTerms() As DataTable


    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter
    Dim dt As New DataTable

    cmd.Connection = m_con
    Dim tran As OracleTransaction = m_oTran
    da.SelectCommand = cmd
    ' Ordered by the stored length, largest first.
    cmd.CommandText = "select * from PreNegation order by length desc"
    da.Fill(dt)

    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function
  Public Shared Sub DeletePreNegationTerm(ByVal Term As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "delete from prenegation where term = :term"
    cmd.Parameters.Add("term", Term)
    ' Errors are shown in a message box and not passed on to the caller.
    Try
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      MsgBox(ex.Message)
    Finally
      cmd.Dispose()
    End Try
  End Sub

  Public Shared Sub UpdatePreNegationTerm(ByVal FromTerm As String, ByVal ToTerm As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    ' The length is recomputed from the new term, so the length ordering stays in step with the
    ' text.
    cmd.CommandText = "update prenegation set term = :toterm, length = " & Len(ToTerm) & " where term = :fromterm"
    cmd.Parameters.Add("toterm", ToTerm)
    cmd.Parameters.Add("fromterm", FromTerm)
    Try
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      MsgBox(ex.Message)
    Finally
      cmd.Dispose()
    End Try
  End Sub

  Public Shared Sub AddPreNegationTerm(ByVal Term As String)

    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    Dim NewID As Integer = CInt(GetUpdatePrenegationID)
    ' The stored term gets a trailing space, while the length counts only the term itself, so no
    ' is stored as "no " with length 2.
    cmd.CommandText = "insert into prenegation (id, term, length) values (" & NewID & ", :term," & Len(Term) & ")"
    cmd.Parameters.Add("term", Term & " ")
    Try
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      MsgBox(ex.Message)
    Finally
      cmd.Dispose()
    End Try
  End Sub
  Public Shared Function GetPostNegationTerms() As DataTable


    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter
    Dim dt As New DataTable

    cmd.Connection = m_con
    Dim tran As OracleTransaction = m_oTran
    da.SelectCommand = cmd
    cmd.CommandText = "select * from PostNegation order by length desc"
    da.Fill(dt)

    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function
  Public Shared Sub DeletePostNegationTerm(ByVal Term As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "delete from postnegation where term = :term"
    cmd.Parameters.Add("term", Term)
    Try
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      MsgBox(ex.Message)
    Finally
      cmd.Dispose()
    End Try
  End Sub

  Public Shared Sub UpdatePostNegationTerm(ByVal FromTerm As String, ByVal ToTerm As String)
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    cmd.CommandText = "update postnegation set term = :toterm, length = " & Len(ToTerm) & " where term = :fromterm"
    cmd.Parameters.Add("toterm", ToTerm)
    cmd.Parameters.Add("fromterm", FromTerm)
    Try
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      MsgBox(ex.Message)
    Finally
      cmd.Dispose()
    End Try
  End Sub

  Public Shared Sub AddPostNegationTerm(ByVal Term As String)

    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    Dim NewID As Integer = CInt(GetUpdatePostnegationID)
    ' The stored length is Len(Term), the same as the stored text length.
    cmd.CommandText = "insert into postnegation (id, term, length) values (" & NewID & ", :term, " & Len(Term) & ")"
    cmd.Parameters.Add("term", Term)
    Try
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      MsgBox(ex.Message)
    Finally
      cmd.Dispose()
    End Try
  End Sub

  Public Shared Function GetNonreportables() As DataTable
    Dim cmd As New OracleCommand
    Dim da As New OracleDataAdapter
    Dim dt As New DataTable

    cmd.Connection = m_con
    Dim tran As OracleTransaction = m_oTran
    da.SelectCommand = cmd
    cmd.CommandText = "select * from nonreportables"
    da.Fill(dt)

    cmd.Dispose()
    da.Dispose()
    Return dt
  End Function

  Public Shared Function GetSearchTerm(ByVal Index As Integer) As String
    Dim cmd As New OracleCommand
    cmd.CommandText = "select searchterm from searchterms where id = " & Index
    Dim retval As String = ""
    Dim dtr As OracleDataReader
    Dim tran As OracleTransaction = m_oTran

    cmd.Connection = m_con

    Try
      dtr = cmd.ExecuteReader
      If dtr.Read Then
        ' Returns the trimmed term, or an empty string when the id does not exist.
        retval = Trim(CStr(dtr("SearchTerm")))
      End If
    Catch ex As Exception
      Throw ex
    Finally
      dtr.Close()
      cmd.Dispose()
    End Try

    Return retval

  End Function
  Public Shared Function GetNonreportableTerm(ByVal Index As Integer) As String
    Dim cmd As New OracleCommand
    cmd.CommandText = "select term from nonreportables where id = " & Index
    Dim retval As String
    Dim dtr As OracleDataReader
    Dim tran As OracleTransaction = m_oTran

    cmd.Connection = m_con

    Try
      dtr = cmd.ExecuteReader
      If dtr.Read Then
        ' Returns the trimmed term, or Nothing when the id does not exist.
        retval = Trim(CStr(dtr("Term")))
      End If
    Catch ex As Exception
      Throw ex
    Finally
      dtr.Close()
      cmd.Dispose()
    End Try

    Return retval

  End Function
  ''' <summary>
  ''' Counts overlapping matches, because each search restarts one character after the last hit.
  ''' Searching aa in aaa gives 2, and searching - in a-b-c gives 2.
  ''' </summary>
  Private Shared Function GetSubstringCount(ByVal Value As String, ByVal Search As String) As Integer
    Dim n As Integer = Value.IndexOf(Search)
    While n >= 0
      GetSubstringCount += 1
      n = Value.IndexOf(Search, n + 1)
    End While
  End Function

  ''' <summary>
  ''' Splits a REPLACE or LOOKUP argument list, and only double-quoted arguments are extracted.
  ''' "a","b" gives {a, b, Nothing}, "-","" gives {-, "", Nothing}, and unquoted text such as a,b
  ''' gives {"", Nothing}. The array always ends with one unused slot.
  ''' </summary>
  Private Shared Function GetParameters(ByVal Parameter As String) As String()
    Dim retvalue() As String
    Dim blnsub As Boolean
    Dim cc As Char
    Dim i As Integer
    Dim orgin As Integer = -1
    Dim length As Integer = -1

    i = 0
    Parameter = Trim(Parameter)
    ReDim Preserve retvalue(0)
    retvalue(0) = Parameter

    Dim cn As Integer
    Dim lnscan As Integer = Parameter.Length
    Dim param As String
    While i < lnscan
      cc = CChar(Parameter.Substring(i, 1))

      ' At the last character, an argument still open since its opening quote is cut from its
      ' start to just before that final quote.
      If i = lnscan - 1 Then 'last character found
        If orgin >= 0 And length >= 0 Then 'parameter enclosed in "" or a comma
          param = Parameter.Substring(orgin, length)
          cn += 1
          ReDim Preserve retvalue(cn)
          retvalue(cn - 1) = param
        ElseIf orgin > 0 Then 'parameter is the end of the string and it is not enclosed in "" or terminated with comma
          param = Parameter.Substring(orgin, lnscan - orgin - 1)
          cn += 1
          ReDim Preserve retvalue(cn)
          retvalue(cn - 1) = param
        Else
          cn += 1
          param = ""
          ReDim Preserve retvalue(cn)
          retvalue(cn - 1) = param
        End If
        Return retvalue
      End If

      If Not blnsub And (cc = """" And Not (Parameter.Substring(i + 1, 1) = """")) Then
        blnsub = True
        i += 1
        If i < lnscan Then
          cc = CChar(Parameter.Substring(i, 1))
          orgin = i
        End If
      End If

      If i = lnscan - 1 Then 'last character found
        If orgin >= 0 And length >= 0 Then 'parameter enclosed in "" or a comma
          param = Parameter.Substring(orgin, length)
          cn += 1
          ReDim Preserve retvalue(cn)
          retvalue(cn - 1) = param
        Else 'parameter is the end of the string and it is not enclosed in "" or terminated with comma
          param = ""
          cn += 1
          ReDim Preserve retvalue(cn)
          retvalue(cn - 1) = param
        End If
        Return retvalue
      End If

      ' A quote that is not followed by another quote closes the argument. The argument is then
      ' emitted at once and the scan state is reset.
      If blnsub And (cc = """" And Not (Parameter.Substring(i + 1, 1) = """")) Then
        blnsub = False
        length = i - 1
      End If

      If orgin >= 0 And length >= 0 Then
        param = Parameter.Substring(orgin, length)
        cn += 1
        ReDim Preserve retvalue(cn)
        retvalue(cn - 1) = param
        orgin = -1
        length = -1
        blnsub = False

      End If

      i += 1
    End While
    Return retvalue
  End Function

  ''' <summary>
  ''' Instance members start here, so callers need a DataManager instance even though these members
  ''' use only the shared connection.
  ''' </summary>
  Public Function GetNonreportableReasons() As DataTable
    Dim cmd As New OracleCommand
    cmd.CommandText = "select * from reasonnonreportable"
    cmd.Connection = m_con
    Dim da As New OracleDataAdapter(cmd)
    Dim dt As New DataTable
    da.Fill(dt)
    da.Dispose()
    cmd.Dispose()
    Return dt
  End Function

  Public Sub AddNonreportableReason(ByVal Reason As String, ByVal MSGID As Integer)
    Dim cmd As New OracleCommand

    cmd.Connection = m_con

    ' The note is always written. The reason is then added to the shared list only if it is not
    ' already there.
    cmd.CommandText = "update hl7messages set notes = :reason where msgid = " & MSGID
    cmd.Parameters.Add("reason", Reason)
    cmd.ExecuteNonQuery()
    cmd.Parameters.Clear()
    cmd.CommandText = "select count(*) from reasonnonreportable where reason = :reason"
    cmd.Parameters.Add("reason", Reason)
    If cmd.ExecuteScalar > 0 Then
      Exit Sub

    End If

    cmd.Parameters.Clear()
    cmd.CommandText = "insert into reasonnonreportable values (:reason)"
    cmd.Parameters.Add("reason", Reason)
    cmd.ExecuteNonQuery()
    cmd.Dispose()

  End Sub

  ''' <summary>
  ''' Fetches the user's salt first. An unknown user or an empty salt fails at once. Otherwise the
  ''' password and salt are hashed and the user and hash are counted. With blnIgnorecase, both sides
  ''' of the user id are upper-cased.
  ''' </summary>
  Public Function Login(ByVal UserID As String, ByVal Password As String, Optional ByVal blnIgnorecase As Boolean = True) As Boolean
    Try
      Dim cmd As New OracleCommand
      cmd.Connection = m_con


      If blnIgnorecase Then
        cmd.CommandText = "select salt from USERS where upper(userid) = :userid"
        cmd.Parameters.Add("userid", UCase(UserID))
      Else
        cmd.CommandText = "select salt from USERS where userid = :userid"
        cmd.Parameters.Add("userid", UserID)
      End If


      Dim Salt = CStr(cmd.ExecuteScalar)

      If Salt = "" Then
        Return False
      End If

      Dim hash As String = CreatePasswordHash(Password, Salt)

      cmd.Parameters.Clear()
      If blnIgnorecase Then
        cmd.CommandText = "select count(*) from USERS where upper(userid) = :userid and PasswordX = :hash"
        cmd.Parameters.Add("userid", UCase(UserID))
      Else
        cmd.CommandText = "select count(*) from USERS where userid = :userid and PasswordX = :hash"
        cmd.Parameters.Add("userid", UserID)
      End If
      ' The hash is added after userid to match the placeholder order.
      cmd.Parameters.Add("hash", hash)

      If cmd.ExecuteScalar = 0 Then
        cmd.Dispose()
        Return False
      End If

      cmd.Dispose()

      Return True

    Catch ex As Exception
      Throw ex

    End Try
  End Function

  Public Function AddUser(ByVal Name As String, ByVal UserID As String, ByVal Password As String) As Boolean
    ' Each new user gets a fresh salt. The existence check compares the user id exactly, with
    ' case.
    Dim Salt As String = CreateSalt(5)
    Dim hash As String = CreatePasswordHash(Password, Salt)

    Try
      Dim cmd As New OracleCommand
      cmd.Connection = m_con

      cmd.CommandText = "select count(*) from ""USERS"" where userid = :userid"
      cmd.Parameters.Add("userid", UserID)
      If cmd.ExecuteScalar > 0 Then
        Return False
      End If

      cmd.Parameters.Clear()
      cmd.CommandText = "insert into ""USERS"" (Name, UserID, Passwordx, Salt) values (:name, :userid, :hash, :salt)"
      cmd.Parameters.Add("name", Name)
      cmd.Parameters.Add("userid", UserID)
      cmd.Parameters.Add("hash", hash)
      cmd.Parameters.Add("salt", Salt)
      cmd.ExecuteNonQuery()
      cmd.Dispose()

      Return True

    Catch ex As Exception
      Throw ex

    End Try
  End Function


  Public Function SetPassword(ByVal UserID As String, ByVal Password As String) As Boolean
    ' A new salt is drawn on every change. The result is True whether or not a user row matched.
    Dim Salt As String = CreateSalt(5)
    Dim hash As String = CreatePasswordHash(Password, Salt)

    Try
      Dim cmd As New OracleCommand
      cmd.Connection = m_con

      cmd.CommandText = "update ""USERS"" set Passwordx = :hash, salt = :salt where userid = :userid"
      cmd.Parameters.Add("hash", hash)
      cmd.Parameters.Add("salt", Salt)
      cmd.Parameters.Add("userid", UserID)

      cmd.ExecuteNonQuery()
      cmd.Dispose()

      Return True

    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Public Function DeleteUser(ByVal UserID As String) As Boolean
    Dim cmd As OracleCommand
    Try
      cmd = New OracleCommand
      cmd.Connection = m_con

      cmd.CommandText = "select count(*) from ""USERS"" where userid = :userid"
      cmd.Parameters.Add("userid", UserID)
      If cmd.ExecuteScalar = 0 Then
        Return False
      End If

      cmd.Parameters.Clear()
      cmd.CommandText = "delete from ""USERS"" where userid = :userid"
      cmd.Parameters.Add("userid", UserID)
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      Throw ex
    Finally
      cmd.Dispose()
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Only name and user id are returned. Hash and salt are not selected.
  ''' </summary>
  Public Function GetUsers() As DataTable
    Dim dt As New DataTable
    Dim da As New OracleDataAdapter
    Dim cmd As New OracleCommand
    cmd.CommandText = "select Name, UserID from ""USERS"""
    cmd.Connection = m_con
    da.SelectCommand = cmd

    da.Fill(dt)

    da.Dispose()
    cmd.Dispose()

    Return dt
  End Function

  Public Function GetRoles() As DataTable
    Dim dt As New DataTable
    Dim da As New OracleDataAdapter
    Dim cmd As New OracleCommand
    cmd.CommandText = "select * from ROLE"
    cmd.Connection = m_con
    da.SelectCommand = cmd

    da.Fill(dt)

    cmd.Dispose()
    da.Dispose()

    Return dt
  End Function

  Public Function GetUserRoles(ByVal UserID As String) As DataTable
    Dim dt As New DataTable
    Dim da As New OracleDataAdapter
    Dim cmd As New OracleCommand


    cmd.CommandText = "select role, userid, description from USERROLE, role where userrole.role = role.roleid and userid = :userid"
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con

    da.SelectCommand = cmd

    da.Fill(dt)

    da.Dispose()
    cmd.Dispose()
    Return dt
  End Function

  Public Function HasRole(ByVal UserID As String, ByVal Role As Integer) As Boolean
    Dim dt As New DataTable
    Dim da As New OracleDataAdapter
    Dim cmd As New OracleCommand

    ' The user id is compared upper-cased on both sides, so case does not matter.
    cmd.CommandText = "select count(*) from userrole where upper(userid) = :userid and role = " & Role
    cmd.Parameters.Add("userid", UCase(UserID))
    cmd.Connection = m_con

    If cmd.ExecuteScalar > 0 Then
      cmd.Dispose()
      Return True
    End If

    cmd.Dispose()
    Return False
  End Function

  Public Sub AddUserRole(ByVal UserID As String, ByVal Role As Integer)
    Dim cmd As New OracleCommand
    cmd.CommandText = "insert into userrole (userid, role) values (:userid, " & Role & ")"
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con

    cmd.ExecuteNonQuery()

    cmd.Dispose()
  End Sub

  Public Sub RemoveUserRole(ByVal UserID As String, ByVal Role As Integer)
    Dim cmd As New OracleCommand

    cmd.CommandText = "delete from userrole  where userid = :userid and role = " & Role
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con

    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  ''' <summary>
  ''' True only when logstatus is 1. A null status and a missing user both give False.
  ''' </summary>
  Public Function IsUserLogged(ByVal UserID As String) As Boolean

    Dim cmd As New OracleCommand

    cmd.CommandText = "select logstatus from ""USERS""  where userid = :userid"
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con

    Dim res As Object = cmd.ExecuteScalar
    If IsDBNull(res) Then
      res = False
    End If

    If res = 1 Then
      res = True
    Else
      res = False
    End If

    cmd.Dispose()

    Return CBool(res)
  End Function

  Public Sub SetUserLogstatus(ByVal UserID As String, ByVal Status As Integer)
    Dim cmd As New OracleCommand
    Dim ret As Boolean

    cmd.CommandText = "update ""USERS""  set logstatus = " & Status & " where userid = :userid"
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con

    ret = cmd.ExecuteScalar

    cmd.Dispose()

  End Sub

  ''' <summary>
  ''' buff(isize) declares an upper bound, so the array holds isize + 1 bytes. A size of 5 gives 6
  ''' random bytes, which Base64 turns into 8 characters with no padding.
  ''' </summary>
  Private Function CreateSalt(ByVal isize As Integer) As String
    'Generate a cryptographic random number using the cryptographic
    ' service provider
    Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider


    'Array to hold the salt from the key
    Dim buff(isize) As Byte
    rng.GetBytes(buff)
    'Return the salt as a string
    Return Convert.ToBase64String(buff)
  End Function

  ''' <summary>
  ''' The salt is appended to the password before hashing. The library returns the SHA1 digest as 40
  ''' upper-case hex characters.
  ''' </summary>
  Private Function CreatePasswordHash(ByVal pwd As String, ByVal salt As String) As String
    Dim combinedString As String = pwd & salt
    Dim hash As String = ""

    hash = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile( _
           combinedString, "SHA1")

    Return hash

  End Function

  ''' <summary>
  ''' A lock is one lockmessage row per message. Any existing lock refuses the request, even one
  ''' held by the same user. No row gives Nothing, which equals "", so the lock is taken.
  ''' </summary>
  Public Function LockMessage(ByVal MSGID As Integer, ByVal UserID As String) As Boolean
    Dim cmd As New OracleCommand
    Dim user As String

    cmd.CommandText = "Select userid from lockmessage where msgid = " & MSGID
    cmd.Connection = m_con
    user = CStr(cmd.ExecuteScalar)

    If Not CBool(user = "") Then
      MsgBox("Record is currently locked by " & user)
      cmd.Dispose()
      Return False
    End If

    cmd.CommandText = "insert into lockmessage(msgid, userid) values (" & MSGID & ", :userid)"
    cmd.Parameters.Add("userid", UserID)

    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return True


  End Function

  ''' <summary>
  ''' Unlocks when there is no lock or the lock belongs to UserID, compared exactly. Otherwise it
  ''' shows who holds the lock and returns False.
  ''' </summary>
  Public Function UnlockMessage(ByVal MSGID As Integer, ByVal UserID As String) As Boolean
    Dim cmd As New OracleCommand
    Dim user As String

    cmd.CommandText = "Select userid from lockmessage where msgid = " & MSGID
    cmd.Connection = m_con
    user = CStr(cmd.ExecuteScalar)

    If Not CBool(user = "") And Not CBool(user = UserID) Then
      MsgBox("Record is currently locked by " & user)
      cmd.Dispose()
      Return False
    End If

    cmd.CommandText = "delete from lockmessage where msgid =" & MSGID
    cmd.ExecuteNonQuery()
    cmd.Dispose()

    Return True

  End Function

  Public Function IsMessageLocked(ByVal MSGID As Integer) As Boolean
    Dim cmd As New OracleCommand
    Dim Result As String

    ' The count is read back as text and converted with CDbl. A zero count returns the default
    ' False.
    cmd.CommandText = "Select count(*) from lockmessage where msgid = " & MSGID
    cmd.Connection = m_con
    Result = CStr(cmd.ExecuteScalar)
    If CDbl(Result) > 0 Then
      cmd.Dispose()
      Return True
    End If
    cmd.Dispose()
  End Function

  Public Sub UnlockAllMessages(ByVal UserID As String)
    Dim cmd As New OracleCommand

    cmd.CommandText = "delete from lockmessage where userid = :userid"
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con

    cmd.ExecuteNonQuery()
    cmd.Dispose()

  End Sub

  Public Sub DeleteBatch(ByVal BatchID As Integer)
    Dim cmd As New OracleCommand

    cmd.Connection = m_con

    'we are using msgid to delete data from other tables so we change status of the import 
    'batch to an invalid value hoping we will clear all info about it later regardless of
    'why this procedure failed to complete.
    'we are not using 'Select Status' result which may be different from 3 because
    'something went southas the deletion should be blocked for batches wiht status not equal 3. 
    'So, we can assume that status was among the valid range before we changed it for 3.

    cmd.CommandText = "update importlog set STATUS = 3 where importid = " & BatchID
    cmd.ExecuteNonQuery()

    ' Every deletion selects msgids from hl7messages, so the message rows must go after these
    ' statements and importlog last. OBX and combined texts are removed wherever their pathid no
    ' longer has an OBR row, in any batch.
    cmd.CommandText = "delete from msh where msgid in (select msgid from hl7messages where importid =  " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from pid where msgid in (select msgid from hl7messages where importid =  " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from pv1 where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from orc where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from obr where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from obx where pathid not in (select pathid from obr)"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from obxcombinedtexts where pathid not in (select pathid from obr)" 'this is delete optional at this point. obxcombinedtexts will be cleared automatically by trigger
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from errorslog where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from abstract where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from useractionlog where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from hl7messages where importid = " & BatchID
    cmd.ExecuteNonQuery()
    cmd.CommandText = "delete from importlog where importid = " & BatchID
    cmd.ExecuteNonQuery()
    cmd.Dispose()

  End Sub

  Public Function GetPipeMap() As DataTable
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "select * from pipedelimitedmap where datafieldname is not null order by sequence"
    Dim dt As New DataTable

    Dim da As New OracleDataAdapter
    da.SelectCommand = cmd
    da.Fill(dt)
    da.Dispose()

    Return dt
  End Function

  Public Function GetHistology(ByVal Term As String) As String
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    ' The Jet branch uses & for concatenation and the other branch uses ||. For histology H1 with
    ' hierarchy 2, either returns H1,2.
    If m_con.ConnectionString.Contains("Microsoft.Jet.OLEDB") Then
      cmd.CommandText = "select histology & ',' & histologyhierarchy as code from searchterms where searchterm = '" & Replace(Term, "'", "''") & "' and histology is not null"
    Else
      cmd.CommandText = "select histology || ',' || cast(histologyhierarchy as varchar(10)) as code from searchterms where searchterm = '" & Replace(Term, "'", "''") & "' and histology is not null"
    End If

    Dim res As Object = cmd.ExecuteScalar

    If IsDBNull(res) Then
      res = ""
    End If
    Return CStr(res)
  End Function

  Public Function GetSite(ByVal Term As String) As String
    Dim cmd As New OracleCommand
    cmd.Connection = m_con

    ' A term with no site returns Nothing, because the filtered query finds no row.
    cmd.CommandText = "select Site from searchterms where searchterm = '" & Replace(Term, "'", "''") & "' and site is not null"
    Dim res As Object = cmd.ExecuteScalar

    If IsDBNull(res) Then
      res = ""
    End If
    Return CStr(res)
  End Function

  Public Function GetPathTexts(ByVal MsgID As Integer) As DataTable
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "select * from obxcombinedtexts where msgid = " & MsgID
    Dim dt As New DataTable

    Dim da As New OracleDataAdapter
    da.SelectCommand = cmd
    da.Fill(dt)
    da.Dispose()

    Return dt
  End Function

  ''' <summary>
  ''' Rows changed in a table loaded from OBXCombinedTexts are written back as updates. The command
  ''' builder needs a primary key on OBXCombinedTexts to build the update.
  ''' </summary>
  Public Sub SavePathHTMLTexts(ByVal dt As DataTable)
    Dim da As New OracleDataAdapter
    Dim cmdB As New OracleCommandBuilder(da)

    Dim cmd As New OracleCommand

    cmd.Connection = m_con
    cmd.CommandText = "select * from OBXCombinedTexts where 1 = 2"
    da.SelectCommand = cmd

    da.UpdateCommand = cmdB.GetUpdateCommand
    da.Update(dt)

    da.Dispose()
    cmd.Dispose()
  End Sub

  Public Sub AssignBatch(ByVal BatchID As Integer, ByVal UserID As String)
    Dim cmd As New OracleCommand("update importlog set userid = :userid where importid = " & BatchID)
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Sub AssignReport(ByVal MsgID As Integer, ByVal UserID As String)

    ' GetConsultMessageList finds consult reports through the userid set here.
    Dim cmd As New OracleCommand("update hl7messages set userid = :userid where msgid = " & MsgID)
    cmd.Parameters.Add("userid", UserID)
    cmd.Connection = m_con
    cmd.ExecuteNonQuery()
    cmd.Dispose()
  End Sub

  Public Function GetImportID(ByVal MSGID As Integer) As Integer
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "select importid from hl7messages where msgid = " & MSGID
    ' A missing message gives CInt(Nothing), which is 0.
    Dim Result As Integer = CInt(cmd.ExecuteScalar)
    cmd.Dispose()

    Return Result
  End Function

  Public Shared Function GetAudit(ByVal DateFrom As Date, ByVal DateTo As Date) As DataTable

    ' The end date is moved one day forward, so rows stamped during the last day of the range are
    ' included.
    DateTo = DateTo.AddHours(24)

    Dim da As New OracleDataAdapter("select LOGID, MSGID AS RECORDID, ABSREFID, USERID, ""COMMENT"" AS EVENT, DATETIMESTAMP from useractionlog where datetimestamp >= to_date('" & DateFrom & "','mm-dd-yyyy') and datetimestamp <= to_date('" & DateTo & "','mm-dd-yyyy') order by logid", m_con)
    Dim dt As New DataTable
    da.Fill(dt)
    da.Dispose()
    Return dt
  End Function

  Public Shared Function GetAudit(ByVal DateFrom As Date, ByVal DateTo As Date, ByVal UserID As String) As DataTable

    DateTo = DateTo.AddHours(24)

    Dim da As New OracleDataAdapter("select LOGID, MSGID AS RECORDID, ABSREFID, USERID, ""COMMENT"" AS EVENT, DATETIMESTAMP from useractionlog where datetimestamp >= to_date('" & DateFrom & "', 'mm-dd-yyyy') and datetimestamp <= to_date('" & DateTo & "', 'mm-dd-yyyy') and userid = :userid order by logid", m_con)
    ' The user id is bound and compared exactly, with case.
    da.SelectCommand.Parameters.Add("userid", UserID)
    Dim dt As New DataTable
    da.Fill(dt)
    da.Dispose()
    Return dt
  End Function

  Public Shared Function GetAudit() As DataTable
    Dim da As New OracleDataAdapter("select LOGID, MSGID AS RECORDID, ABSREFID, USERID, ""COMMENT"" AS EVENT, DATETIMESTAMP from useractionlog", m_con)
    Dim dt As New DataTable
    da.Fill(dt)
    da.Dispose()
    Return dt
  End Function

  Public Function GetBatchUser(ByVal BatchID As Integer) As String

    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "select userid from importlog where importid = " & BatchID
    Dim Res As Object = cmd.ExecuteScalar
    cmd.Dispose()

    ' A null assignment becomes an empty string, while a missing batch returns Nothing.
    If IsDBNull(Res) Then
      Res = ""
    End If

    Return CStr(Res)
  End Function

  Public Function GetReportUser(ByVal MsgID As Integer) As String
    Dim cmd As New OracleCommand
    cmd.Connection = m_con
    cmd.CommandText = "select userid from hl7messages where msgid = " & MsgID
    Dim Res As Object = cmd.ExecuteScalar
    cmd.Dispose()

    If IsDBNull(Res) Then
      Res = ""
    End If

    Return CStr(Res)
  End Function

  Public Shared Event Exported(ByVal Total As Integer, ByVal counter As Integer)
End Class
