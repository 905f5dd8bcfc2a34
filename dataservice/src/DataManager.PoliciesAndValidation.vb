' Reads and writes the settings tables for password rules, data item validation and exception
' handling, and purges HL7 messages whose reportability status is automatic or manual
' nonreportable. Every method builds its own OleDb command on the shared connection m_con. The
' methods that execute commands directly need that connection open before they are called.
' SaveValidationRules replaces the whole validationrules table inside one transaction, and
' GetValidationRules returns that table as a DataTable. DeleteNonreportables counts the matching
' messages, then deletes their segment rows before the hl7messages rows those deletes look up.
Imports dataservice.DataManager
Imports Entities

Partial Public Class DataManager

    Public Delegate Sub ExportedEventHandler(ByVal Total As Integer, ByVal counter As Integer)

    ''' <summary>
    ''' Only the first row of passwordpolicy is used, so the table acts as a single settings record;
    ''' when it is empty the returned policy keeps the PasswordPolicy defaults. Null columns map to
    ''' False, 0 or "", and the ValidationExpression column fills ValidationRegularExpression.
    ''' </summary>
    Public Function GetPasswordPolicy() As PasswordPolicy
        Dim ppolicy As New PasswordPolicy
        Dim cmd As New OleDb.OleDbCommand
        cmd.Connection = m_con
        cmd.CommandText = "select * from passwordpolicy"
        Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader

        If dr.Read Then
            ppolicy.ForceChangePasswordAfterFirstLogin = IIf(IsDBNull(dr.Item("ForceChangePasswordAfterFirstLogin")), False, dr.Item("ForceChangePasswordAfterFirstLogin"))
            ppolicy.PasswordChangeDays = IIf(IsDBNull(dr.Item("PasswordChangeDays")), 0, dr.Item("PasswordChangeDays"))
            ppolicy.PasswordHistory = IIf(IsDBNull(dr.Item("PasswordHistory")), 0, dr.Item("PasswordHistory"))
            ppolicy.StrongPassword = IIf(IsDBNull(dr.Item("StrongPassword")), False, dr.Item("StrongPassword"))
            ppolicy.ValidationRegularExpression = IIf(IsDBNull(dr.Item("ValidationExpression")), "", dr.Item("ValidationExpression"))
            ppolicy.ValidationDescription = IIf(IsDBNull(dr.Item("ValidationDescription")), "", dr.Item("ValidationDescription"))
        End If
        ' The reader is closed before returning because an OleDb connection with an open reader
        ' cannot run another command for the next caller.
        dr.Close()

        Return ppolicy
    End Function

    ''' <summary>
    ''' The input table must have dataitem, validationfunction, Parameter and usage columns. Rows
    ''' whose dataitem is null are skipped, and the other values are turned into strings by the ""
    ''' &amp; prefix.
    ''' </summary>
    Public Function SaveValidationRules(ByVal dt As DataTable)
        Dim cmd As New OleDb.OleDbCommand
        cmd.Connection = m_con

        ' Every existing rule is deleted first, in one transaction with the inserts, so if an
        ' insert fails, every change is rolled back and the saved rules stay as they were.
        Dim oTran As OleDb.OleDbTransaction = m_con.BeginTransaction()
        cmd.Transaction = oTran
        Try
            cmd.CommandText = "delete from validationrules"
            cmd.ExecuteNonQuery()

            For Each dr As DataRow In dt.Rows
                If Not IsDBNull(dr.Item("dataitem")) Then
                    ' OleDb binds ? placeholders by position and ignores the @ names, so the
                    ' AddWithValue calls must stay in the order of the column list.
                    cmd.CommandText = "insert into validationrules (dataitem, validationfunction, functionparameter, itemusage) " & _
                        "values (?, ?, ?, ?)"
                    ' The one command is reused for every row, so the previous row's parameters
                    ' must be cleared or the next insert would carry extra values.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@dataitem", "" & dr("dataitem"))
                    cmd.Parameters.AddWithValue("@validationfunction", "" & dr("validationfunction"))
                    cmd.Parameters.AddWithValue("@functionparameter", "" & dr("Parameter"))
                    cmd.Parameters.AddWithValue("@itemusage", "" & IIf(IsDBNull(dr("usage")), "", dr("Usage")))
                    cmd.ExecuteNonQuery()
                End If
            Next
            oTran.Commit()
        Catch
            oTran.Rollback()
            ' The bare Throw re-raises the original exception after the rollback, so callers still
            ' see why the save failed.
            Throw
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The rows keep the table's own column names, and the adapter's Fill runs the select on m_con.
    ''' </summary>
    Public Function GetValidationRules() As DataTable
        Dim cmd As New OleDb.OleDbCommand
        Dim da As New OleDb.OleDbDataAdapter
        Dim dt As New DataTable

        cmd.Connection = m_con
        da.SelectCommand = cmd

        cmd.CommandText = "select * from validationrules"
        da.Fill(dt)

        Return dt
    End Function
    Public Sub WriteExceptionHandler(ByVal InvalidStructure As Integer, ByVal MissingRequiredItem As Integer, _
      ByVal InvalidLength As Integer, ByVal ItemValidation As Integer, ByVal DisplayMessage As Integer)
        Dim cmd As New OleDb.OleDbCommand
        cmd.Connection = m_con
        ' The update has no WHERE clause, so it sets every row of exceptionhandler and treats the
        ' table as one settings record. Each argument lands in a differently named column, for
        ' example InvalidStructure in invalidsegment and InvalidLength in invaliddatalength.
        cmd.CommandText = "update exceptionhandler set invalidsegment = " & InvalidStructure & ", " & _
            "missingrequireddataitems = " & MissingRequiredItem & ", invaliddatalength = " & InvalidLength & ", " & _
            "dataitemvalidation = " & ItemValidation & ", displaymessage = " & DisplayMessage
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    Public Function ReadExceptionHandler() As ExceptionHandler
        Dim cmd As New OleDb.OleDbCommand
        Dim da As New OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim ehandler As New ExceptionHandler

        cmd.Connection = m_con
        da.SelectCommand = cmd

        cmd.CommandText = "select * from exceptionhandler"
        da.Fill(dt)

        ' Only the first row is read, and an empty exceptionhandler table makes Rows(0) throw.
        ehandler.InvalidDataLengthError = dt.Rows(0)("InvalidDataLength")
        ehandler.InvalidSegmentError = dt.Rows(0)("InvalidSegment")
        ehandler.MissingRequiredDataItem = dt.Rows(0)("MissingRequiredDataItems")
        ehandler.DataItemValidationError = dt.Rows(0)("DataItemValidation")
        ehandler.ShowMessage = dt.Rows(0)("DisplayMessage")

        Return ehandler
    End Function

    Public Function DeleteNonreportables() As Integer
        Dim cmd As New OleDb.OleDbCommand
        cmd.Connection = m_con

        ' VB concatenates an enum member as its number, so the filter reads "reportabilitystatus =
        ' 3 or reportabilitystatus = 5". The count is taken before anything is deleted, so the
        ' returned total is the number of messages that matched.
        cmd.CommandText = "select count(*) from hl7messages where reportabilitystatus = " & ReportabilityStatus.Nonreportable & " or reportabilitystatus = " & ReportabilityStatus.ManualNonreportable

        Try
            Dim total As Integer = cmd.ExecuteScalar

            ' Every child delete finds its rows through a subquery on hl7messages. The child
            ' tables therefore have to be cleared while those message rows still exist.
            cmd.CommandText = "delete from PID where msgid in (select msgid from hl7messages where reportabilitystatus = " & ReportabilityStatus.Nonreportable & " or reportabilitystatus = " & ReportabilityStatus.ManualNonreportable & ")"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "delete from ORC where msgid in (select msgid from hl7messages where reportabilitystatus = " & ReportabilityStatus.Nonreportable & " or reportabilitystatus = " & ReportabilityStatus.ManualNonreportable & ")"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "delete from MSH where msgid in (select msgid from hl7messages where reportabilitystatus = " & ReportabilityStatus.Nonreportable & " or reportabilitystatus = " & ReportabilityStatus.ManualNonreportable & ")"
            cmd.ExecuteNonQuery()

            ' OBX rows are found through their OBR rows, so they go before OBR. Jet needs DELETE
            ' table.* with a join, while SQL Server needs DELETE FROM table FROM join.
            If m_con.ConnectionString.IndexOf("Jet") > 0 Then
                cmd.CommandText = "delete obx.* from OBX inner join obr on obx.pathid = obr.pathid where obr.msgid in (select msgid from hl7messages where reportabilitystatus =" & ReportabilityStatus.Nonreportable & " or reportabilitystatus =" & ReportabilityStatus.ManualNonreportable & ")"
            Else 'sql server
                cmd.CommandText = "delete from obx from OBR inner join obx on obx.pathid = obr.pathid where obr.msgid in (select msgid from hl7messages where reportabilitystatus =" & ReportabilityStatus.Nonreportable & " or reportabilitystatus =" & ReportabilityStatus.ManualNonreportable & ")"
            End If
            cmd.ExecuteNonQuery()

            cmd.CommandText = "delete from OBR where msgid in (select msgid from hl7messages where reportabilitystatus = " & ReportabilityStatus.Nonreportable & " or reportabilitystatus = " & ReportabilityStatus.ManualNonreportable & ")"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "delete from OBXCOMBINEDTEXTS where msgid in (select msgid from hl7messages where reportabilitystatus = " & ReportabilityStatus.Nonreportable & " or reportabilitystatus = " & ReportabilityStatus.ManualNonreportable & ")"
            cmd.ExecuteNonQuery()

            ' The message rows go last. Removing them earlier would empty the subqueries above and
            ' leave the child rows behind.
            cmd.CommandText = "delete from hl7messages where reportabilitystatus = " & ReportabilityStatus.Nonreportable & " or reportabilitystatus = " & ReportabilityStatus.ManualNonreportable
            cmd.ExecuteNonQuery()

            Return total
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try

    End Function
End Class
