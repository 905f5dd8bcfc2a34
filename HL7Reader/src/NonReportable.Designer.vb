<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NonReportable
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbNonReportableReasons = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtOtherReason = New System.Windows.Forms.TextBox()
        Me.radDelete = New System.Windows.Forms.RadioButton()
        Me.rapNoDelete = New System.Windows.Forms.RadioButton()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.rdReportable = New System.Windows.Forms.RadioButton()
        Me.chkAddtolist = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmbNonReportableReasons
        '
        Me.cmbNonReportableReasons.FormattingEnabled = True
        Me.cmbNonReportableReasons.Location = New System.Drawing.Point(12, 45)
        Me.cmbNonReportableReasons.Name = "cmbNonReportableReasons"
        Me.cmbNonReportableReasons.Size = New System.Drawing.Size(194, 21)
        Me.cmbNonReportableReasons.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(148, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Select why it is nonreportable:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(183, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Enter other reason if not listed above:"
        '
        'txtOtherReason
        '
        Me.txtOtherReason.Location = New System.Drawing.Point(9, 99)
        Me.txtOtherReason.Multiline = True
        Me.txtOtherReason.Name = "txtOtherReason"
        Me.txtOtherReason.Size = New System.Drawing.Size(351, 66)
        Me.txtOtherReason.TabIndex = 3
        '
        'radDelete
        '
        Me.radDelete.AutoSize = True
        Me.radDelete.Location = New System.Drawing.Point(12, 201)
        Me.radDelete.Name = "radDelete"
        Me.radDelete.Size = New System.Drawing.Size(256, 17)
        Me.radDelete.TabIndex = 4
        Me.radDelete.TabStop = True
        Me.radDelete.Text = "Delete pathology report and associated abstracts"
        Me.radDelete.UseVisualStyleBackColor = True
        '
        'rapNoDelete
        '
        Me.rapNoDelete.AutoSize = True
        Me.rapNoDelete.Checked = True
        Me.rapNoDelete.Location = New System.Drawing.Point(12, 224)
        Me.rapNoDelete.Name = "rapNoDelete"
        Me.rapNoDelete.Size = New System.Drawing.Size(287, 17)
        Me.rapNoDelete.TabIndex = 5
        Me.rapNoDelete.TabStop = True
        Me.rapNoDelete.Text = "Change the status on pathology report to Nonreportable"
        Me.rapNoDelete.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(14, 285)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(70, 22)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(95, 285)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(71, 22)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'rdReportable
        '
        Me.rdReportable.AutoSize = True
        Me.rdReportable.Location = New System.Drawing.Point(14, 247)
        Me.rdReportable.Name = "rdReportable"
        Me.rdReportable.Size = New System.Drawing.Size(139, 17)
        Me.rdReportable.TabIndex = 9
        Me.rdReportable.TabStop = True
        Me.rdReportable.Text = "Change status to review"
        Me.rdReportable.UseVisualStyleBackColor = True
        '
        'chkAddtolist
        '
        Me.chkAddtolist.AutoSize = True
        Me.chkAddtolist.Checked = True
        Me.chkAddtolist.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAddtolist.Location = New System.Drawing.Point(125, 171)
        Me.chkAddtolist.Name = "chkAddtolist"
        Me.chkAddtolist.Size = New System.Drawing.Size(235, 17)
        Me.chkAddtolist.TabIndex = 10
        Me.chkAddtolist.Text = "Add this reason to the list above for later use"
        Me.chkAddtolist.UseVisualStyleBackColor = True
        '
        'NonReportable
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(395, 319)
        Me.Controls.Add(Me.chkAddtolist)
        Me.Controls.Add(Me.rdReportable)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.rapNoDelete)
        Me.Controls.Add(Me.radDelete)
        Me.Controls.Add(Me.txtOtherReason)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbNonReportableReasons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NonReportable"
        Me.Text = "Nonreportable Pathology Report"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbNonReportableReasons As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOtherReason As System.Windows.Forms.TextBox
    Friend WithEvents radDelete As System.Windows.Forms.RadioButton
    Friend WithEvents rapNoDelete As System.Windows.Forms.RadioButton
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rdReportable As System.Windows.Forms.RadioButton
    Friend WithEvents chkAddtolist As System.Windows.Forms.CheckBox
End Class
