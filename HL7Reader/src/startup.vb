''' <summary>
''' Main MDI window of the program: on load it runs the login dialog, ends the process if login
''' fails, initializes shared globals, and either imports a file named on the command line and exits
''' or stays open for interactive use. Nearly every menu and toolbar handler first asks
''' DataService.isauthorized about g_UserID and one globals.Functions right, then opens a child form
''' or shows a privilege message. Child forms are reached through shared globals such as frmStartup,
''' frmBatches, frmWorkbench and frmImportEx. Printing copies content into a hidden RichTextBoxEx
''' and pages through it in PrintDocument events. Disposing the window unlocks the user's messages
''' and logs the logout.
''' </summary>
Public Class startup

    ''' <summary>
    ''' Only builds the designer controls; login, initialization and any command-line import happen
    ''' later in Startup_Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Opens the configuration window as an MDI child with no permission check, whereas
    ''' mnuSystemConfig_Click opens the same form only for a user holding one of three settings
    ''' rights.
    ''' </summary>
    Private Sub mnuConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As Configuration

        f = New Configuration
        f.MdiParent = Me

        f.Show()
    End Sub

    ''' <summary>
    ''' The test form is opened as an MDI child only for a user holding the TestHL7 right.
    ''' </summary>
    Private Sub mnuTestmode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTestmode.Click
        Dim f As Demo
        If DataService.isauthorized(g_UserID, globals.Functions.TestHL7) Then
            f = New Demo
            f.MdiParent = Me
            f.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' Disposing the main form raises its Disposed event, so startup_Disposed runs and releases the
    ''' user's message locks and writes the logout entry.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Unlike btnImport_Click, no MdiParent is set here, so AutomatedImport appears as a separate
    ''' top-level window rather than inside the main window.
    ''' </summary>
    Private Sub mnuScheduledImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuScheduledImport.Click
        Dim f As AutomatedImport
        If DataService.isauthorized(g_UserID, globals.Functions.PollPHINMS) Then
            f = New AutomatedImport
            f.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub
    ''' <summary>
    ''' Runs whenever this form is disposed. Messages locked by the user are released first, then a
    ''' LoggedOut action is logged with zeros for the first three arguments and the user id both as
    ''' a parameter and inside the message text.
    ''' </summary>
    Private Sub startup_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        DataService.unlockallmessages(g_UserID)
        DataService.loguseraction(0, 0, 0, UserAction.LoggedOut, g_UserID, "User: " & g_UserID & " logged out")

    End Sub
    ''' <summary>
    ''' Order matters here: login must succeed before anything else, the wait message must be
    ''' painted before the slow initialization, and the command-line import runs only after globals
    ''' and the OBX text map are loaded.
    ''' </summary>
    Private Sub Startup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arrArgs() As String
        Dim doc As String
        ' Element 0 of GetCommandLineArgs is the program path, so a real argument, if any, starts
        ' at index 1.
        arrArgs = Environment.GetCommandLineArgs()
        ' The login dialog is modal and is expected to set g_loggedon; nothing below runs until it
        ' closes.
        LoginForm.ShowDialog()
        ' A failed or cancelled login reaches End, which stops the process at once; Visual Basic
        ' End runs no Dispose or Finalize code, so startup_Disposed does not log a logout.
        If Not g_loggedon Then
            End
        End If
        Me.WindowState = FormWindowState.Maximized
        ' Publishing this form in frmStartup lets other handlers, such as the PHINMS queue and
        ' workbench ones, use it as the MDI parent.
        frmStartup = Me
        ' Tooltips appear immediately, reappear with no delay and hide after 1000 milliseconds.
        ToolTip1.ShowAlways = True
        ToolTip1.ReshowDelay = 0
        ToolTip1.AutoPopDelay = 1000
        ToolTip1.InitialDelay = 0
        Me.Cursor = Cursors.WaitCursor
        WaitMessage.lblMsg.Text = "Initializing application. Please wait ..."
        WaitMessage.StartPosition = FormStartPosition.CenterScreen
        WaitMessage.Show()
        ' Refresh forces the wait message to paint now, because the initialization that follows
        ' runs on the UI thread and would otherwise keep the window blank until it finishes.
        WaitMessage.Refresh()
        ToolStripStatusLabel1.Text = "Initializing application. Please wait ..."
        Me.Refresh()
        ' The two column settings are read from DataService only after globals.Initialize has run,
        ' so they come after whatever that call sets up.
        globals.Initialize()
        g_ColPathReportNo = DataService.m_ColPathReportNo
        g_ColLabIDNo = DataService.m_ColLabIDNo
        DataService.LoadOBXTextMap()
        ' The wait message is closed before any command-line import, so the import runs without it
        ' on screen.
        WaitMessage.Dispose()
        ' Only the first argument is used. For example, running the program with "batch.hl7" gives
        ' two elements, UBound 1, and doc = "batch.hl7"; any further arguments are ignored.
        If UBound(arrArgs) > 0 Then
            doc = arrArgs(1)
            ' An existing file is imported and the process ends through End, so the main window is
            ' never shown and no logout is logged; a path that does not exist silently falls
            ' through to normal interactive start-up.
            If System.IO.File.Exists(doc) Then
                Process.Import(doc, False)
                End
            End If

        End If


        ' Reached only on the interactive path; status text and cursor are restored once
        ' initialization is complete.
        ToolStripStatusLabel1.Text = "Ready"
        Me.Refresh()
        Me.Cursor = Cursors.Arrow
    End Sub


    ''' <summary>
    ''' Menu counterpart of btnOpenBatch_Click, guarded by the same OpenBatches right.
    ''' </summary>
    Private Sub mnuBrowseReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBrowseReports.Click
        If DataService.isauthorized(g_UserID, globals.Functions.OpenBatches) Then
            OpenBatch()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' The About dialog is modal and needs no permission.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Dim init As About
        init = New About
        init.ShowDialog()
    End Sub

    ''' <summary>
    ''' When the PollPHINMS right is missing this handler does nothing at all, with no message,
    ''' unlike the other guarded handlers.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As AutomatedImport
        If DataService.isauthorized(g_UserID, globals.Functions.PollPHINMS) Then
            f = New AutomatedImport
            f.MdiParent = Me
            f.Show()
        End If

    End Sub

    ''' <summary>
    ''' A new ImportEx is created on every call and replaces the reference in frmImportEx, so saving
    ''' and printing work on the most recently opened instance.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmImportEx = New ImportEx
        frmImportEx.MdiParent = Me
        frmImportEx.Show()
    End Sub

    ''' <summary>
    ''' Opens the path field selection modally with this form as owner and without a permission
    ''' check.
    ''' </summary>
    Private Sub btnConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As SelectPathFields

        f = New SelectPathFields
        f.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Requires frmImportEx to have been created. The path report tab is saved as RTF, keeping its
    ''' formatting, and the raw tab as plain text; with any other tab selected, no file is written
    ''' even after a name was chosen.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveFileDialog1.ShowDialog()
        If SaveFileDialog1.FileName <> "" Then
            If frmImportEx.TabControl1.SelectedIndex = globals.TabIndex.PathReport Then
                frmImportEx.rtfPathReport.SaveFile(SaveFileDialog1.FileName, RichTextBoxStreamType.RichText)
            End If
            If frmImportEx.TabControl1.SelectedIndex = globals.TabIndex.Raw Then
                frmImportEx.rtfHL7.SaveFile(SaveFileDialog1.FileName, RichTextBoxStreamType.PlainText)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Hidden print source, created with the form and kept for its lifetime; it holds the last
    ''' printed content between print jobs.
    ''' </summary>
    Private myRichTextBoxEx As New RichTextBoxEx()
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PrintRichTextContents()
    End Sub

    Public Sub PrintRichTextContents()
        ' Transfer the text from the main, visible Rich Text Box
        ' to the invisible control in RichTextBoxEx

        If frmImportEx IsNot Nothing Then
            ' Only the path report and raw tabs load new content. If frmImportEx is Nothing or
            ' another tab is selected, the previous contents are printed again, or nothing on the
            ' first call.
            If frmImportEx.TabControl1.SelectedIndex = globals.TabIndex.PathReport Then
                ' The path report is copied as RTF so its formatting prints, while the raw HL7 is
                ' copied as plain text.
                myRichTextBoxEx.Rtf = frmImportEx.rtfPathReport.Rtf
            End If
            If frmImportEx.TabControl1.SelectedIndex = globals.TabIndex.Raw Then
                myRichTextBoxEx.Text = frmImportEx.rtfHL7.Text
            End If
        End If

        ' Attach event handlers for the PrintDocument object's
        ' BeginPrint, EndPrint and PrintPage events

        RemoveHandler PrintDocument1.BeginPrint, AddressOf printDoc_BeginPrint
        ' Handlers are removed before being added so repeated prints do not stack subscriptions;
        ' stacked PrintPage handlers would each advance m_nFirstCharOnPage and skip text.
        ' RemoveHandler on a handler not yet attached does nothing, so the first call works too.
        RemoveHandler PrintDocument1.PrintPage, AddressOf printDoc_PrintPage
        RemoveHandler PrintDocument1.EndPrint, AddressOf printDoc_EndPrint
        AddHandler PrintDocument1.BeginPrint, AddressOf printDoc_BeginPrint
        AddHandler PrintDocument1.PrintPage, AddressOf printDoc_PrintPage
        AddHandler PrintDocument1.EndPrint, AddressOf printDoc_EndPrint

        ' Print using the PrintDocument object
        PrintDocument1.Print()
    End Sub
    ''' <summary>
    ''' Each print job starts from the first character, so a second job does not continue where the
    ''' previous one stopped.
    ''' </summary>
    Private Sub printDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        m_nFirstCharOnPage = 0
    End Sub
    ''' <summary>
    ''' Each call returns the next start index. For example, with TextLength 5000, the first page
    ''' might return 2300, so HasMorePages is True; a second call returning 5000 sets it False and
    ''' printing stops.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Print next page of RichTextBoxEx contents


        ' FormatRange will print as much of the RichTextBoxEx contents
        ' as will fit into the page, and it will return the index of the
        ' first character on the next page.

        m_nFirstCharOnPage = myRichTextBoxEx.FormatRange(False, e, m_nFirstCharOnPage, myRichTextBoxEx.TextLength)

        ' Set HasMorePages according to whether more content
        ' remains to be printed.

        If (m_nFirstCharOnPage < myRichTextBoxEx.TextLength) Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If
    End Sub
    ''' <summary>
    ''' Called once per job after the last page, so FormatRangeDone pairs with the FormatRange calls
    ''' made while printing.
    ''' </summary>
    Private Sub printDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        myRichTextBoxEx.FormatRangeDone()
    End Sub
    ''' <summary>
    ''' Shared position across BeginPrint, PrintPage and EndPrint; meaningful only while a print job
    ''' is running.
    ''' </summary>
    Private m_nFirstCharOnPage As Integer


    ''' <summary>
    ''' Uses frmStartup as parent, which is this same form once Startup_Load has run.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        Dim f As PHINMSQueueStatus


        If DataService.isauthorized(g_UserID, globals.Functions.ViewPHINMS) Then
            f = New PHINMSQueueStatus
            f.MdiParent = frmStartup
            f.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If


    End Sub

    ''' <summary>
    ''' Requires frmWorkbench to exist; fields are refreshed first, then the workbench redraws its
    ''' details.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefreshVisibleFields()
        frmWorkbench.ShowDetails()
    End Sub

    ''' <summary>
    ''' Moves to the previous message by selecting its neighbour. With index 0 selected nothing
    ''' changes, and with nothing selected the handler does nothing.
    ''' </summary>
    Private Sub btnBackward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmWorkbench.lstMessages.SelectedItems.Count > 0 Then
            Dim index As Integer = frmWorkbench.lstMessages.SelectedIndices(0)
            If index > 0 Then
                frmWorkbench.lstMessages.Items(index - 1).Selected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves to the next message. With 10 items and index 9 selected, 9 &lt; 9 is false, so the
    ''' selection stays on the last item.
    ''' </summary>
    Private Sub btnForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With frmWorkbench
            If .lstMessages.SelectedItems.Count > 0 Then
                Dim index As Integer = .lstMessages.SelectedIndices(0)
                If index < .lstMessages.Items.Count - 1 Then
                    .lstMessages.Items(index + 1).Selected = True
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Opened modally with this form as owner, so the main window is blocked until the field setup
    ''' closes.
    ''' </summary>
    Private Sub mnuAbstractDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbstractDisplay.Click
        Dim f As SelectAbstractFields

        If DataService.isauthorized(g_UserID, globals.Functions.SetupAbstractDisplay) Then
            f = New SelectAbstractFields
            f.Owner = Me
            f.ShowDialog()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' Placed at the top-left of the screen through a manual start position, then shown modally.
    ''' </summary>
    Private Sub mnuPathlabDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPathlabDisplay.Click
        Dim f As SelectPathFields

        If DataService.isauthorized(g_UserID, globals.Functions.SetupHL7PathDisplay) Then
            f = New SelectPathFields

            f.StartPosition = FormStartPosition.Manual
            f.Location = New Point(0, 0)
            f.Owner = Me
            f.ShowDialog()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' Any one of the three settings rights is enough. Visual Basic Or does not short-circuit, so
    ''' all three isauthorized calls run even when the first returns True.
    ''' </summary>
    Private Sub mnuSystemConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemConfig.Click


        If DataService.isauthorized(g_UserID, globals.Functions.DatabaseAndPHINMSSettings) _
            Or DataService.isauthorized(g_UserID, globals.Functions.ReportFilteringAutocodingSettings) _
            Or DataService.isauthorized(g_UserID, globals.Functions.MiscellaneousSettings) Then


            Dim init As Configuration

            init = New Configuration
            init.MdiParent = Me
            init.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' Same previous-message navigation as btnBackward_Click: no action at index 0 or with no
    ''' selection.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmWorkbench.lstMessages.SelectedItems.Count > 0 Then
            Dim index As Integer = frmWorkbench.lstMessages.SelectedIndices(0)
            If index > 0 Then
                frmWorkbench.lstMessages.Items(index - 1).Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same next-message navigation as btnForward_Click: no action on the last item or with no
    ''' selection.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With frmWorkbench
            If .lstMessages.SelectedItems.Count > 0 Then
                Dim index As Integer = .lstMessages.SelectedIndices(0)
                If index < .lstMessages.Items.Count - 1 Then
                    .lstMessages.Items(index + 1).Selected = True
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens a new RTFTableTest window each time, without a parent or a permission check.
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As RTFTableTest
        frm = New RTFTableTest
        frm.Show()
    End Sub

    ''' <summary>
    ''' Same behaviour as btnExportAbstracts_Click: the export window is non-modal but owned by this
    ''' form.
    ''' </summary>
    Private Sub MenuItem7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        Dim init As ExportAbstracts

        If DataService.isauthorized(g_UserID, globals.Functions.ExportAbstracts) Then
            init = New ExportAbstracts
            init.Owner = Me
            init.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub



    ''' <summary>
    ''' Keeps a single Batches window in frmBatches, creating a new one only when none exists yet or
    ''' the old one was closed and disposed.
    ''' </summary>
    Private Sub OpenBatch()
        If frmBatches Is Nothing Then
            frmBatches = New Batches
        Else
            If frmBatches.IsDisposed Then
                frmBatches = New Batches
            End If
        End If

        ' Parent, position and maximized state are set on every call, so reopening an existing
        ' window also restores it to full size.
        frmBatches.MdiParent = Me
        frmBatches.Top = 0
        frmBatches.Left = 0
        frmBatches.WindowState = FormWindowState.Maximized
        frmBatches.Show()
        frmBatches.Focus()

    End Sub

    ''' <summary>
    ''' Toolbar counterpart of mnuBrowseReports_Click.
    ''' </summary>
    Private Sub btnOpenBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenBatch.Click
        If DataService.isauthorized(g_UserID, globals.Functions.OpenBatches) Then
            OpenBatch()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnExportAbstracts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportAbstracts.Click
        Dim init As ExportAbstracts
        If DataService.isauthorized(g_UserID, globals.Functions.ExportAbstracts) Then
            init = New ExportAbstracts
            init.Owner = Me
            init.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' The import runs only when the dialog returns OK and a file name is present, with the same
    ''' False second argument used for command-line imports.
    ''' </summary>
    Private Sub ImportBatch()
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog1.FileName <> "" Then
                Process.Import(OpenFileDialog1.FileName, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the form's default instance modally; the form itself does the pipe-delimited import.
    ''' </summary>
    Private Sub ImportPipeformattedFile()
        ImportPipedFile.ShowDialog()
    End Sub


    ''' <summary>
    ''' After the import, the batches window is brought forward when one exists and is not disposed.
    ''' </summary>
    Private Sub btnImportBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportBatch.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ImportHL7Files) Then
            ImportBatch()
            If frmBatches IsNot Nothing AndAlso Not frmBatches.IsDisposed Then
                frmBatches.Focus()
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub btnPHINMSQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPHINMSQ.Click
        Dim f As PHINMSQueueStatus
        If DataService.isauthorized(g_UserID, globals.Functions.ViewPHINMS) Then
            f = New PHINMSQueueStatus
            f.MdiParent = frmStartup
            f.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' Shows the user maintenance default instance, owned by this form, with no permission check
    ''' here.
    ''' </summary>
    Private Sub mnuUserMaintainence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUserMaintainence.Click
        User.Owner = Me
        User.Show()
    End Sub

    ''' <summary>
    ''' Checks a role number through hasrole instead of a globals.Functions right, unlike the other
    ''' guarded handlers.
    ''' </summary>
    Private Sub mnuDeleteBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DataService.hasrole(g_UserID, 2) Then
            DeleteBatch.ShowDialog()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' Menu counterpart of btnImportBatch_Click, without bringing the batches window forward
    ''' afterwards.
    ''' </summary>
    Private Sub MenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ImportHL7Files) Then
            ImportBatch()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' Menu counterpart of btnImportBatch2_Click, guarded by the same ImportPipeDelimited right.
    ''' </summary>
    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ImportPipeDelimited) Then
            ImportPipeformattedFile()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' The pipe-delimited display setup is shown modally as an owned default instance.
    ''' </summary>
    Private Sub mnuPathlabDisplay2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPathlabDisplay2.Click
        If DataService.isauthorized(g_UserID, globals.Functions.SetupPipePathDisplay) Then
            SelectPipePathFields.Owner = Me
            SelectPipePathFields.ShowDialog()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' Uses the form's default instance, so repeated clicks reuse one window, and Visual Basic
    ''' creates a fresh one after the previous one is disposed.
    ''' </summary>
    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        If DataService.isauthorized(g_UserID, globals.Functions.QuerySearchTerms) Then
            ManageFilterTerms.MdiParent = Me
            ManageFilterTerms.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    ''' <summary>
    ''' The pre-negation and post-negation tables are both guarded by the same QueryNegation right.
    ''' </summary>
    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        If DataService.isauthorized(g_UserID, globals.Functions.QueryNegation) Then
            PrenegationTermsTable.MdiParent = Me
            PrenegationTermsTable.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        If DataService.isauthorized(g_UserID, globals.Functions.QueryNegation) Then
            PostnegationTermsTable.MdiParent = Me
            PostnegationTermsTable.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' The batch management window fills the parent area and receives focus after it is shown.
    ''' </summary>
    Private Sub MenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem19.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ManageImportBatches) Then
            ManageBatches.MdiParent = Me
            ManageBatches.Top = 0
            ManageBatches.Left = 0
            ManageBatches.WindowState = FormWindowState.Maximized
            ManageBatches.Show()
            ManageBatches.Focus()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    Private Sub btnImportBatch2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportBatch2.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ImportPipeDelimited) Then
            ImportPipeformattedFile()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' The audit log opens maximized inside this window.
    ''' </summary>
    Private Sub MenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem18.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ViewAuditLog) Then
            Audit.WindowState = FormWindowState.Maximized
            Audit.MdiParent = Me
            Audit.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' frmWorkbench must already be assigned, because IsDisposed is read from it; a closed
    ''' workbench is replaced by a new one. Source is set before Show.
    ''' </summary>
    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ReviewConsults) Then
            If frmWorkbench.IsDisposed Then
                frmWorkbench = New Workbench
            End If
            frmWorkbench.MdiParent = frmStartup
            frmWorkbench.Source = "held"
            frmWorkbench.Show()

        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' The pipe-format test window is an MDI child of this form.
    ''' </summary>
    Private Sub MenuItem20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem20.Click
        If DataService.isauthorized(g_UserID, globals.Functions.TestPipeDelimited) Then
            TestPipeformat.MdiParent = Me
            TestPipeformat.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' Same behaviour as btnSearch_Click: the global search opens maximized inside this window.
    ''' </summary>
    Private Sub MenuItem21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem21.Click
        If DataService.isauthorized(g_UserID, globals.Functions.GlobalSearch) Then
            GlobalSearch.MdiParent = Me
            GlobalSearch.WindowState = FormWindowState.Maximized
            GlobalSearch.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    Private Sub MenuItem22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem22.Click
    End Sub

    ''' <summary>
    ''' Role management is pinned to the top-left and sized from the current client height, for
    ''' example 800 gives a height of 740.
    ''' </summary>
    Private Sub MenuItem23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem23.Click
        If DataService.isauthorized(g_UserID, globals.Functions.RoleMaintenance) Then
            RoleManagement.MdiParent = Me
            RoleManagement.Location = New Point(0, 0)
            RoleManagement.Height = Me.ClientSize.Height - 60

            RoleManagement.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' Centred on the parent window when shown.
    ''' </summary>
    Private Sub MenuItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem24.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ManagePasswordPolicy) Then
            ManagePasswordPolicy.MdiParent = Me
            ManagePasswordPolicy.StartPosition = FormStartPosition.CenterParent
            ManagePasswordPolicy.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub


    ''' <summary>
    ''' The data validation window is an MDI child of this form.
    ''' </summary>
    Private Sub MenuItem26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem26.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ManageDataValidation) Then
            ManageDataValidation.MdiParent = Me
            ManageDataValidation.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' The error handling window is an MDI child of this form.
    ''' </summary>
    Private Sub MenuItem27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem27.Click
        If DataService.isauthorized(g_UserID, globals.Functions.ManageErrorHandling) Then
            ManageErrorHandling.MdiParent = Me
            ManageErrorHandling.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If


    End Sub

    ''' <summary>
    ''' Deletion needs both the right and a Yes answer; a No deletes nothing. The count from
    ''' deletenonreportables is reported, for example 12 gives "12 non-reportable records have been
    ''' deleted.".
    ''' </summary>
    Private Sub MenuItem28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem28.Click
        Dim result As Integer
        If DataService.isauthorized(g_UserID, globals.Functions.RemoveAllNonreportables) Then
            ' Chr(13) & Chr(10) splits the confirmation text onto two lines.
            If MsgBox("You have selected to remove all nonreportable cases from the database. " & Chr(13) & Chr(10) & "Are you sure you want to proceed?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                result = DataService.deletenonreportables()
                MsgBox(CStr(result) & " non-reportable records have been deleted.", MsgBoxStyle.Information, "eMaRC Plus")
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If

    End Sub

    Private Sub MenuItem29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem29.Click


    End Sub

    ''' <summary>
    ''' Toolbar counterpart of MenuItem21_Click, guarded by the same GlobalSearch right.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        If DataService.isauthorized(g_UserID, globals.Functions.GlobalSearch) Then
            GlobalSearch.MdiParent = Me
            GlobalSearch.WindowState = FormWindowState.Maximized
            GlobalSearch.Show()
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If
    End Sub

    ''' <summary>
    ''' The message form is built before the permission check. The text of the first selected
    ''' workbench item is the key used to fetch the raw HL7 message, so the workbench must be
    ''' visible with a message selected.
    ''' </summary>
    Private Sub btnHL7Format_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHL7Format.Click
        Dim frm As New HL7Message
        If DataService.isauthorized(g_UserID, globals.Functions.OpenBatches) Then
            If frmWorkbench.Visible AndAlso frmWorkbench.lstMessages.SelectedItems.Count > 0 Then
                frm.rtfHL7.Text = DataService.GetHL7Message(frmWorkbench.lstMessages.SelectedItems(0).Text)
                frm.ShowDialog()
            Else
                MsgBox("You need to have a batch open and a message selected to view the raw HL7 message.", MsgBoxStyle.Information, "eMaRC Plus")
            End If
        Else
            MsgBox("You do not have sufficient privilege to perform this function.", MsgBoxStyle.Information, "eMaRC Plus")
        End If


    End Sub
End Class
