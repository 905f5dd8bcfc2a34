' Shared OleDb data access for numbered IDs and for the saved field lists that drive report and
' abstract display, all over the shared connection m_con. The GetUpdate functions each read one
' counter column of the baseid table and then add one to it. When the shared transaction m_oTran
' is open, they run inside it, so the IDs a caller draws commit or roll back with the caller's
' work. The display functions fill DataTables from naaccrtable, abstractfields and the
' pipe-delimited map tables. The Save methods replace a table's contents by deleting every row and
' inserting one row per DataTable row. m_con must be open, and m_datamap set, before these members
' are called.
Imports OleDb
Imports dataservice.entities

Partial Public Class DataManager
    Public Shared m_con As OleDb.OleDbConnection
    Public Shared m_conPhinms As OleDb.OleDbConnection

#Region "Export Errors"
    Public Shared Event Exported As ExportedEventHandler
#End Region

    Public Shared m_Dictionary As DataTable
    Public Shared m_ColPathReportNo As Integer
    Public Shared m_ColLabIDNo As Integer
    Public Shared m_OptionalColumn As String
    ''' <summary>
    ''' m_datamap is joined into SQL text as a table name by GetAllAbstractFields, so it must hold a
    ''' valid table name before that call.
    ''' </summary>
    Public Shared m_searchtable, m_datamap As String

    Private Shared m_ad As New OleDbDataAdapter
    ''' <summary>
    ''' Although this is an instance method, it writes a Shared field, so the value applies to every
    ''' DataManager and every shared caller.
    ''' </summary>
    Public Sub SetSearchTermsTable(ByVal table As String)
        m_searchtable = table
    End Sub
    Public Shared m_obxmaptable As New DataTable
    ''' <summary>
    ''' The transaction the counter functions enlist in. While it is Nothing, their commands run
    ''' outside any transaction.
    ''' </summary>
    Public Shared m_oTran As OleDbTransaction
    Private Shared baseerror As Integer = 20000
    ''' <summary>
    ''' Reports only whether m_oTran is set. It does not check whether the transaction has already
    ''' been committed or rolled back.
    ''' </summary>
    Public ReadOnly Property InTransaction() As Boolean
        Get
            If m_oTran Is Nothing Then
                Return False
            End If
            Return True
        End Get
    End Property

#Region "baseid"
    ''' <summary>
    ''' Returns the MSGID value as read, then increments the stored value. If the column holds 41,
    ''' the call returns 41 and leaves 42 for the next call.
    ''' </summary>
    Shared Function GetUpdateMsgID() As Long
        Dim nID As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        ' An OleDb command on a connection with a pending local transaction must be given that
        ' transaction, or it fails. This is why every counter function copies m_oTran here.
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select MSGID from baseid"
            ' If baseid has no row, ExecuteScalar returns Nothing, which converts to 0. The
            ' following update then changes nothing.
            nID = cmd.ExecuteScalar
            ' The update has no WHERE clause, so it increments the column in every row of baseid.
            ' The counter logic therefore relies on baseid holding a single row.
            cmd.CommandText = "update baseid set msgid = msgid + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateMsgID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try

        Return nID
    End Function

    ''' <summary>
    ''' Same read-then-increment pattern as GetUpdateMsgID, applied to PreNegationID.
    ''' </summary>
    Shared Function GetUpdatePrenegationID() As Long
        Dim nID As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select PreNegationID from baseid"
            nID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set PreNegationID = PreNegationID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdatePrenegationID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try

        Return nID
    End Function

    ''' <summary>
    ''' Same read-then-increment pattern, applied to PostNegationID.
    ''' </summary>
    Shared Function GetUpdatePostnegationID() As Long
        Dim nID As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select PostNegationID from baseid"
            nID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set PostNegationID = PostNegationID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdatePostnegationID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try

        Return nID
    End Function

    ''' <summary>
    ''' Draws the next LOGID from baseid by the same read-then-increment steps, using m_con and
    ''' m_oTran.
    ''' </summary>
    Shared Function GetUpdateLogID(ByVal con As OleDbConnection, Optional ByVal oTrans As OleDbTransaction = Nothing) As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select LOGID from baseid"
            GetUpdateLogID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set LOGID = LOGID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateLogID" & vbNewLine & ex.Message)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws SEARCHTERMSCOMBINEDID the same way. The result is returned through the function-name
    ''' variable.
    ''' </summary>
    Shared Function GetUpdateSearchTermsCombinedID(ByVal con As OleDbConnection, Optional ByVal oTrans As OleDbTransaction = Nothing) As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select SEARCHTERMSCOMBINEDID from baseid"
            GetUpdateSearchTermsCombinedID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set SEARCHTERMSCOMBINEDID = SEARCHTERMSCOMBINEDID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateSearchTermsCombinedID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws SEARCHTERMSSITEID by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdateSearchTermsSiteID(ByVal con As OleDbConnection, Optional ByVal oTrans As OleDbTransaction = Nothing) As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select SEARCHTERMSSITEID from baseid"
            GetUpdateSearchTermsSiteID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set SEARCHTERMSSITEID = SEARCHTERMSSITEID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateSearchTermsSiteID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws SPMID by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdateSPMID(ByVal con As OleDbConnection, Optional ByVal oTrans As OleDbTransaction = Nothing) As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select SPMID from baseid"
            GetUpdateSPMID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set SPMID = SPMID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateSPMID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws ErrorID by the same pattern. On failure the message box shows the function name and
    ''' the error text without a line break between them.
    ''' </summary>
    Shared Function GetUpdateErrorID() As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select ErrorID from baseid"
            GetUpdateErrorID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set ErrorID = ErrorID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateErrorID" & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws absrefid by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdateAbsrefID() As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select absrefid from baseid"
            GetUpdateAbsrefID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set absrefid = absrefid + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateAbsrefID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws ImportID by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdateImportID() As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select ImportID from baseid"
            GetUpdateImportID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set importid = importid + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateImportID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws OBXID by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdateOBXID() As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select OBXID from baseid"
            GetUpdateOBXID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set OBXID = OBXID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateOBXID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws PathID by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdatePathID() As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select PathID from baseid"
            GetUpdatePathID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set pathid = pathid + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdatePathID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws RoleID by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdateRoleID() As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select RoleID from baseid"
            GetUpdateRoleID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set RoleID = RoleID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateRoleID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Draws AuthorizationID by the same read-then-increment pattern.
    ''' </summary>
    Shared Function GetUpdateAuthorizationID() As Long
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = m_con
        If Not (m_oTran Is Nothing) Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.CommandText = "select AuthorizationID from baseid"
            GetUpdateAuthorizationID = cmd.ExecuteScalar
            cmd.CommandText = "update baseid set AuthorizationID = AuthorizationID + 1"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("GetUpdateAuthorizationID" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

#End Region
#Region "OpenPath Data Display"

    ''' <summary>
    ''' Replaces the whole reportelements list with the values in the dt column "field", one row
    ''' each, kept in the order of dt.
    ''' </summary>
    Public Shared Sub SaveSelectedPathFields(ByVal dt As DataTable)
        Dim cmd As OleDbCommand = New OleDbCommand
        Dim oTran As OleDbTransaction = Nothing
        cmd.Connection = m_con
        Try
            ' The delete and the inserts run in one transaction. A failure partway rolls back
            ' every change, and the error is shown and then thrown.
            oTran = m_con.BeginTransaction()
            cmd.Transaction = oTran
            cmd.CommandText = "delete from reportelements"
            cmd.ExecuteNonQuery()
            Dim r As DataRow
            Dim s As String
            ' Each row must have a non-null "field" value. Assigning DBNull to the String s
            ' throws, and the catch block then rolls everything back.
            For Each r In dt.Rows
                s = r("field")
                cmd.CommandText = "insert into reportelements(dataelement) values (?)"
                ' Clearing the parameters is needed because the command object is reused. Without
                ' it, each insert would carry the previous rows' parameters as well.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@dataelement", s)
                cmd.ExecuteNonQuery()
            Next
            oTran.Commit()
        Catch ex As Exception
            If Not (oTran Is Nothing) Then
                oTran.Rollback()
            End If
            MsgBox("SaveSelectedPathFields" & vbNewLine & ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Lists every naaccrtable item sorted by description, along with any mapping columns from the
    ''' table named by m_datamap.
    ''' </summary>
    Public Shared Function GetAllAbstractFields() As DataTable
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim ad As New OleDbDataAdapter
        ' Because the range and non-blank tests sit in the LEFT JOIN's ON clause, they never drop
        ' naaccrtable rows. For example, an item numbered 9500 still appears, but its map columns
        ' come back null.
        cmd.CommandText = "SELECT fieldname, naaccr_item_no, description, prompting, " _
            & "columnstart, columnstop, justification, datatablename, datafieldname, hl7element " _
            & " FROM naaccrtable AS a left JOIN " & m_datamap & " AS p ON a.naaccr_item_no = p.naaccritemno " _
            & "AND (a.naaccr_item_no < 9000 and a.columnstart > 0 and ltrim(p.datafieldname)<>'') order by description"
        Try
            ad.SelectCommand = cmd
            cmd.Connection = m_con
            ad.Fill(dt)
            ' The Finally block still runs after this Return, so the command and adapter are
            ' disposed either way.
            Return dt
        Catch ex As Exception
            ' After a failure the function returns the table as it stands, not Nothing.
            MsgBox("GetAllAbstractFields" & vbNewLine & ex.Message)
        Finally
            cmd.Dispose()
            ad.Dispose()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Loads the user's chosen abstract fields, joined to their naaccrtable definitions, in saved
    ''' sequence order. Errors propagate to the caller with no message box.
    ''' </summary>
    Public Shared Function GetUserSelectedAbstractFields() As DataTable
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim ad As New OleDbDataAdapter

        ' The leading alias puts a single naaccr_item_no column ahead of the * columns, which
        ' bring that column from both tables.
        cmd.CommandText = "SELECT abstractfields.naaccr_item_no as naaccr_item_no, * from abstractfields, naaccrtable where abstractfields.naaccr_item_no = naaccrtable.naaccr_item_no order by sequence"
        ad.SelectCommand = cmd
        cmd.Connection = m_con
        ad.Fill(dt)
        cmd.Dispose()
        ad.Dispose()
        Return dt

    End Function

    ''' <summary>
    ''' Joins the saved display choices to the pipe map on PIPESEQUENCE = SEQUENCE. A display row
    ''' whose sequence is missing from the map is left out of the result.
    ''' </summary>
    Public Shared Function GetUserSelectedPipePathFields() As DataTable
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim ad As New OleDbDataAdapter

        cmd.CommandText = "SELECT NAACCR_ITEM_NO, NAACCRITEMNAME, PIPESEQUENCE, DISPLAYSEQUENCE, DATAFIELDNAME FROM PIPEPATHDISPLAY, PIPEDELIMITEDMAP WHERE PIPEPATHDISPLAY.PIPESEQUENCE = PIPEDELIMITEDMAP.SEQUENCE ORDER BY DISPLAYSEQUENCE"
        ad.SelectCommand = cmd
        cmd.Connection = m_con
        ad.Fill(dt)
        cmd.Dispose()
        ad.Dispose()
        Return dt
    End Function
    ''' <summary>
    ''' Lists every pipe-delimited map entry in pipe position order. These are the candidates that
    ''' SavePathPipeFields chooses from.
    ''' </summary>
    Public Shared Function GetAllPipePathFields() As DataTable
        Dim dt As New DataTable
        Dim cmd As New OleDbCommand
        Dim ad As New OleDbDataAdapter

        cmd.CommandText = "SELECT NAACCR_ITEM_NO, NAACCRITEMNAME, SEQUENCE FROM PIPEDELIMITEDMAP ORDER BY SEQUENCE"
        ad.SelectCommand = cmd
        cmd.Connection = m_con
        ad.Fill(dt)
        cmd.Dispose()
        ad.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Returns the type stored for one import batch, or 0 when that type is null or no matching row
    ''' exists.
    ''' </summary>
    Public Shared Function GetBatchType(ByVal ImportID As Integer) As Integer
        Dim cmd As New OleDbCommand

        cmd.CommandText = "select type from importlog where importid = " & ImportID
        cmd.Connection = m_con
        Dim o As Object = cmd.ExecuteScalar
        cmd.Dispose()
        ' When no row matches, ExecuteScalar returns Nothing. IsDBNull is False for that, and
        ' returning Nothing from an Integer function also yields 0.
        If IsDBNull(o) Then
            Return 0
        Else
            Return o
        End If
    End Function

    ''' <summary>
    ''' Returns every row and column of abstractsections unchanged.
    ''' </summary>
    Public Shared Function GetAbstractSections() As DataTable
        Dim dt As New DataTable
        Dim sql As String
        Dim cmd As New OleDbCommand
        sql = "select * from abstractsections"
        cmd.CommandText = sql
        cmd.Connection = m_con
        Dim ad As New OleDbDataAdapter(cmd)
        ad.Fill(dt)
        cmd.Dispose()
        ad.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Replaces abstractfields with one row per selected field. The saved sequence is what
    ''' GetUserSelectedAbstractFields later orders by.
    ''' </summary>
    Public Shared Sub SaveAbstractFields(ByVal dtSelectedFields As DataTable)
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "delete from abstractfields"
        cmd.ExecuteNonQuery()

        Dim r As DataRow
        For Each r In dtSelectedFields.Rows
            ' OleDb binds ? placeholders by position, not by the @ names. The AddWithValue calls
            ' must therefore stay in the same order as this column list.
            cmd.CommandText = "insert into abstractfields(naaccr_item_no, sequence, [section], defaultvalue, critical, backcolor, forecolor, prompt) values (?, ?, ?, ?, ?, ?, ?, ?)"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@naaccr_item_no", r("NAACCR_Item_No"))
            cmd.Parameters.AddWithValue("@sequence", r("Sequence"))
            ' CStr throws on DBNull, so every selected row must carry a non-null Section.
            cmd.Parameters.AddWithValue("@section", CStr(r("Section")))
            ' IIf evaluates both branches before choosing. A null DefaultValue becomes an empty
            ' string, and a null critical becomes 0.
            cmd.Parameters.AddWithValue("@defaultvalue", CStr(IIf(IsDBNull(r("DefaultValue")), "", r("DefaultValue"))))
            cmd.Parameters.AddWithValue("@critical", IIf(IsDBNull(r("critical")), 0, r("critical")))
            ' In VB, concatenating DBNull with an empty string gives an empty string. A null color
            ' or prompt is therefore saved as "".
            cmd.Parameters.AddWithValue("@backcolor", r("BackColor") & "")
            cmd.Parameters.AddWithValue("@forecolor", r("ForeColor") & "")
            cmd.Parameters.AddWithValue("@prompt", r("Prompt") & "")
            cmd.ExecuteNonQuery()
        Next
        cmd.Dispose()
    End Sub
    ''' <summary>
    ''' Replaces pipepathdisplay with the chosen pipe positions and their display order. The rows
    ''' need pipesequence and DisplaySequence columns.
    ''' </summary>
    Public Shared Sub SavePathPipeFields(ByVal dtSelectedFields As DataTable)
        Dim cmd As New OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "delete from pipepathdisplay"
        cmd.ExecuteNonQuery()
        Dim r As DataRow
        For Each r In dtSelectedFields.Rows
            cmd.CommandText = "insert into pipepathdisplay(pipesequence, displaysequence) values (?, ?)"
            cmd.Parameters.Clear()
            ' pipesequence must match a PIPEDELIMITEDMAP SEQUENCE value, or
            ' GetUserSelectedPipePathFields will not return that row.
            cmd.Parameters.AddWithValue("@pipesequence", r("pipesequence"))
            cmd.Parameters.AddWithValue("@displaysequence", r("DisplaySequence"))
            cmd.ExecuteNonQuery()
        Next
        cmd.Dispose()
    End Sub

#End Region

End Class
