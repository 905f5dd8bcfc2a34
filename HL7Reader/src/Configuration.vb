''' <summary>
''' Shows and saves the options in myconfig.cfg, in the three groups that functions 14-16 name;
''' each group is enabled for a user who holds its function. Saved options take effect when the
''' program next starts. OpenDBConnection shows it when no one is logged on yet, and then only the
''' database group is enabled.
''' </summary>
Public Class Configuration
    ''' <summary>
    ''' Load and SaveSettings share this one Encryptor, so the connection strings are decrypted with
    ''' the same key strings they were encrypted with.
    ''' </summary>
    Private crypt As New Encryptor

    Private Sub Configuration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When no one is logged on, only the filtering and miscellaneous groups are switched off;
        ' the database group keeps the state the designer gave it.
        If g_loggedon Then
            grpDatabase.Enabled = DataService.isauthorized(g_UserID, globals.Functions.DatabaseAndPHINMSSettings)
            grpFiltering.Enabled = DataService.isauthorized(g_UserID, globals.Functions.ReportFilteringAutocodingSettings)
            grpMisc.Enabled = DataService.isauthorized(g_UserID, globals.Functions.MiscellaneousSettings)
        Else
            grpFiltering.Enabled = False
            grpMisc.Enabled = False
        End If

        ' The stored type is upper-cased before it is matched against the list's items.
        cboDBType.SelectedItem = UCase(GetOption("dbtype"))
        ' Only the exact text "yes" counts as encrypted; an absent or other value makes the
        ' connection strings read as plain text.
        chkEncrypt.Checked = GetOption("encrypt") = "yes"
        If chkEncrypt.Checked Then
            txtDBConnection.Text = crypt.Decrypt(GetOption("dbconnectionstring"), "<DB_CONNECTION_KEY>")
            txtQueueConnection.Text = crypt.Decrypt(GetOption("queueconnectionstring"), "<QUEUE_CONNECTION_KEY>")
        Else
            txtDBConnection.Text = GetOption("dbconnectionstring")
            txtQueueConnection.Text = GetOption("queueconnectionstring")
        End If
        txtQueueName.Text = GetOption("queuename")
        txtServiceCode.Text = GetOption("servicecode")
        ' SaveSettings writes this option as Boolean.ToString ("True"/"False"), so it is read
        ' through IsTrue, not compared with "yes".
        chkReadFromQ.Checked = IsTrue("readfilefromq")
        txtArchiveFolder.Text = GetOption("archivefolder")
        txtReceiveFolder.Text = GetOption("filereceivefolderpath")

        cboSearchTerms.SelectedItem = GetOption("searchterms")
        chkAutocode.Checked = GetOption("Autocode") = "yes"
        txtAutocodeTexts.Text = GetOption("texts_for_autocode")
        txtSectionsToSearch.Text = GetOption("text_sections_to_search")
        txtPreneg.Text = GetOption("Prenegcount")
        txtPostneg.Text = GetOption("Postnegcount")
        chkIgnorePunctuation.Checked = GetOption("IgnorePunctuationForSearch") = "yes"
        ' Unlike the other yes/no options, this box is ticked unless the value is exactly "no", so
        ' an absent option shows it ticked.
        chkSkinNonreportable.Checked = GetOption("SkinNonreportable") <> "no"

        ' Stored as "1"/"0" rather than yes/no; anything but "1" leaves it unticked.
        chkBatchAssign.Checked = GetOption("batchassignoption") = "1"
        chkAbstractUpdate.Checked = IsTrue("AbstractUpdateOption")
        chkNotify.Checked = IsTrue("Notify")
        txtAdminEmail.Text = GetOption("adminemail")
        txtSmtpServer.Text = GetOption("smtpserver")
        txtSystemEmail.Text = GetOption("systememail")
    End Sub

    ' Boolean text as the program reads it; an absent option is False.
    Private Function IsTrue(ByVal Name As String) As Boolean
        ' The empty check short-circuits, so CBool never sees "" and an absent option gives False.
        ' CBool reads "True"/"False" in any case and numeric text as nonzero-is-true.
        Return GetOption(Name) <> "" AndAlso CBool(GetOption(Name))
    End Function

    ''' <summary>
    ''' One handler serves both test buttons: the sender picks which connection string is tried, and
    ''' both use the database type chosen in the combo.
    ''' </summary>
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestDB.Click, btnTestQueue.Click
        Dim cns As String = txtDBConnection.Text
        If sender Is btnTestQueue Then cns = txtQueueConnection.Text
        Try
            ' CheckDBConnection shows the error itself when the connection does not open.
            If CheckDBConnection(cboDBType.Text, cns) Then
                MsgBox("The connection was opened successfully.", MsgBoxStyle.Information, "eMaRC Plus")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "eMaRC Plus")
        End Try
    End Sub

    ''' <summary>Writes the options shown to myconfig.cfg, the connection strings encrypted when asked.</summary>
    Friend Sub SaveSettings()
        ' Every key written here is one Load reads, and each option keeps the text form Load
        ' expects: yes/no, 1/0 or True/False.
        Dim o As New Dictionary(Of String, String)
        o("dbtype") = cboDBType.Text
        If chkEncrypt.Checked Then
            o("encrypt") = "yes"
            ' Encrypted with the same key strings Load decrypts with, so the saved value reads
            ' back in Load.
            o("dbconnectionstring") = crypt.Encrypt(txtDBConnection.Text, "<DB_CONNECTION_KEY>")
            o("queueconnectionstring") = crypt.Encrypt(txtQueueConnection.Text, "<QUEUE_CONNECTION_KEY>")
        Else
            o("encrypt") = "no"
            o("dbconnectionstring") = txtDBConnection.Text
            o("queueconnectionstring") = txtQueueConnection.Text
        End If
        o("queuename") = txtQueueName.Text
        o("servicecode") = txtServiceCode.Text
        o("readfilefromq") = chkReadFromQ.Checked.ToString
        o("archivefolder") = txtArchiveFolder.Text
        o("filereceivefolderpath") = txtReceiveFolder.Text

        o("searchterms") = cboSearchTerms.Text
        o("Autocode") = IIf(chkAutocode.Checked, "yes", "no")
        o("texts_for_autocode") = txtAutocodeTexts.Text
        o("text_sections_to_search") = txtSectionsToSearch.Text
        o("Prenegcount") = txtPreneg.Text
        o("Postnegcount") = txtPostneg.Text
        o("IgnorePunctuationForSearch") = IIf(chkIgnorePunctuation.Checked, "yes", "no")
        o("SkinNonreportable") = IIf(chkSkinNonreportable.Checked, "yes", "no")

        o("batchassignoption") = IIf(chkBatchAssign.Checked, "1", "0")
        o("AbstractUpdateOption") = chkAbstractUpdate.Checked.ToString
        o("Notify") = chkNotify.Checked.ToString
        o("adminemail") = txtAdminEmail.Text
        o("smtpserver") = txtSmtpServer.Text
        o("systememail") = txtSystemEmail.Text
        ' Options are written only here, after the whole dictionary is built.
        configoption.SaveOptions(o)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveSettings()
        MsgBox("The settings are saved. They take effect when eMaRC Plus is next started.", MsgBoxStyle.Information, "eMaRC Plus")
        Me.Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
