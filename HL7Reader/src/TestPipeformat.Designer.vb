<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestPipeformat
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
        Me.btnTest = New System.Windows.Forms.Button()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.lstResults = New System.Windows.Forms.ListView()
        Me.colRecord = New System.Windows.Forms.ColumnHeader()
        Me.colResult = New System.Windows.Forms.ColumnHeader()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(12, 12)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(170, 25)
        Me.btnTest.TabIndex = 0
        Me.btnTest.Text = "Select File and Test ..."
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'lblFile
        '
        Me.lblFile.Location = New System.Drawing.Point(195, 18)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(0, 13)
        Me.lblFile.TabIndex = 1
        Me.lblFile.AutoSize = True
        '
        'lstResults
        '
        Me.lstResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRecord, Me.colResult})
        Me.lstResults.FullRowSelect = True
        Me.lstResults.View = System.Windows.Forms.View.Details
        Me.lstResults.Location = New System.Drawing.Point(12, 45)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.Size = New System.Drawing.Size(616, 363)
        Me.lstResults.TabIndex = 2
        '
        'colRecord
        '
        Me.colRecord.Text = "Record"
        Me.colRecord.Width = 60
        '
        'colResult
        '
        Me.colResult.Text = "Result"
        Me.colResult.Width = 540
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
        '
        'TestPipeformat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 420)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.lstResults)
        Me.Name = "TestPipeformat"
        Me.Text = "Test Pipe-delimited File Format"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents lstResults As System.Windows.Forms.ListView
    Friend WithEvents colRecord As System.Windows.Forms.ColumnHeader
    Friend WithEvents colResult As System.Windows.Forms.ColumnHeader
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
