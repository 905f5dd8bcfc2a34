Imports System.Web.Security
Imports System.Security.Cryptography
Imports iAnywhere.Data.SQLAnywhere

''' <summary>
''' Data-access layer for an HL7 pathology import workflow: it stores raw messages and their parsed
''' segments, builds fixed-width NAACCR abstracts from them, and tracks review status, users, roles
''' and record locks. Most members are Shared and run on the shared connection m_con, while the
''' PHINMS queue members use m_conPhinms; this class never opens either connection, so both must
''' already be open. The baseid counters, AddImportLog, AddHL7Message and the segment-save methods
''' attach m_oTran when it is set, so work done between BeginTransaction and CommitTransaction or
''' RollbackTransaction succeeds or fails as one unit. Abstract building reads m_Dictionary and the
''' column positions, so GetNAACCRDictionary and ReadPathIdentifiersPosition must run first. Members
''' from GetNonreportableReasons onward are instance members and need a DataManager object, though
''' they still use the shared m_con.
''' </summary>
Public Class DataManager

    ''' <summary>
    ''' Shared transaction set by BeginTransaction; every method that tests it for Nothing enlists
    ''' its commands in it, so their work commits or rolls back together.
    ''' </summary>
    Public Shared m_oTran As SATransaction
    ''' <summary>
    ''' Main database connection used by nearly every member; it must be open before any call.
    ''' </summary>
    Public Shared m_con As SAConnection
    ''' <summary>
    ''' Separate connection for the PHINMS queue tables; only the queue members use it.
    ''' </summary>
    Public Shared m_conPhinms As SAConnection
    ''' <summary>
    ''' Single adapter shared by the error-log and segment methods; each of those methods replaces
    ''' its SelectCommand before building an insert command, so calls must not interleave.
    ''' </summary>
    Private Shared m_ad As New SADataAdapter
    ''' <summary>
    ''' NAACCR dictionary cached by GetNAACCRDictionary, with a PathField column added; AddAbstract
    ''' iterates it and fails if it is still Nothing.
    ''' </summary>
    Public Shared m_Dictionary As DataTable
    ''' <summary>
    ''' Base for error numbers raised with Err.Raise; GetHL7DataElementAttributes raises 20000 + 10
    ''' = 20010.
    ''' </summary>
    Private Shared baseerror As Integer = 20000
    ''' <summary>
    ''' Filled by LoadOBXTextMap.
    ''' </summary>
    Public Shared m_obxmaptable As New DataTable
    ''' <summary>
    ''' 1-based character position in the abstract where the path report number is written;
    ''' ReadPathIdentifiersPosition sets it from preferences and AddAbstract uses it.
    ''' </summary>
    Public Shared m_ColPathReportNo As Integer
    ''' <summary>
    ''' 1-based abstract position for the lab ID, loaded and used in the same way as
    ''' m_ColPathReportNo.
    ''' </summary>
    Public Shared m_ColLabIDNo As Integer
    Public Shared m_OptionalColumn As String

    Public Shared Event Exported(ByVal Total As Integer, ByVal counter As Integer)

    ''' <summary>
    ''' Returns a new connection with no connection string, unopened; the caller must configure and
    ''' open it.
    ''' </summary>
    Public Shared Function GetConnectionObject() As SAConnection
        Return New SAConnection
    End Function

    ''' <summary>
    ''' Allocates the next message id: the current baseid.MSGID is returned and then the counter is
    ''' raised by one, so a stored 41 yields 41 and leaves 42. The read and the increment are
    ''' separate statements and both join m_oTran when it is set, so a rollback also undoes the
    ''' increment. The update has no WHERE clause and advances every row of baseid, while
    ''' ExecuteScalar reads only the first row.
    ''' </summary>
    Public Shared Function GetUpdateMsgID() As Long
        Dim oComm As New SACommand

        oComm.Connection = m_con
        If Not m_oTran Is Nothing Then
            oComm.Transaction = m_oTran
        End If

        oComm.CommandText = "select MSGID from baseid"

        GetUpdateMsgID = CLng(oComm.ExecuteScalar())

        oComm.CommandText = "update baseid set msgid = msgid + 1"
        oComm.ExecuteNonQuery()
        oComm.Dispose()
    End Function

    ''' <summary>
    ''' Same read-then-increment pattern as GetUpdateMsgID, applied to baseid.ErrorID.
    ''' </summary>
    Public Shared Function GetUpdateErrorID() As Long
        Dim oComm As New SACommand

        oComm.Connection = m_con
        If Not m_oTran Is Nothing Then
            oComm.Transaction = m_oTran
        End If

        oComm.CommandText = "select ErrorID from baseid"
        GetUpdateErrorID = CLng(oComm.ExecuteScalar())

        oComm.CommandText = "update baseid set ErrorID = ErrorID + 1"
        oComm.ExecuteNonQuery()
        oComm.Dispose()
    End Function

    ''' <summary>
    ''' Same counter pattern for LOGID, but it runs on the connection and transaction the caller
    ''' passes; LogUserAction passes m_con with no transaction, so log ids are never enlisted in
    ''' m_oTran.
    ''' </summary>
    Public Shared Function GetUpdateLogID(ByVal con As SAConnection, Optional ByVal oTrans As SATransaction = Nothing) As Long
        Dim oComm As New SACommand

        oComm.Connection = con
        If Not oTrans Is Nothing Then
            oComm.Transaction = oTrans
        End If

        oComm.CommandText = "select LOGID from baseid"
        GetUpdateLogID = CLng(oComm.ExecuteScalar())

        oComm.CommandText = "update baseid set LOGID = LOGID + 1"
        oComm.ExecuteNonQuery()
        oComm.Dispose()
    End Function

    ''' <summary>
    ''' Read-then-increment counter for abstract ids; SaveAbstract and AddAbstract take new absrefid
    ''' values from it.
    ''' </summary>
    Public Shared Function GetUpdateAbsrefID() As Long
        Dim oComm As New SACommand

        oComm.Connection = m_con
        If Not m_oTran Is Nothing Then
            oComm.Transaction = m_oTran
        End If

        oComm.CommandText = "select absrefid from baseid"
        GetUpdateAbsrefID = CLng(oComm.ExecuteScalar())

        oComm.CommandText = "update baseid set absrefid = absrefid + 1"
        oComm.ExecuteNonQuery()
        oComm.Dispose()
    End Function

    ''' <summary>
    ''' Read-then-increment counter for import batch ids in baseid.ImportID.
    ''' </summary>
    Public Shared Function GetUpdateImportID() As Long
        Dim oComm As New SACommand

        oComm.Connection = m_con
        If Not m_oTran Is Nothing Then
            oComm.Transaction = m_oTran
        End If

        oComm.CommandText = "select ImportID from baseid"
        GetUpdateImportID = CLng(oComm.ExecuteScalar())

        oComm.CommandText = "update baseid set importid = importid + 1"
        oComm.ExecuteNonQuery()
        oComm.Dispose()
    End Function

    ''' <summary>
    ''' Read-then-increment counter for OBX row ids in baseid.OBXID.
    ''' </summary>
    Public Shared Function GetUpdateOBXID() As Long
        Dim oComm As New SACommand

        oComm.Connection = m_con
        If Not m_oTran Is Nothing Then
            oComm.Transaction = m_oTran
        End If

        oComm.CommandText = "select OBXID from baseid"
        GetUpdateOBXID = CLng(oComm.ExecuteScalar())

        oComm.CommandText = "update baseid set OBXID = OBXID + 1"
        oComm.ExecuteNonQuery()
        oComm.Dispose()
    End Function

    ''' <summary>
    ''' Read-then-increment counter for pathology report ids in baseid.PathID.
    ''' </summary>
    Public Shared Function GetUpdatePathID() As Long
        Dim oComm As New SACommand

        oComm.Connection = m_con
        If Not m_oTran Is Nothing Then
            oComm.Transaction = m_oTran
        End If

        oComm.CommandText = "select PathID from baseid"
        GetUpdatePathID = CLng(oComm.ExecuteScalar())

        oComm.CommandText = "update baseid set pathid = pathid + 1"
        oComm.ExecuteNonQuery()
        oComm.Dispose()
    End Function

    ''' <summary>
    ''' Replaces the whole reportelements list with the "field" values in dt; ShowHL7Element later
    ''' tests names against this list. The delete and inserts do not join m_oTran, so a failure
    ''' partway leaves only some rows written.
    ''' </summary>
    Public Shared Sub SaveSelectedPathFields(ByVal dt As DataTable)
        Dim oComm As New SACommand
        Dim row As DataRow
        Dim sField As String

        oComm.Connection = m_con
        oComm.CommandText = "delete from reportelements"
        oComm.ExecuteNonQuery()

        For Each row In dt.Rows
            sField = row.Item("field")

            ' Clearing the parameters before each row keeps the single ? bound to the current
            ' field; a null field is stored as an empty string.
            oComm.Parameters.Clear()
            oComm.CommandText = "insert into reportelements(dataelement) values (?)"
            oComm.Parameters.AddWithValue("@field", If(sField, ""))
            oComm.ExecuteNonQuery()
        Next

        oComm.Dispose()
    End Sub

    ''' <summary>
    ''' Lists every naaccrtable row with its datamap mapping. Because the extra filters sit inside
    ''' the LEFT JOIN's ON clause, rows that fail them are not dropped; their datamap columns simply
    ''' come back null.
    ''' </summary>
    Public Shared Function GetAllAbstractFields() As DataTable
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        Dim command As New SACommand

        command.CommandText = "SELECT fieldname, naaccr_item_no, description, prompting, columnstart, columnstop, " & _
                                "justification, datatablename, datafieldname, hl7element " & _
                                " FROM naaccrtable AS a left JOIN datamap AS p ON a.naaccr_item_no = p.naaccritemno AND (a.naaccr_item_no < 9000 and a.columnstart > 0 and ltrim(p.datafieldname)<>'') order by description"

        adapter = New SADataAdapter
        adapter.SelectCommand = command
        command.Connection = m_con
        adapter.Fill(dt)
        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns the user-chosen abstract fields joined to their dictionary rows, in the saved
    ''' sequence order. The explicit naaccr_item_no alias comes before * so that the result carries
    ''' a plainly named item-number column even though both tables contribute one.
    ''' </summary>
    Public Shared Function GetUserSelectedAbstractFields() As DataTable
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        Dim command As New SACommand

        command.CommandText = "SELECT abstractfields.naaccr_item_no as naaccr_item_no, * from abstractfields, naaccrtable " & _
                            "where abstractfields.naaccr_item_no = naaccrtable.naaccr_item_no " & _
                            "order by sequence"

        adapter = New SADataAdapter
        adapter.SelectCommand = command
        command.Connection = m_con
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    Public Shared Function GetAbstractSections() As DataTable
        Dim dt As New DataTable
        Dim command As SACommand
        Dim adapter As SADataAdapter

        command = New SACommand
        command.CommandText = "select * from abstractsections"
        command.Connection = m_con

        adapter = New SADataAdapter(command)
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Replaces abstractfields with the rows of dtSelectedFields. Item number, sequence and
    ''' critical are written as literals, with a null critical stored as 0, while section, default
    ''' value and colours are bound to the four ? markers in order. This does not run inside
    ''' m_oTran.
    ''' </summary>
    Public Shared Sub SaveAbstractFields(ByVal dtSelectedFields As DataTable)
        Dim oComm As New SACommand
        Dim row As DataRow

        oComm.Connection = m_con

        oComm.CommandText = "delete from abstractfields"
        oComm.ExecuteNonQuery()

        For Each row In dtSelectedFields.Rows
            oComm.Parameters.Clear()
            oComm.CommandText = "insert into abstractfields(naaccr_item_no, sequence, [section], defaultvalue, critical, backcolor, forecolor) values (" & _
                                row.Item("NAACCR_Item_No") & "," & _
                                row.Item("Sequence") & ", ?, ?, " & _
                                IIf(IsDBNull(row.Item("critical")), 0, row.Item("critical")) & ", ?, ?)"
            ' The four AddWithValue calls must stay in this order, because ? markers bind by
            ' position, not by name.
            oComm.Parameters.AddWithValue("@section", row.Item("Section").ToString())
            oComm.Parameters.AddWithValue("@defaultvalue", IIf(IsDBNull(row.Item("DefaultValue")), "", row.Item("DefaultValue")).ToString())
            oComm.Parameters.AddWithValue("@backcolor", row.Item("BackColor").ToString())
            oComm.Parameters.AddWithValue("@forecolor", row.Item("ForeColor").ToString())
            oComm.ExecuteNonQuery()
        Next

        oComm.Dispose()
    End Sub

    ''' <summary>
    ''' Lists import batches newest first, skipping those with status 3, which DeleteBatch sets;
    ''' coalesce treats a null status as 0 so those batches are kept. Each row then receives
    ''' per-status message counts from hl7messages.
    ''' </summary>
    Public Shared Function GetAllBatchesStatus() As DataTable
        Dim dt As New DataTable
        Dim row As DataRow
        Dim adapter As New SADataAdapter("select * from importlog where coalesce(status,0) <> 3 order by ImportDateTime DESC", m_con)
        Dim command As New SACommand
        Dim oReader As SADataReader
        command.Connection = m_con

        adapter.Fill(dt)
        dt.Columns.Add("Review")
        dt.Columns.Add("Complete")
        dt.Columns.Add("Nonreportable")
        dt.Columns.Add("Consult")
        dt.Columns.Add("Exported")
        dt.Columns.Add("Errors")

        For Each row In dt.Rows
            ' One grouped count per batch: processingstatus 0 goes to Review, 1 to Complete, 2 to
            ' Consult, 3 to Nonreportable and 4 to Exported. These codes match the Mark... methods
            ' below. Counts are reset to 0 first, so a status with no messages shows 0 rather than
            ' null.
            command.CommandText = "select count(*) as recordcount, processingstatus from hl7messages where importid = " & row.Item("importid") & " group by processingstatus"
            oReader = command.ExecuteReader
            row.Item("Review") = 0
            row.Item("Complete") = 0
            row.Item("Consult") = 0
            row.Item("Nonreportable") = 0
            row.Item("Exported") = 0

            Do While oReader.Read
                Select Case CInt(oReader.Item("processingstatus"))
                    Case 0
                        row.Item("Review") = oReader.Item("recordcount")
                    Case 1
                        row.Item("Complete") = oReader.Item("recordcount")
                    Case 2
                        row.Item("Consult") = oReader.Item("recordcount")
                    Case 3
                        row.Item("Nonreportable") = oReader.Item("recordcount")
                    Case 4
                        row.Item("Exported") = oReader.Item("recordcount")
                End Select
            Loop
            ' The reader must be closed before the next batch, because the same command is reused.
            oReader.Close()
        Next

        command.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Lists the messages of one import batch with patient (PID) and order (OBR) details, ordered
    ''' by message id and then by report number. A message appears once per OBR row, so one message
    ''' can span several rows. On failure a message box shows the error and whatever was filled so
    ''' far is returned.
    ''' </summary>
    Public Shared Function GetMessageList(ByVal ImportID As Integer) As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter(command)
        Dim dt As New DataTable

        command.Connection = m_con

        Try
            command.CommandText = "select PID.MSGID, ImportLog.ImportID, FileName, LabName, PathReportNumber, PATHDATESPECCOLLECTION, pathid, ImportDateTime, " & _
                                    "hl7messages.processingstatus as status, processingstatus, namelast, namefirst, sex " & _
                                    "from hl7messages, importlog, PID, OBR " & _
                                    "where hl7messages.importid = importlog.importid " & _
                                    "and PID.msgid = hl7messages.msgid " & _
                                    "and obr.msgid = PID.msgid " & _
                                    "and importlog.importid = " & ImportID & _
                                    " order by pid.msgid, pathreportnumber"

            adapter.Fill(dt)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Segment is used directly as a table name, so it must name a segment table such as PID or
    ''' OBR; the result holds every row of that table for the message.
    ''' </summary>
    Public Shared Function GetSegmentData(ByVal Segment As String, ByVal MSGID As Integer) As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter(command)
        Dim dt As New DataTable

        command.Connection = m_con
        command.CommandText = "select * from " & Segment & " where msgid = " & MSGID
        adapter.Fill(dt)
        adapter.Dispose()
        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Joins ORC, OBR, OBX and the combined OBX texts by message id and pathid, giving one row per
    ''' OBX observation of each report in the message. The extra PathID alias yields an unambiguous
    ''' column among the duplicates that * brings in.
    ''' </summary>
    Public Shared Function GetPathData(ByVal MSGID As Integer) As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter(command)
        Dim dt As New DataTable

        command.Connection = m_con
        command.CommandText = _
            "select *, ORC.PathID as PathID from ORC, OBR, OBX, OBXCombinedTexts " & _
            "where ORC.msgid = OBR.msgid " & _
            "and ORC.pathid = OBR.pathid " & _
            "and OBR.pathid = OBXCombinedTexts.PathID " & _
            "and OBR.pathid = OBX.pathid " & _
            "and ORC.msgid = " & MSGID

        adapter.Fill(dt)
        adapter.Dispose()
        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns one wide row per report of the message by joining the header, patient, order, visit
    ''' and combined-text tables. AddAbstract runs the same join to look up dictionary field names
    ''' as columns.
    ''' </summary>
    Public Shared Function GetCompletePathData(ByVal MSGID As Integer) As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter(command)
        Dim dt As New DataTable

        command.Connection = m_con
        command.CommandText = "select * from msh, pid, orc, obr, pv1, obxcombinedtexts " & _
                                "where msh.msgid = pid.msgid and pid.msgid = obr.msgid and obr.pathid = orc.pathid and pv1.msgid = msh.msgid and msh.msgid = obxcombinedtexts.msgid " & _
                                "and msh.msgid = " & MSGID

        adapter.Fill(dt)
        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns the stored abstract text and comment for one absrefid; the table is empty when the
    ''' id does not exist.
    ''' </summary>
    Public Shared Function GetAbstract(ByVal AbsrefID As Integer) As DataTable
        Dim dt As New DataTable
        Dim command As New SACommand("select abstract, [comment] from abstract where absrefid = " & AbsrefID)
        Dim adapter As New SADataAdapter(command)

        command.Connection = m_con
        adapter.Fill(dt)
        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Inserts or updates one abstract and returns its id. When IsNew is true a fresh id is taken
    ''' from GetUpdateAbsrefID and the optional AbsrefID argument is ignored; otherwise the row with
    ''' AbsrefID is updated. The returned value is the id the row now has.
    ''' </summary>
    Public Shared Function SaveAbstract(ByVal [Abstract] As String, ByVal [Comment] As String, ByVal MsgID As Integer, ByVal IsNew As Boolean, Optional ByVal AbsrefID As Integer = 0) As Integer
        Dim command As New SACommand

        command.Connection = m_con
        If IsNew Then
            AbsrefID = GetUpdateAbsrefID()
            command.CommandText = "insert into abstract(absrefid, abstract, msgid, [comment]) values (" & AbsrefID & ", ?, " & MsgID & ", ?)"
        Else
            command.CommandText = "update abstract set abstract =  ?, [comment] = ? where absrefid = " & AbsrefID
        End If
        ' The parameters bind in order to the two ? markers, abstract then comment, in both
        ' branches; null inputs are stored as empty strings.
        command.Parameters.AddWithValue("@abstract", If([Abstract], ""))
        command.Parameters.AddWithValue("@comment", If([Comment], ""))

        command.ExecuteNonQuery()
        command.Dispose()

        Return AbsrefID
    End Function

    ''' <summary>
    ''' The "where 1 = 2" query returns no rows but gives the table the errorslog schema, so callers
    ''' can add rows and pass the table to WriteToErrorsLog. The insert command is generated from
    ''' this select on the shared adapter.
    ''' </summary>
    Public Shared Function GetErrorsTableForAdd() As DataTable
        Dim builder As SACommandBuilder
        Dim dt As DataTable

        m_ad.SelectCommand = New SACommand("select ErrorID, msgid, errormessage, stampdatetime from errorslog where 1 = 2", m_con)
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If
        builder = New SACommandBuilder(m_ad)
        m_ad.InsertCommand = builder.GetInsertCommand

        dt = New DataTable
        m_ad.Fill(dt)

        Return dt
    End Function

    ''' <summary>
    ''' Inserts every Added row of dt into errorslog. The select is reset and the insert command is
    ''' rebuilt here, because another method may have repointed m_ad at a different table since
    ''' GetErrorsTableForAdd ran.
    ''' </summary>
    Public Shared Sub WriteToErrorsLog(ByVal dt As DataTable)
        m_ad.SelectCommand = New SACommand("select ErrorID, msgid, errormessage, stampdatetime from errorslog", m_con)
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If

        Dim builder As New SACommandBuilder(m_ad)
        m_ad.InsertCommand = builder.GetInsertCommand
        m_ad.Update(dt)
    End Sub

    ''' <summary>
    ''' Returns the raw text of a stored message. A missing id pops up a message box and returns an
    ''' empty string rather than raising an error.
    ''' </summary>
    Public Shared Function GetHL7Message(ByVal MSGID As Integer) As String
        Dim command As New SACommand
        Dim reader As SADataReader
        Dim sMessage As String = ""

        command.CommandText = "select [message] from hl7messages where msgid = " & MSGID
        command.Connection = m_con

        reader = command.ExecuteReader()
        If reader.Read() Then
            sMessage = reader.Item("Message")
        Else
            MsgBox("MSGID = " & MSGID & " not found.")
        End If

        reader.Close()
        command.Dispose()

        Return sMessage
    End Function

    ''' <summary>
    ''' Loads the five status-filter flags from the first preferences row; when the table has no
    ''' rows the ByRef arguments keep the values the caller passed in.
    ''' </summary>
    Public Shared Sub ReadFilter(ByRef blnComplete As Boolean, ByRef blnReview As Boolean, ByRef blnConsult As Boolean, ByRef blnExported As Boolean, ByRef blnNonreportable As Boolean)
        Dim command As New SACommand("select * from preferences", m_con)
        Dim reader As SADataReader = command.ExecuteReader()

        If reader.Read Then
            blnComplete = reader.Item("filtercomplete")
            blnReview = reader.Item("filterreview")
            blnConsult = reader.Item("filterconsult")
            blnExported = reader.Item("filterexported")
            blnNonreportable = reader.Item("filternonreportable")
        End If

        reader.Close()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the filter flags into every preferences row. CInt turns True into -1 and False into
    ''' 0, and ReadFilter's Boolean conversion turns any nonzero value back into True.
    ''' </summary>
    Public Shared Sub SaveFilter(ByRef blnComplete As Boolean, ByRef blnReview As Boolean, ByRef blnConsult As Boolean, ByRef blnExported As Boolean, ByRef blnNonreportable As Boolean)
        Dim command As New SACommand

        command.Connection = m_con
        command.CommandText = "update preferences set " & _
                                "filtercomplete = " & CInt(blnComplete) & ", " & _
                                "filterreview = " & CInt(blnReview) & ", " & _
                                "filterconsult = " & CInt(blnConsult) & ", " & _
                                "filterexported = " & CInt(blnExported) & ", " & _
                                "filternonreportable = " & CInt(blnNonreportable)
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Collects the abstract ids of one message. Results start at index 1 and index 0 stays 0, so a
    ''' message with two abstracts gives {0, id1, id2} and one with none gives {0}.
    ''' </summary>
    Public Shared Function GetAbsrefids(ByVal MsgID As Integer) As Integer()
        Dim irow As Integer
        Dim command As New SACommand
        Dim reader As SADataReader
        Dim absrefids() As Integer

        ReDim absrefids(0)
        command.CommandText = "select absrefid from abstract where msgid = " & MsgID
        command.Connection = m_con

        reader = command.ExecuteReader
        Do While reader.Read
            irow = irow + 1
            ReDim Preserve absrefids(irow)
            absrefids(irow) = reader.Item("absrefid")
        Loop

        reader.Close()
        command.Dispose()

        Return absrefids
    End Function

    ''' <summary>
    ''' Returns the abstract text for one id as read by ExecuteScalar; it is Nothing when no row
    ''' matches.
    ''' </summary>
    Public Shared Function GetAbstracts(ByVal AbsrefID As Integer) As String
        Dim command As New SACommand
        Dim oResult As Object

        command.CommandText = "select abstract from abstract where absrefid = " & AbsrefID
        command.Connection = m_con
        oResult = command.ExecuteScalar()

        command.Dispose()

        Return oResult
    End Function

    ''' <summary>
    ''' Tests a connection string by opening and closing a temporary connection; any exception
    ''' during Open gives False. m_con is not affected.
    ''' </summary>
    Public Shared Function CheckConection(ByVal CNS As String) As Boolean
        Dim con As New SAConnection

        con.ConnectionString = CNS
        Try
            con.Open()
            CheckConection = True
        Catch ex As Exception
            CheckConection = False
        Finally
            con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns a message's error entries with the batch's lab name, in a DataSet table named
    ''' "loginfo", with display-ready column aliases.
    ''' </summary>
    Public Shared Function GetErrorLog(ByVal MSGID As Integer) As DataSet
        Dim adapter As New SADataAdapter("select ErrorsLog.msgid as MessageID, LabName as ""Sending Facility"", ErrorMessage as Message, ErrorsLog.StampDateTime as ""Stamp Date/Time"" from errorslog, HL7Messages, Importlog where ErrorsLog.MsgID = HL7Messages.MsgID and HL7Messages.ImportID = ImportLog.ImportID and ErrorsLog.msgid = " & MSGID, m_con)
        Dim ds As New DataSet
        adapter.Fill(ds, "loginfo")
        adapter.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Where is appended as raw SQL inside parentheses, so a condition containing OR cannot escape
    ''' the join condition ahead of it; an empty Where returns every abstract joined to its message.
    ''' </summary>
    Public Shared Function GetAbstractsByStatus(ByVal Where As String) As DataTable
        Dim command As New SACommand
        Dim adapter As SADataAdapter
        Dim sSQL As String = ""
        Dim dt As New DataTable

        If Where = "" Then
            sSQL = "select abstract.msgid, absrefid, abstract from abstract, hl7messages where hl7messages.msgid = abstract.msgid"
        Else
            sSQL = "select abstract.msgid, absrefid, abstract from abstract, hl7messages where hl7messages.msgid = abstract.msgid AND (" & Where & ")"
        End If

        command.CommandText = sSQL
        command.Connection = m_con
        adapter = New SADataAdapter(command)
        adapter.Fill(dt)
        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Sets processingstatus 1, which GetAllBatchesStatus counts as Complete.
    ''' </summary>
    Public Shared Sub MarkPathReportComplete(ByVal MsgID As Integer)
        Dim command As New SACommand("update HL7Messages set processingstatus = 1 where MsgID = " & MsgID)

        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Sets only the exported flag; processingstatus keeps its value, so this does not move the
    ''' message into the status-4 Exported count.
    ''' </summary>
    Public Shared Sub MarkPathReportExported(ByVal MsgID As Integer)
        Dim command As New SACommand("update HL7Messages set exported = 1 where MsgID = " & MsgID)

        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Sets processingstatus 2, which GetAllBatchesStatus counts as Consult.
    ''' </summary>
    Public Shared Sub MarkPathReportConsult(ByVal MsgID As Integer)
        Dim command As New SACommand("update HL7Messages set processingstatus = 2 where MsgID = " & MsgID)

        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Sets processingstatus 3 (Nonreportable) and then logs action code 1 with the comment and an
    ''' empty user id; the comment is kept only in the log.
    ''' </summary>
    Public Shared Sub MarkPathReportNonreportable(ByVal MsgID As Integer, ByVal Comment As String)
        Dim command As New SACommand("update HL7Messages set processingstatus = 3 where MsgID = " & MsgID)

        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()

        LogUserAction(MsgID, 0, 1, "", Comment)
    End Sub

    ''' <summary>
    ''' Sets processingstatus back to 1 (Complete), stores the comment in notes, and logs the same
    ''' action code 1 as MarkPathReportNonreportable.
    ''' </summary>
    Public Shared Sub MarkPathReportReportable(ByVal MsgID As Integer, ByVal Comment As String)
        Dim command As New SACommand("update HL7Messages set processingstatus = 1, notes = ? where MsgID = " & MsgID)

        command.Connection = m_con
        command.Parameters.AddWithValue("@notes", If(Comment, ""))
        command.ExecuteNonQuery()
        command.Dispose()

        LogUserAction(MsgID, 0, 1, "", Comment)
    End Sub

    ''' <summary>
    ''' Deletes the message row and logs action code 2. The parsed segment rows and abstracts are
    ''' left alone; DeleteBatch is the method that removes those for a whole batch.
    ''' </summary>
    Public Shared Sub DeletePathReport(ByVal MsgID As Integer, ByVal Comment As String)
        Dim command As New SACommand("delete from HL7Messages where MsgID = " & MsgID)

        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()

        LogUserAction(MsgID, 0, 2, "", Comment)
    End Sub

    ''' <summary>
    ''' Returns the notes text, with a DB null turned into an empty string.
    ''' </summary>
    Public Shared Function GetPathNotes(ByVal MsgID As Integer) As String
        Dim command As New SACommand("select notes from HL7Messages where MsgID = " & MsgID)
        Dim oResult As Object

        command.Connection = m_con
        oResult = command.ExecuteScalar
        If IsDBNull(oResult) Then
            oResult = ""
        End If

        Return oResult
    End Function

    ''' <summary>
    ''' Returns the raw processingstatus code (0 to 4, as counted in GetAllBatchesStatus) for one
    ''' message.
    ''' </summary>
    Public Shared Function CheckReportStatus(ByVal MsgID As Integer) As Integer
        Dim command As New SACommand("select processingstatus from HL7Messages where msgid = " & MsgID)
        Dim oResult As Object

        command.Connection = m_con
        oResult = command.ExecuteScalar

        command.Dispose()
        Return oResult
    End Function

    ''' <summary>
    ''' Loads the NAACCR dictionary (item numbers up to 9999 that have a column start), adds a
    ''' PathField column holding the mapped source column name for each item, and caches the table
    ''' in m_Dictionary for AddAbstract. AcceptChanges marks the added values as unchanged so they
    ''' are not treated as pending edits. This costs one or two queries per dictionary row.
    ''' </summary>
    Public Shared Function GetNAACCRDictionary() As DataTable
        Dim adapter As SADataAdapter
        Dim command As SACommand
        Dim dt As New DataTable
        Dim row As DataRow
        command = New SACommand
        adapter = New SADataAdapter
        command.CommandText = "select * from naaccrtable where naaccr_item_no <= 9999 and columnstart is not null"
        adapter.SelectCommand = command
        command.Connection = m_con
        adapter.Fill(dt)

        dt.Columns.Add(New DataColumn("PathField"))

        For Each row In dt.Rows
            row.Item("PathField") = GetPathFieldByNAACCRNumber(row.Item("NAACCR_Item_No"))
        Next

        dt.AcceptChanges()
        m_Dictionary = dt

        command.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Returns only the datamap rows whose naaccritemno is numeric.
    ''' </summary>
    Public Shared Function GetNAACCRFields() As DataTable
        Dim adapter As SADataAdapter
        Dim command As SACommand
        Dim dt As New DataTable
        command = New SACommand
        adapter = New SADataAdapter
        command.CommandText = "select * from datamap where isnumeric(naaccritemno)=1"
        adapter.SelectCommand = command
        command.Connection = m_con
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' True when the item number appears at least once in abstractfields.
    ''' </summary>
    Public Shared Function IsUserSelectedField(ByVal Item As Integer) As Boolean
        Dim dt As New DataTable
        Dim command As New SACommand
        Dim iTotal As Integer

        command.CommandText = "SELECT count(*) from abstractfields where naaccr_item_no = " & Item
        command.Connection = m_con

        iTotal = command.ExecuteScalar()
        command.Dispose()

        If iTotal > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Resolves a NAACCR item to a column name: datamap's datafieldname first, then obxtextmap's
    ''' OBXTEXT. In VB a Nothing string equals "", so the fallback also runs when datamap has no row
    ''' at all; a miss on both returns an empty string. AddAbstract reads the resulting name as a
    ''' column of the joined message row.
    ''' </summary>
    Public Shared Function GetPathFieldByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim command As SACommand
        Dim dt As New DataTable
        Dim strResult As String = ""

        command = New SACommand
        command.Connection = m_con
        command.CommandText = "select datafieldname from datamap where datafieldname is not null and naaccritemno = " & NAACCRNumber
        strResult = command.ExecuteScalar

        If strResult = "" Then
            command.CommandText = "select OBXTEXT from obxtextmap where naaccrtext = " & NAACCRNumber
            strResult = command.ExecuteScalar
        End If

        If strResult Is Nothing Then
            strResult = ""
        End If

        command.Dispose()
        Return strResult
    End Function

    ''' <summary>
    ''' Returns the mapped HL7 element specifier, or Nothing when the item has no datamap row.
    ''' </summary>
    Public Shared Function GetHL7ElementByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim command As SACommand
        Dim dt As New DataTable
        Dim strResult As String
        command = New SACommand

        command.Connection = m_con
        command.CommandText = "select hl7element from datamap where naaccritemno = " & NAACCRNumber
        strResult = command.ExecuteScalar

        command.Dispose()
        Return strResult
    End Function

    ''' <summary>
    ''' Returns the dictionary's prompting text for the item, or Nothing when the item is missing.
    ''' </summary>
    Public Shared Function GetFieldPromptByNAACCRNumber(ByVal NAACCRNumber As Integer) As String
        Dim command As SACommand
        Dim dt As New DataTable
        Dim strResult As String
        command = New SACommand

        command.Connection = m_con
        command.CommandText = "select prompting from naaccrtable where naaccr_item_no = " & NAACCRNumber
        strResult = command.ExecuteScalar

        command.Dispose()
        Return strResult
    End Function

    ''' <summary>
    ''' Table is used directly as a table name, and it must have value and label columns. Each label
    ''' is prefixed by its value and two spaces, so value "1" with label "Yes" shows "1  Yes". A
    ''' blank row is inserted at index 0 so a bound list can show no selection.
    ''' </summary>
    Public Shared Function GetLookupTable(ByVal Table As String) As DataTable
        Dim adapter As SADataAdapter
        Dim command As SACommand
        Dim dt As New DataTable
        Dim row As DataRow
        command = New SACommand
        adapter = New SADataAdapter
        command.CommandText = "SELECT value, value + '  ' + label as label from " & Table
        adapter.SelectCommand = command
        command.Connection = m_con
        adapter.Fill(dt)

        row = dt.NewRow
        row.Item("Value") = ""
        row.Item("Label") = ""
        dt.Rows.InsertAt(row, 0)

        command.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Removes one abstract row; the statement returns no result set, so the scalar it reads is not
    ''' used.
    ''' </summary>
    Public Shared Sub DeleteAbstract(ByVal AbsrefID As Integer)
        Dim command As New SACommand("delete from abstract where absrefid = " & AbsrefID)

        command.Connection = m_con
        Dim oResult As String = command.ExecuteScalar
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Deletes only the message row itself; segment rows keyed by the same msgid stay in place.
    ''' </summary>
    Public Shared Sub DeleteHL7Message(ByVal MSGID As Integer)
        Dim command As SACommand

        command = New SACommand
        command.Connection = m_con
        command.CommandText = "delete from HL7Messages where msgid = " & MSGID
        command.ExecuteNonQuery()

        command.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the dictionary description used as a grid column header, or Nothing for an unknown
    ''' item.
    ''' </summary>
    Public Shared Function GetColumnHeader(ByVal itemno As Integer) As String
        Dim command As New SACommand("select description from naaccrtable where naaccr_item_no = " & itemno)

        command.Connection = m_con
        GetColumnHeader = command.ExecuteScalar
        command.Dispose()
    End Function

    ''' <summary>
    ''' Applies the conversion rule stored in datamap for a source column. The rule is either a bare
    ''' name or name(arguments): "NAACCRDATE" reorders a value yyyymmdd into mmddyyyy, "REPLACE"
    ''' swaps params(0) for params(1), and "LOOKUP" maps the value through table params(0) from
    ''' HL7CODE to NAACCRCODE. Any other rule name returns the value unchanged. AddAbstract calls
    ''' this for every dictionary field it copies.
    ''' </summary>
    Public Shared Function Translate(ByVal Value As String, ByVal Field As String) As String
        Dim command As New SACommand("select conversion from datamap where datafieldname = ?")
        Dim sConv As String = ""
        Dim sFunction As String = ""
        Dim oResult As Object
        Dim params() As String
        command.Connection = m_con
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If
        command.Parameters.AddWithValue("@field", If(Field, ""))

        oResult = command.ExecuteScalar

        ' No datamap row at all gives Nothing rather than DBNull; VB compares Nothing equal to "",
        ' so that case skips parsing, leaves sConv empty and also returns Value unchanged.
        If IsDBNull(oResult) Then
            'no mapping, return same value
            Return Value
        End If

        If oResult <> "" Then
            ' For a rule such as LOOKUP(tbl), sConv becomes "LOOKUP", sFunction becomes "tbl)",
            ' and the last character is then cut to leave the argument text for GetParameters. A
            ' "(" at index 0 is not treated as an argument list.
            If oResult.IndexOf("(") > 0 Then
                sConv = Trim(oResult.Substring(0, oResult.IndexOf("(")))
                sFunction = Trim(oResult.Substring(oResult.IndexOf("(") + 1))

                sFunction = sFunction.Substring(0, sFunction.Length - 1)
                params = GetParameters(sFunction)
            Else
                sConv = oResult
            End If
        End If

        Select Case sConv
            Case "NAACCRDATE"
                Value = Mid(Value, 5, 2) & Mid(Value, 7, 2) & Mid(Value, 1, 4)
            Case "REPLACE"
                Value = Replace(Value, params(0), params(1))
            Case "LOOKUP"
                command.Parameters.Clear()
                ' The same command is reused, so its parameters are cleared first. A lookup that
                ' finds no code yields Nothing, which is turned into an empty string below.
                command.CommandText = "select NAACCRCODE from " & params(0) & " where HL7CODE = ?"
                command.Parameters.AddWithValue("@value", If(Value, ""))
                Value = command.ExecuteScalar
        End Select

        If Value Is Nothing Then
            Value = ""
        End If

        command.Dispose()
        Return Value
    End Function

    ''' <summary>
    ''' Appends one row to useractionlog, with the id taken from GetUpdateLogID and the local time
    ''' written as a "yyyy-MM-dd HH:mm:ss" literal. The user id and comment bind to the two ?
    ''' markers in that order. It runs on m_con without m_oTran, so the log row stays even if an
    ''' open transaction is rolled back.
    ''' </summary>
    Public Shared Sub LogUserAction(ByVal MsgID As Integer, ByVal AbsrefID As Integer, ByVal ActionCode As Short, ByVal UserID As String, ByVal Comment As String)
        Dim command As New SACommand
        Dim sDateTime As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
        command.CommandText = "insert into useractionlog (logid, actioncode, userid, msgid, absrefid, datetimestamp, [comment]) values (" & _
                                                GetUpdateLogID(m_con) & ", " & _
                                                ActionCode & ", ?, " & _
                                                MsgID & ", " & _
                                                AbsrefID & ", '" & _
                                                sDateTime & "', ?)"
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Parameters.AddWithValue("@comment", If(Comment, ""))
        command.Connection = m_con
        command.ExecuteScalar()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Fill adds rows to whatever the shared m_obxmaptable already holds, and the method returns
    ''' that same shared table.
    ''' </summary>
    Public Shared Function LoadOBXTextMap() As DataTable
        Dim adapter As New SADataAdapter("select * from obxtextmap", m_con)
        adapter.Fill(m_obxmaptable)

        Return m_obxmaptable
    End Function

    ''' <summary>
    ''' Reads the name of the preferences column that supplies NAACCR optionality; GetMapTable and
    ''' GetHL7DataElementAttributes put this value directly into their column lists.
    ''' </summary>
    Public Shared Function GetOptionalColumn() As String
        Dim command As New SACommand

        command.CommandText = "select optionalcolumn from preferences"
        command.Connection = m_con

        Return command.ExecuteScalar
    End Function

    ''' <summary>
    ''' Reads the abstract positions of the report number and the lab id from the first preferences
    ''' row, returns them through the ByRef arguments, and stores them in m_ColPathReportNo and
    ''' m_ColLabIDNo for AddAbstract. If there is no row, the caller's values are stored.
    ''' </summary>
    Public Shared Sub ReadPathIdentifiersPosition(ByRef Lab As Integer, ByRef report As Integer)
        Dim command As New SACommand("select * from preferences")
        Dim reader As SADataReader
        command.Connection = m_con

        reader = command.ExecuteReader
        If reader.Read Then
            report = reader.Item("PathReportNumberPosition")
            Lab = reader.Item("pathlabidposition")
        End If
        m_ColPathReportNo = report
        m_ColLabIDNo = Lab

        reader.Close()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a fixed-width abstract record for a message and inserts it under a new absrefid. It
    ''' starts from a 6694-space buffer and, for each m_Dictionary row that has a PathField,
    ''' translates that column of the joined message row and overlays it at columnstart. The Mid
    ''' statement writes at most fieldlength characters and never changes the buffer's length.
    ''' </summary>
    Public Shared Sub AddAbstract(ByVal msgid As Integer)
        Dim command As New SACommand

        Try
            Dim row As DataRow
            Dim reader As SADataReader
            Dim sHL7 As String
            Dim sText As String
            Dim sPathfield As String
            Dim sValue As String
            Dim sABS As String
            Dim iFirstPosition As Integer
            Dim iSecondPosition As Integer
            command.Connection = m_con
            If Not m_oTran Is Nothing Then
                command.Transaction = m_oTran
            End If

            ' Same joined view as GetCompletePathData, but enlisted in m_oTran. Only the first row
            ' is read, so a message with several reports contributes only that row's values.
            command.CommandText = "select * from msh, pid, orc, obr, pv1, obxcombinedtexts where msh.msgid = pid.msgid and pid.msgid = obr.msgid and obr.pathid = orc.pathid and pv1.msgid = msh.msgid and obxcombinedtexts.msgid = msh.msgid and msh.msgid = " & msgid
            reader = command.ExecuteReader

            sHL7 = ""
            sPathfield = ""

            sABS = Space(6694)

            If reader.Read Then
                For Each row In m_Dictionary.Rows
                    sPathfield = row.Item("NAACCR_Item_No")
                    sPathfield = row.Item("PathField")
                    If sPathfield <> "" Then
                        If Not IsDBNull(reader.Item(sPathfield)) Then
                            sHL7 = Translate(reader.Item(sPathfield), sPathfield)

                            Mid(sABS, row.Item("columnstart"), row.Item("fieldlength")) = sHL7
                        End If
                    End If
                Next

                ' The lab id keeps only the text between the first and second caret, so "X^LAB1^Y"
                ' becomes "LAB1"; with fewer than two carets the whole value is used.
                If Not IsDBNull(reader.Item("pathlabid")) Then
                    sText = reader.Item("pathlabid")
                End If

                iFirstPosition = InStr(sText, "^")
                iSecondPosition = InStr(iFirstPosition + 1, sText, "^")

                If iFirstPosition > 0 And iSecondPosition > 0 Then
                    sText = Mid(sText, iFirstPosition + 1, iSecondPosition - iFirstPosition - 1)
                End If

                sValue = If(IsDBNull(reader.Item("PATHREPORTNUMBER")), "", reader.Item("PATHREPORTNUMBER"))

                ' Report number and lab id each take a 15-character slot at the positions loaded
                ' by ReadPathIdentifiersPosition; longer values are cut to 15.
                Mid(sABS, m_ColPathReportNo, 15) = sValue
                Mid(sABS, m_ColLabIDNo, 15) = sText
            End If

            ' Position 1 is always set to "A" and position 19 to "B", even when no joined row was
            ' found; in that case the record is inserted with only these two markers.
            Mid(sABS, 1, 1) = "A"
            Mid(sABS, 19, 1) = "B"

            reader.Close()

            ' Single quotes are doubled because the record is placed inside a quoted SQL literal.
            sABS = Replace(sABS, "'", "''")
            command.CommandText = "insert into abstract(absrefid, abstract, msgid) values (" & GetUpdateAbsrefID() & ", '" & sABS & "', " & msgid & ")"
            command.ExecuteNonQuery()

            reader.Close()
            command.Dispose()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' queuename is used directly as the table name in the PHINMS database; rows come back oldest
    ''' received first.
    ''' </summary>
    Public Shared Function GetPHINMSQueue(ByVal queuename As String) As DataTable
        Dim command As New SACommand
        command.Connection = m_conPhinms
        command.CommandText = "select RecordID, MessageID, PayloadName, Service, Action, Arguments, FromPartyID, MessageRecipient, ErrorCode, ErrorMessage, ApplicationStatus, Encryption, ReceivedTime, LastUpdateTime from " & queuename & " order by ReceivedTime"
        Dim dt As New DataTable
        Dim adapter As New SADataAdapter(command)

        adapter.Fill(dt)
        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns the payload text of one queue record, or Nothing when the record id is missing.
    ''' </summary>
    Public Shared Function GetFileContentFromPHINMSQueue(ByVal RecordID As Integer, ByVal Queue As String) As String
        Dim command As New SACommand
        command.CommandText = "select payloadtextcontent from " & Queue & " where recordid = " & RecordID
        command.Connection = m_conPhinms

        Dim sResult As String = command.ExecuteScalar

        command.Dispose()

        Return sResult
    End Function

    ''' <summary>
    ''' Takes the first queue record that has no applicationstatus yet, optionally only for one
    ''' service, and returns its payload, passing the name and record id back through the ByRef
    ''' arguments. A null payload name becomes "test.txt". When nothing is pending it returns an
    ''' empty string and leaves both ByRef arguments untouched. SetPHINMSApplicationStatus with a
    ''' non-null status removes a record from this selection.
    ''' </summary>
    Public Shared Function GetFileContentFromPHINMSQueue(ByVal Queue As String, ByVal ServiceCode As String, ByRef Payloadname As String, ByRef ID As Integer) As String
        Dim command As New SACommand
        If ServiceCode <> "" Then
            command.CommandText = "select recordid, payloadtextcontent, payloadname from " & Queue & " where applicationstatus is null and service = ?"
            command.Parameters.AddWithValue("@service", ServiceCode)
        Else
            command.CommandText = "select recordid, payloadtextcontent, payloadname from " & Queue & " where applicationstatus is null"
        End If

        command.Connection = m_conPhinms
        Dim reader As SADataReader = command.ExecuteReader
        If Not reader.Read Then
            reader.Close()
            Return ""
        End If

        Payloadname = If(IsDBNull(reader.Item("PayloadName")), "test.txt", reader.Item("PayloadName"))
        ID = reader.Item("RecordID")

        Dim sPayload As String = reader.Item("PayloadTextContent")
        reader.Close()
        Return sPayload
    End Function

    ''' <summary>
    ''' Writes the application status for one queue record; any non-null value, an empty string
    ''' included, keeps the record out of the pending selection above.
    ''' </summary>
    Public Shared Sub SetPHINMSApplicationStatus(ByVal RecordID As Integer, ByVal Queue As String, ByVal Status As String)
        Dim command As New SACommand
        command.Connection = m_conPhinms
        command.CommandText = "update " & Queue & " set applicationstatus = ? where recordid = " & RecordID
        command.Parameters.AddWithValue("@status", If(Status, ""))
        command.ExecuteNonQuery()

        command.Dispose()
    End Sub

    ''' <summary>
    ''' Looks up the element name at a field position of a segment in segmentdefs; returns Nothing
    ''' when undefined.
    ''' </summary>
    Public Shared Function GetHL7FieldName(ByVal seq As Integer, ByVal segment As String) As String
        Dim command As New SACommand
        command.Connection = m_con
        command.CommandText = "select elementname from segmentdefs where seq = " & seq & " and segment = ?"
        command.Parameters.AddWithValue("@segment", If(segment, ""))
        GetHL7FieldName = command.ExecuteScalar
        command.Dispose()
    End Function

    ''' <summary>
    ''' Returns the component names of an HL7 data type, in sequence order.
    ''' </summary>
    Public Shared Function GetHL7Components(ByVal datatype As String) As DataTable
        Dim command As New SACommand
        Dim dt As New DataTable
        Dim adapter As SADataAdapter

        command.Connection = m_con
        command.CommandText = "select componentname from datatype where datatype = ? order by seq"
        command.Parameters.AddWithValue("@datatype", If(datatype, ""))

        adapter = New SADataAdapter(command)
        adapter.Fill(dt)
        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns a field's position within a segment as text; when there is no match the null scalar
    ''' converts to 0, giving "0".
    ''' </summary>
    Public Shared Function GetHL7FieldOrdinal(ByVal Segment As String, ByVal FieldName As String) As String
        Dim command As New SACommand
        Dim iResult As Integer
        command.Connection = m_con
        command.CommandText = "select seq from segmentdefs where elementname = ? and segment = ?"
        command.Parameters.AddWithValue("@fieldname", If(FieldName, ""))
        command.Parameters.AddWithValue("@segment", If(Segment, ""))
        iResult = command.ExecuteScalar
        command.Dispose()
        Return iResult
    End Function

    ''' <summary>
    ''' Describes one data element named by a dotted specifier such as "OBR.7.1": part 0 is the
    ''' segment, part 1 the field, and the optional parts 2 and 3 are component and subcomponent. It
    ''' returns a single row with the datamap attributes and the names of the field, component and
    ''' subcomponent levels. A specifier with fewer than two parts fails on params(1), and one
    ''' missing from datamap raises error 20010.
    ''' </summary>
    Public Shared Function GetHL7DataElementAttributes(ByVal strItemSpecifier As String, Optional ByVal blnShowFullPath As Boolean = False) As DataTable
        Dim command As New SACommand
        command.Connection = m_con
        Dim subcomponent As Integer = -1
        Dim icol As DataColumn
        Dim irow As DataRow
        Dim dt As DataTable
        Dim Field As String
        Dim Component As Integer
        Dim iCount As Integer
        Dim reader As SADataReader
        Dim DataType As String
        Dim OptionalColumn As String
        Dim iParamCount As Integer = -1

        dt = New DataTable

        icol = New DataColumn("Segment")
        OptionalColumn = GetOptionalColumn()
        dt.Columns.Add(icol)

        icol = New DataColumn("Field")
        dt.Columns.Add(icol)

        icol = New DataColumn("Component")
        dt.Columns.Add(icol)

        icol = New DataColumn("DataType")
        dt.Columns.Add(icol)

        icol = New DataColumn("Subcomponent")
        dt.Columns.Add(icol)

        icol = New DataColumn("NAACCROptionality")
        dt.Columns.Add(icol)

        icol = New DataColumn("NAACCRItemNo")
        dt.Columns.Add(icol)

        icol = New DataColumn("NAACCRItemName")
        dt.Columns.Add(icol)

        icol = New DataColumn("NAACCRDefault")
        dt.Columns.Add(icol)

        ' UBound gives the last index, so "OBR.7.1" gives iCount 2, which sets subcomponent from
        ' part 2 and leaves iParamCount at -1.
        Dim params As Object = Split(strItemSpecifier, ".")
        iCount = UBound(params)
        DataType = params(0)
        Component = params(1)
        If iCount >= 2 Then
            subcomponent = params(2)
        End If
        If iCount >= 3 Then
            iParamCount = params(3)
        End If

        irow = dt.NewRow
        irow.Item("DataType") = ""
        irow.Item("segment") = params(0)
        irow.Item("NAACCROptionality") = ""
        irow.Item("NAACCRItemNo") = ""
        irow.Item("NAACCRItemName") = ""
        irow.Item("NAACCRDefault") = ""
        irow.Item("field") = ""
        irow.Item("component") = ""
        irow.Item("subcomponent") = ""

        ' OptionalColumn comes from preferences and is inserted into the select list as a column
        ' name; the same name is used to read the value back from the reader.
        command.CommandText = "select hl7elementname, hl7datatype, " & OptionalColumn & ", naaccritemno, naaccritemname, naaccrdefault, fieldlength from datamap where hl7element = ?"
        command.Parameters.AddWithValue("@element", If(strItemSpecifier, ""))
        reader = command.ExecuteReader()

        If reader.Read Then
            irow.Item("DataType") = reader.Item("hl7datatype")
            Field = reader.Item("hl7elementname")
            irow.Item("segment") = params(0)
            irow.Item("NAACCROptionality") = IIf(IsDBNull(reader.Item(OptionalColumn)), "", reader.Item(OptionalColumn))
            irow.Item("NAACCRItemNo") = IIf(IsDBNull(reader.Item("NAACCRItemNo")), "", reader.Item("NAACCRItemNo"))
            irow.Item("NAACCRItemName") = IIf(IsDBNull(reader.Item("NAACCRItemName")), "", reader.Item("NAACCRItemName"))
            irow.Item("NAACCRDefault") = IIf(IsDBNull(reader.Item("NAACCRDefault")), "", reader.Item("NAACCRDefault"))
            reader.Close()
        Else
            irow.Item("DataType") = ""
            irow.Item("segment") = params(0)
            irow.Item(OptionalColumn) = ""
            irow.Item("NAACCRItemNo") = ""
            irow.Item("NAACCRItemName") = ""
            irow.Item("NAACCRDefault") = ""
            reader.Close()
            Err.Raise(baseerror + 10, "parser", "element not found in the segment")
        End If

        ' Each level is looked up by progressively longer prefixes: "OBR.7" for the field, then
        ' "OBR.7.1" when iCount > 1, then the four-part specifier when iCount > 2. A level with no
        ' datamap row gets a null scalar.
        command.Parameters.Clear()
        command.CommandText = "select hl7elementname from datamap where hl7element = ?"
        command.Parameters.AddWithValue("@element", params(0) & "." & params(1))
        irow.Item("field") = command.ExecuteScalar()

        If iCount > 1 Then
            command.Parameters.Clear()
            command.CommandText = "select hl7elementname from datamap where hl7element = ?"
            command.Parameters.AddWithValue("@element", params(0) & "." & params(1) & "." & params(2))
            irow.Item("component") = command.ExecuteScalar()
        End If

        If iCount > 2 Then
            command.Parameters.Clear()
            command.CommandText = "select hl7elementname from datamap where hl7element = ?"
            command.Parameters.AddWithValue("@element", params(0) & "." & params(1) & "." & params(2) & "." & params(3))
            irow.Item("subcomponent") = command.ExecuteScalar()
        End If

        dt.Rows.Add(irow)

        reader.Close()
        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns the data type code (segmentdefs.dt) of the field at a position of a segment.
    ''' </summary>
    Public Shared Function GetHL7FieldType(ByVal Segment As String, ByVal FieldPosition As Integer) As String
        Dim command As New SACommand
        Dim sResult As String

        command.Connection = m_con
        command.CommandText = "select dt from segmentdefs where seq = " & FieldPosition & " and segment = ?"
        command.Parameters.AddWithValue("@segment", If(Segment, ""))
        sResult = command.ExecuteScalar

        command.Dispose()
        Return sResult
    End Function

    ''' <summary>
    ''' Returns the NAACCR item mapped to an HL7 element at a given sequence in naaccrhl7mapping, or
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetNAACCRItemByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Dim command As New SACommand
        Dim strResult As String
        command.Connection = m_con
        command.CommandText = "select naaccritemno from naaccrhl7mapping where hl7element = ? and seq = " & iSeq
        command.Parameters.AddWithValue("@element", If(ElementSpecifier, ""))
        strResult = command.ExecuteScalar
        command.Dispose()
        Return strResult
    End Function

    ''' <summary>
    ''' Same mapping as GetNAACCRItemByHL7Element, joined to nccrdictionary to return the item's
    ''' description.
    ''' </summary>
    Public Shared Function GetNAACCRNameByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Dim command As New SACommand
        Dim result As String
        command.Connection = m_con
        command.CommandText = "select description from naaccrhl7mapping, nccrdictionary where naaccrhl7mapping.naaccritemno = nccrdictionary.naaccr_item_no and hl7element = ? and seq = " & iSeq
        command.Parameters.AddWithValue("@element", If(ElementSpecifier, ""))
        result = command.ExecuteScalar
        command.Dispose()
        Return result
    End Function

    ''' <summary>
    ''' Returns the HL7 element name from datamap for an element and sequence, or Nothing.
    ''' </summary>
    Public Shared Function GetHL7NameByHL7Element(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Dim command As New SACommand
        Dim result As String
        command.Connection = m_con
        command.CommandText = "select hl7elementname from datamap where hl7element = ? and seq = " & iSeq
        command.Parameters.AddWithValue("@element", If(ElementSpecifier, ""))
        result = command.ExecuteScalar
        command.Dispose()
        Return result
    End Function

    ''' <summary>
    ''' Returns the full mapping table in mapid order, with the optionality column named by
    ''' preferences.
    ''' </summary>
    Public Shared Function GetMapTable() As DataTable
        Dim command As New SACommand
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        adapter = New SADataAdapter(command)
        command.Connection = m_con
        command.CommandText = "select hl7element, hl7elementname, datafieldname, datatablename, hl7datatype, " & GetOptionalColumn() & ", naaccritemno, naaccritemname, naaccrdefault,seq, [print], fieldlength from datamap order by mapid"
        adapter.Fill(dt)

        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Same columns plus fieldselection, limited to one segment and to rows that name a target data
    ''' field.
    ''' </summary>
    Public Shared Function GetMapTable(ByVal Segment As String) As DataTable
        Dim command As New SACommand
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        adapter = New SADataAdapter(command)
        command.Connection = m_con
        command.CommandText = "select hl7element, hl7elementname, datafieldname, datatablename, hl7datatype, " & GetOptionalColumn() & ", naaccritemno, naaccritemname, naaccrdefault,seq, [print], fieldlength, fieldselection from datamap where hl7segment = ? and datafieldname <> '' order by mapid"
        command.Parameters.AddWithValue("@segment", If(Segment, ""))
        adapter.Fill(dt)

        adapter.Dispose()
        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' True when the element is in the reportelements list saved by SaveSelectedPathFields.
    ''' </summary>
    Public Shared Function ShowHL7Element(ByVal element As String) As Boolean
        Dim command As New SACommand
        command.Connection = m_con
        command.CommandText = "select count(*) from reportelements where dataelement = ?"
        command.Parameters.AddWithValue("@element", If(element, ""))
        If command.ExecuteScalar > 0 Then
            ShowHL7Element = True
        Else
            ShowHL7Element = False
        End If

        command.Dispose()
    End Function

    ''' <summary>
    ''' Starts the transaction that the methods testing m_oTran join; m_con must be open.
    ''' </summary>
    Public Shared Sub BeginTransaction()
        m_oTran = m_con.BeginTransaction()
    End Sub

    Public Shared Sub CommitTransaction()
        m_oTran.Commit()
    End Sub

    Public Shared Sub RollbackTransaction()
        m_oTran.Rollback()
    End Sub

    ''' <summary>
    ''' Writes the status column, which is separate from processingstatus and the review workflow
    ''' codes.
    ''' </summary>
    Public Shared Sub SetHL7MessageStatus(ByVal MSGID As Integer, ByVal Status As String)
        Dim command As New SACommand

        command.Connection = m_con
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If

        command.CommandText = "update hl7messages set status = ? where msgid = " & MSGID
        command.Parameters.AddWithValue("@status", If(Status, ""))
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Allocates a message id from GetUpdateMsgID inside the current transaction and stores the raw
    ''' message with processingstatus 0, which GetAllBatchesStatus counts as Review, and with status
    ''' and exported set to 0. The message text is embedded as a literal, so its single quotes are
    ''' doubled. The new id is returned so that segment rows can be keyed to it.
    ''' </summary>
    Public Shared Function AddHL7Message(ByVal ImportID As Integer, ByVal Message As String) As Integer
        Dim command As New SACommand
        command.Connection = m_con
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If

        Dim MSGID As Integer = GetUpdateMsgID()

        command.CommandText = _
            "insert into hl7messages(importid, msgid, [message], processingstatus, status, exported) values (" & _
                                        ImportID & ", " & _
                                        MSGID & ", '" & _
                                        Replace(Message, "'", "''") & "',0,0,0)"

        command.ExecuteNonQuery()
        command.Dispose()

        Return MSGID
    End Function

    ''' <summary>
    ''' Records an import batch; the id is supplied by the caller, for example from
    ''' GetUpdateImportID. The current local time is written as a literal, and file and lab names
    ''' bind to the two ? markers in order.
    ''' </summary>
    Public Shared Sub AddImportLog(ByVal ImportID As Integer, ByVal Filename As String, ByVal Labname As String, ByVal MessageCount As Integer)
        Dim Command As New SACommand

        Command.Connection = m_con
        If Not m_oTran Is Nothing Then
            Command.Transaction = m_oTran
        End If

        Command.CommandText = _
            "insert into importlog (importid, filename, labname, messagecount, importdatetime) values (" & _
                                        ImportID & ", ?, ?, " & _
                                        MessageCount & ", '" & _
                                        Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "')"
        Command.Parameters.AddWithValue("@filename", If(Filename, ""))
        Command.Parameters.AddWithValue("@labname", If(Labname, ""))
        Command.ExecuteNonQuery()
        Command.Dispose()
    End Sub

    ''' <summary>
    ''' The "where 1 = 2" query returns no rows, only the schema. The DataTable is named after the
    ''' segment because SaveSegmentTable later uses dt.TableName as the target table.
    ''' </summary>
    Public Shared Function GetSegmentTableForAdd(ByVal Segment As String) As DataTable
        Dim command As New SACommand
        Dim dt As New DataTable(Segment)

        command.Connection = m_con
        command.CommandText = "select * from " & Segment & " where 1 = 2"
        m_ad.SelectCommand = command
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If

        m_ad.Fill(dt)
        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Empty OBXCombinedTexts table with the live schema, for SaveOBXCombinedTexts.
    ''' </summary>
    Public Shared Function GetOBXCombinedTextsTableForAdd() As DataTable
        Dim command As New SACommand
        Dim dt As New DataTable

        command.Connection = m_con
        command.CommandText = "select * from OBXCombinedTexts where 1 = 2"
        m_ad.SelectCommand = command
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If

        m_ad.Fill(dt)
        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Inserts the Added rows of dt into OBXCombinedTexts through the shared adapter. The command
    ''' builder derives the insert from the select set just before GetInsertCommand, so that select
    ''' must come first.
    ''' </summary>
    Public Shared Sub SaveOBXCombinedTexts(ByVal dt As DataTable)
        Dim builder As New SACommandBuilder(m_ad)
        Dim command As New SACommand

        command.Connection = m_con
        command.CommandText = "select * from OBXCombinedTexts where 1 = 2"
        m_ad.SelectCommand = command
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If

        m_ad.InsertCommand = builder.GetInsertCommand
        m_ad.Update(dt)

        command.Dispose()
        builder.Dispose()
    End Sub

    ''' <summary>
    ''' Inserts the Added rows of dt into the table named by dt.TableName, which
    ''' GetSegmentTableForAdd sets to the segment name; the select is reset first so the builder
    ''' targets that table.
    ''' </summary>
    Public Shared Sub SaveSegmentTable(ByVal dt As DataTable)
        Dim builder As New SACommandBuilder(m_ad)
        Dim command As New SACommand

        command.Connection = m_con
        command.CommandText = "select * from " & dt.TableName & " where 1 = 2"
        m_ad.SelectCommand = command
        If Not m_oTran Is Nothing Then
            m_ad.SelectCommand.Transaction = m_oTran
        End If

        m_ad.InsertCommand = builder.GetInsertCommand
        m_ad.Update(dt)

        command.Dispose()
        builder.Dispose()
    End Sub

    ''' <summary>
    ''' Queues a local file's text in a PHINMS queue table as a new row holding the bare file name,
    ''' the service code and the content. The loop strips the drive and folders: "C:\in\a.hl7"
    ''' becomes "\in\a.hl7", then "in\a.hl7", then "a.hl7", and stops when no backslash remains.
    ''' </summary>
    Public Shared Sub WriteContentToPHINMSQueue(ByVal queue As String, ByVal ServiceCode As String, ByVal Filename As String)
        Dim command As New SACommand
        Dim adapter As New SADataAdapter(command)
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim path As Integer = InStr(Filename, ":\")
        Dim sContent As String
        Dim sFullname As String
        Dim builder As SACommandBuilder
        sFullname = Filename
        Do While path > 0
            Filename = Mid(Filename, path + 1)
            path = InStr(Filename, "\")
        Loop

        Dim instream As New IO.StreamReader(sFullname)
        sContent = instream.ReadToEnd()
        instream.Close()

        command.Connection = m_conPhinms
        ' Every existing queue row is filled only so the table has the right schema; only the new
        ' row is Added, so only it is inserted by Update through the adapter's command builder.
        command.CommandText = "select recordid, localfilename, service, payloadtextcontent from " & queue
        adapter.SelectCommand = command
        builder = New SACommandBuilder(adapter)
        m_ad.InsertCommand = builder.GetInsertCommand
        adapter.Fill(dt)
        dr = dt.NewRow
        dr.Item("recordid") = 1
        dr.Item("localfilename") = Filename
        dr.Item("payloadtextcontent") = sContent
        dr.Item("service") = ServiceCode
        dt.Rows.Add(dr)

        adapter.Update(dt)
        adapter.Dispose()
        command.Dispose()
        builder.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a section name unless it already exists, in which case it shows a message box and
    ''' returns False. Quotes are doubled first because the name is embedded as a literal in both
    ''' statements.
    ''' </summary>
    Public Shared Function AddSection(ByVal Section As String) As Boolean
        Dim command As New SACommand
        AddSection = True

        command.Connection = m_con
        Section = Replace(Section, "'", "''")
        command.CommandText = "select count(*) from abstractsections where sectionname = '" & Section & "'"

        If command.ExecuteScalar > 0 Then
            MsgBox(Section & " already exists. ")
            AddSection = False
            Exit Function
        Else
            command.CommandText = "insert into abstractsections values ('" & Section & "')"
            command.ExecuteNonQuery()
            command.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Deletes a section by name, with its quotes doubled for the literal.
    ''' </summary>
    Public Shared Sub RemoveSection(ByVal Section As String)
        Dim command As New SACommand
        Section = Replace(Section, "'", "''")

        command.Connection = m_con
        command.CommandText = "delete from abstractsections where sectionname= '" & Section & "'"
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Search terms come longest first, so a caller matching in this order tries longer phrases
    ''' before their shorter substrings.
    ''' </summary>
    Public Shared Function GetSearchTerms() As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter
        Dim dt As New DataTable

        command.Connection = m_con
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If

        adapter.SelectCommand = command
        command.CommandText = "select * from SearchTerms order by length desc"
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Pre-negation terms, also longest first.
    ''' </summary>
    Public Shared Function GetPreNegationTerms() As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter
        Dim dt As New DataTable

        command.Connection = m_con
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If

        adapter.SelectCommand = command
        command.CommandText = "select * from PreNegation order by length desc"
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Post-negation terms, also longest first.
    ''' </summary>
    Public Shared Function GetPostNegationTerms() As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter
        Dim dt As New DataTable

        command.Connection = m_con
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If

        adapter.SelectCommand = command
        command.CommandText = "select * from PostNegation order by length desc"
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns every nonreportables row, in no particular order.
    ''' </summary>
    Public Shared Function GetNonreportables() As DataTable
        Dim command As New SACommand
        Dim adapter As New SADataAdapter
        Dim dt As New DataTable

        command.Connection = m_con
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If

        adapter.SelectCommand = command
        command.CommandText = "select * from nonreportables"
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns the trimmed search term with that id, or an empty string when none matches.
    ''' </summary>
    Public Shared Function GetSearchTerm(ByVal Index As Integer) As String
        Dim command As New SACommand
        Dim result As String = ""
        Dim reader As SADataReader

        command.CommandText = "select searchterm from searchterms where id = " & Index
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If
        command.Connection = m_con

        Try
            reader = command.ExecuteReader
            If reader.Read Then
                result = Trim(reader.Item("SearchTerm"))
            End If
        Catch ex As Exception
            Throw ex
        Finally
            reader.Close()
            command.Dispose()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns the trimmed nonreportable term with that id; when none matches the result is
    ''' Nothing, not an empty string.
    ''' </summary>
    Public Shared Function GetNonreportableTerm(ByVal Index As Integer) As String
        Dim command As New SACommand
        Dim result As String
        Dim reader As SADataReader

        command.CommandText = "select term from nonreportables where id = " & Index
        If Not m_oTran Is Nothing Then
            command.Transaction = m_oTran
        End If

        command.Connection = m_con

        Try
            reader = command.ExecuteReader
            If reader.Read Then
                result = Trim(reader.Item("Term"))
            End If
        Catch ex As Exception
            Throw ex
        Finally
            reader.Close()
            command.Dispose()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Splits Translate's argument text into an array by scanning characters and tracking whether
    ''' the scan is inside double quotes. strStart and strEnd mark the span of the current quoted
    ''' value, and each completed span is appended by growing the array with ReDim Preserve. A
    ''' doubled quote neither opens nor closes a span, because the following character is checked.
    ''' </summary>
    Private Shared Function GetParameters(ByVal Parameter As String) As String()
        Dim i As Integer
        Dim tmpString As String
        Dim [paramArray]() As String
        Dim ichar As Char
        Dim strStart As Integer
        Dim strEnd As Integer
        Dim quote As Boolean
        Dim index As Integer

        strStart = -1
        strEnd = -1
        index = 0

        Parameter = Trim(Parameter)
        ReDim Preserve [paramArray](0)
        [paramArray](0) = Parameter

        For i = 0 To Parameter.Length - 1
            ichar = Parameter.Substring(i, 1)

            ' Reaching the last character always returns here, so the later Substring(i + 1, 1)
            ' checks can never read past the end.
            If i = Parameter.Length - 1 Then 'last char
                If strStart >= 0 And strEnd >= 0 Then 'some ""
                    tmpString = Parameter.Substring(strStart, strEnd)
                    index = index + 1
                    ReDim Preserve [paramArray](index)
                    [paramArray](index - 1) = tmpString
                ElseIf strStart > 0 Then  'ends with "
                    tmpString = Parameter.Substring(strStart, Parameter.Length - strStart - 1)
                    index = index + 1
                    ReDim Preserve [paramArray](index)
                    [paramArray](index - 1) = tmpString
                Else                    'no ""
                    index = index + 1
                    tmpString = ""
                    ReDim Preserve [paramArray](index)
                    [paramArray](index - 1) = tmpString
                End If
                Return [paramArray]
            End If

            ' When an opening quote is found, i is advanced onto the first character inside it;
            ' the check at 1662 handles the case where that step lands on the last character.
            If Not quote And ichar = """" And Not Parameter.Substring(i + 1, 1) = """" Then
                quote = True
                i = i + 1
                If i < Parameter.Length Then
                    ichar = Parameter.Substring(i, 1)
                    strStart = i
                End If
            End If

            If i = Parameter.Length - 1 Then
                If strStart >= 0 And strEnd >= 0 Then
                    tmpString = Parameter.Substring(strStart, strEnd)
                    index = index + 1
                    ReDim Preserve [paramArray](index)
                    [paramArray](index - 1) = tmpString
                Else
                    tmpString = ""
                    index = index + 1
                    ReDim Preserve [paramArray](index)
                    [paramArray](index - 1) = tmpString
                End If
                Return [paramArray]
            End If

            If quote And ichar = """" And Not Parameter.Substring(i + 1, 1) = """" Then
                quote = False
                strEnd = i - 1
            End If

            If strStart >= 0 And strEnd >= 0 Then
                tmpString = Parameter.Substring(strStart, strEnd)
                index = index + 1
                ReDim Preserve [paramArray](index)
                [paramArray](index - 1) = tmpString

                strStart = -1
                strEnd = -1
                quote = False
            End If
        Next

        Return [paramArray]
    End Function

    ''' <summary>
    ''' Returns the list of stored nonreportable reasons used to offer earlier choices.
    ''' </summary>
    Public Function GetNonreportableReasons() As DataTable
        Dim command As New SACommand
        command.CommandText = "select * from reasonnonreportable"
        command.Connection = m_con

        Dim adapter As New SADataAdapter(command)
        Dim dt As New DataTable
        adapter.Fill(dt)

        adapter.Dispose()
        command.Dispose()

        Return dt
    End Function

    Public Sub AddNonreportableReason(ByVal Reason As String, ByVal MSGID As Integer)
        Dim command As New SACommand

        command.Connection = m_con
        command.Parameters.AddWithValue("@reason", If(Reason, ""))
        command.CommandText = "update hl7messages set notes = ? where msgid = " & MSGID
        command.ExecuteNonQuery()

        command.CommandText = "select count(*) from reasonnonreportable where reason = ?"
        If command.ExecuteScalar > 0 Then
            Exit Sub
        End If
        command.CommandText = "insert into reasonnonreportable values (?)"
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Checks a password in two steps: it reads the user's salt by exact user id, then counts users
    ''' whose stored hash equals the hash of password plus salt. A missing or null salt compares
    ''' equal to "" in VB and returns False. With blnIgnorecase the second query compares
    ''' upper-cased ids, but the salt lookup is still exact, so the id must exist as typed.
    ''' </summary>
    Public Function Login(ByVal UserID As String, ByVal Password As String, Optional ByVal blnIgnorecase As Boolean = True) As Boolean
        Dim command As SACommand
        Dim sPasswordHash As String
        Dim sSalt As String
        Try
            command = New SACommand
            command.Connection = m_con
            command.CommandText = "select salt from ""USERS"" where userid = ?"
            command.Parameters.AddWithValue("@userid", If(UserID, ""))
            sSalt = command.ExecuteScalar

            If sSalt = "" Then
                Return False
            End If

            sPasswordHash = CreatePasswordHash(Password, sSalt)

            command.Parameters.Clear()
            If blnIgnorecase Then
                command.CommandText = "select count(*) from ""USERS"" where ucase(userid) = ? and PasswordX = ?"
                command.Parameters.AddWithValue("@userid", If(UCase(UserID), ""))
            Else
                command.CommandText = "select count(*) from ""USERS"" where userid = ? and PasswordX = ?"
                command.Parameters.AddWithValue("@userid", If(UserID, ""))
            End If
            command.Parameters.AddWithValue("@password", sPasswordHash)

            If command.ExecuteScalar = 0 Then
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Creates a user with a fresh salt and the salted hash, returning False without change if the
    ''' id already exists. The four parameters bind to the ? markers in column order: name, id,
    ''' hash, salt.
    ''' </summary>
    Public Function AddUser(ByVal Name As String, ByVal UserID As String, ByVal Password As String) As Boolean
        Dim sSalt As String
        Dim sPasswordHash As String
        Dim command As SACommand

        'creates a password hash and stores it in the database, with the salt used to create it stored alongside
        sSalt = CreateSalt(5)
        sPasswordHash = CreatePasswordHash(Password, sSalt)

        Try
            command = New SACommand
            command.Connection = m_con
            command.CommandText = "select count(*) from ""users""  where userid = ?"
            command.Parameters.AddWithValue("@userid", If(UserID, ""))
            If command.ExecuteScalar > 0 Then
                Return False
            End If

            command.Parameters.Clear()
            command.CommandText = "insert into ""users"" (Name, UserID, Passwordx, Salt) values (?, ?, ?, ?)"
            command.Parameters.AddWithValue("@name", If(Name, ""))
            command.Parameters.AddWithValue("@userid", If(UserID, ""))
            command.Parameters.AddWithValue("@password", sPasswordHash)
            command.Parameters.AddWithValue("@salt", sSalt)
            command.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Replaces the user's salt and hash with new ones; it returns True even when no row has that
    ''' id.
    ''' </summary>
    Public Function SetPassword(ByVal UserID As String, ByVal Password As String) As Boolean
        Dim sSalt As String
        Dim sPasswordHash As String
        Dim command As SACommand

        'creates a password hash and stores it in the database, with the salt used to create it stored alongside
        sSalt = CreateSalt(5)
        sPasswordHash = CreatePasswordHash(Password, sSalt)

        Try
            command = New SACommand
            command.Connection = m_con
            command.CommandText = "update ""users"" set Passwordx = ?, Salt = ? where userid = ?"
            command.Parameters.AddWithValue("@password", sPasswordHash)
            command.Parameters.AddWithValue("@salt", sSalt)
            command.Parameters.AddWithValue("@userid", If(UserID, ""))
            command.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns False when the id does not exist; otherwise deletes the user, with the single bound
    ''' parameter reused by both statements.
    ''' </summary>
    Public Function DeleteUser(ByVal UserID As String) As Boolean
        Dim command As SACommand
        Try
            command = New SACommand
            command.Connection = m_con
            command.Parameters.AddWithValue("@userid", If(UserID, ""))
            command.CommandText = "select count(*) from ""users"" where userid = ?"
            If command.ExecuteScalar = 0 Then
                Return False
            End If

            command.CommandText = "delete from ""users"" where userid = ?"
            command.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns names and ids only; the hash and salt columns are not selected.
    ''' </summary>
    Public Function GetUsers() As DataTable
        Dim command As SACommand
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        adapter = New SADataAdapter
        command = New SACommand
        command.CommandText = "select Name, UserID from ""users"""
        command.Connection = m_con
        adapter.SelectCommand = command
        adapter.Fill(dt)

        Return dt
    End Function

    ''' <summary>
    ''' Returns every role definition.
    ''' </summary>
    Public Function GetRoles() As DataTable
        Dim command As SACommand
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        adapter = New SADataAdapter
        command = New SACommand
        command.CommandText = "select * from ROLE"
        command.Connection = m_con
        adapter.SelectCommand = command
        adapter.Fill(dt)

        command.Dispose()
        adapter.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' Returns the user's roles with each role's description, joined on role.roleid.
    ''' </summary>
    Public Function GetUserRoles(ByVal UserID As String) As DataTable
        Dim command As SACommand
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        adapter = New SADataAdapter
        command = New SACommand
        command.CommandText = "select role, userid, description from USERROLE, role where userrole.role = role.roleid and userid = ?"
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Connection = m_con
        adapter.SelectCommand = command
        adapter.Fill(dt)
        adapter.Dispose()
        command.Dispose()

        Return dt
    End Function

    ''' <summary>
    ''' True when the user has at least one userrole row for the role number.
    ''' </summary>
    Public Function HasRole(ByVal UserID As String, ByVal Role As Integer) As Boolean
        Dim command As SACommand
        Dim adapter As SADataAdapter
        Dim dt As New DataTable
        adapter = New SADataAdapter
        command = New SACommand
        command.CommandText = "select count(*) from userrole where userid = ? and role = " & Role
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Connection = m_con

        If command.ExecuteScalar > 0 Then
            command.Dispose()
            Return True
        End If

        command.Dispose()
        Return False
    End Function

    ''' <summary>
    ''' Adds a user-role pair; it does not check for an existing pair first.
    ''' </summary>
    Public Sub AddUserRole(ByVal UserID As String, ByVal Role As Integer)
        Dim command As New SACommand

        command.CommandText = "insert into userrole (userid, role) values (?, " & Role & ")"
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Removes the given user-role pair if present.
    ''' </summary>
    Public Sub RemoveUserRole(ByVal UserID As String, ByVal Role As Integer)
        Dim command As New SACommand
        command.CommandText = "delete from userrole  where userid = ? and role = " & Role
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the user's logstatus: 1 gives True, while null, any other value or a missing user
    ''' gives False.
    ''' </summary>
    Public Function IsUserLogged(ByVal UserID As String) As Boolean
        Dim command As New SACommand
        command.CommandText = "select logstatus from ""USERS""  where userid = ?"
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Connection = m_con

        Dim bResult As Object = command.ExecuteScalar
        If IsDBNull(bResult) Then
            bResult = False
        End If

        If bResult = 1 Then
            bResult = True
        Else
            bResult = False
        End If

        command.Dispose()
        Return bResult
    End Function

    ''' <summary>
    ''' Writes the logstatus value, which IsUserLogged reads back as True only for 1.
    ''' </summary>
    Public Sub SetUserLogstatus(ByVal UserID As String, ByVal Status As Integer)
        Dim command As New SACommand
        command.CommandText = "update ""USERS""  set logstatus = " & Status & " where userid = ?"
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Connection = m_con
        Dim bResult As Boolean = command.ExecuteScalar

        command.Dispose()
    End Sub

    ''' <summary>
    ''' The array bound is isize, so isize + 1 random bytes are drawn: CreateSalt(5) gives 6 bytes,
    ''' which Base64 encodes as 8 characters.
    ''' </summary>
    Private Function CreateSalt(ByVal isize As Integer) As String
        ' Generate a cryptographic random number using the cryptographic service provider
        Dim randomnumberGenerator As New RNGCryptoServiceProvider
        Dim randomNumber(isize) As Byte
        randomnumberGenerator.GetBytes(randomNumber)

        CreateSalt = Convert.ToBase64String(randomNumber)
    End Function

    ''' <summary>
    ''' The salt is appended to the password before hashing, and the helper returns the SHA1 digest
    ''' as a 40-character upper-case hex string; Login must rebuild the same pwd + salt order to
    ''' match.
    ''' </summary>
    Private Function CreatePasswordHash(ByVal pwd As String, ByVal salt As String) As String
        Dim sSaltdPwd As String = pwd + salt

        CreatePasswordHash = ""
        CreatePasswordHash = FormsAuthentication.HashPasswordForStoringInConfigFile(sSaltdPwd, "SHA1")
    End Function

    ''' <summary>
    ''' Takes a lock on a message for a user. If any lock row exists, a message box names the holder
    ''' and False is returned; no row gives Nothing, which VB compares equal to "", so the insert
    ''' goes ahead. The check and the insert are separate statements.
    ''' </summary>
    Public Function LockMessage(ByVal MSGID As Integer, ByVal UserID As String) As Boolean
        Dim command As New SACommand
        command.CommandText = "Select userid from lockmessage where msgid = " & MSGID
        command.Connection = m_con

        Dim iResult As String = command.ExecuteScalar
        If iResult <> "" Then
            MsgBox("Record is currently locked by " & iResult)
            command.Dispose()
            Return False
        End If

        command.CommandText = "insert into lockmessage(msgid, userid) values (" & MSGID & ", ?)"
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.ExecuteNonQuery()

        command.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Removes every lock on the message when it is unlocked or held by this user; a lock held by
    ''' someone else shows a message box and returns False.
    ''' </summary>
    Public Function UnlockMessage(ByVal MSGID As Integer, ByVal UserID As String) As Boolean
        Dim command As New SACommand
        command.CommandText = "Select userid from lockmessage where msgid = " & MSGID
        command.Connection = m_con

        Dim iResult As String = command.ExecuteScalar
        If iResult <> "" And iResult <> UserID Then
            MsgBox("Record is currently locked by " & iResult)
            command.Dispose()
            Return False
        End If

        command.CommandText = "delete from lockmessage where msgid =" & MSGID
        command.ExecuteNonQuery()

        command.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' True when any lock row exists for the message; otherwise the function ends without a Return
    ''' and gives its default, False.
    ''' </summary>
    Public Function IsMessageLocked(ByVal MSGID As Integer) As Boolean
        Dim command As New SACommand
        command.CommandText = "Select count(*) from lockmessage where msgid = " & MSGID
        command.Connection = m_con

        Dim iResult As String = command.ExecuteScalar
        If iResult > 0 Then
            command.Dispose()
            Return True
        End If

        command.Dispose()
    End Function

    ''' <summary>
    ''' Releases all locks held by the user.
    ''' </summary>
    Public Sub UnlockAllMessages(ByVal UserID As String)
        Dim command As New SACommand
        command.CommandText = "delete from lockmessage where userid = ?"
        command.Parameters.AddWithValue("@userid", If(UserID, ""))
        command.Connection = m_con
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Retires an import batch. Its importlog status becomes 3, which hides it from
    ''' GetAllBatchesStatus, and the data of its messages is deleted. Every subquery selects the
    ''' batch's msgids from hl7messages, so hl7messages must be deleted last. OBX and combined texts
    ''' are removed as rows whose pathid no longer appears in OBR, so the OBR delete must come
    ''' before them. None of this runs inside m_oTran.
    ''' </summary>
    Public Sub DeleteBatch(ByVal BatchID As Integer)
        Dim command As New SACommand

        command.Connection = m_con
        command.CommandText = "update importlog set STATUS = 3 where importid = " & BatchID
        command.ExecuteNonQuery()

        command.CommandText = "delete from msh where msgid in (select msgid from hl7messages where importid =  " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from pid where msgid in (select msgid from hl7messages where importid =  " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from pv1 where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from orc where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from obr where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from obx where pathid not in (select pathid from obr)"
        command.ExecuteNonQuery()

        command.CommandText = "delete from obxcombinedtexts where pathid not in (select pathid from obr)"
        command.ExecuteNonQuery()

        command.CommandText = "delete from errorslog where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from useractionlog where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from abstract where msgid in (select msgid from hl7messages where importid = " & BatchID & ")"
        command.ExecuteNonQuery()

        command.CommandText = "delete from hl7messages where importid = " & BatchID
        command.ExecuteNonQuery()
    End Sub

End Class
