' Reads import batches, HL7 message lists and per-specimen report texts from an OLE DB database,
' and writes the indexed texts back. Every method runs on the shared connection m_con. Most text
' getters and setters, plus GetPathData and GetAbstract, also enlist in the shared transaction
' m_oTran when one is open. The Get/Save pairs for site, histology and filter texts read from and
' write to obxcombinedtexts, keyed by pathid and spmid, or parsedpipedpathreport, keyed by msgid
' alone. Several methods show a failure in a message box and then rethrow it;
' GetMessageListForPipePath only shows it.
Imports OleDb
Imports Entities
Partial Public Class DataManager


    ''' <summary>
    ''' Returns importlog rows with per-batch message counts added as extra columns. The default
    ''' ImportID of -1 selects every batch, newest import first; any other value selects that one
    ''' batch.
    ''' </summary>
    Public Shared Function GetBatchInfo(Optional ByVal ImportID = -1) As DataTable
        Dim adp As OleDbDataAdapter
        Dim cmd As OleDbCommand
        Dim dr As DataRow
        Dim dt As New DataTable
        If ImportID = -1 Then
            ' InStr returns the 1-based position of the Jet provider name, or 0 if absent, so a
            ' Jet connection takes the unfiltered query. Other providers drop rows with status 3
            ' and treat a NULL status as 0, so those rows are kept.
            If InStr(m_con.ConnectionString, "Microsoft.Jet.OLEDB") > 0 Then
                adp = New OleDbDataAdapter("select * from importlog order by ImportDateTime DESC", m_con)

            Else
                adp = New OleDbDataAdapter("select * from importlog where coalesce(status,0) <> 3 order by ImportDateTime DESC", m_con)
            End If
        Else
            If InStr(m_con.ConnectionString, "Microsoft.Jet.OLEDB") > 0 Then
                adp = New OleDbDataAdapter("select * from importlog where importid = " & ImportID, m_con)
            Else
                adp = New OleDbDataAdapter("select * from importlog where coalesce(status,0) <> 3 and importid = " & ImportID, m_con)

            End If
        End If
        ' One command is reused for every per-batch count query in the loop below.
        cmd = New OleDbCommand
        cmd.Connection = m_con
        adp.Fill(dt)
        ' These columns are untyped and only exist in the returned table. Errors is added but
        ' never assigned here, so it stays DBNull.
        dt.Columns.Add("Review")
        dt.Columns.Add("Complete")
        dt.Columns.Add("Nonreportable")
        dt.Columns.Add("Nonrelevant")
        dt.Columns.Add("Consult")
        dt.Columns.Add("Exported")
        dt.Columns.Add("Errors")
        For Each dr In dt.Rows
            ' The grouped query yields one row per processingstatus value present in the batch.
            ' Each count is copied into its matching column.
            cmd.CommandText = "select count(*) as recordcount, processingstatus from hl7messages where importid = " & dr("importid") & " group by processingstatus"
            Dim dr2 As OleDbDataReader = cmd.ExecuteReader()
            ' Counters are zeroed first so a status with no messages shows 0 instead of DBNull.
            dr("Review") = 0
            dr("Complete") = 0
            dr("Consult") = 0
            dr("Nonreportable") = 0
            dr("Exported") = 0
            dr("Nonrelevant") = 0
            While dr2.Read
                Select Case CInt(dr2("processingstatus"))

                    Case hl7messageprocessingstatus.NeedsReview
                        dr("Review") = dr2("recordcount")
                    Case hl7messageprocessingstatus.Complete
                        dr("Complete") = dr2("recordcount")
                    ' Consult matches against the ProcessStatus enum rather than
                    ' hl7messageprocessingstatus.
                    Case ProcessStatus.Consultation
                        dr("Consult") = dr2("recordcount")
                    ' The Nonreportable and NotReportable cases assign nothing here. The
                    ' Nonreportable column is filled by its own count query after the loop.
                    Case hl7messageprocessingstatus.Nonreportable
                    Case hl7messageprocessingstatus.Exported
                        dr("Exported") = dr2("recordcount")
                    Case hl7messageprocessingstatus.NotReportable

                End Select

            End While
            ' The reader must be closed before ExecuteScalar runs, because an OLE DB connection
            ' allows only one open data reader at a time.
            dr2.Close()
            ' Because of the OR, a message with reportabilitystatus 4 and processingstatus 5 is
            ' counted once, not twice.
            cmd.CommandText = "select count(*) as recordcount from hl7messages where importid = " & dr("importid") & " and (reportabilitystatus = 4 or processingstatus = 5)"
            dr("Nonrelevant") = cmd.ExecuteScalar
            cmd.CommandText = "select count(*) as recordcount from hl7messages where importid = " & dr("importid") & " and (reportabilitystatus = 3 or reportabilitystatus = 5)"
            dr("Nonreportable") = cmd.ExecuteScalar
        Next
        cmd.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Lists every message in one import batch, joined with its patient (PID) and order (OBR) rows.
    ''' A message therefore appears once per OBR row, sorted by msgid and report number.
    ''' </summary>
    Public Shared Function GetMessageList(ByVal ImportID As Integer) As DataTable

        Dim cmd As New OleDbCommand()
        Dim adp As New OleDbDataAdapter(cmd)
        Dim dt As New DataTable
        cmd.Connection = m_con
        Dim dateFormat As String = "yyyyMMdd"
        Try
            cmd.CommandText = "select PID.MSGID, ImportLog.ImportID, FileName, LabName, PathReportNumber, PATHDATESPECCOLLECTION, pathid, ImportDateTime, hl7messages.processingstatus as processingstatus, reportabilitystatus, siteautocoded, histologyautocoded, behaviorautocoded, namelast, namefirst, sex from hl7messages, importlog, PID, OBR where hl7messages.importid = importlog.importid and PID.msgid = hl7messages.msgid and obr.msgid = PID.msgid and importlog.importid = " & ImportID & " order by pid.msgid, pathreportnumber"

            adp.Fill(dt)
            ' These typed DateTime columns carry the collection date and import time, unlike the
            ' text column they are derived from.
            dt.Columns.Add(New DataColumn("fDxDate", Type.GetType("System.DateTime")))
            dt.Columns.Add(New DataColumn("fImportDate", Type.GetType("System.DateTime")))
            For Each dr As DataRow In dt.Rows
                Dim ds As String = dr("PATHDATESPECCOLLECTION").ToString()

                ' Only the first 8 characters are kept, so a longer value keeps its yyyyMMdd
                ' prefix. A value shorter than 8 characters skips parsing and leaves fDxDate as
                ' DBNull.
                ds = Mid(ds, 1, 8)

                Try
                    If Len(ds) = 8 Then
                        ' An 8-character value that is not a valid yyyyMMdd date throws. The empty
                        ' Catch absorbs it, so fDxDate stays DBNull for that row.
                        dr("fDxDate") = DateTime.ParseExact(ds, dateFormat, Nothing)
                    End If
                Catch ex As Exception

                End Try
                dr("fImportDate") = dr("ImportDateTime")

            Next


        Catch ex As Exception
            ' The error is shown and then passed to the caller.
            MsgBox(ex.Message)
            Throw
        End Try
        cmd.Dispose()
        adp.Dispose()
        Return dt

    End Function


    ''' <summary>
    ''' Same shape as GetMessageList, but across all batches. It returns only messages with
    ''' processingstatus 2 that belong to the given user.
    ''' </summary>
    Public Shared Function GetConsultMessageList(ByVal UserID As String) As DataTable
        Dim cmd As New OleDbCommand()
        Dim adp As New OleDbDataAdapter(cmd)
        Dim dt As New DataTable
        cmd.Connection = m_con
        Dim dateFormat As String = "yyyyMMdd"
        Try
            ' processingstatus is selected twice, once under the alias status, so both column
            ' names exist in the result.
            cmd.CommandText = "select PID.MSGID, ImportLog.ImportID, FileName, LabName, PathReportNumber, PATHDATESPECCOLLECTION, pathid, ImportDateTime, hl7messages.processingstatus as status, processingstatus, reportabilitystatus, autocodingstatus, siteautocoded, histologyautocoded, behaviorautocoded, namelast, namefirst, sex from hl7messages, importlog, PID, OBR where hl7messages.importid = importlog.importid and hl7messages.processingstatus = 2 and hl7messages.userid = ? and PID.msgid = hl7messages.msgid and obr.msgid = PID.msgid order by pid.msgid, pathreportnumber"
            ' OLE DB binds the ? placeholder by position, so the parameter name is ignored. A
            ' Nothing UserID is sent as an empty string.
            cmd.Parameters.AddWithValue("@UserID", If(UserID, ""))
            adp.Fill(dt)
            dt.Columns.Add(New DataColumn("fDxDate", Type.GetType("System.DateTime")))
            dt.Columns.Add(New DataColumn("fImportDate", Type.GetType("System.DateTime")))
            For Each dr As DataRow In dt.Rows
                Dim ds As String = dr("PATHDATESPECCOLLECTION").ToString()

                ds = Mid(ds, 1, 8)

                Try
                    If Len(ds) = 8 Then
                        dr("fDxDate") = DateTime.ParseExact(ds, dateFormat, Nothing)
                    End If
                Catch ex As Exception

                End Try
                dr("fImportDate") = dr("ImportDateTime")
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            Throw
        End Try
        cmd.Dispose()
        adp.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Lists a batch's messages from PARSEDPIPEDPATHREPORT instead of PID and OBR. A constant 0
    ''' fills pathid so the rows still have that column.
    ''' </summary>
    Shared Function GetMessageListForPipePath(ByVal ImportID As Integer) As DataTable
        Dim cmd As New OleDbCommand()
        Dim adp As New OleDbDataAdapter(cmd)
        Dim dt As New DataTable
        cmd.Connection = m_con

        Try
            cmd.CommandText = "select PARSEDPIPEDPATHREPORT.MSGID, 0 as pathid, ImportLog.ImportID, FileName, LabName, PathReportNumber, PATHDATESPECCOLLECTION, ImportDateTime, hl7messages.processingstatus as status, reportabilitystatus, siteautocoded, histologyautocoded, behaviorautocoded, processingstatus, namelast, namefirst, sex from hl7messages, importlog,  PARSEDPIPEDPATHREPORT where hl7messages.importid = importlog.importid and PARSEDPIPEDPATHREPORT.msgid = hl7messages.msgid and importlog.importid =" & ImportID & " order by PARSEDPIPEDPATHREPORT.msgid, pathreportnumber"
            ' A failure is only shown and not rethrown. The caller then receives whatever Fill
            ' loaded, possibly an empty table.
            adp.Fill(dt)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        cmd.Dispose()
        adp.Dispose()
        Return dt

    End Function
    ''' <summary>
    ''' Segment is pasted into the FROM clause, so it must be a table name with a msgid column. All
    ''' of that table's columns are returned for the message.
    ''' </summary>
    Public Shared Function GetSegmentData(ByVal Segment As String, ByVal MSGID As Integer) As DataTable
        Dim cmd As New OleDbCommand()
        Dim adp As New OleDbDataAdapter(cmd)
        cmd.Connection = m_con
        cmd.CommandText = "select * from " & Segment & " where msgid = " & MSGID
        Dim dt As New DataTable
        adp.Fill(dt)
        adp.Dispose()
        cmd.Dispose()
        Return dt
    End Function

    ''' <summary>
    ''' Joins ORC, OBR, OBX and OBXCombinedTexts on msgid and pathid for one message, giving one row
    ''' per OBX observation. The rows are ordered by path, specimen and observation.
    ''' </summary>
    Public Shared Function GetPathData(ByVal MSGID As Integer) As DataTable
        Dim cmd As New OleDbCommand()
        Dim adp As New OleDbDataAdapter(cmd)
        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.Connection = m_con
        ' The explicit aliases after the asterisk give PathID, MsgID and SpmID single, unambiguous
        ' names even though several joined tables share those columns.
        cmd.CommandText = "select *, ORC.PathID as PathID, ORC.MsgID as MsgID, OBX.SpmID as SpmID from ORC, OBR, OBX, OBXCombinedTexts where ORC.msgid = OBR.msgid and ORC.pathid = OBR.pathid and OBR.pathid = OBXCombinedTexts.PathID and OBR.pathid = OBX.pathid and ORC.msgid = " & MSGID & " order by orc.msgid, obx.pathid, OBXCombinedTexts.spmid, obx.obxid"
        Dim dt As New DataTable
        Try

            ' The adapter and command are disposed only on success; on failure the exception is
            ' rethrown before reaching them.
            adp.Fill(dt)
            adp.Dispose()
            cmd.Dispose()
        Catch ex As Exception
            MsgBox("GetPathdata" & vbCrLf & ex.Message)
            Throw (ex)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' For any Type other than ReportType.Path, the pathid argument is used as a msgid and spmid is
    ''' ignored. Only a NULL column value becomes an empty string; if no row matches, ExecuteScalar
    ''' returns Nothing and that is what is returned.
    ''' </summary>
    Public Shared Function GetSiteIndexedText(ByVal pathid As Integer, ByVal spmid As Integer, Optional ByVal Type As Integer = ReportType.Path) As String
        Dim cmd As New OleDbCommand()

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        If Type = ReportType.Path Then
            cmd.CommandText = "select SITEINDEXEDTEXT from obxcombinedtexts where  pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "select SITEINDEXEDTEXT from parsedpipedpathreport where  msgid = " & pathid
        End If

        cmd.Connection = m_con
        Dim s = cmd.ExecuteScalar
        If IsDBNull(s) Then s = ""
        Return s
    End Function
    ''' <summary>
    ''' Follows the same pattern as GetSiteIndexedText: the pathid argument doubles as the msgid for
    ''' piped reports, and a NULL value becomes an empty string.
    ''' </summary>
    Public Shared Function GetNegatedHistologies(ByVal pathid As Integer, ByVal spmid As Integer, Optional ByVal Type As Integer = ReportType.Path) As String
        Dim cmd As New OleDbCommand()

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        If Type = ReportType.Path Then
            cmd.CommandText = "select NEGATEDHISTOLOGIES from obxcombinedtexts where  pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "select NEGATEDHISTOLOGIES from parsedpipedpathreport where  msgid = " & pathid
        End If

        cmd.Connection = m_con
        Dim s = cmd.ExecuteScalar
        If IsDBNull(s) Then s = ""
        Return s
    End Function
    ''' <summary>
    ''' Follows the same pattern as GetSiteIndexedText, reading the NEGATEDSITES column.
    ''' </summary>
    Public Shared Function GetNegatedSites(ByVal pathid As Integer, ByVal spmid As Integer, Optional ByVal Type As Integer = ReportType.Path) As String
        Dim cmd As New OleDbCommand()

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        If Type = ReportType.Path Then
            cmd.CommandText = "select NEGATEDSITES from obxcombinedtexts where  pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "select NEGATEDSITES from parsedpipedpathreport where  msgid = " & pathid
        End If

        cmd.Connection = m_con
        Dim s = cmd.ExecuteScalar
        If IsDBNull(s) Then s = ""
        Return s
    End Function
    ''' <summary>
    ''' Unlike the other getters, this one takes msgid as its own argument. It also filters
    ''' obxcombinedtexts by msgid in addition to pathid and spmid.
    ''' </summary>
    Public Shared Function GetNegatedFilters(ByVal msgid As Integer, ByVal pathid As Integer, ByVal spmid As Integer, Optional ByVal Type As Integer = ReportType.Path) As String
        Dim cmd As New OleDbCommand()
        If Type = ReportType.Path Then
            cmd.CommandText = "select NEGATEDFILTERS from obxcombinedtexts where msgid = " & msgid & " and pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "select NEGATEDFILTERS from parsedpipedpathreport where msgid = " & msgid
        End If

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If

        cmd.Connection = m_con
        Dim s = cmd.ExecuteScalar
        If IsDBNull(s) Then s = ""
        Return s
    End Function
    ''' <summary>
    ''' Follows the same pattern as GetSiteIndexedText, reading HISTOLOGYINDEXEDTEXT.
    ''' </summary>
    Public Shared Function GetHistologyIndexedText(ByVal pathid As Integer, ByVal spmid As Integer, Optional ByVal Type As Integer = ReportType.Path) As String
        Dim cmd As New OleDbCommand()
        If Type = ReportType.Path Then
            cmd.CommandText = "select HISTOLOGYINDEXEDTEXT from obxcombinedtexts where  pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "select HISTOLOGYINDEXEDTEXT from parsedpipedpathreport where  msgid = " & pathid
        End If

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.Connection = m_con
        Dim s = cmd.ExecuteScalar
        If IsDBNull(s) Then s = ""
        Return s
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetSiteIndexedText, reading FILTERINDEXEDTEXT.
    ''' </summary>
    Public Shared Function GetFilterIndexedText(ByVal pathid As Integer, ByVal spmid As Integer, Optional ByVal Type As Integer = ReportType.Path) As String
        Dim cmd As New OleDbCommand()
        If Type = ReportType.Path Then
            cmd.CommandText = "select FILTERINDEXEDTEXT from obxcombinedtexts where  pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "select FILTERINDEXEDTEXT from parsedpipedpathreport where  msgid = " & pathid
        End If

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.Connection = m_con
        Dim s = cmd.ExecuteScalar
        If IsDBNull(s) Then s = ""
        Return s
    End Function


    ''' <summary>
    ''' A ReportType of 1 updates obxcombinedtexts for the specimen; any other value updates
    ''' parsedpipedpathreport, using pathid as the msgid. Returns True or throws.
    ''' </summary>
    Public Shared Function SaveHistologyIndexedText(ByVal pathid As Integer, ByVal spmid As Integer, ByVal IndexedText As String, ByVal NegatedTerms As String, Optional ByVal ReportType As Integer = 1) As Boolean
        Dim cmd As New OleDbCommand()
        If ReportType = 1 Then
            ' Each single quote is doubled so the text stays inside its SQL string literal; for
            ' example O'Brien is written as O''Brien.
            cmd.CommandText = "update obxcombinedtexts set histologyindexedtext = '" & Replace(IndexedText, "'", "''") & "', negatedhistologies = '" & Replace(NegatedTerms, "'", "''") & "' where pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "update parsedpipedpathreport set histologyindexedtext = '" & Replace(IndexedText, "'", "''") & "', negatedhistologies = '" & Replace(NegatedTerms, "'", "''") & "' where msgid = " & pathid
        End If


        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.Connection = m_con
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("SaveHistologyIndexedText" & vbCrLf & ex.Message)
            Throw (ex)
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Same as SaveHistologyIndexedText but for the site columns, with the table chosen by
    ''' comparing Type to ReportType.Path.
    ''' </summary>
    Public Shared Function SaveSiteIndexedText(ByVal pathid As Integer, ByVal spmid As Integer, ByVal IndexedText As String, ByVal NegatedTerms As String, Optional ByVal Type As Integer = ReportType.Path) As Boolean
        Dim cmd As New OleDbCommand()
        If Type = ReportType.Path Then
            cmd.CommandText = "update obxcombinedtexts set siteindexedtext = '" & Replace(IndexedText, "'", "''") & "', negatedsites = '" & Replace(NegatedTerms, "'", "''") & "' where pathid = " & pathid & " and spmid = " & spmid
        Else
            cmd.CommandText = "update parsedpipedpathreport set siteindexedtext = '" & Replace(IndexedText, "'", "''") & "', negatedsites = '" & Replace(NegatedTerms, "'", "''") & "' where msgid = " & pathid
        End If

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.Connection = m_con
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("SaveSiteIndexedText" & vbCrLf & ex.Message)
            Throw (ex)
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Unlike the other setters, this one binds values as parameters, so quotes need no doubling
    ''' and Nothing is stored as an empty string.
    ''' </summary>
    Public Shared Function SaveFilterIndexedText(ByVal pathid As Integer, ByVal spmid As Integer, ByVal IndexedText As String, ByVal NegatedTerms As String, Optional ByVal Type As Integer = ReportType.Path) As Boolean
        Dim cmd As New OleDbCommand()
        If Type = ReportType.Path Then
            ' The parameters must be added in the same order as the ? placeholders, because OLE DB
            ' matches them by position, not by name.
            cmd.CommandText = "update obxcombinedtexts set filterindexedtext = ? , negatedfilters = ? where pathid = ? and spmid = ?"
            cmd.Parameters.AddWithValue("@filterindexedtext", If(IndexedText, ""))
            cmd.Parameters.AddWithValue("@negatedfilters", If(NegatedTerms, ""))
            cmd.Parameters.AddWithValue("@pathid", pathid)
            cmd.Parameters.AddWithValue("@spmid", spmid)
        Else
            cmd.CommandText = "update parsedpipedpathreport set filterindexedtext = ? , negatedfilters = ? where msgid = ?"
            cmd.Parameters.AddWithValue("@filterindexedtext", If(IndexedText, ""))
            cmd.Parameters.AddWithValue("@negatedfilters", If(NegatedTerms, ""))
            cmd.Parameters.AddWithValue("@msgid", pathid)
        End If


        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        Try
            cmd.Connection = m_con
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("SaveFilterIndexedText" & vbCrLf & ex.Message)
            Throw (ex)
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Returns every column of the PARSEDPIPEDPATHREPORT rows for one message.
    ''' </summary>
    Public Shared Function GetPipedPathData(ByVal MSGID As Integer) As DataTable
        Dim cmd As New OleDbCommand()
        Dim adp As New OleDbDataAdapter(cmd)
        cmd.Connection = m_con
        cmd.CommandText = "select * from PARSEDPIPEDPATHREPORT where msgid = " & MSGID
        Dim dt As New DataTable
        adp.Fill(dt)
        adp.Dispose()
        cmd.Dispose()
        Return dt
    End Function
    ''' <summary>
    ''' Every join here is an inner join across MSH, PID, ORC, OBR, PV1 and OBXCombinedTexts. A
    ''' message missing any one of these segments returns no rows.
    ''' </summary>
    Public Shared Function GetCompletePathData(ByVal MSGID As Integer) As DataTable
        Dim cmd As New OleDbCommand()
        Dim adp As New OleDbDataAdapter(cmd)
        cmd.Connection = m_con
        cmd.CommandText = "select * from msh, pid, orc, obr, pv1, obxcombinedtexts where msh.msgid = pid.msgid and pid.msgid = obr.msgid and obr.pathid = orc.pathid and pv1.msgid = msh.msgid and msh.msgid = obxcombinedtexts.msgid and msh.msgid = " & MSGID
        Dim dt As New DataTable
        adp.Fill(dt)
        cmd.Dispose()
        adp.Dispose()
        Return dt
    End Function
    ''' <summary>
    ''' Fetches the abstract text and comment stored under one absrefid.
    ''' </summary>
    Public Shared Function GetAbstract(ByVal AbsrefID As Integer) As DataTable
        ' The square brackets quote the column name comment so the provider reads it as an
        ' identifier.
        Dim cmd As New OleDbCommand("select abstract, [comment] from abstract where absrefid = " & AbsrefID)
        Dim dt As New DataTable
        Dim adp As New OleDbDataAdapter(cmd)

        If Not m_oTran Is Nothing Then
            cmd.Transaction = m_oTran
        End If
        cmd.Connection = m_con
        adp.Fill(dt)
        cmd.Dispose()
        adp.Dispose()
        Return dt
    End Function
End Class
