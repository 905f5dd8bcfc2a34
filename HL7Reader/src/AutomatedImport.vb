' Polls a PHINMS receive queue on a timer and passes one pending message at a time to
' Process.Import. On each tick, Import either pulls the payload content through
' globals.DataService when the "readfilefromq" option is set, or queries the queue table over OLE
' DB and copies the named file out of the receive folder. Both routes write the payload into the
' archive folder, point m_strFile at that archive copy, import it through StartProcess, and record
' the result as the queue row's application status. Errors stop the timer, so polling halts until
' something enables it again.
Imports System.Data.SqlClient
Public Class AutomatedImport
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Path handed to Process.Import by StartProcess, so the readers must set it to the archived
    ''' copy before calling StartProcess.
    ''' </summary>
    Private m_strFile As String

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub AutomatedImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer1.Enabled = True
    End Sub
    Private Function StartProcess(ByVal blnPoll As Boolean) As Boolean
        Return Process.Import(m_strFile, blnPoll)
    End Function

    Public Function Import(ByVal blnPoll As Boolean) As Boolean
        Try
            ' The timer is off while an import runs, so a later tick, which message boxes can let
            ' through, cannot start a second import over the same state.
            Me.Timer1.Enabled = False
            If configoption.GetOption("readfilefromq") Then
                ReadBLOB(blnPoll)
                Me.Timer1.Enabled = True
            Else
                ReadFile(blnPoll)
                ' ReadFile closes the form on failure, so the timer is restarted only while the
                ' form still exists.
                If Not Me.IsDisposed Then Me.Timer1.Enabled = True
            End If
        Catch ex As Exception
            Me.Timer1.Enabled = False
            MsgBox(ex.Message, MsgBoxStyle.Critical, "eMaRC Plus")
        End Try
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Import(True)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Timer1.Enabled = False
        Me.Dispose()
    End Sub
    Private Sub ReadBLOB(ByVal blnPoll As Boolean)
        Dim lngRecordID As Long
        Dim sblob As String = ""
        Try
            Dim sblobatt As String = globals.DataService.GetFileContentFromPHINMSQueue(configoption.GetOption("queuename"), configoption.GetOption("servicecode"), Me.m_strFile, lngRecordID)
            ' Empty content means nothing was returned, so nothing is archived or imported and
            ' Import simply resumes polling.
            If sblobatt = "" Then Exit Sub

            'Store the file in the archive folder
            Me.m_strFile = PathInFolder(configoption.GetOption("archivefolder"), m_strFile)
            ' A failed archive write is recorded on the queue row and then rethrown, which makes
            ' Import stop the timer.
            Try
                Using s As New IO.StreamWriter(Me.m_strFile)
                    s.Write(sblobatt)
                End Using
            Catch ioexcep As Exception
                globals.DataService.SetPHINMSApplicationStatus(lngRecordID, configoption.GetOption("queuename"), Now() & "| Error archiving to: " & Me.m_strFile)
                Throw New Exception("Error in ReadBlob:" & ioexcep.Message)
            End Try
            ' The status is set before importing, so the row records the archive path even if the
            ' import then fails.
            globals.DataService.SetPHINMSApplicationStatus(lngRecordID, configoption.GetOption("queuename"), Now() & "| Archived to: " & Me.m_strFile)

            'Process the file that was just created.
            If StartProcess(blnPoll) = False Then
                globals.DataService.SetPHINMSApplicationStatus(lngRecordID, configoption.GetOption("queuename"), Now() & "| Error importing file to eMaRC Plus: " & Me.m_strFile)
            Else
                globals.DataService.SetPHINMSApplicationStatus(lngRecordID, configoption.GetOption("queuename"), Now() & "| Imported: " & Me.m_strFile)
            End If
        Catch ex As Exception
            Throw New Exception("Error in ReadBlob:" & ex.Message)
        End Try
    End Sub

    Private Function ReadFile(ByVal blnPoll As Boolean) As Boolean
        Dim Conn As New OleDb.OleDbConnection
        Dim Comm As New OleDb.OleDbCommand
        Dim Myreader As OleDb.OleDbDataReader
        Dim EncryptorSimul As New Encryptor
        Dim lngRecordID As Long

        Try
            ' An empty servicecode drops the service filter, so rows for every service qualify.
            If Not configoption.GetOption("servicecode") = "" Then
                ' The queue name is spliced in as a table name, while the service code goes in as
                ' a positional OLE DB "?" parameter.
                Comm.CommandText = "select recordid, payloadname from " & configoption.GetOption("queuename") & " where applicationstatus is null and service = ?"
                Comm.Parameters.AddWithValue("?", configoption.GetOption("servicecode"))
            Else
                Comm.CommandText = "select recordid, payloadname from " & configoption.GetOption("queuename") & " where applicationstatus is null"
            End If
            If configoption.GetOption("Encrypt") = "no" Then
                Conn.ConnectionString = configoption.GetOption("queueconnectionstring")
            Else
                Conn.ConnectionString = EncryptorSimul.Decrypt(configoption.GetOption("queueconnectionstring"), "*PhinMS*")
            End If
            Comm.Connection = Conn
            Conn.Open()
            Myreader = Comm.ExecuteReader
            ' Only the first matching row is handled per tick; later rows wait for following
            ' ticks.
            If Myreader.Read Then
                lngRecordID = CType(Myreader("recordid"), Long)
                Dim strArchiveFile As String = PathInFolder(configoption.GetOption("archivefolder"), CStr(Myreader("payloadname")))
                Me.m_strFile = PathInFolder(configoption.GetOption("filereceivefolderpath"), CStr(Myreader("payloadname")))

                ' The file is copied, not moved, so the receive folder keeps its copy and the
                ' import reads the archive copy.
                FileCopy(Me.m_strFile, strArchiveFile)
                Me.m_strFile = strArchiveFile
                ' A missing archive copy is recorded but does not stop the import attempt below.
                If Not IO.File.Exists(Me.m_strFile) Then
                    MsgBox(Me.m_strFile & " could not be created.", MsgBoxStyle.Critical, "eMaRC Plus")
                    globals.DataService.SetPHINMSApplicationStatus(lngRecordID, configoption.GetOption("queuename"), Now() & "| Error archiving to: " & Me.m_strFile)
                End If

                If StartProcess(blnPoll) = False Then
                    MsgBox("Error processing " & Myreader("payloadname"), MsgBoxStyle.Critical, "eMaRC Plus")
                    globals.DataService.SetPHINMSApplicationStatus(lngRecordID, configoption.GetOption("queuename"), Now() & "| Error importing file to eMaRC Plus: " & Me.m_strFile)
                    ' The row gets an error status, so the same item is not selected again on a
                    ' later poll.
                    Return False
                Else
                    'Set the Phinms application status to Processed.
                    Conn.Close()
                    ' Closing the connection also ends the open data reader, which has to happen
                    ' before the same connection can run the update.
                    Conn.Open()
                    ' Setting a status takes the row out of the "applicationstatus is null"
                    ' selection, so it is not imported again.
                    Comm.CommandText = "update " & configoption.GetOption("queuename") & " set applicationstatus = 'processed' where recordid = ?"
                    Comm.Parameters.Clear()
                    Comm.Parameters.AddWithValue("?", lngRecordID)
                    Comm.ExecuteNonQuery()
                    Conn.Close()
                End If
            End If
            ' True is also returned when no pending row was found.
            Return True
        Catch ex As Exception
            ' If the failure came before a row was read, lngRecordID is still 0 and m_strFile
            ' holds whatever the previous run left there.
            globals.DataService.SetPHINMSApplicationStatus(lngRecordID, configoption.GetOption("queuename"), Now() & "| Error reading/archiving to: " & Me.m_strFile)
            Timer1.Enabled = False
            MsgBox(ex.Message, MsgBoxStyle.Critical, "eMaRC Plus")
            Me.Close()
        Finally
            ' Runs on every exit, including the early Return False, while the connection may still
            ' be open from the select.
            Conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Rejects names that resolve outside strFolder: with folder "C:\arch", the name "..\x"
    ''' resolves to "C:\x", which lacks the prefix "C:\arch\", so it throws. "a.hl7" passes and
    ''' comes back as "C:\arch\a.hl7". The trailing "\" keeps a sibling folder such as "C:\arch2"
    ''' from matching, and the caller gets the combined path rather than the normalised one.
    ''' </summary>
    Private Function PathInFolder(ByVal strFolder As String, ByVal strName As String) As String
        Dim strPath As String = strFolder & "\" & strName
        Dim strBase As String = IO.Path.GetFullPath(strFolder & "\")
        Dim strFull As String = IO.Path.GetFullPath(strPath)
        If Not strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New Exception("Invalid payload file name: " & strName)
        End If
        Return strPath
    End Function

    ''' <summary>
    ''' Lets a user pick a local file and place its content in the configured queue under
    ''' servicecode, feeding the ReadBLOB route.
    ''' </summary>
    Public Sub WriteToPHINMSQueueForTesting()
        Dim ofd As New OpenFileDialog()
        If ofd.ShowDialog() = DialogResult.OK Then
            globals.DataService.WriteContentToPHINMSQueue(configoption.GetOption("queuename"), configoption.GetOption("servicecode"), ofd.FileName)
        End If
    End Sub
#End Region

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
