Partial Class startup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuScheduledImport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBrowseReports As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTestmode As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbstractDisplay As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSystemConfig As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPathlabDisplay As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnPHINMSQ As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnImportBatch As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExportAbstracts As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnOpenBatch As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuUserMaintainence As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPathlabDisplay2 As System.Windows.Forms.MenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents btnImportBatch2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem27 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem28 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem
    Friend WithEvents btnSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHL7Format As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(startup))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.mnuScheduledImport = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuTestmode = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.mnuBrowseReports = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.mnuUserMaintainence = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem26 = New System.Windows.Forms.MenuItem
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.mnuAbstractDisplay = New System.Windows.Forms.MenuItem
        Me.mnuPathlabDisplay = New System.Windows.Forms.MenuItem
        Me.mnuPathlabDisplay2 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.mnuSystemConfig = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnImportBatch = New System.Windows.Forms.ToolStripButton
        Me.btnImportBatch2 = New System.Windows.Forms.ToolStripButton
        Me.btnOpenBatch = New System.Windows.Forms.ToolStripButton
        Me.btnExportAbstracts = New System.Windows.Forms.ToolStripButton
        Me.btnPHINMSQ = New System.Windows.Forms.ToolStripButton
        Me.btnSearch = New System.Windows.Forms.ToolStripButton
        Me.btnHL7Format = New System.Windows.Forms.ToolStripButton
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem9, Me.MenuItem4})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MdiList = True
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem6, Me.mnuScheduledImport, Me.MenuItem8, Me.mnuTestmode, Me.MenuItem20, Me.mnuBrowseReports, Me.MenuItem7, Me.MenuItem15, Me.MenuItem21, Me.MenuItem2, Me.MenuItem3})
        Me.MenuItem1.Text = "File"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 0
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem10, Me.MenuItem11})
        Me.MenuItem6.Text = "Import Files Manually"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 0
        Me.MenuItem10.Text = "HL7 ORU Message Format ..."
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 1
        Me.MenuItem11.Text = "Pipe-delimited Format ..."
        '
        'mnuScheduledImport
        '
        Me.mnuScheduledImport.Index = 1
        Me.mnuScheduledImport.Text = "Poll and Import HL7 Batch File from PHINMS Queue"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 2
        Me.MenuItem8.Text = "PHINMS Queue ..."
        '
        'mnuTestmode
        '
        Me.mnuTestmode.Index = 3
        Me.mnuTestmode.Text = "Test HL7 Message for Missing Required Items ..."
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 4
        Me.MenuItem20.Text = "Test Piped-delimited File Format ..."
        '
        'mnuBrowseReports
        '
        Me.mnuBrowseReports.Index = 5
        Me.mnuBrowseReports.Text = "Open Pathology Reports Batch ..."
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 6
        Me.MenuItem7.Text = "Export Abstracts ..."
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 7
        Me.MenuItem15.Text = "Review Consults ..."
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 8
        Me.MenuItem21.Text = "Search for Pathology Reports ..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 9
        Me.MenuItem2.Text = "-"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 10
        Me.MenuItem3.Text = "Exit"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 1
        Me.MenuItem9.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuUserMaintainence, Me.MenuItem23, Me.MenuItem24, Me.MenuItem26, Me.MenuItem27, Me.MenuItem19, Me.MenuItem17, Me.mnuAbstractDisplay, Me.mnuPathlabDisplay, Me.mnuPathlabDisplay2, Me.MenuItem16, Me.MenuItem12, Me.MenuItem22, Me.MenuItem29, Me.MenuItem13, Me.MenuItem14, Me.MenuItem25, Me.mnuSystemConfig, Me.MenuItem18, Me.MenuItem28})
        Me.MenuItem9.Text = "Administration"
        '
        'mnuUserMaintainence
        '
        Me.mnuUserMaintainence.Index = 0
        Me.mnuUserMaintainence.Text = "Manage Users ..."
        '
        'MenuItem23
        '
        Me.MenuItem23.Index = 1
        Me.MenuItem23.Text = "Manage Roles ..."
        '
        'MenuItem24
        '
        Me.MenuItem24.Index = 2
        Me.MenuItem24.Text = "Manage Password Policy ..."
        Me.MenuItem24.Visible = False
        '
        'MenuItem26
        '
        Me.MenuItem26.Index = 3
        Me.MenuItem26.Text = "Manage Data Validation ..."
        '
        'MenuItem27
        '
        Me.MenuItem27.Index = 4
        Me.MenuItem27.Text = "Manage Error Handling ..."
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 5
        Me.MenuItem19.Text = "Manage Import Batches ..."
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 6
        Me.MenuItem17.Text = "-"
        '
        'mnuAbstractDisplay
        '
        Me.mnuAbstractDisplay.Index = 7
        Me.mnuAbstractDisplay.Text = "Manage Abstract Display ..."
        '
        'mnuPathlabDisplay
        '
        Me.mnuPathlabDisplay.Index = 8
        Me.mnuPathlabDisplay.Text = "Manage HL7 Pathology Report Display ..."
        '
        'mnuPathlabDisplay2
        '
        Me.mnuPathlabDisplay2.Index = 9
        Me.mnuPathlabDisplay2.Text = "Manage Pipe-delimited Pathology Report Display ..."
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 10
        Me.MenuItem16.Text = "-"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 11
        Me.MenuItem12.Text = "Manage Search Terms Table ..."
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 12
        Me.MenuItem22.Text = "Manage Histology Autocode Table ..."
        Me.MenuItem22.Visible = False
        '
        'MenuItem29
        '
        Me.MenuItem29.Index = 13
        Me.MenuItem29.Text = "Manage Site Autocode Table ..."
        Me.MenuItem29.Visible = False
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 14
        Me.MenuItem13.Text = "Manage Prenegation Terms Table ..."
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 15
        Me.MenuItem14.Text = "Manage Postnegation Terms Table ..."
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 16
        Me.MenuItem25.Text = "-"
        '
        'mnuSystemConfig
        '
        Me.mnuSystemConfig.Index = 17
        Me.mnuSystemConfig.Text = "System Configuration ..."
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 18
        Me.MenuItem18.Text = "View Audit Log ..."
        '
        'MenuItem28
        '
        Me.MenuItem28.Index = 19
        Me.MenuItem28.Text = "Remove Nonreportables ..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 2
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem5})
        Me.MenuItem4.Text = "Help"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 0
        Me.MenuItem5.Text = "About"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnImportBatch, Me.btnImportBatch2, Me.btnOpenBatch, Me.btnExportAbstracts, Me.btnPHINMSQ, Me.btnSearch, Me.btnHL7Format})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(810, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnImportBatch
        '
        Me.btnImportBatch.Image = CType(resources.GetObject("btnImportBatch.Image"), System.Drawing.Image)
        Me.btnImportBatch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnImportBatch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnImportBatch.Name = "btnImportBatch"
        Me.btnImportBatch.Size = New System.Drawing.Size(87, 22)
        Me.btnImportBatch.Text = "Import HL7"
        '
        'btnImportBatch2
        '
        Me.btnImportBatch2.Image = CType(resources.GetObject("btnImportBatch2.Image"), System.Drawing.Image)
        Me.btnImportBatch2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnImportBatch2.Name = "btnImportBatch2"
        Me.btnImportBatch2.Size = New System.Drawing.Size(144, 22)
        Me.btnImportBatch2.Text = "Import Pipe-delimited"
        Me.btnImportBatch2.ToolTipText = "Import pipe-delimited"
        '
        'btnOpenBatch
        '
        Me.btnOpenBatch.Image = CType(resources.GetObject("btnOpenBatch.Image"), System.Drawing.Image)
        Me.btnOpenBatch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpenBatch.Name = "btnOpenBatch"
        Me.btnOpenBatch.Size = New System.Drawing.Size(89, 22)
        Me.btnOpenBatch.Text = "Open batch"
        '
        'btnExportAbstracts
        '
        Me.btnExportAbstracts.Image = CType(resources.GetObject("btnExportAbstracts.Image"), System.Drawing.Image)
        Me.btnExportAbstracts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExportAbstracts.Name = "btnExportAbstracts"
        Me.btnExportAbstracts.Size = New System.Drawing.Size(110, 22)
        Me.btnExportAbstracts.Text = "Export abstracts"
        '
        'btnPHINMSQ
        '
        Me.btnPHINMSQ.ForeColor = System.Drawing.Color.Blue
        Me.btnPHINMSQ.Image = CType(resources.GetObject("btnPHINMSQ.Image"), System.Drawing.Image)
        Me.btnPHINMSQ.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPHINMSQ.Name = "btnPHINMSQ"
        Me.btnPHINMSQ.Size = New System.Drawing.Size(110, 22)
        Me.btnPHINMSQ.Text = "PHINMS Queue"
        Me.btnPHINMSQ.ToolTipText = "PHIN MS Queue"
        '
        'btnSearch
        '
        Me.btnSearch.Image = CType(resources.GetObject("btnSearch.Image"), System.Drawing.Image)
        Me.btnSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(62, 22)
        Me.btnSearch.Text = "Search"
        '
        'btnHL7Format
        '
        Me.btnHL7Format.Image = CType(resources.GetObject("btnHL7Format.Image"), System.Drawing.Image)
        Me.btnHL7Format.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHL7Format.Name = "btnHL7Format"
        Me.btnHL7Format.Size = New System.Drawing.Size(76, 22)
        Me.btnHL7Format.Text = "Raw Data"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 244)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(810, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(121, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'startup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(810, 266)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "startup"
        Me.Text = "eMaRC Plus"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
