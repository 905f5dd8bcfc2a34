<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Configuration
    Inherits System.Windows.Forms.Form
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpDatabase = New System.Windows.Forms.GroupBox()
        Me.lblDBType = New System.Windows.Forms.Label()
        Me.cboDBType = New System.Windows.Forms.ComboBox()
        Me.lblDBConnection = New System.Windows.Forms.Label()
        Me.txtDBConnection = New System.Windows.Forms.TextBox()
        Me.btnTestDB = New System.Windows.Forms.Button()
        Me.lblQueueConnection = New System.Windows.Forms.Label()
        Me.txtQueueConnection = New System.Windows.Forms.TextBox()
        Me.btnTestQueue = New System.Windows.Forms.Button()
        Me.chkEncrypt = New System.Windows.Forms.CheckBox()
        Me.lblQueueName = New System.Windows.Forms.Label()
        Me.txtQueueName = New System.Windows.Forms.TextBox()
        Me.lblServiceCode = New System.Windows.Forms.Label()
        Me.txtServiceCode = New System.Windows.Forms.TextBox()
        Me.chkReadFromQ = New System.Windows.Forms.CheckBox()
        Me.lblArchiveFolder = New System.Windows.Forms.Label()
        Me.txtArchiveFolder = New System.Windows.Forms.TextBox()
        Me.lblReceiveFolder = New System.Windows.Forms.Label()
        Me.txtReceiveFolder = New System.Windows.Forms.TextBox()
        Me.grpFiltering = New System.Windows.Forms.GroupBox()
        Me.lblSearchTerms = New System.Windows.Forms.Label()
        Me.cboSearchTerms = New System.Windows.Forms.ComboBox()
        Me.chkAutocode = New System.Windows.Forms.CheckBox()
        Me.lblAutocodeTexts = New System.Windows.Forms.Label()
        Me.txtAutocodeTexts = New System.Windows.Forms.TextBox()
        Me.lblSectionsToSearch = New System.Windows.Forms.Label()
        Me.txtSectionsToSearch = New System.Windows.Forms.TextBox()
        Me.lblPreneg = New System.Windows.Forms.Label()
        Me.txtPreneg = New System.Windows.Forms.TextBox()
        Me.lblPostneg = New System.Windows.Forms.Label()
        Me.txtPostneg = New System.Windows.Forms.TextBox()
        Me.chkIgnorePunctuation = New System.Windows.Forms.CheckBox()
        Me.chkSkinNonreportable = New System.Windows.Forms.CheckBox()
        Me.grpMisc = New System.Windows.Forms.GroupBox()
        Me.chkBatchAssign = New System.Windows.Forms.CheckBox()
        Me.chkAbstractUpdate = New System.Windows.Forms.CheckBox()
        Me.chkNotify = New System.Windows.Forms.CheckBox()
        Me.lblAdminEmail = New System.Windows.Forms.Label()
        Me.txtAdminEmail = New System.Windows.Forms.TextBox()
        Me.lblSystemEmail = New System.Windows.Forms.Label()
        Me.txtSystemEmail = New System.Windows.Forms.TextBox()
        Me.lblSmtpServer = New System.Windows.Forms.Label()
        Me.txtSmtpServer = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.grpDatabase.SuspendLayout()
        Me.grpFiltering.SuspendLayout()
        Me.grpMisc.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDatabase
        '
        Me.grpDatabase.Controls.Add(Me.lblDBType)
        Me.grpDatabase.Controls.Add(Me.cboDBType)
        Me.grpDatabase.Controls.Add(Me.lblDBConnection)
        Me.grpDatabase.Controls.Add(Me.txtDBConnection)
        Me.grpDatabase.Controls.Add(Me.btnTestDB)
        Me.grpDatabase.Controls.Add(Me.lblQueueConnection)
        Me.grpDatabase.Controls.Add(Me.txtQueueConnection)
        Me.grpDatabase.Controls.Add(Me.btnTestQueue)
        Me.grpDatabase.Controls.Add(Me.chkEncrypt)
        Me.grpDatabase.Controls.Add(Me.lblQueueName)
        Me.grpDatabase.Controls.Add(Me.txtQueueName)
        Me.grpDatabase.Controls.Add(Me.lblServiceCode)
        Me.grpDatabase.Controls.Add(Me.txtServiceCode)
        Me.grpDatabase.Controls.Add(Me.chkReadFromQ)
        Me.grpDatabase.Controls.Add(Me.lblArchiveFolder)
        Me.grpDatabase.Controls.Add(Me.txtArchiveFolder)
        Me.grpDatabase.Controls.Add(Me.lblReceiveFolder)
        Me.grpDatabase.Controls.Add(Me.txtReceiveFolder)
        Me.grpDatabase.Location = New System.Drawing.Point(12, 12)
        Me.grpDatabase.Name = "grpDatabase"
        Me.grpDatabase.Size = New System.Drawing.Size(696, 232)
        Me.grpDatabase.TabIndex = 0
        Me.grpDatabase.Text = "Database and PHINMS Settings"
        '
        'lblDBType
        '
        Me.lblDBType.Location = New System.Drawing.Point(10, 25)
        Me.lblDBType.Name = "lblDBType"
        Me.lblDBType.Size = New System.Drawing.Size(80, 13)
        Me.lblDBType.TabIndex = 0
        Me.lblDBType.Text = "Database type"
        Me.lblDBType.AutoSize = True
        '
        'cboDBType
        '
        Me.cboDBType.Location = New System.Drawing.Point(160, 22)
        Me.cboDBType.Name = "cboDBType"
        Me.cboDBType.Size = New System.Drawing.Size(150, 21)
        Me.cboDBType.TabIndex = 1
        Me.cboDBType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDBType.Items.AddRange(New Object() {"MSACCESS", "MSSQLSERVER", "SYBASEANYWHERE", "ORACLE"})
        '
        'lblDBConnection
        '
        Me.lblDBConnection.Location = New System.Drawing.Point(10, 52)
        Me.lblDBConnection.Name = "lblDBConnection"
        Me.lblDBConnection.Size = New System.Drawing.Size(140, 13)
        Me.lblDBConnection.TabIndex = 2
        Me.lblDBConnection.Text = "Database connection string"
        Me.lblDBConnection.AutoSize = True
        '
        'txtDBConnection
        '
        Me.txtDBConnection.Location = New System.Drawing.Point(160, 49)
        Me.txtDBConnection.Name = "txtDBConnection"
        Me.txtDBConnection.Size = New System.Drawing.Size(440, 20)
        Me.txtDBConnection.TabIndex = 3
        '
        'btnTestDB
        '
        Me.btnTestDB.Location = New System.Drawing.Point(610, 47)
        Me.btnTestDB.Name = "btnTestDB"
        Me.btnTestDB.Size = New System.Drawing.Size(75, 23)
        Me.btnTestDB.TabIndex = 4
        Me.btnTestDB.Text = "Test"
        Me.btnTestDB.UseVisualStyleBackColor = True
        '
        'lblQueueConnection
        '
        Me.lblQueueConnection.Location = New System.Drawing.Point(10, 78)
        Me.lblQueueConnection.Name = "lblQueueConnection"
        Me.lblQueueConnection.Size = New System.Drawing.Size(140, 13)
        Me.lblQueueConnection.TabIndex = 5
        Me.lblQueueConnection.Text = "Queue connection string"
        Me.lblQueueConnection.AutoSize = True
        '
        'txtQueueConnection
        '
        Me.txtQueueConnection.Location = New System.Drawing.Point(160, 75)
        Me.txtQueueConnection.Name = "txtQueueConnection"
        Me.txtQueueConnection.Size = New System.Drawing.Size(440, 20)
        Me.txtQueueConnection.TabIndex = 6
        '
        'btnTestQueue
        '
        Me.btnTestQueue.Location = New System.Drawing.Point(610, 73)
        Me.btnTestQueue.Name = "btnTestQueue"
        Me.btnTestQueue.Size = New System.Drawing.Size(75, 23)
        Me.btnTestQueue.TabIndex = 7
        Me.btnTestQueue.Text = "Test"
        Me.btnTestQueue.UseVisualStyleBackColor = True
        '
        'chkEncrypt
        '
        Me.chkEncrypt.Location = New System.Drawing.Point(160, 100)
        Me.chkEncrypt.Name = "chkEncrypt"
        Me.chkEncrypt.Size = New System.Drawing.Size(300, 17)
        Me.chkEncrypt.TabIndex = 8
        Me.chkEncrypt.Text = "Store the connection strings encrypted"
        Me.chkEncrypt.UseVisualStyleBackColor = True
        '
        'lblQueueName
        '
        Me.lblQueueName.Location = New System.Drawing.Point(10, 126)
        Me.lblQueueName.Name = "lblQueueName"
        Me.lblQueueName.Size = New System.Drawing.Size(80, 13)
        Me.lblQueueName.TabIndex = 9
        Me.lblQueueName.Text = "Queue name"
        Me.lblQueueName.AutoSize = True
        '
        'txtQueueName
        '
        Me.txtQueueName.Location = New System.Drawing.Point(160, 123)
        Me.txtQueueName.Name = "txtQueueName"
        Me.txtQueueName.Size = New System.Drawing.Size(150, 20)
        Me.txtQueueName.TabIndex = 10
        '
        'lblServiceCode
        '
        Me.lblServiceCode.Location = New System.Drawing.Point(330, 126)
        Me.lblServiceCode.Name = "lblServiceCode"
        Me.lblServiceCode.Size = New System.Drawing.Size(80, 13)
        Me.lblServiceCode.TabIndex = 11
        Me.lblServiceCode.Text = "Service code"
        Me.lblServiceCode.AutoSize = True
        '
        'txtServiceCode
        '
        Me.txtServiceCode.Location = New System.Drawing.Point(420, 123)
        Me.txtServiceCode.Name = "txtServiceCode"
        Me.txtServiceCode.Size = New System.Drawing.Size(180, 20)
        Me.txtServiceCode.TabIndex = 12
        '
        'chkReadFromQ
        '
        Me.chkReadFromQ.Location = New System.Drawing.Point(160, 149)
        Me.chkReadFromQ.Name = "chkReadFromQ"
        Me.chkReadFromQ.Size = New System.Drawing.Size(300, 17)
        Me.chkReadFromQ.TabIndex = 13
        Me.chkReadFromQ.Text = "Read files from the message queue"
        Me.chkReadFromQ.UseVisualStyleBackColor = True
        '
        'lblArchiveFolder
        '
        Me.lblArchiveFolder.Location = New System.Drawing.Point(10, 176)
        Me.lblArchiveFolder.Name = "lblArchiveFolder"
        Me.lblArchiveFolder.Size = New System.Drawing.Size(80, 13)
        Me.lblArchiveFolder.TabIndex = 14
        Me.lblArchiveFolder.Text = "Archive folder"
        Me.lblArchiveFolder.AutoSize = True
        '
        'txtArchiveFolder
        '
        Me.txtArchiveFolder.Location = New System.Drawing.Point(160, 173)
        Me.txtArchiveFolder.Name = "txtArchiveFolder"
        Me.txtArchiveFolder.Size = New System.Drawing.Size(440, 20)
        Me.txtArchiveFolder.TabIndex = 15
        '
        'lblReceiveFolder
        '
        Me.lblReceiveFolder.Location = New System.Drawing.Point(10, 202)
        Me.lblReceiveFolder.Name = "lblReceiveFolder"
        Me.lblReceiveFolder.Size = New System.Drawing.Size(100, 13)
        Me.lblReceiveFolder.TabIndex = 16
        Me.lblReceiveFolder.Text = "File receive folder"
        Me.lblReceiveFolder.AutoSize = True
        '
        'txtReceiveFolder
        '
        Me.txtReceiveFolder.Location = New System.Drawing.Point(160, 199)
        Me.txtReceiveFolder.Name = "txtReceiveFolder"
        Me.txtReceiveFolder.Size = New System.Drawing.Size(440, 20)
        Me.txtReceiveFolder.TabIndex = 17
        '
        'grpFiltering
        '
        Me.grpFiltering.Controls.Add(Me.lblSearchTerms)
        Me.grpFiltering.Controls.Add(Me.cboSearchTerms)
        Me.grpFiltering.Controls.Add(Me.chkAutocode)
        Me.grpFiltering.Controls.Add(Me.lblAutocodeTexts)
        Me.grpFiltering.Controls.Add(Me.txtAutocodeTexts)
        Me.grpFiltering.Controls.Add(Me.lblSectionsToSearch)
        Me.grpFiltering.Controls.Add(Me.txtSectionsToSearch)
        Me.grpFiltering.Controls.Add(Me.lblPreneg)
        Me.grpFiltering.Controls.Add(Me.txtPreneg)
        Me.grpFiltering.Controls.Add(Me.lblPostneg)
        Me.grpFiltering.Controls.Add(Me.txtPostneg)
        Me.grpFiltering.Controls.Add(Me.chkIgnorePunctuation)
        Me.grpFiltering.Controls.Add(Me.chkSkinNonreportable)
        Me.grpFiltering.Location = New System.Drawing.Point(12, 252)
        Me.grpFiltering.Name = "grpFiltering"
        Me.grpFiltering.Size = New System.Drawing.Size(696, 160)
        Me.grpFiltering.TabIndex = 1
        Me.grpFiltering.Text = "Report Filtering and Autocoding Settings"
        '
        'lblSearchTerms
        '
        Me.lblSearchTerms.Location = New System.Drawing.Point(10, 25)
        Me.lblSearchTerms.Name = "lblSearchTerms"
        Me.lblSearchTerms.Size = New System.Drawing.Size(80, 13)
        Me.lblSearchTerms.TabIndex = 0
        Me.lblSearchTerms.Text = "Search terms"
        Me.lblSearchTerms.AutoSize = True
        '
        'cboSearchTerms
        '
        Me.cboSearchTerms.Location = New System.Drawing.Point(160, 22)
        Me.cboSearchTerms.Name = "cboSearchTerms"
        Me.cboSearchTerms.Size = New System.Drawing.Size(150, 21)
        Me.cboSearchTerms.TabIndex = 1
        Me.cboSearchTerms.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSearchTerms.Items.AddRange(New Object() {"NoSearch", "Discard", "Mark"})
        '
        'chkAutocode
        '
        Me.chkAutocode.Location = New System.Drawing.Point(330, 24)
        Me.chkAutocode.Name = "chkAutocode"
        Me.chkAutocode.Size = New System.Drawing.Size(200, 17)
        Me.chkAutocode.TabIndex = 2
        Me.chkAutocode.Text = "Autocode"
        Me.chkAutocode.UseVisualStyleBackColor = True
        '
        'lblAutocodeTexts
        '
        Me.lblAutocodeTexts.Location = New System.Drawing.Point(10, 52)
        Me.lblAutocodeTexts.Name = "lblAutocodeTexts"
        Me.lblAutocodeTexts.Size = New System.Drawing.Size(140, 13)
        Me.lblAutocodeTexts.TabIndex = 3
        Me.lblAutocodeTexts.Text = "Texts for autocode"
        Me.lblAutocodeTexts.AutoSize = True
        '
        'txtAutocodeTexts
        '
        Me.txtAutocodeTexts.Location = New System.Drawing.Point(160, 49)
        Me.txtAutocodeTexts.Name = "txtAutocodeTexts"
        Me.txtAutocodeTexts.Size = New System.Drawing.Size(520, 20)
        Me.txtAutocodeTexts.TabIndex = 4
        '
        'lblSectionsToSearch
        '
        Me.lblSectionsToSearch.Location = New System.Drawing.Point(10, 78)
        Me.lblSectionsToSearch.Name = "lblSectionsToSearch"
        Me.lblSectionsToSearch.Size = New System.Drawing.Size(140, 13)
        Me.lblSectionsToSearch.TabIndex = 5
        Me.lblSectionsToSearch.Text = "Text sections to search"
        Me.lblSectionsToSearch.AutoSize = True
        '
        'txtSectionsToSearch
        '
        Me.txtSectionsToSearch.Location = New System.Drawing.Point(160, 75)
        Me.txtSectionsToSearch.Name = "txtSectionsToSearch"
        Me.txtSectionsToSearch.Size = New System.Drawing.Size(520, 20)
        Me.txtSectionsToSearch.TabIndex = 6
        '
        'lblPreneg
        '
        Me.lblPreneg.Location = New System.Drawing.Point(10, 104)
        Me.lblPreneg.Name = "lblPreneg"
        Me.lblPreneg.Size = New System.Drawing.Size(140, 13)
        Me.lblPreneg.TabIndex = 7
        Me.lblPreneg.Text = "Pre-negation word count"
        Me.lblPreneg.AutoSize = True
        '
        'txtPreneg
        '
        Me.txtPreneg.Location = New System.Drawing.Point(160, 101)
        Me.txtPreneg.Name = "txtPreneg"
        Me.txtPreneg.Size = New System.Drawing.Size(50, 20)
        Me.txtPreneg.TabIndex = 8
        '
        'lblPostneg
        '
        Me.lblPostneg.Location = New System.Drawing.Point(330, 104)
        Me.lblPostneg.Name = "lblPostneg"
        Me.lblPostneg.Size = New System.Drawing.Size(140, 13)
        Me.lblPostneg.TabIndex = 9
        Me.lblPostneg.Text = "Post-negation word count"
        Me.lblPostneg.AutoSize = True
        '
        'txtPostneg
        '
        Me.txtPostneg.Location = New System.Drawing.Point(470, 101)
        Me.txtPostneg.Name = "txtPostneg"
        Me.txtPostneg.Size = New System.Drawing.Size(50, 20)
        Me.txtPostneg.TabIndex = 10
        '
        'chkIgnorePunctuation
        '
        Me.chkIgnorePunctuation.Location = New System.Drawing.Point(160, 130)
        Me.chkIgnorePunctuation.Name = "chkIgnorePunctuation"
        Me.chkIgnorePunctuation.Size = New System.Drawing.Size(160, 17)
        Me.chkIgnorePunctuation.TabIndex = 11
        Me.chkIgnorePunctuation.Text = "Ignore punctuation in search"
        Me.chkIgnorePunctuation.UseVisualStyleBackColor = True
        '
        'chkSkinNonreportable
        '
        Me.chkSkinNonreportable.Location = New System.Drawing.Point(330, 130)
        Me.chkSkinNonreportable.Name = "chkSkinNonreportable"
        Me.chkSkinNonreportable.Size = New System.Drawing.Size(300, 17)
        Me.chkSkinNonreportable.TabIndex = 12
        Me.chkSkinNonreportable.Text = "Melanoma of skin is nonreportable"
        Me.chkSkinNonreportable.UseVisualStyleBackColor = True
        '
        'grpMisc
        '
        Me.grpMisc.Controls.Add(Me.chkBatchAssign)
        Me.grpMisc.Controls.Add(Me.chkAbstractUpdate)
        Me.grpMisc.Controls.Add(Me.chkNotify)
        Me.grpMisc.Controls.Add(Me.lblAdminEmail)
        Me.grpMisc.Controls.Add(Me.txtAdminEmail)
        Me.grpMisc.Controls.Add(Me.lblSystemEmail)
        Me.grpMisc.Controls.Add(Me.txtSystemEmail)
        Me.grpMisc.Controls.Add(Me.lblSmtpServer)
        Me.grpMisc.Controls.Add(Me.txtSmtpServer)
        Me.grpMisc.Location = New System.Drawing.Point(12, 420)
        Me.grpMisc.Name = "grpMisc"
        Me.grpMisc.Size = New System.Drawing.Size(696, 132)
        Me.grpMisc.TabIndex = 2
        Me.grpMisc.Text = "Miscellaneous Settings"
        '
        'chkBatchAssign
        '
        Me.chkBatchAssign.Location = New System.Drawing.Point(160, 22)
        Me.chkBatchAssign.Name = "chkBatchAssign"
        Me.chkBatchAssign.Size = New System.Drawing.Size(300, 17)
        Me.chkBatchAssign.TabIndex = 0
        Me.chkBatchAssign.Text = "Only the assigned user may open a batch"
        Me.chkBatchAssign.UseVisualStyleBackColor = True
        '
        'chkAbstractUpdate
        '
        Me.chkAbstractUpdate.Location = New System.Drawing.Point(160, 45)
        Me.chkAbstractUpdate.Name = "chkAbstractUpdate"
        Me.chkAbstractUpdate.Size = New System.Drawing.Size(300, 17)
        Me.chkAbstractUpdate.TabIndex = 1
        Me.chkAbstractUpdate.Text = "Exported abstracts may be updated"
        Me.chkAbstractUpdate.UseVisualStyleBackColor = True
        '
        'chkNotify
        '
        Me.chkNotify.Location = New System.Drawing.Point(160, 68)
        Me.chkNotify.Name = "chkNotify"
        Me.chkNotify.Size = New System.Drawing.Size(160, 17)
        Me.chkNotify.TabIndex = 2
        Me.chkNotify.Text = "Send e-mail after an import"
        Me.chkNotify.UseVisualStyleBackColor = True
        '
        'lblAdminEmail
        '
        Me.lblAdminEmail.Location = New System.Drawing.Point(10, 97)
        Me.lblAdminEmail.Name = "lblAdminEmail"
        Me.lblAdminEmail.Size = New System.Drawing.Size(120, 13)
        Me.lblAdminEmail.TabIndex = 3
        Me.lblAdminEmail.Text = "Administrator e-mail"
        Me.lblAdminEmail.AutoSize = True
        '
        'txtAdminEmail
        '
        Me.txtAdminEmail.Location = New System.Drawing.Point(160, 94)
        Me.txtAdminEmail.Name = "txtAdminEmail"
        Me.txtAdminEmail.Size = New System.Drawing.Size(150, 20)
        Me.txtAdminEmail.TabIndex = 4
        '
        'lblSystemEmail
        '
        Me.lblSystemEmail.Location = New System.Drawing.Point(330, 97)
        Me.lblSystemEmail.Name = "lblSystemEmail"
        Me.lblSystemEmail.Size = New System.Drawing.Size(80, 13)
        Me.lblSystemEmail.TabIndex = 5
        Me.lblSystemEmail.Text = "System e-mail"
        Me.lblSystemEmail.AutoSize = True
        '
        'txtSystemEmail
        '
        Me.txtSystemEmail.Location = New System.Drawing.Point(420, 94)
        Me.txtSystemEmail.Name = "txtSystemEmail"
        Me.txtSystemEmail.Size = New System.Drawing.Size(150, 20)
        Me.txtSystemEmail.TabIndex = 6
        '
        'lblSmtpServer
        '
        Me.lblSmtpServer.Location = New System.Drawing.Point(330, 70)
        Me.lblSmtpServer.Name = "lblSmtpServer"
        Me.lblSmtpServer.Size = New System.Drawing.Size(80, 13)
        Me.lblSmtpServer.TabIndex = 7
        Me.lblSmtpServer.Text = "SMTP server"
        Me.lblSmtpServer.AutoSize = True
        '
        'txtSmtpServer
        '
        Me.txtSmtpServer.Location = New System.Drawing.Point(420, 67)
        Me.txtSmtpServer.Name = "txtSmtpServer"
        Me.txtSmtpServer.Size = New System.Drawing.Size(150, 20)
        Me.txtSmtpServer.TabIndex = 8
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(552, 562)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(633, 562)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Configuration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 597)
        Me.Controls.Add(Me.grpDatabase)
        Me.Controls.Add(Me.grpFiltering)
        Me.Controls.Add(Me.grpMisc)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "Configuration"
        Me.Text = "System Configuration"
        Me.grpDatabase.ResumeLayout(False)
        Me.grpDatabase.PerformLayout()
        Me.grpFiltering.ResumeLayout(False)
        Me.grpFiltering.PerformLayout()
        Me.grpMisc.ResumeLayout(False)
        Me.grpMisc.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpDatabase As System.Windows.Forms.GroupBox
    Friend WithEvents lblDBType As System.Windows.Forms.Label
    Friend WithEvents cboDBType As System.Windows.Forms.ComboBox
    Friend WithEvents lblDBConnection As System.Windows.Forms.Label
    Friend WithEvents txtDBConnection As System.Windows.Forms.TextBox
    Friend WithEvents btnTestDB As System.Windows.Forms.Button
    Friend WithEvents lblQueueConnection As System.Windows.Forms.Label
    Friend WithEvents txtQueueConnection As System.Windows.Forms.TextBox
    Friend WithEvents btnTestQueue As System.Windows.Forms.Button
    Friend WithEvents chkEncrypt As System.Windows.Forms.CheckBox
    Friend WithEvents lblQueueName As System.Windows.Forms.Label
    Friend WithEvents txtQueueName As System.Windows.Forms.TextBox
    Friend WithEvents lblServiceCode As System.Windows.Forms.Label
    Friend WithEvents txtServiceCode As System.Windows.Forms.TextBox
    Friend WithEvents chkReadFromQ As System.Windows.Forms.CheckBox
    Friend WithEvents lblArchiveFolder As System.Windows.Forms.Label
    Friend WithEvents txtArchiveFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblReceiveFolder As System.Windows.Forms.Label
    Friend WithEvents txtReceiveFolder As System.Windows.Forms.TextBox
    Friend WithEvents grpFiltering As System.Windows.Forms.GroupBox
    Friend WithEvents lblSearchTerms As System.Windows.Forms.Label
    Friend WithEvents cboSearchTerms As System.Windows.Forms.ComboBox
    Friend WithEvents chkAutocode As System.Windows.Forms.CheckBox
    Friend WithEvents lblAutocodeTexts As System.Windows.Forms.Label
    Friend WithEvents txtAutocodeTexts As System.Windows.Forms.TextBox
    Friend WithEvents lblSectionsToSearch As System.Windows.Forms.Label
    Friend WithEvents txtSectionsToSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblPreneg As System.Windows.Forms.Label
    Friend WithEvents txtPreneg As System.Windows.Forms.TextBox
    Friend WithEvents lblPostneg As System.Windows.Forms.Label
    Friend WithEvents txtPostneg As System.Windows.Forms.TextBox
    Friend WithEvents chkIgnorePunctuation As System.Windows.Forms.CheckBox
    Friend WithEvents chkSkinNonreportable As System.Windows.Forms.CheckBox
    Friend WithEvents grpMisc As System.Windows.Forms.GroupBox
    Friend WithEvents chkBatchAssign As System.Windows.Forms.CheckBox
    Friend WithEvents chkAbstractUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents chkNotify As System.Windows.Forms.CheckBox
    Friend WithEvents lblAdminEmail As System.Windows.Forms.Label
    Friend WithEvents txtAdminEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblSystemEmail As System.Windows.Forms.Label
    Friend WithEvents txtSystemEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblSmtpServer As System.Windows.Forms.Label
    Friend WithEvents txtSmtpServer As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
