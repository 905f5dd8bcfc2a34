<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportAbstracts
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
        Me.lblReports = New System.Windows.Forms.Label()
        Me.lstReports = New System.Windows.Forms.ListView()
        Me.chkExported = New System.Windows.Forms.CheckBox()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.pbExport = New System.Windows.Forms.ProgressBar()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.colReport = New System.Windows.Forms.ColumnHeader()
        Me.colPathReportNo = New System.Windows.Forms.ColumnHeader()
        Me.colExported = New System.Windows.Forms.ColumnHeader()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.SuspendLayout()
        '
        'lblReports
        '
        Me.lblReports.Location = New System.Drawing.Point(12, 12)
        Me.lblReports.Name = "lblReports"
        Me.lblReports.Size = New System.Drawing.Size(200, 13)
        Me.lblReports.TabIndex = 0
        Me.lblReports.Text = "Complete reports to export"
        Me.lblReports.AutoSize = True
        '
        'lstReports
        '
        Me.lstReports.Location = New System.Drawing.Point(12, 32)
        Me.lstReports.Name = "lstReports"
        Me.lstReports.Size = New System.Drawing.Size(496, 250)
        Me.lstReports.TabIndex = 1
        Me.lstReports.CheckBoxes = True
        Me.lstReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colReport, Me.colPathReportNo, Me.colExported})
        Me.lstReports.FullRowSelect = True
        Me.lstReports.UseCompatibleStateImageBehavior = False
        Me.lstReports.View = System.Windows.Forms.View.Details
        '
        'colReport
        '
        Me.colReport.Text = "Report"
        Me.colReport.Width = 90
        '
        'colPathReportNo
        '
        Me.colPathReportNo.Text = "Path Report No"
        Me.colPathReportNo.Width = 180
        '
        'colExported
        '
        Me.colExported.Text = "Exported"
        Me.colExported.Width = 90
        '
        'dlgSave
        '
        Me.dlgSave.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
        '
        'chkExported
        '
        Me.chkExported.Location = New System.Drawing.Point(12, 290)
        Me.chkExported.Name = "chkExported"
        Me.chkExported.Size = New System.Drawing.Size(300, 20)
        Me.chkExported.TabIndex = 2
        Me.chkExported.Text = "Include reports already exported"
        '
        'lblFile
        '
        Me.lblFile.Location = New System.Drawing.Point(12, 322)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(80, 13)
        Me.lblFile.TabIndex = 3
        Me.lblFile.Text = "Export to file"
        Me.lblFile.AutoSize = True
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(100, 319)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(370, 20)
        Me.txtFile.TabIndex = 4
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(476, 317)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(32, 23)
        Me.btnBrowse.TabIndex = 5
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'pbExport
        '
        Me.pbExport.Location = New System.Drawing.Point(12, 350)
        Me.pbExport.Name = "pbExport"
        Me.pbExport.Size = New System.Drawing.Size(300, 23)
        Me.pbExport.TabIndex = 6
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(352, 350)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 23)
        Me.btnExport.TabIndex = 7
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(433, 350)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 8
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ExportAbstracts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 385)
        Me.Controls.Add(Me.lblReports)
        Me.Controls.Add(Me.lstReports)
        Me.Controls.Add(Me.chkExported)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.pbExport)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.btnClose)
        Me.Name = "ExportAbstracts"
        Me.Text = "Export Abstracts"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblReports As System.Windows.Forms.Label
    Friend WithEvents lstReports As System.Windows.Forms.ListView
    Friend WithEvents chkExported As System.Windows.Forms.CheckBox
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents pbExport As System.Windows.Forms.ProgressBar
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents colReport As System.Windows.Forms.ColumnHeader
    Friend WithEvents colPathReportNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents colExported As System.Windows.Forms.ColumnHeader
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog
End Class
