<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManageDataValidation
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
        Me.dgRules = New System.Windows.Forms.DataGridView()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.colDataItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFunction = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colParameter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgRules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgRules
        '
        Me.dgRules.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDataItem, Me.colFunction, Me.colParameter, Me.colUsage})
        Me.dgRules.Location = New System.Drawing.Point(12, 12)
        Me.dgRules.Name = "dgRules"
        Me.dgRules.Size = New System.Drawing.Size(536, 270)
        Me.dgRules.TabIndex = 0
        '
        'colDataItem
        '
        Me.colDataItem.HeaderText = "Data Item (HL7 element)"
        Me.colDataItem.Name = "colDataItem"
        Me.colDataItem.Width = 150
        '
        'colFunction
        '
        Me.colFunction.HeaderText = "Validation Function"
        Me.colFunction.Items.AddRange(New Object() {"ISNUMBER", "ISVALIDDATE", "ISPRIORDATE", "ISVALIDLOOKUPVALUE", "ISNOTEMPTY"})
        Me.colFunction.Name = "colFunction"
        Me.colFunction.Width = 160
        '
        'colParameter
        '
        Me.colParameter.HeaderText = "Parameter"
        Me.colParameter.Name = "colParameter"
        Me.colParameter.Width = 170
        '
        'colUsage
        '
        Me.colUsage.HeaderText = "Usage"
        Me.colUsage.Name = "colUsage"
        Me.colUsage.Visible = False
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(370, 292)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(82, 26)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(466, 292)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(82, 26)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ManageDataValidation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 330)
        Me.Controls.Add(Me.dgRules)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.Name = "ManageDataValidation"
        Me.Text = "Manage Data Validation"
        CType(Me.dgRules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgRules As System.Windows.Forms.DataGridView
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents colDataItem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFunction As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colParameter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsage As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
