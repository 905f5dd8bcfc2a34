Partial Class Workbench
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Workbench))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.btnFind = New System.Windows.Forms.ToolStripButton
        Me.btnFilter = New System.Windows.Forms.ToolStripButton
        Me.lstMessages = New System.Windows.Forms.ListView
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.WebBrowser1 = New WebBrowser
        Me.pnlHeader = New System.Windows.Forms.Panel
        Me.lblStatus = New System.Windows.Forms.Label
        Me.SpecDate = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Sex = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Pathlabno = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnBack = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnNext = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnNonReportable = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.btnConsult = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.btnFollowback = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPrintReport = New System.Windows.Forms.ToolStripButton
        Me.lblLeftSizer = New System.Windows.Forms.Label
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip
        Me.btnSaveAbstract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.btnDeleteAbstract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.btnAddAbstract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.btnComment = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPrintAbstract = New System.Windows.Forms.ToolStripButton
        Me.pnlAbstract = New System.Windows.Forms.Panel
        Me.tababstracts = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.pnlTip = New System.Windows.Forms.Panel
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnShowHide = New System.Windows.Forms.ToolStripButton
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.pnlAbstract.SuspendLayout()
        Me.tababstracts.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ToolStrip2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lstMessages)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1028, 430)
        Me.SplitContainer1.SplitterDistance = 292
        Me.SplitContainer1.SplitterWidth = 2
        Me.SplitContainer1.TabIndex = 0
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFind, Me.btnFilter})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(292, 25)
        Me.ToolStrip2.TabIndex = 9
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'btnFind
        '
        Me.btnFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFind.Image = CType(resources.GetObject("btnFind.Image"), System.Drawing.Image)
        Me.btnFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(23, 22)
        Me.btnFind.Text = "Search"
        '
        'btnFilter
        '
        Me.btnFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFilter.Image = CType(resources.GetObject("btnFilter.Image"), System.Drawing.Image)
        Me.btnFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(23, 22)
        Me.btnFilter.Text = "Filter"
        '
        'lstMessages
        '
        Me.lstMessages.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.lstMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMessages.FullRowSelect = True
        Me.lstMessages.HideSelection = False
        Me.lstMessages.Location = New System.Drawing.Point(3, 28)
        Me.lstMessages.MultiSelect = False
        Me.lstMessages.Name = "lstMessages"
        Me.lstMessages.ShowItemToolTips = True
        Me.lstMessages.Size = New System.Drawing.Size(288, 390)
        Me.lstMessages.TabIndex = 3
        Me.lstMessages.UseCompatibleStateImageBehavior = False
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.AutoScroll = True
        Me.SplitContainer2.Panel1.Controls.Add(Me.WebBrowser1)
        Me.SplitContainer2.Panel1.Controls.Add(Me.pnlHeader)
        Me.SplitContainer2.Panel1.Controls.Add(Me.ToolStrip1)
        Me.SplitContainer2.Panel1.Controls.Add(Me.lblLeftSizer)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.ToolStrip3)
        Me.SplitContainer2.Panel2.Controls.Add(Me.pnlAbstract)
        Me.SplitContainer2.Size = New System.Drawing.Size(734, 430)
        Me.SplitContainer2.SplitterDistance = 702
        Me.SplitContainer2.TabIndex = 0
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(9, 55)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(690, 359)
        Me.WebBrowser1.TabIndex = 24
        '
        'pnlHeader
        '
        Me.pnlHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlHeader.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.pnlHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlHeader.Controls.Add(Me.lblStatus)
        Me.pnlHeader.Controls.Add(Me.SpecDate)
        Me.pnlHeader.Controls.Add(Me.Label3)
        Me.pnlHeader.Controls.Add(Me.Sex)
        Me.pnlHeader.Controls.Add(Me.Label2)
        Me.pnlHeader.Controls.Add(Me.Pathlabno)
        Me.pnlHeader.Controls.Add(Me.Label1)
        Me.pnlHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlHeader.Location = New System.Drawing.Point(0, 25)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(690, 24)
        Me.pnlHeader.TabIndex = 23
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!)
        Me.lblStatus.Location = New System.Drawing.Point(331, 4)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(45, 15)
        Me.lblStatus.TabIndex = 6
        Me.lblStatus.Text = "Label4"
        '
        'SpecDate
        '
        Me.SpecDate.AutoSize = True
        Me.SpecDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SpecDate.Location = New System.Drawing.Point(268, 4)
        Me.SpecDate.Name = "SpecDate"
        Me.SpecDate.Size = New System.Drawing.Size(31, 15)
        Me.SpecDate.TabIndex = 5
        Me.SpecDate.Text = "date"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(210, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Spec Date:"
        '
        'Sex
        '
        Me.Sex.AutoSize = True
        Me.Sex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Sex.Location = New System.Drawing.Point(193, 4)
        Me.Sex.Name = "Sex"
        Me.Sex.Size = New System.Drawing.Size(15, 15)
        Me.Sex.TabIndex = 3
        Me.Sex.Text = "X"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(169, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Sex:"
        '
        'Pathlabno
        '
        Me.Pathlabno.AutoSize = True
        Me.Pathlabno.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Pathlabno.Location = New System.Drawing.Point(90, 4)
        Me.Pathlabno.Name = "Pathlabno"
        Me.Pathlabno.Size = New System.Drawing.Size(45, 15)
        Me.Pathlabno.TabIndex = 1
        Me.Pathlabno.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Path Report No:"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBack, Me.ToolStripSeparator1, Me.btnNext, Me.ToolStripSeparator2, Me.btnNonReportable, Me.ToolStripSeparator4, Me.btnConsult, Me.ToolStripSeparator9, Me.btnFollowback, Me.ToolStripSeparator11, Me.btnShowHide, Me.btnPrintReport})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(702, 25)
        Me.ToolStrip1.TabIndex = 10
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnBack
        '
        Me.btnBack.Font = New System.Drawing.Font("Tahoma", 8.5!)
        Me.btnBack.Image = CType(resources.GetObject("btnBack.Image"), System.Drawing.Image)
        Me.btnBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(52, 22)
        Me.btnBack.Text = "Back"
        Me.btnBack.ToolTipText = "Move to previous report"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnNext
        '
        Me.btnNext.Font = New System.Drawing.Font("Tahoma", 8.5!)
        Me.btnNext.Image = CType(resources.GetObject("btnNext.Image"), System.Drawing.Image)
        Me.btnNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(53, 22)
        Me.btnNext.Text = "Next"
        Me.btnNext.ToolTipText = "Move to next report"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnNonReportable
        '
        Me.btnNonReportable.Font = New System.Drawing.Font("Tahoma", 8.5!)
        Me.btnNonReportable.Image = CType(resources.GetObject("btnNonReportable.Image"), System.Drawing.Image)
        Me.btnNonReportable.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNonReportable.Name = "btnNonReportable"
        Me.btnNonReportable.Size = New System.Drawing.Size(109, 22)
        Me.btnNonReportable.Text = "Non-reportable"
        Me.btnNonReportable.ToolTipText = "Mark this path report as non-reportable"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'btnConsult
        '
        Me.btnConsult.Image = CType(resources.GetObject("btnConsult.Image"), System.Drawing.Image)
        Me.btnConsult.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnConsult.Name = "btnConsult"
        Me.btnConsult.Size = New System.Drawing.Size(63, 22)
        Me.btnConsult.Text = "Consult"
        Me.btnConsult.ToolTipText = "Mark this report for consult"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 25)
        '
        'btnFollowback
        '
        Me.btnFollowback.Image = CType(resources.GetObject("btnFollowback.Image"), System.Drawing.Image)
        Me.btnFollowback.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFollowback.Name = "btnFollowback"
        Me.btnFollowback.Size = New System.Drawing.Size(83, 22)
        Me.btnFollowback.Text = "Follow-back"
        Me.btnFollowback.ToolTipText = "Mark this report for follow-back"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 25)
        '
        'btnPrintReport
        '
        Me.btnPrintReport.Image = CType(resources.GetObject("btnPrintReport.Image"), System.Drawing.Image)
        Me.btnPrintReport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrintReport.Name = "btnPrintReport"
        Me.btnPrintReport.Size = New System.Drawing.Size(85, 22)
        Me.btnPrintReport.Text = "Print Report"
        Me.btnPrintReport.ToolTipText = "Print this path report"
        '
        'lblLeftSizer
        '
        Me.lblLeftSizer.AutoSize = True
        Me.lblLeftSizer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLeftSizer.Location = New System.Drawing.Point(-2, 155)
        Me.lblLeftSizer.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLeftSizer.Name = "lblLeftSizer"
        Me.lblLeftSizer.Size = New System.Drawing.Size(14, 13)
        Me.lblLeftSizer.TabIndex = 9
        Me.lblLeftSizer.Text = "<"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSaveAbstract, Me.ToolStripSeparator8, Me.btnDeleteAbstract, Me.ToolStripSeparator5, Me.btnAddAbstract, Me.ToolStripSeparator7, Me.btnComment, Me.ToolStripSeparator6, Me.btnPrintAbstract})
        Me.ToolStrip3.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(28, 25)
        Me.ToolStrip3.TabIndex = 14
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'btnSaveAbstract
        '
        Me.btnSaveAbstract.Image = CType(resources.GetObject("btnSaveAbstract.Image"), System.Drawing.Image)
        Me.btnSaveAbstract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveAbstract.Name = "btnSaveAbstract"
        Me.btnSaveAbstract.Size = New System.Drawing.Size(51, 20)
        Me.btnSaveAbstract.Text = "Save"
        Me.btnSaveAbstract.ToolTipText = "Save this abstract"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'btnDeleteAbstract
        '
        Me.btnDeleteAbstract.Image = CType(resources.GetObject("btnDeleteAbstract.Image"), System.Drawing.Image)
        Me.btnDeleteAbstract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeleteAbstract.Name = "btnDeleteAbstract"
        Me.btnDeleteAbstract.Size = New System.Drawing.Size(102, 20)
        Me.btnDeleteAbstract.Text = "Delete Abstract"
        Me.btnDeleteAbstract.ToolTipText = "Delete this abstract"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'btnAddAbstract
        '
        Me.btnAddAbstract.Image = CType(resources.GetObject("btnAddAbstract.Image"), System.Drawing.Image)
        Me.btnAddAbstract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAddAbstract.Name = "btnAddAbstract"
        Me.btnAddAbstract.Size = New System.Drawing.Size(90, 20)
        Me.btnAddAbstract.Text = "Add Abstract"
        Me.btnAddAbstract.ToolTipText = "Add new abstract"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'btnComment
        '
        Me.btnComment.Image = CType(resources.GetObject("btnComment.Image"), System.Drawing.Image)
        Me.btnComment.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnComment.Name = "btnComment"
        Me.btnComment.Size = New System.Drawing.Size(50, 20)
        Me.btnComment.Text = "Note"
        Me.btnComment.ToolTipText = "Add notes to this abstract."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'btnPrintAbstract
        '
        Me.btnPrintAbstract.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrintAbstract.Image = CType(resources.GetObject("btnPrintAbstract.Image"), System.Drawing.Image)
        Me.btnPrintAbstract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrintAbstract.Name = "btnPrintAbstract"
        Me.btnPrintAbstract.Size = New System.Drawing.Size(23, 20)
        Me.btnPrintAbstract.Text = "Print Abstract"
        Me.btnPrintAbstract.ToolTipText = "Print this abstract"
        '
        'pnlAbstract
        '
        Me.pnlAbstract.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAbstract.AutoScroll = True
        Me.pnlAbstract.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlAbstract.Controls.Add(Me.tababstracts)
        Me.pnlAbstract.Location = New System.Drawing.Point(3, 28)
        Me.pnlAbstract.Name = "pnlAbstract"
        Me.pnlAbstract.Size = New System.Drawing.Size(17, 390)
        Me.pnlAbstract.TabIndex = 12
        '
        'tababstracts
        '
        Me.tababstracts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tababstracts.Controls.Add(Me.TabPage1)
        Me.tababstracts.Location = New System.Drawing.Point(-6, 0)
        Me.tababstracts.Name = "tababstracts"
        Me.tababstracts.SelectedIndex = 0
        Me.tababstracts.Size = New System.Drawing.Size(17, 384)
        Me.tababstracts.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.AutoScroll = True
        Me.TabPage1.AutoScrollMinSize = New System.Drawing.Size(10, 10)
        Me.TabPage1.Controls.Add(Me.pnlTip)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(9, 358)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'pnlTip
        '
        Me.pnlTip.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.pnlTip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTip.Location = New System.Drawing.Point(6, 65)
        Me.pnlTip.Name = "pnlTip"
        Me.pnlTip.Size = New System.Drawing.Size(197, 38)
        Me.pnlTip.TabIndex = 0
        Me.pnlTip.Visible = False
        '
        'btnShowHide
        '
        Me.btnShowHide.Image = CType(resources.GetObject("btnShowHide.Image"), System.Drawing.Image)
        Me.btnShowHide.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnShowHide.Name = "btnShowHide"
        Me.btnShowHide.Size = New System.Drawing.Size(97, 22)
        Me.btnShowHide.Text = "Show/Hide List"
        Me.btnShowHide.ToolTipText = "Show/Hide Message List"
        '
        'Workbench
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1028, 430)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Workbench"
        Me.Text = "Workbench"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        Me.SplitContainer2.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.pnlAbstract.ResumeLayout(False)
        Me.tababstracts.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lstMessages As System.Windows.Forms.ListView

End Class
