' Holds the state and helpers shared by the abstracting screens: HL7 segment mapping tables and
' their views, display and configuration flags, the late-bound data service with its connections,
' and enumerations used across forms. OpenDBConnection must run first, because it creates
' DataService, and Initialize then loads the dictionary, NegEx settings, parser maps and lookup
' forms. LoadAbstractFields builds a scrolling panel of controls on a tab page, each named by its
' NAACCR item number. InitAbstract, LoadAbstract, ClearAbstract and SaveAbstracts find those
' controls by name to fill them or to pack their values into a fixed-width abstract string. The
' autocode functions scan NegEx-marked report text for delimited term IDs, and ShowToolTip offers
' the resulting histology and site suggestions in the workbench tip panel.
Imports Entities
Imports NegEx

Module globals
#Region "GlobalVariable declarations"
    'Global hl7 field mapping tables (MAPPING tables)
    'variables to sync up textbox contents with field lengths from mapping tables
    Friend vwdatamap_pid As DataView
    Friend vwdatamap_msh As DataView
    Friend vwdatamap_pv1 As DataView
    Friend vwdatamap_orc As DataView
    Friend vwdatamap_obr As DataView
    Friend vwdatamap_obx As DataView
    'reference variables for above tables
    Friend datamap_pid As DataTable
    Friend datamap_msh As DataTable
    Friend datamap_pv1 As DataTable
    Friend datamap_orc As DataTable
    Friend datamap_obr As DataTable
    Friend datamap_obx As DataTable
    Friend datamap_pipe As DataTable
    Friend dtSiteConfirmation As DataTable
    ''' <summary>
    ''' LoadAbstractFields replaces this table on every call. InitAbstract, LoadAbstract,
    ''' SaveAbstracts and GetPrompt all read the latest copy, so the layout built on a page and the
    ''' columns read back from it must come from the same selection. Rows carry section,
    ''' Description, prompting, naaccr_item_no, FieldLength, ColumnStart, DefaultValue, colours and
    ''' Prompt.
    ''' </summary>
    Public g_selectedabstractfields As DataTable
    Public g_criticalfields As DataTable 'table of fields that go on messages tab
    ''' <summary>
    ''' InitAbstract reads two columns from each row: naaccrtext names the panel control, and
    ''' obxtext names the column of the message row copied into it.
    ''' </summary>
    Public g_obxmaptable As New DataTable 'maps naaccr item numbers to obx text for required obx values
    ''' <summary>
    ''' SetDirtyFlag sets this to True when any wired control changes. LoadAbstract and
    ''' SaveAbstracts reset it to False.
    ''' </summary>
    Public g_isabstractdirty As Boolean
    Public g_objHL7Parser As HL7Parser
    Public g_Dictionary As New DataTable
    Public g_oNegEx As New NegEx.NegEx
    ''' <summary>
    ''' Initialize fills these report-display preferences through DataService.ReadFilter, passing
    ''' them by reference.
    ''' </summary>
    Public blncomplete As Boolean
    Public blnreview As Boolean
    Public blnconsult As Boolean
    Public blnexported As Boolean
    Public blnnonreportable As Boolean
    Public blnnonrelevant As Boolean
    ''' <summary>
    ''' These are 1-based positions in the fixed-width abstract string, read in Initialize.
    ''' SaveAbstracts writes up to 15 characters of report number and of lab ID at them.
    ''' </summary>
    Public g_ColPathReportNo As Integer
    Public g_ColLabIDNo As Integer
    Public g_OptionalColumn As String
    ''' <summary>
    ''' LoadPSiteForm and LoadHistologyForm create these forms. ShowPSiteLookup uses frmPSite as it
    ''' stands, while ShowHistologyICDO3Lookup creates frmHistType only if it is still Nothing.
    ''' </summary>
    Public frmPSite As PSiteLookup
    Public frmHistType As HistologyLookup
    Public g_blnReloadBatch As Boolean

    ''' <summary>
    ''' These are declared as Object because their concrete class depends on the configured database
    ''' type, which makes every call on them late-bound.
    ''' </summary>
    Friend g_con As Object
    Friend g_conPhinms As Object
    ''' <summary>
    ''' This holds an instance of dataservice.DataManager, loaded by reflection in OpenDBConnection
    ''' or CheckDBConnection. Its members are resolved only at run time, so a misspelt method name
    ''' fails when that line runs rather than at compile time.
    ''' </summary>
    Public DataService As Object
    Public g_UserID As String
    Public g_Role As Integer
    Public g_loggedon As Boolean
    Public g_blnUpdateExportedAbstract As Boolean
    ''' <summary>
    ''' ShowToolTip reads these arrays to build the suggestion lists. histcodes is read from index 0
    ''' and psites from index 1, and empty entries are skipped in both.
    ''' </summary>
    Friend histcodes As Object
    Friend psites As Object
    ''' <summary>
    ''' Initialize passes this name both to DataService.m_datamap and to the HL7Parser constructor,
    ''' so both use the same mapping table.
    ''' </summary>
    Public g_maptable As String = "DATAMAP_2_5_1"
    ''' <summary>
    ''' Initialize copies this into NegEx before loading its configuration file, and then replaces
    ''' the NegEx setting with the IgnorePunctuationForSearch option.
    ''' </summary>
    Public g_IgnorePunctuation As Boolean
    Public g_ExceptionHandler As Entities.ExceptionHandler
    Public g_blnHideErrors As Boolean
    Public g_sParsedTextWithIDs As String()
    Public g_sParsedTextWithoutIDs As String()
    Public g_sNegatedFilterTerms As String()
    Public g_Group1Text As String
    Public g_Group2Text As String
    Public g_Group1HTMLText As String
    Public g_Group2HTMLText As String()
    Public g_MakeMelanomaSkinNonreportable As Boolean

    Public Const PSITECOL As Integer = 291
    Public Const PSITEWIDTH As Integer = 4
    Public Const BEHAVIORCOL As Integer = 305
    Public Const BEHAVIORWIDTH As Integer = 1
    Public Const HISTCOL As Integer = 301
    Public Const HISTWIDTH As Integer = 4
#End Region
#Region "Global forms"
    ''' <summary>
    ''' frmBatches and frmWorkbench are created when the module is first used. The other three forms
    ''' start as Nothing. Much of the code below reaches into frmWorkbench's pnlTip, lstMessages and
    ''' tababstracts.
    ''' </summary>
    Friend WithEvents frmStartup As startup
    Friend WithEvents frmImportEx As ImportEx
    Friend WithEvents frmConfigure As Configuration
    Friend WithEvents frmBatches As New Batches
    Friend WithEvents frmWorkbench As New Workbench
#End Region
#Region "Enumerations"
    ''' <summary>
    ''' SaveAbstracts passes these values to DataService.loguseraction. The number is what gets
    ''' recorded, so renumbering a member changes how later log entries read. The numbers are
    ''' grouped by hundreds and tens per kind of action.
    ''' </summary>
    Public Enum UserAction
        'abstracting actions
        CreateNewAbstract = 30
        DeleteAbstract = 31
        UpdateAbstract = 32
        ExportAbstract = 33
        ' user maintenance actions
        CreateUser = 20
        DeleteUser = 21
        ChangeRoleForUser = 22
        ChangePassword = 24
        ' batch actions
        ImportBatchManually = 11
        ChangeStatus = 12
        DeleteBatch = 13
        AssignBatchToUser = 14
        ' system actions
        ImportBatchFromPHINMS = 1001
        ImportError = 1002
        MessageSkipped = 2001       ' user encountered a missing required field
        DataItemSkipped = 2002      ' user encountered an invalid data item
        BatchAborted = 2003         ' user is forced to abort batch due to exception handling settings or invalid data
        DataTruncated = 2004        ' valid data item was truncated.
        ' dataaccess actions
        LoggedIn = 40
        LoggedOut = 41
        InvalidLogin = 42
        ReportAccessed = 43
    End Enum

    Public Enum ErrType
        UserTypeDataItemValidation = 1
        MissingRequiredDataItem = 2
        LengthValidation = 3
        SegmentError = 4
    End Enum

    ''' <summary>
    ''' These values are not in declaration order, and members with the same names in ProcessStatus
    ''' and ReportabilityAtImport carry different numbers. For example, Nocancer is 4 here, 5 in
    ''' ProcessStatus and 3 in ReportabilityAtImport, so casting between these enums by number mixes
    ''' up statuses.
    ''' </summary>
    Public Enum ReportabilityStatus
        Nocancer = 4
        Reportable = 1
        Nonreportable = 3
        ManualNonreportable = 5
        ManualReportable = 6
    End Enum

    Public Enum ProcessStatus
        Review = 0
        Complete = 1
        Consult = 2
        Nonreportable = 3
        Followback = 4
        Nocancer = 5
    End Enum

    Public Enum Functions
        ImportHL7Files = 1
        ImportPipeDelimited = 2
        PollPHINMS = 3
        ViewPHINMS = 4
        TestHL7 = 5
        TestPipeDelimited = 6
        OpenBatches = 7
        ExportAbstracts = 8
        GlobalSearch = 9
        ReviewConsults = 10
        ManageImportBatches = 11
        ViewAuditLog = 12
        UserMaintenance = 13
        DatabaseAndPHINMSSettings = 14
        ReportFilteringAutocodingSettings = 15
        MiscellaneousSettings = 16
        SetupAbstractDisplay = 17
        SetupHL7PathDisplay = 18
        SetupPipePathDisplay = 19
        QuerySearchTerms = 20
        UpdateSearchTerms = 21
        QueryNegation = 24
        UpdateNegation = 25
        ChangeOwnPassword = 28
        RoleMaintenance = 29
        ManagePasswordPolicy = 30
        ManageDataValidation = 33
        ManageErrorHandling = 34
        RemoveAllNonreportables = 35
        ManageRoles = 36
    End Enum

    Public Enum ManualReportability
        No = 0
        Yes = 1
    End Enum


    Public Enum ReportabilityAtImport
        Reportable = 1
        Nonreportable = 2
        Nocancer = 3
    End Enum

    ''' <summary>
    ''' Each No/Yes pair below takes the default values 0 and 1.
    ''' </summary>
    Public Enum BehaviorAutcode
        No
        Yes
    End Enum

    Public Enum BehaviorManualCode
        No
        Yes
    End Enum

    Public Enum HistologyAutocode
        No
        Yes
    End Enum

    Public Enum HistologyManualCode
        No
        Yes
    End Enum

    Public Enum SiteAutocode
        No
        Yes
    End Enum

    Public Enum SiteManualCode
        No
        Yes
    End Enum

    ''' <summary>
    ''' SiteAndHistology is 3, which equals Site (1) plus Histology (2).
    ''' </summary>
    Public Enum autocodestatus
        Site = 1
        Histology = 2
        SiteAndHistology = 3
    End Enum

    Public Enum SearchType
        Exact = 1
        StartsWith = 2
        EndsWith = 3
        Contains = 4
        Range = 5
        DateRange = 6
    End Enum

    ''' <summary>
    ''' The tabs of the import window: the formatted path report first, then the raw HL7 text.
    ''' </summary>
    Public Enum TabIndex
        PathReport = 0
        Raw = 1
    End Enum

    ''' <summary>
    ''' This enum shares its name with Entities.ExceptionHandler. That is why g_ExceptionHandler
    ''' above names the Entities class in full, so that it is not bound to this enum.
    ''' </summary>
    Public Enum ExceptionHandler
        AbortBatch = 1
        SkipMessage = 2
        SkipDataItem = 3
        WriteInvalidValue = 4
        Truncate = 5
    End Enum
#End Region


#Region "Functions creating abstract form and adding eventhandlers, validations"
    'setting global variables to tables of hl7 fields for each hl7 segment
    Public Sub LoadDataSegmentsViews()

        ' The datamap_ tables must already be assigned, which Initialize does just before calling
        ' this. A new view carries no RowFilter, so RefreshVisibleFields has to run again
        ' afterwards to hide non-printing fields.
        vwdatamap_pid = New DataView(datamap_pid)
        vwdatamap_msh = New DataView(datamap_msh)
        vwdatamap_pv1 = New DataView(datamap_pv1)
        vwdatamap_orc = New DataView(datamap_orc)
        vwdatamap_obr = New DataView(datamap_obr)
        vwdatamap_obx = New DataView(datamap_obx)
    End Sub
    'filter hl7 field tables to only include visible hl7 fields
    Friend Sub RefreshVisibleFields()

        ' String.Format turns True into the text "[Print]='True'". The filter therefore compares
        ' the Print column against the literal text True.
        vwdatamap_msh.RowFilter = String.Format("[Print]='{0}'", True)
        vwdatamap_pid.RowFilter = String.Format("[Print]='{0}'", True)
        vwdatamap_pv1.RowFilter = String.Format("[Print]='{0}'", True)
        vwdatamap_orc.RowFilter = String.Format("[Print]='{0}'", True)
        vwdatamap_obr.RowFilter = String.Format("[Print]='{0}'", True)
        vwdatamap_obx.RowFilter = String.Format("[Print]='{0}'", True)
    End Sub

    ''' <summary>
    ''' The method builds a hidden panel named "pnl" plus the page name, adds one caption label and
    ''' one input control per selected field, and names each control after its NAACCR item number. A
    ''' prompting of "T" gives a lookup combobox, "X" gives a tall multiline box under the label,
    ''' and anything else gives a single-line box. Item numbers 400 and 522 also get lookup buttons.
    ''' After that come three hidden textboxes and the shared tip panel, and the panel is shown only
    ''' once everything is placed.
    ''' </summary>
    Friend Sub LoadAbstractFields(ByVal Page As TabPage)
        Dim lblCaption As Label
        Dim cboLookUp As ComboBox
        Dim txtData As TextBox
        Dim rowFields As DataRow
        Dim dt As DataTable
        Dim newFont As Font
        Dim yPos As Integer
        Dim xPos As Integer
        Dim lblColumnDescription As Label
        Dim strprompt As String = ""
        Dim panel1 As Panel
        Dim strsection As String
        dt = New DataTable
        panel1 = New Panel
        panel1.Visible = False
        panel1.AutoScroll = True
        ' The panel takes the page's size and is anchored on all four sides, so it resizes with
        ' the page. AutoScroll adds scrollbars once yPos2 runs past the visible height.
        panel1.Height = Page.Height
        panel1.Anchor = AnchorStyles.Bottom + AnchorStyles.Left + AnchorStyles.Right + AnchorStyles.Top
        panel1.Width = Page.Width
        panel1.Name = "pnl" & Page.Name
        Page.Controls.Add(panel1)
        g_selectedabstractfields = DataService.GetUserSelectedAbstractFields
        'set relative left top position of items
        xPos = 10
        yPos = 10
        Dim xPos2 As Integer = 160
        Dim yPos2 As Integer = 1
        Dim lbltext As String = ""
        'define the font for labels
        newFont = New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Point)

        For Each rowFields In g_selectedabstractfields.Rows
            ' A bold header is written whenever the section differs from the previous row, so rows
            ' must arrive grouped by section. Sections A, A, B give two headers, while A, B, A
            ' give three. Each header advances the layout by 24 px.
            If lbltext <> rowFields("section") Then
                lblCaption = New Label
                lblCaption.Text = rowFields("section")
                lblCaption.Left = xPos
                lblCaption.TextAlign = ContentAlignment.MiddleLeft
                lblCaption.Height = 20
                lblCaption.Font = New Font("Arial", 9, FontStyle.Bold, GraphicsUnit.Point)
                lblCaption.Width = 300
                panel1.Controls.Add(lblCaption)
                lblCaption.Top = yPos2
                yPos2 = yPos2 + 24
                lbltext = rowFields("section")
            End If
            'create and position label
            lblCaption = New Label
            lblCaption.Font = newFont
            lblCaption.AutoSize = False
            lblCaption.Width = 150
            'create a graphics object so that we can determine lenght of text and adjust the spaceing
            Dim gfxDC As Graphics = lblCaption.CreateGraphics
            ' MeasureString with a width of 150 wraps the description at the label's width. The
            ' height it returns is therefore the wrapped height, and it also drives the row
            ' advance at the end of the loop. A measured height of 30 puts the next row 40 px
            ' lower.
            Dim tabSize As SizeF = gfxDC.MeasureString(rowFields("Description"), lblCaption.Font, 150)
            gfxDC.Dispose()
            lblCaption.Text = rowFields("Description")
            lblCaption.Left = xPos
            lblCaption.Height = tabSize.Height
            lblCaption.Top = yPos2
            panel1.Controls.Add(lblCaption)

            strprompt = rowFields("prompting")

            'create and position the lookup combobox or textbox
            'note: we append the naaccr item numbers to the names of the lookup combobox and the textbox

            Select Case strprompt
                Case "T" 'this field should form a dropdown table
                    cboLookUp = New ComboBox
                    cboLookUp.DropDownStyle = ComboBoxStyle.DropDown
                    cboLookUp.BackColor = Color.White
                    ' Naming the control after its item number is how the other methods locate it
                    ' later with Controls.Find.
                    cboLookUp.Name = rowFields("naaccr_item_no")

                    'get fore and backcolors specified in setup display
                    If Not IsDBNull(rowFields("forecolor")) Then
                        ' Colours are stored as numeric ARGB values. A null or non-numeric entry
                        ' leaves the control's default colour in place.
                        If IsNumeric(rowFields("forecolor")) Then cboLookUp.ForeColor = _
                        Color.FromArgb(rowFields("forecolor"))
                    End If
                    If Not IsDBNull(rowFields("backcolor")) Then
                        If IsNumeric(rowFields("backcolor")) Then cboLookUp.BackColor = _
                        Color.FromArgb(rowFields("backcolor"))
                    End If

                    ' Under Mono a list binds only to a binding context that it has when its data
                    ' source is set, and the page is not on the form yet.
                    cboLookUp.BindingContext = New BindingContext
                    ' If the lookup call fails, the exception is swallowed and the combobox stays
                    ' without items, while the layout of the remaining fields carries on.
                    Try
                        cboLookUp.DataSource = DataService.GetLookupTable(rowFields("PromptingValue"))
                    Catch ex As Exception

                    End Try

                    ' The list shows the Label column and stores the Code column as its value.
                    ' With no item selected, callers set SelectedValue by code later.
                    cboLookUp.DisplayMember = "Label"
                    cboLookUp.ValueMember = "Code"
                    cboLookUp.SelectedIndex = -1
                    cboLookUp.Top = yPos2
                    cboLookUp.Left = xPos2
                    cboLookUp.Anchor = AnchorStyles.Left + AnchorStyles.Right + AnchorStyles.Top
                    ' The width fills the panel minus a 30 px right margin and minus the left
                    ' offset of the input column.
                    cboLookUp.Width = panel1.Width - 30 - xPos2
                    panel1.Controls.Add(cboLookUp)

                ' Multiline fields sit 24 px below their caption, span the panel from x = 10, and
                ' are 60 px high. yPos2 grows by 62 here, and by the caption height plus 10 at the
                ' end of the loop.
                Case "X"
                    txtData = New TextBox
                    txtData.Name = rowFields("naaccr_item_no")
                    ' MaxLength stops typing at the width of this field's slot in the fixed-width
                    ' string that SaveAbstracts builds.
                    txtData.MaxLength = rowFields("FieldLength")

                    'get fore and backcolors specified in setup display

                    If Not IsDBNull(rowFields("forecolor")) Then
                        If IsNumeric(rowFields("forecolor")) Then txtData.ForeColor = _
                        Color.FromArgb(rowFields("forecolor"))
                    End If
                    If Not IsDBNull(rowFields("backcolor")) Then
                        If IsNumeric(rowFields("backcolor")) Then txtData.BackColor = _
                        Color.FromArgb(rowFields("backcolor"))
                    End If

                    CType(txtData, TextBox).Multiline = True
                    txtData.Height = 60
                    txtData.Anchor = AnchorStyles.Left + AnchorStyles.Right + AnchorStyles.Top
                    txtData.Width = panel1.Width - 30
                    txtData.Top = yPos2 + 24
                    CType(txtData, TextBox).ScrollBars = ScrollBars.Vertical
                    txtData.Left = 10
                    yPos2 = yPos2 + 62
                    panel1.Controls.Add(txtData)
                ' Single-line boxes sit beside their caption. MoveonEnter makes Enter behave like
                ' Tab, so typing runs from field to field.
                Case Else
                    txtData = New TextBox
                    txtData.Name = rowFields("naaccr_item_no")
                    txtData.MaxLength = rowFields("FieldLength")

                    'get fore and backcolors specified in setup display

                    If Not IsDBNull(rowFields("forecolor")) Then
                        If IsNumeric(rowFields("forecolor")) Then txtData.ForeColor = _
                        Color.FromArgb(rowFields("forecolor"))
                    End If
                    If Not IsDBNull(rowFields("backcolor")) Then
                        If IsNumeric(rowFields("backcolor")) Then txtData.BackColor = _
                        Color.FromArgb(rowFields("backcolor"))
                    End If

                    ' MoveonEnter is attached only here, so multiline and combobox fields keep
                    ' Enter for themselves.
                    AddHandler txtData.KeyPress, AddressOf MoveonEnter
                    txtData.Top = yPos2
                    txtData.Left = xPos2
                    txtData.Anchor = AnchorStyles.Top + AnchorStyles.Left + AnchorStyles.Right
                    txtData.Width = panel1.Width - 30 - xPos2
                    panel1.Controls.Add(txtData)
            End Select

            'add event handlers for primary site look up form
            If rowFields("Prompting") = "F" Then
                If rowFields("naaccr_item_no") = 400 Then
                    Dim button As New Button
                    ' GDI+ opens the image file itself, so the path takes the system's separator.
                    Dim bitmap1 As New Bitmap(IO.Path.Combine(Application.StartupPath, "Images", "search.gif"))
                    button.Image = bitmap1
                    button.Width = 20
                    button.Name = "btn" & rowFields("naaccr_item_no")
                    ' With TabStop off, tabbing and Enter skip the button and move straight to the
                    ' next field.
                    button.TabStop = False
                    AddHandler button.Click, AddressOf ShowPSiteLookup
                    AddHandler txtData.KeyDown, AddressOf ShowPSiteLookup
                    ' The textbox ends 30 px from the panel's right edge, so this 20 px button
                    ' sits in the 5 px gap beside it and is anchored right so it follows resizes.
                    button.Left = panel1.Width - 25
                    button.Top = yPos2
                    button.Anchor = AnchorStyles.Right + AnchorStyles.Top
                    panel1.Controls.Add(button)
                End If

                'add event handlers for histology look up form
                If rowFields("naaccr_item_no") = 522 Then
                    Dim button As New Button
                    Dim bitmap1 As New Bitmap(IO.Path.Combine(Application.StartupPath, "Images", "search.gif"))
                    button.Image = bitmap1
                    button.Width = 20
                    button.Name = "btn" & rowFields("naaccr_item_no")
                    AddHandler button.Click, AddressOf ShowHistologyICDO3Lookup
                    AddHandler txtData.KeyDown, AddressOf ShowHistologyICDO3Lookup
                    button.Left = panel1.Width - 25
                    button.TabStop = False
                    button.Top = yPos2
                    button.Anchor = AnchorStyles.Right + AnchorStyles.Top
                    panel1.Controls.Add(button)

                End If
            End If

            ' The advance uses the caption's wrapped height plus a 10 px gap, whatever control
            ' type was placed on this row.
            yPos2 = yPos2 + lblCaption.Height + 10
        Next

        ' These hidden boxes are not among the selected fields. InitAbstract and LoadAbstract fill
        ' them by name, and SaveAbstracts reads them back by name.
        txtData = New TextBox
        txtData.Visible = False
        txtData.Name = "abstractorcomment"
        panel1.Controls.Add(txtData)

        txtData = New TextBox
        txtData.Visible = False
        txtData.Name = "pathlabid"
        panel1.Controls.Add(txtData)

        txtData = New TextBox
        txtData.Visible = False
        txtData.Name = "pathreportnumber"
        panel1.Controls.Add(txtData)
        ' A control can have only one parent, so adding pnlTip here moves it off whichever page
        ' panel held it before. It then shares a coordinate space with the fields, which
        ' ShowToolTip relies on when it places it beside a field.
        frmWorkbench.pnlTip.Visible = False
        panel1.Controls.Add(frmWorkbench.pnlTip)
        Page.Controls.Add(panel1)
        ' The panel stays hidden while its controls are added, so it appears only once fully laid
        ' out.
        panel1.Visible = True

    End Sub

    'handle the keydown event on pid1-7 and orc3 to show look up form for primary site
    Public Sub ShowPSiteLookup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The same handler serves the button's Click and the textbox's KeyDown. Key events pass
        ' only for F4, while clicks, whose arguments are plain EventArgs, open the form every
        ' time. The form must already exist from LoadPSiteForm, which also left it non-top-level,
        ' so it is switched back here.
        If e.GetType.Name = "KeyEventArgs" Then
            If Not CType(e, KeyEventArgs).KeyCode = Keys.F4 Then Exit Sub
        End If

        'populate the psites lookup form and display it
        frmPSite.Height = Screen.PrimaryScreen.Bounds.Size.Height - 50
        ' The form fills the screen height less 50 px, and the grid is kept 100 px shorter than
        ' the form to leave room for its other controls.
        frmPSite.dgLookup.Height = frmPSite.Height - 100
        frmPSite.dgLookup.RowHeadersVisible = False
        frmPSite.Top = 20
        frmPSite.TopLevel = True
        frmPSite.TopMost = True
        frmPSite.Show()

    End Sub

    'handle the keydown event on diagnosis fields to show look up form for histologyicdo3 type
    Public Sub ShowHistologyICDO3Lookup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This follows the same F4-or-click rule as ShowPSiteLookup and uses the same sizing.
        If e.GetType.Name = "KeyEventArgs" Then
            If Not CType(e, KeyEventArgs).KeyCode = Keys.F4 Then Exit Sub
        End If

        'populate the histologyicdo3 lookup form and display it
        If frmHistType Is Nothing Then frmHistType = New HistologyLookup

        frmHistType.Height = Screen.PrimaryScreen.Bounds.Size.Height - 50
        frmHistType.dgLookup.Height = frmHistType.Height - 100
        frmHistType.dgLookup.RowHeadersVisible = False
        frmHistType.Top = 20
        frmHistType.TopLevel = True
        frmHistType.TopMost = True
        frmHistType.Show()

    End Sub

    'Sets the IsAbstractDirty global flag to True when a control respondes to an event
    Public Sub SetDirtyFlag(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This is wired to change events in InitAbstract and LoadAbstract. The handlers are added
        ' after each control's value is first set.
        g_isabstractdirty = True
    End Sub


    '------------------------------------------
    'handles the validating event for a combobox - makes sure value entered is in the list
    'if invalid value is entered, causes an error to be thrown and it sets text to blank
    '------------------------------------------
    Public Function ValidateValue(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        ' This runs as the combobox's Validating handler, which LoadAbstract attaches. Empty text
        ' is accepted. Otherwise the text up to the first space is treated as a code and compared
        ' with the first column of each list row. On a match the text becomes that row's second
        ' column; otherwise validation is cancelled, a message names the field, the text is
        ' cleared, and the function falls through, returning False.
        Dim cbo As ComboBox = CType(sender, ComboBox)
        Dim rowview As DataRowView
        Dim lookupvalue As String
        'allow the user to enter null value
        If cbo.Text = "" Then Return True
        'loop through the valid list entries
        For Each rowview In cbo.Items
            lookupvalue = cbo.Text
            ' With typed text "1234 Some term", the code compared is "1234". A leading space
            ' leaves IndexOf at 0, so the whole text is compared.
            If lookupvalue.IndexOf(" ") > 0 Then lookupvalue = lookupvalue.Substring(0, lookupvalue.IndexOf(" "))
            'set validating true
            If Not IsDBNull(rowview.Item(0)) AndAlso lookupvalue = rowview.Item(0) Then
                CType(e, System.ComponentModel.CancelEventArgs).Cancel = False
                cbo.Text = rowview.Item(1)
                Return True
            End If
        Next
        'set validating false and display error message if valid value is not entered
        CType(e, System.ComponentModel.CancelEventArgs).Cancel = True
        MsgBox(cbo.Text & " is not a valid value for " & DataService.GetNAACCRNameByItemNumber(cbo.Name), _
                                             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "eMaRC Plus")
        cbo.Text = ""
    End Function

    'Put text into the tooltip
    Public Sub ShowToolTip(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Only the fields named 522 and 400 get a suggestion list. Each entry becomes a 16 px
        ' label starting at y = 24, and the panel is placed 20 px right of and below the focused
        ' field and sized to its entries. If the code array is Nothing, the method returns after
        ' adding the header and before positioning or showing the panel.
        frmWorkbench.ToolTip1.InitialDelay = 0
        Dim strprompt = globals.GetPrompt(sender.name)
        Dim i As Integer
        Dim x As Integer

        ' The name is compared as text "522" here, and below as the number 400 through late-bound
        ' conversion. Both match the names LoadAbstractFields gives.
        If sender.name = "522" Then 'clear pnltip and add suggested histology items
            frmWorkbench.pnlTip.Controls.Clear()
            Dim lblheader As New Label
            lblheader.Text = "Suggested histology"
            lblheader.Width = sender.width
            lblheader.Height = 16
            lblheader.Font = New Font("Verdana", 8, FontStyle.Bold, GraphicsUnit.Point)
            lblheader.Top = 5
            lblheader.Left = 5
            Dim ypos As Integer = 24
            frmWorkbench.pnlTip.Controls.Add(lblheader)
            If histcodes Is Nothing Then Return
            For i = 0 To UBound(histcodes)
                If histcodes(i) <> "" Then
                    Dim lblhistcode As New Label
                    lblhistcode.Font = New Font("Verdana", 8, FontStyle.Regular, GraphicsUnit.Point)
                    lblhistcode.Top = ypos
                    lblhistcode.Height = 16
                    lblhistcode.Width = sender.width
                    lblhistcode.AutoSize = True
                    lblhistcode.Left = 5
                    ' An entry is bold and tagged "selected" when its first four characters equal
                    ' the first four already typed. Field "1234" matches entry "1234/3 - term".
                    ' Text shorter than four characters marks nothing.
                    If sender.text.length >= 4 Then
                        If sender.text.substring(0, 4) = histcodes(i).substring(0, 4) Then
                            lblhistcode.Font = New Font("Verdana", 8, FontStyle.Bold, GraphicsUnit.Point)
                            lblhistcode.Text = histcodes(i)
                            lblhistcode.Tag = "selected"
                        Else
                            lblhistcode.Text = histcodes(i)
                        End If
                    Else
                        lblhistcode.Text = histcodes(i)
                    End If
                    ' The hover, leave and click handlers highlight an entry and copy it into the
                    ' field. The "selected" tag keeps an entry bold after the mouse leaves.
                    AddHandler lblhistcode.MouseHover, AddressOf MakeSelectable
                    AddHandler lblhistcode.MouseLeave, AddressOf MakeUnSelectable
                    AddHandler lblhistcode.MouseClick, AddressOf AddHistologyBehaviorCode
                    frmWorkbench.pnlTip.Controls.Add(lblhistcode)
                    ypos = ypos + 16
                End If
            Next
            frmWorkbench.pnlTip.Top = sender.top + 20
            frmWorkbench.pnlTip.Left = sender.left + 20
            frmWorkbench.pnlTip.Height = ypos + 10
            frmWorkbench.pnlTip.Width = sender.width + 5
            frmWorkbench.pnlTip.Visible = True
            frmWorkbench.pnlTip.BringToFront()
            frmWorkbench.pnlTip.Visible = True
        ElseIf sender.name = 400 Then
            frmWorkbench.pnlTip.Controls.Clear()
            Dim lblheader As New Label
            lblheader.Text = "Suggested sites"
            lblheader.Width = sender.width
            lblheader.Height = 16
            lblheader.Font = New Font("Verdana", 8, FontStyle.Bold, GraphicsUnit.Point)
            lblheader.Top = 5
            lblheader.Left = 5
            Dim ypos As Integer = 24
            frmWorkbench.pnlTip.Controls.Add(lblheader)
            If psites Is Nothing Then Return
            ' Site suggestions are listed from index 1 upward, with the same header, spacing and
            ' placement as the histology list.
            For x = 1 To UBound(psites)
                If psites(x) <> "" Then
                    Dim lblsite As New Label
                    lblsite.Font = New Font("Verdana", 8, FontStyle.Regular, GraphicsUnit.Point)
                    lblsite.Top = ypos
                    lblsite.Height = 16
                    lblsite.Width = sender.width
                    lblsite.Left = 5
                    lblsite.Text = psites(x)
                    lblsite.AutoSize = True
                    AddHandler lblsite.MouseHover, AddressOf MakeSelectable
                    AddHandler lblsite.MouseLeave, AddressOf MakeUnSelectable
                    AddHandler lblsite.MouseClick, AddressOf AddSiteCode
                    frmWorkbench.pnlTip.Controls.Add(lblsite)
                    ypos = ypos + 16
                End If

            Next
            frmWorkbench.pnlTip.Top = sender.top + 20
            frmWorkbench.pnlTip.Left = sender.left + 20
            frmWorkbench.pnlTip.Height = ypos + 10
            frmWorkbench.pnlTip.Width = sender.width + 5
            frmWorkbench.pnlTip.Visible = True
            frmWorkbench.pnlTip.BringToFront()
            frmWorkbench.pnlTip.Visible = True
        End If

    End Sub

    'Hide the tooltip
    Public Sub HideToolTip(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' AddHistologyBehaviorCode and AddSiteCode also call this once a suggestion has been
        ' copied into its field.
        frmWorkbench.pnlTip.Visible = False
    End Sub
#End Region

#Region "Functions for loading data into the abstract form"
    ''' <summary>
    ''' The empty Tag marks the page as new, so the next SaveAbstracts inserts a new abstract.
    ''' Controls nested in the page, such as those on its field panel, are cleared too.
    ''' </summary>
    Friend Sub ClearAbstract(ByVal page As TabPage)
        ' The method walks the whole NAACCR dictionary, not only the selected fields, and Find
        ' searches nested controls, so every control named by an item number is blanked. The
        ' hidden comment, lab ID and report number boxes have other names and keep their text.
        Dim rowFields As DataRow
        Dim dict As DataTable = DataService.GetNAACCRDictionary
        Dim naaccr_item_no As String
        Dim control As Control = New Control

        page.Tag = ""
        For Each rowFields In dict.Rows
            naaccr_item_no = rowFields("NAACCR_Item_No")
            If page.Controls.Find(naaccr_item_no, True).Length > 0 Then
                control = page.Controls.Find(naaccr_item_no, True)(0)
                If Not control Is Nothing Then control.Text = ""
            End If

        Next

    End Sub

    'load abstract fields into customized abstract form
    Friend Sub InitAbstract(ByVal page As TabPage, Optional ByVal MapTable As String = "datamap")
        ' The method fills a fresh abstract from the message selected in lstMessages, whose first
        ' column must hold the message ID. Each selected field whose item maps to a message column
        ' takes that column's value, or its default when the value is blank, passed through
        ' DataService.Translate. Fields with no mapped column take only their default. OBX-mapped
        ' values are then written over the top, and the hidden report number and lab ID boxes are
        ' filled last. If the message has no data row, nothing is filled.
        Dim control As Control
        Dim rowobxmap As DataRow
        Dim selectedfields As DataTable
        Dim rowSelectedfields As DataRow
        Dim abstract As DataRow
        Dim MsgID As Integer
        Dim abstractornamevalue As String = ""
        Dim sDatavalue As String
        Dim naaccr_item_no As String
        Dim sDefaultValue As String
        Dim panel1 As Panel
        selectedfields = g_selectedabstractfields
        MsgID = frmWorkbench.lstMessages.SelectedItems(0).Text
        ' Find is called with searchAllChildren set to False, so the panel must be a direct child
        ' of the page, as LoadAbstractFields makes it.
        panel1 = page.Controls.Find("pnl" & page.Name, False)(0)


        Dim msgtable As DataTable = DataService.GetCompletePathData(MsgID)


        If msgtable.Rows.Count > 0 Then
            Dim msgrow As DataRow = msgtable.Rows(0)

            'add default values and prepopulated hl7 data to the form
            For Each rowSelectedfields In selectedfields.Rows
                ' An empty result means the item has no column in the message data, which sends
                ' the field to the default-only branch below.
                naaccr_item_no = DataService.GetPathFieldByNAACCRNumber(rowSelectedfields("naaccr_item_no"))
                sDefaultValue = IIf(IsDBNull(rowSelectedfields("DefaultValue")), "", rowSelectedfields("DefaultValue"))

                If naaccr_item_no <> "" Then
                    'make sure the related HL7 tag was found
                    If panel1.Controls.Find(rowSelectedfields("naaccr_item_no"), False).Length > 0 Then
                        control = panel1.Controls.Find(rowSelectedfields("naaccr_item_no"), False)(0)
                        If Not control Is Nothing Then
                            If IsDBNull(msgrow(naaccr_item_no)) Then
                                sDatavalue = ""
                            Else
                                sDatavalue = msgrow(naaccr_item_no)
                            End If
                            ' A value of only spaces counts as blank and is replaced by the
                            ' field's default.
                            If Trim(sDatavalue) = "" AndAlso sDefaultValue <> "" Then sDatavalue = rowSelectedfields("DefaultValue")
                            ' Types are compared by full name, so only an exact ComboBox gets the
                            ' SelectedValue path, and every other control is filled through Text.
                            If control.GetType.FullName = GetType(System.Windows.Forms.ComboBox).FullName Then
                                'if data is missing for combobox, set it to null. Otherwise translate the code to label
                                CType(control, ComboBox).SelectedValue = DataService.Translate(sDatavalue, naaccr_item_no, MapTable)
                                ' AddHandler adds another subscription each time this runs on the
                                ' same control. Because SetDirtyFlag only sets a flag, the
                                ' repeated calls have the same effect as one.
                                AddHandler CType(control, ComboBox).SelectedValueChanged, AddressOf SetDirtyFlag

                                AddHandler CType(control, ComboBox).TextChanged, AddressOf SetDirtyFlag
                            Else
                                control.Text = DataService.Translate(sDatavalue, naaccr_item_no, MapTable)
                                ' Mid cuts the translated text to the field's width. With
                                ' FieldLength 3, "ABCDE" becomes "ABC", and shorter text is left
                                ' as it is.
                                control.Text = Mid(control.Text, 1, rowSelectedfields("FieldLength"))
                                AddHandler control.TextChanged, AddressOf SetDirtyFlag
                            End If
                        End If
                    End If
                Else
                    If panel1.Controls.Find(rowSelectedfields("naaccr_item_no"), False).Length > 0 Then
                        control = panel1.Controls.Find(rowSelectedfields("naaccr_item_no"), False)(0)
                        If Not control Is Nothing Then
                            If control.GetType.FullName = GetType(System.Windows.Forms.ComboBox).FullName Then
                                ' Here the raw DefaultValue cell becomes SelectedValue,
                                ' untranslated, whereas the mapped branch passes its value through
                                ' Translate.
                                CType(control, ComboBox).SelectedValue = rowSelectedfields("DefaultValue")
                                AddHandler CType(control, ComboBox).SelectedValueChanged, AddressOf SetDirtyFlag
                                AddHandler CType(control, ComboBox).TextChanged, AddressOf SetDirtyFlag
                            Else
                                control.Text = sDefaultValue
                                AddHandler control.TextChanged, AddressOf SetDirtyFlag

                            End If
                        End If
                    End If
                End If
            Next

            ' This runs after the field loop, so an OBX-mapped control ends with the OBX column's
            ' value, and that value is not cut to the field width.
            For Each rowobxmap In g_obxmaptable.Rows
                If panel1.Controls.Find(rowobxmap("naaccrtext"), False).Length > 0 Then
                    control = panel1.Controls.Find(rowobxmap("naaccrtext"), False)(0)
                    If Not control Is Nothing Then control.Text = msgrow.Item(rowobxmap("obxtext"))
                End If
            Next

            ' The hidden report number and lab ID that SaveAbstracts writes, taken from the
            ' selected message row as LoadAbstract takes them.
            panel1.Controls.Find("pathreportnumber", False)(0).Text = frmWorkbench.lstMessages.SelectedItems(0).SubItems(2).Text
            ' Subitem 2 supplies the report number and subitem 7 the lab ID. When the lab ID
            ' splits on "^" into three or more pieces, the second piece is kept: "A^B^C" gives
            ' "B", while "A^B" stays "A^B".
            Dim labid As String = frmWorkbench.lstMessages.SelectedItems(0).SubItems(7).Text
            If UBound(Split(labid, "^")) >= 2 Then labid = Split(labid, "^")(1)
            panel1.Controls.Find("pathlabid", False)(0).Text = labid
        End If

    End Sub
    ''' <summary>
    ''' The method fills a page from a stored abstract. Each selected field's value is sliced out of
    ''' the fixed-width abstract column, defaulted when blank, and placed as a raw code (not
    ''' translated). Dirty, validation, tip and colour handlers are then attached, and each
    ''' control's Enabled is set to the Locked argument, so controls are editable when Locked is
    ''' True. Page.Tag keeps the abstract ID so that SaveAbstracts updates rather than inserts.
    ''' </summary>
    Friend Sub LoadAbstract(ByVal AbsrefID As Integer, ByVal Page As TabPage, ByVal Locked As Boolean)
        Dim row As DataRow
        Dim rowSelectedfields As DataRow
        Dim selectedfields As DataTable
        Dim abstracts As DataTable
        Dim panel1 As Panel
        Dim sDatavalue As String
        Dim naaccr_item_no As String
        Dim sDefaultValue As String
        Dim control As Control
        Dim start1 As Integer
        Dim start2 As Integer
        Dim comment As String
        abstracts = DataService.GetAbstract(AbsrefID)
        ' The flag is cleared before filling. Handlers for this load are attached only after each
        ' value is set.
        g_isabstractdirty = False
        selectedfields = g_selectedabstractfields
        control = New Control
        panel1 = Page.Controls.Find("pnl" & Page.Name, False)(0)

        Page.Tag = AbsrefID

        For Each row In abstracts.Rows
            'add hl7 data and default values to the form
            For Each rowSelectedfields In selectedfields.Rows
                naaccr_item_no = rowSelectedfields("NAACCR_Item_No")
                sDefaultValue = IIf(IsDBNull(rowSelectedfields("DefaultValue")), "", rowSelectedfields("DefaultValue"))
                If panel1.Controls.Find(naaccr_item_no, True).Length > 0 Then
                    control = panel1.Controls.Find(naaccr_item_no, True)(0)
                    If Not control Is Nothing Then
                        ' ColumnStart is 1-based and Substring is 0-based. ColumnStart 10 with
                        ' FieldLength 4 reads characters 10 to 13. A stored string shorter than
                        ' the slot's end raises an exception.
                        sDatavalue = row("abstract").Substring(rowSelectedfields("ColumnStart") - 1, rowSelectedfields("FieldLength"))
                        If Trim(sDatavalue) = "" And sDefaultValue <> "" Then sDatavalue = rowSelectedfields("DefaultValue")

                        'handle combobox and textbox values
                        If control.GetType.FullName = GetType(System.Windows.Forms.ComboBox).FullName Then
                            CType(control, ComboBox).SelectedValue = sDatavalue
                            CType(control, ComboBox).SelectionLength = 0
                            AddHandler CType(control, ComboBox).SelectedValueChanged, AddressOf SetDirtyFlag
                            AddHandler CType(control, ComboBox).TextChanged, AddressOf SetDirtyFlag
                            ' line to handle edit box value changed
                            AddHandler CType(control, ComboBox).Validating, AddressOf ValidateValue
                            ' add handlers to show drop down tip
                            AddHandler control.GotFocus, AddressOf ShowToolTip
                            AddHandler control.LostFocus, AddressOf HideToolTip
                            ' line to handle text box changes
                            AddHandler CType(control, ComboBox).EnabledChanged, AddressOf SetColorForDisabled
                        Else
                            control.Text = Trim(sDatavalue)
                            CType(control, TextBox).SelectionLength = 0
                            AddHandler control.TextChanged, AddressOf SetDirtyFlag
                            ' add handlers to show tip
                            AddHandler control.GotFocus, AddressOf ShowToolTip
                            AddHandler control.LostFocus, AddressOf HideToolTip
                            ' SetColorForDisabled is attached before Enabled is set below, so
                            ' disabling the control triggers it straight away.
                            AddHandler CType(control, TextBox).EnabledChanged, AddressOf SetColorForDisabled
                        End If

                        control.Enabled = Locked
                    End If
                End If
            Next

            ' This takes the lab ID from subitem 7 as the text between the first and second "^".
            ' "X^LAB1^Y" gives start1 = 2, start2 = 7 and so Mid(comment, 3, 4) = "LAB1". Without
            ' both carets the whole text is kept.
            comment = frmWorkbench.lstMessages.SelectedItems(0).SubItems(7).Text
            If comment <> "" Then
                start1 = InStr(comment, "^")
                start2 = InStr(start1 + 1, comment, "^")
                If start1 > 0 And start2 > 0 Then comment = Mid(comment, start1 + 1, start2 - start1 - 1)
            End If

            ' load abstractor comment, pathlabid and pathreportnumber
            'set comment
            panel1.Controls.Find("abstractorcomment", False)(0).Text = IIf(IsDBNull(row("comment")), "", row("comment"))
            'set pathlabid
            panel1.Controls.Find("pathlabid", False)(0).Text = comment
            'set pathreportnumber
            panel1.Controls.Find("pathreportnumber", False)(0).Text = frmWorkbench.lstMessages.SelectedItems(0).SubItems(2).Text

        Next

    End Sub

    'Set the fore color of a disabled dropdown to black
    Private Sub SetColorForDisabled(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A disabled combobox gets black text. The exact-type check passes any other control type
        ' through unchanged.
        If sender.GetType.FullName = GetType(System.Windows.Forms.ComboBox).FullName Then
            If Not CType(sender, ComboBox).Enabled Then CType(sender, ComboBox).ForeColor = Color.Black
        End If
    End Sub
#End Region

#Region "Saving abstract data"
    ''' <summary>
    ''' The method saves every tab page in tababstracts, not only the current one. Each page becomes
    ''' a string of 6694 spaces into which the selected fields, report number, lab ID, a leading "A"
    ''' and the user ID are written. The result goes to DataService.SaveAbstract, and a create or
    ''' update action is logged for the message.
    ''' </summary>
    Friend Sub SaveAbstracts(ByVal MsgID As Integer)
        Dim row As DataRow
        Dim tStatus As String
        Dim ctl As Control
        Dim selectedfields As DataTable = g_selectedabstractfields
        Dim tabpg As TabPage
        Dim panel1 As Panel
        Dim data As String = ""
        Dim controlname As String = ""
        Dim comment As String = ""
        Dim newrec As Boolean

        Dim abstractid As Integer

        For Each tabpg In frmWorkbench.tababstracts.TabPages
            panel1 = tabpg.Controls.Find("pnl" & tabpg.Name, False)(0)

            'Create a string that represents the abstract row in the database
            '***********************************
            'get comments
            comment = panel1.Controls.Find("abstractorcomment", False)(0).Text
            'build abstract string to send to middle tier component
            tStatus = Space(6694)
            ' The Mid statement never changes the string's length. It writes at most fieldlength
            ' characters, and shorter data leaves the rest of the slot as spaces. With columnstart
            ' 5 and fieldlength 3, "AB" fills positions 5 and 6, while "ABCD" writes only "ABC".
            For Each row In selectedfields.Rows
                controlname = row("NAACCR_Item_No")
                If panel1.Controls.Find(controlname, False).Length > 0 Then
                    ctl = panel1.Controls.Find(controlname, False)(0)
                    If ctl.GetType.FullName = GetType(System.Windows.Forms.ComboBox).FullName Then 'handle combobox and textbox values
                        data = CType(ctl, ComboBox).Text
                    Else
                        data = ctl.Text
                    End If
                End If
                Mid(tStatus, row("columnstart"), row("fieldlength")) = data
            Next
            'put pathreportnumber into tstatus
            Mid(tStatus, g_ColPathReportNo, 15) = panel1.Controls.Find("PathReportNumber", False)(0).Text
            'put pathlabid into tstatus
            Mid(tStatus, g_ColLabIDNo, 15) = panel1.Controls.Find("PathLabID", False)(0).Text
            ' The user ID is written at position 413 as three characters, so a longer ID is cut to
            ' its first three.
            Mid(tStatus, 1, 1) = "A"
            Mid(tStatus, 413, 3) = g_UserID

            'determine if this is a new record by looking at the abstract id
            If tabpg.Tag.ToString = "" Then
                newrec = True
            Else
                newrec = False
                abstractid = tabpg.Tag
            End If

            ' The ID returned is stored back in the Tag, so a second save of a new page updates
            ' the same record instead of inserting another.
            tabpg.Tag = DataService.SaveAbstract(tStatus, comment, MsgID, newrec, abstractid)

            If newrec Then
                DataService.loguseraction(MsgID, tabpg.Tag, DataService.getimportid(MsgID), UserAction.CreateNewAbstract, g_UserID, "new abstract")
            Else
                DataService.loguseraction(MsgID, abstractid, DataService.getimportid(MsgID), UserAction.UpdateAbstract, g_UserID, "abstract updated")
            End If
        Next
        ' The flag is cleared only after every page has been saved.
        g_isabstractdirty = False

    End Sub
#End Region

    ''' <summary>
    ''' The function adds ch on the left until the trimmed length reaches Length: Pad("42", 5, "0")
    ''' gives "00042". Text already at or beyond Length is returned unchanged.
    ''' </summary>
    Public Function Pad(ByVal strText As String, ByVal Length As Integer, ByVal ch As Char) As String
        Dim i As Integer
        For i = Trim(strText).Length To Length - 1
            strText = ch & strText
        Next
        Return strText
    End Function

    ''' <summary>
    ''' DataService must exist before this runs, so OpenDBConnection comes first. The order matters:
    ''' the map name and path ID positions are set before the parser is built, the tables are loaded
    ''' before their views, and NegEx is configured from its file before the config options override
    ''' it. The lookup forms are preloaded so that the first F4 is quick.
    ''' </summary>
    Public Sub Initialize()
        Dim maptable As DataTable

        'make sure parser uses correct abstract mapping field table
        With DataService
            .m_datamap = g_maptable
        End With

        'set up the column numbers in tstatus for pathreportnumber and pathlabid
        DataService.ReadPathIdentifiersPosition(g_ColLabIDNo, g_ColPathReportNo)


        g_OptionalColumn = DataService.GetOptionalColumn

        'add NAACCR data element dictionary to memory - 
        'should be refreshed is NAACCR data elements change
        g_Dictionary = DataService.GetNAACCRDictionary


        'NegEx regular expressions for filtering reportability
        g_oNegEx = New NegEx.NegEx
        ' These two values are set before NegEx.Initialize reads its file, and the configuration
        ' options further down then set both again.
        g_oNegEx.MakeMelanomaSkinNonreportable = g_MakeMelanomaSkinNonreportable
        g_oNegEx.IgnorePunctuation = g_IgnorePunctuation
        g_oNegEx.Initialize(System.Windows.Forms.Application.StartupPath() & "\myconfig.cfg")

        g_ExceptionHandler = DataService.ReadExceptionHandler
        'get negex options from the configuration
        If configoption.GetOption("Prenegcount") <> "" Then g_oNegEx.PrenegDistance = configoption.GetOption("Prenegcount")
        If configoption.GetOption("Postnegcount") <> "" Then g_oNegEx.PostnegDistance = configoption.GetOption("Postnegcount")
        ' Only the exact text "yes" turns punctuation ignoring on. Any other value, including a
        ' missing option, turns it off.
        If configoption.GetOption("IgnorePunctuationForSearch") = "yes" Then
            g_oNegEx.IgnorePunctuation = True
        Else
            g_oNegEx.IgnorePunctuation = False
        End If
        ' Only "no" turns the rule off, so a missing option leaves it on. The global is kept too,
        ' because GetSitecodesEx copies it into NegEx again before parsing.
        If configoption.GetOption("SkinNonreportable") = "no" Then
            g_MakeMelanomaSkinNonreportable = False
        Else
            g_MakeMelanomaSkinNonreportable = True
        End If
        g_oNegEx.MakeMelanomaSkinNonreportable = g_MakeMelanomaSkinNonreportable

        'Create parser for reading HL7 messages
        g_objHL7Parser = New HL7Parser(g_OptionalColumn, g_maptable)

        'initialize HL7 field mapping tables (PID...)
        datamap_pid = g_objHL7Parser.GetMapTable("PID")
        datamap_msh = g_objHL7Parser.GetMapTable("MSH")
        datamap_pv1 = g_objHL7Parser.GetMapTable("PV1")
        datamap_orc = g_objHL7Parser.GetMapTable("ORC")
        datamap_obr = g_objHL7Parser.GetMapTable("OBR")
        datamap_obx = g_objHL7Parser.GetMapTable("OBX")
        'load site confirmation terms
        dtSiteConfirmation = DataService.GetSiteConfirmationTerms
        'create mapping table for pipe path fields
        datamap_pipe = DataService.GetUserSelectedPipePathFields

        'set global views on the HL7 field mapping tables
        LoadDataSegmentsViews()

        'load preferences for displaying reports
        DataService.ReadFilter(blncomplete, blnreview, blnconsult, blnexported, blnnonreportable, blnnonrelevant)

        ' DoEvents between the slow loads lets the interface repaint while Initialize runs on the
        ' UI thread.
        System.Windows.Forms.Application.DoEvents()

        'preload psite lookup data
        LoadPSiteForm()

        System.Windows.Forms.Application.DoEvents()

        'preload histologyicdo3 lookup data
        LoadHistologyForm()

        System.Windows.Forms.Application.DoEvents()

        'get abstract update option from the configuration
        'these values are set in configuration form
        If configoption.GetOption("AbstractUpdateOption") <> "" Then
            ' The option text is converted to Boolean on assignment, so it must be text Visual
            ' Basic can convert, such as True or False.
            g_blnUpdateExportedAbstract = configoption.GetOption("AbstractUpdateOption")
        End If


    End Sub
#Region "Miscellaneous Functions"


    'get the prompt of an abstract field
    Public Function GetPrompt(ByVal NAACCRItem As Integer) As String
        ' The function does a linear search of the selected fields by item number and returns the
        ' Prompt, or "" when the cell is null. An item that is not selected falls through and
        ' returns Nothing.
        Dim row As DataRow
        For Each row In g_selectedabstractfields.Rows
            If row("naaccr_item_no") = NAACCRItem Then
                If NAACCRItem = 522 Then
                End If
                Return IIf(IsDBNull(row("prompt")), "", row("Prompt"))
            End If
        Next
    End Function

    ''' <summary>
    ''' Character 13 is Enter. Sending {TAB} moves focus along the tab order, which skips the lookup
    ''' buttons because their TabStop is off.
    ''' </summary>
    Private Sub MoveonEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Asc(e.KeyChar) = 13 Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Every character with a code below 32 or above 122 becomes a space, so the length is kept:
    ''' "a{b" becomes "a b", because "{" is 123. Control characters such as line breaks are replaced
    ''' too.
    ''' </summary>
    Public Function RemoveSpecialChars(ByVal str As String) As String
        Dim s As String
        Dim c As Char
        Dim i As Integer
        Dim result As String

        s = str
        result = ""

        For i = 1 To Len(s)
            c = Mid(s, i, 1)
            If Asc(c) < 32 Or Asc(c) > 122 Then
                result = result & " "
            Else
                result = result & c
            End If
        Next

        Return result

    End Function

    'Check for reportability of these sections
    Public Function ReportableTextSection(ByVal Section As String) As Boolean
        ' The function reads the semicolon-separated option text_sections_to_search on each call
        ' and compares names case-insensitively and whole. "PATHFINALDIAGNOSIS;PATHCOMMENTSECTION"
        ' matches "pathfinaldiagnosis", but spaces around an entry are not trimmed.
        Dim i As Integer
        Dim reportablesections As String

        reportablesections = configoption.GetOption("text_sections_to_search")
        Dim sections As Object
        sections = Split(reportablesections, ";")

        For i = 0 To UBound(sections)
            If UCase(Section) = UCase(sections(i)) Then Return True
        Next
        Return False


    End Function

#End Region
#Region "Functions to open database and set up connections depending on database type"


    ''' <summary>
    ''' The function loads the data-service assembly for the type, replacing the global DataService
    ''' as a side effect. Sybase and Oracle ask that service for a connection object, while the
    ''' other two use OleDbConnection. It then opens and closes a connection with the given string,
    ''' returning False and showing the exception on failure. An unrecognised type ends the program.
    ''' </summary>
    Public Function CheckDBConnection(ByVal DBType As String, ByVal CNS As String) As Boolean
        Dim dataAssembly As Reflection.Assembly
        Dim connection As Object
        Select Case UCase(DBType)


            Case "SYBASEANYWHERE"
                dataAssembly = Reflection.Assembly.Load("dataservice_sybase")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                connection = DataService.GetConnectionObject()
            Case "MSSQLSERVER"
                dataAssembly = Reflection.Assembly.Load("dataservice_oledb")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                connection = New OleDb.OleDbConnection
            Case "MSACCESS"
                dataAssembly = Reflection.Assembly.Load("dataservice_oledb")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                connection = New OleDb.OleDbConnection
            Case "ORACLE"
                dataAssembly = Reflection.Assembly.Load("dataservice_oracle")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                connection = DataService.GetConnectionObject()
            Case Else
                ' The End statement that follows stops the whole process at once, without
                ' returning to the caller.
                MsgBox("Database type could not be recognized. Valid database types are SybaseAnywhere, MSSqlServer, and MSAccess. Exiting application.", MsgBoxStyle.Critical, "eMaRC Plus")
                End
        End Select

        'test the connection
        Try
            connection.ConnectionString = CNS
            connection.Open()
            connection.close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "eMaRC Plus")
            Return False
        End Try

        Return True

    End Function


    'open the connections depending on the type of database used
    Public Sub OpenDBConnection()
        ' This follows the same type selection as CheckDBConnection, driven by the dbtype option,
        ' and builds two connections: g_con for the main data and g_conPhinms for the queue. A
        ' failure to open either one shows the configuration dialog and then ends the program.
        ' Once both are open, the database upgrade and status fixes run.
        Dim dataAssembly As Reflection.Assembly

        Select Case UCase(configoption.GetOption("dbtype"))

            Case "SYBASEANYWHERE"
                dataAssembly = Reflection.Assembly.Load("dataservice_sybase")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                g_con = DataService.GetConnectionObject()
                g_conPhinms = DataService.GetConnectionObject()
            Case "MSSQLSERVER"
                dataAssembly = Reflection.Assembly.Load("dataservice_oledb")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                g_con = New OleDb.OleDbConnection
                g_conPhinms = New OleDb.OleDbConnection
            Case "MSACCESS"
                dataAssembly = Reflection.Assembly.Load("dataservice_oledb")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                g_con = New OleDb.OleDbConnection
                g_conPhinms = New OleDb.OleDbConnection
            Case "ORACLE"
                dataAssembly = Reflection.Assembly.Load("dataservice_oracle")
                DataService = Activator.CreateInstance(dataAssembly.GetType("dataservice.DataManager"))
                g_con = DataService.GetConnectionObject()
                g_conPhinms = DataService.GetConnectionObject()
            Case Else
                MsgBox("Database type could not be recognized. Valid database types are SybaseAnywhere, MSSqlServer, and MSAccess. Exiting application.", MsgBoxStyle.Critical, "eMaRC Plus")
                End
        End Select

        Dim dec As New Encryptor

        Try
            If configoption.GetOption("encrypt") = "yes" Then
                ' When the encrypt option is exactly "yes", the stored connection strings are
                ' decrypted with the Encryptor before use. Otherwise they are used as written.
                g_con.ConnectionString = dec.Decrypt(configoption.GetOption("dbconnectionstring"), "<DB_CONNECTION_KEY>")
            Else
                g_con.ConnectionString = configoption.GetOption("dbconnectionstring")
            End If

            g_con.Open()

            If configoption.GetOption("encrypt") = "yes" Then
                g_conPhinms.ConnectionString = dec.Decrypt(configoption.GetOption("queueconnectionstring"), "<QUEUE_CONNECTION_KEY>")
            Else
                g_conPhinms.ConnectionString = configoption.GetOption("queueconnectionstring")
            End If

            ' The queue connection is handed to the service before it is opened, while the main
            ' connection is handed over only after the whole Try succeeds.
            DataService.m_conPhinms = g_conPhinms
            g_conPhinms.open()
        Catch ex As Exception
            MsgBox("Error opening database. Please select System Configuration under the Administration menu to correct and test database connection string. " & vbNewLine & ex.Message, MsgBoxStyle.Critical, "eMaRC Plus")
            ' Configuration here is the form's default instance. ShowDialog blocks until the
            ' dialog closes, and End then stops the program, so corrected settings take effect on
            ' the next start.
            Configuration.ShowDialog()
            End
        End Try

        DataService.m_con = g_con


        Try
            ' m_con has been set just above, which these calls need. The upgrade runs before
            ' statusfixes, and any failure closes the application.
            DataService.upgradedb() 'upgrades databases
            DataService.statusfixes() 'updates the logic on abstract statuses
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "eMaRC Plus")
            Application.Exit()
            End
        End Try
    End Sub
#End Region

#Region "Functions for PSite lookup and Histology types lookup"
    ''' <summary>
    ''' Each call makes a new form and loads the rpsites lookup filtered by the new form's search
    ''' box. The grid is read-only with full-row selection and needs at least two columns, whose
    ''' widths are set. The form is left non-top-level until ShowPSiteLookup switches it back.
    ''' </summary>
    Public Sub LoadPSiteForm()
        Dim psitedata As DataTable

        frmPSite = New PSiteLookup
        'load psites lookup from database
        psitedata = DataService.getlookuptable("rpsites", frmPSite.txtSearch.Text, False, False)

        frmPSite.dgLookup.ReadOnly = True
        frmPSite.dgLookup.AllowUserToAddRows = False
        frmPSite.dgLookup.AllowUserToDeleteRows = False
        frmPSite.dgLookup.AllowUserToOrderColumns = False
        frmPSite.dgLookup.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        frmPSite.dgLookup.DataSource = psitedata
        frmPSite.dgLookup.AutoResizeRows()

        frmPSite.dgLookup.Columns(0).Width = 60
        frmPSite.dgLookup.Columns(1).Width = 250
        frmPSite.TopLevel = False

    End Sub

    ''' <summary>
    ''' This mirrors LoadPSiteForm for the histology3 lookup. The second column wraps its text and,
    ''' once AutoResizeRows has run, rows are sized to it.
    ''' </summary>
    Public Sub LoadHistologyForm()
        Dim histologydata As DataTable

        'load histology icdo3 lookup from database
        frmHistType = New HistologyLookup
        histologydata = DataService.getlookuptable("histology3", frmHistType.txtSearch.Text, False, False)
        frmHistType.dgLookup.DataSource = histologydata
        frmHistType.TopLevel = False
        frmHistType.dgLookup.AutoResizeRows()


        frmHistType.dgLookup.Columns(1).DefaultCellStyle.WrapMode = DataGridViewTriState.True
        frmHistType.dgLookup.Columns(0).Width = 60
        frmHistType.dgLookup.Columns(1).Width = 250


    End Sub
#End Region

#Region "Autocode functions"
#Region "HistCodesV23"
    ''' <summary>
    ''' Returns the histology suggestions found in the report, joined by ":". When Texts is empty,
    ''' the eight report sections are loaded, joined, parsed by NegEx and saved first. Each section
    ''' enabled by texts_for_autocode is then scanned for terms between Chr(2) and Chr(3). A term is
    ''' skipped if its marked text occurs anywhere in negterms; otherwise the part after ":" is
    ''' looked up, and each "code - term" entry is added once. With reporttype 1 the HL7 path texts
    ''' are read; any other value reads piped data.
    ''' </summary>
    Public Function GetHistcodesEx(ByVal msgid As Long, ByVal reporttype As Integer, ByVal Texts As String, ByVal negterms As String) As String
        ' codes found in the text sections are appended in the order of the text sections
        Dim mytable As New DataTable
        Dim bAutocoderow As Object
        Dim strName As String
        Dim tHist As String
        Dim nDotLoc As Integer
        Dim i As Integer
        Dim histcodes_right_column As String
        Dim section As String
        Dim pathid As Integer
        Dim spmid As Integer
        Dim indexoftextstart As Integer
        Dim indexoftextend As Integer
        Dim relativeindex As Integer
        Dim text As String

        'make sure text has been initialized. If not, call SaveHistologyIndexedText with the proper parameters
        'if the texts are not populated yet, get the data from the upa_path tables
        If Texts = "" Then
            If reporttype = 1 Then
                mytable = DataService.getpathtexts(msgid)
            Else
                mytable = DataService.Getpipedpathdata(msgid)
            End If

            If mytable.Rows.Count = 0 Then Return ""
            ' The sections are joined in a fixed order with a vertical tab and a space between
            ' them. The vertical tab is Chr(&HB), the separator the split below uses, so the
            ' pieces come back in this order: index 0 is PATHTEXTDIAGNOSIS and index 7 is
            ' PathSupplReports.
            section = IIf(IsDBNull(mytable.Rows(0)("PATHTEXTDIAGNOSIS")), "", mytable.Rows(0)("PATHTEXTDIAGNOSIS"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHFINALDIAGNOSIS")), "", mytable.Rows(0)("PATHFINALDIAGNOSIS"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHNATUREOFSPECIMEN")), "", mytable.Rows(0)("PATHNATUREOFSPECIMEN"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHCLINICALHISTORY")), "", mytable.Rows(0)("PATHCLINICALHISTORY"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHGROSSPATHOLOGY")), "", mytable.Rows(0)("PATHGROSSPATHOLOGY"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHMICROPATHOLOGY")), "", mytable.Rows(0)("PATHMICROPATHOLOGY"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHCOMMENTSECTION")), "", mytable.Rows(0)("PATHCOMMENTSECTION"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PathSupplReports")), "", mytable.Rows(0)("PathSupplReports"))


            If reporttype = 1 Then
                pathid = mytable.Rows(0)("Pathid")
                spmid = mytable.Rows(0)("SPMID")
            Else 'piped
                ' Piped reports have no path or specimen rows, so the message ID stands as the
                ' path ID and the specimen ID is 0 when saving.
                pathid = msgid

                spmid = 0
            End If

            g_oNegEx.SearchText = section
            g_oNegEx.ParseTermsEx(2, 1)
            Texts = g_oNegEx.SearchStringWithTermIDs
            negterms = g_oNegEx.GetNegatedTerms

            DataService.savehistologyindexedtext(pathid, spmid, Texts, negterms, reporttype)


        End If
        ' When marked text was passed in, the ALL checks below search that text for marrow and
        ' smear instead of the raw sections.
        If section Is Nothing Then section = Texts
        'assign autocodes to appropriate text sections with reportable terms
        'the sections are assigned the corresponding codes in the order they are received in
        'this is so that abstractor can choose which histology should be assigned to which
        'collaborative staging item.
        'now assign autocodes to appropriate text sections with reportable terms
        'parse out histology terms from texts
        Const separator = Chr(&HB)
        ' Histology terms are wrapped in Chr(2) and Chr(3), while GetSitecodesEx looks for site
        ' terms between Chr(15) and Chr(16).
        Const startdelimiter = Chr(2)
        Const enddelimiter = Chr(3)
        Dim indexofstartdelimiter As Integer = 0
        Dim indexofenddelimiter As Integer = 0
        Dim textsection() As String
        Dim histology As String = ""


        indexoftextstart = 0
        indexofenddelimiter = 0

        textsection = Split(Texts, separator)

        ' Fewer than eight pieces makes the function show the texts and the section count and call
        ' Debugger.Break.
        If UBound(textsection) < 7 Then
            MsgBox("Text sections assertion failed in GetHistCodesEx." & vbNewLine & "Texts = " & Texts & vbNewLine & "Sections = " & UBound(textsection), , )
            Debugger.Break()
        End If


        '1. PATHTEXTDIAGNOSIS
        If AutocodeTextSection("PATHTEXTDIAGNOSIS") Then

            text = textsection(0)
            tHist = ""

            ' Trace with text "ab" & Chr(2) & "12:34" & Chr(3): the start marker is at 2, the next
            ' search starts at 3, and the end marker is at 8, so Substring(3, 5) gives "12:34".
            ' The next search finds no start marker, and the loop ends.
            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'histology now looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)
                        ' ALL adds a fixed entry only when the searched text contains both "
                        ' marrow " and " smear ", each found past position 0. Only sections 1, 2
                        ' and 8 have this check; the other sections pass ALL to the lookup like
                        ' any other ID.
                        If UCase(histology) = "ALL" Then
                            'handle the special ALL statement
                            If section.IndexOf(" marrow ", StringComparison.OrdinalIgnoreCase) > 0 And section.IndexOf(" smear ", StringComparison.OrdinalIgnoreCase) > 0 Then
                                tHist = tHist & ":9821/3,1 - ALL" 'use for ICDO3  code for acute lymphoblastic leukemia for ALL
                            End If
                        Else
                            strName = DataService.GetHistologybyid(histology)
                            If strName <> "" Then
                                strName = strName & " - " & DataService.gethistologytermbyid(histology)
                                ' InStr finds substrings, so an entry contained in one already
                                ' collected is not added again.
                                If InStr(tHist, strName) = 0 Then
                                    tHist = tHist & ":" & strName
                                End If
                            End If
                        End If

                    End If
                End If
            End While
        End If

        '2. PATHFINALDIAGNOSIS
        histology = ""
        ' Each later section resets both scan positions. The first section relies on their initial
        ' values.
        If AutocodeTextSection("PATHFINALDIAGNOSIS") Then
            text = textsection(1)

            indexoftextstart = 0
            indexofstartdelimiter = 0

            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'text normally looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)
                        If UCase(histology) = "ALL" Then
                            'handle the special ALL statement
                            If section.IndexOf(" marrow ", StringComparison.OrdinalIgnoreCase) > 0 And section.IndexOf(" smear ", StringComparison.OrdinalIgnoreCase) > 0 Then
                                tHist = tHist & ":9821/3,1 - ALL" 'use for ICDO3  code for acute lymphoblastic leukemia for ALL
                            End If
                        Else
                            strName = DataService.GetHistologybyid(histology)
                            If strName <> "" Then
                                strName = strName & " - " & DataService.gethistologytermbyid(histology)
                                If InStr(tHist, strName) = 0 Then
                                    tHist = tHist & ":" & strName
                                End If
                            End If
                        End If

                    End If
                End If
            End While
        End If

        '3. PATHNATUREOFSPECIMEN
        If AutocodeTextSection("PATHNATUREOFSPECIMEN") Then
            histology = ""
            text = textsection(2)

            indexoftextstart = 0
            indexofstartdelimiter = 0

            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'text normally looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)
                        strName = DataService.GetHistologybyid(histology)
                        If strName <> "" Then
                            strName = strName & " - " & DataService.gethistologytermbyid(histology)
                            If InStr(tHist, strName) = 0 Then
                                tHist = tHist & ":" & strName
                            End If
                        End If

                    End If
                End If
            End While
        End If


        '4. PATHCLINICALHISTORY
        If AutocodeTextSection("PATHCLINICALHISTORY") Then
            histology = ""
            text = textsection(3)

            indexoftextstart = 0
            indexofstartdelimiter = 0

            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'text normally looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)
                        strName = DataService.GetHistologybyid(histology)
                        If strName <> "" Then
                            strName = strName & " - " & DataService.gethistologytermbyid(histology)
                            If InStr(tHist, strName) = 0 Then
                                tHist = tHist & ":" & strName
                            End If
                        End If
                    End If
                End If
            End While
        End If

        '5. PATHGROSSPATHOLOGY
        If AutocodeTextSection("PATHGROSSPATHOLOGY") Then
            histology = ""
            text = textsection(4)

            indexoftextstart = 0
            indexofstartdelimiter = 0

            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'text normally looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)
                        strName = DataService.GetHistologybyid(histology)
                        If strName <> "" Then
                            strName = strName & " - " & DataService.gethistologytermbyid(histology)
                            If InStr(tHist, strName) = 0 Then
                                tHist = tHist & ":" & strName
                            End If
                        End If

                    End If
                End If
            End While
        End If

        '6. PATHMICROPATHOLOGY
        If AutocodeTextSection("PATHMICROPATHOLOGY") Then
            histology = ""
            text = textsection(5)

            indexoftextstart = 0
            indexofstartdelimiter = 0

            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'text normally looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)
                        strName = DataService.GetHistologybyid(histology)
                        If strName <> "" Then
                            strName = strName & " - " & DataService.gethistologytermbyid(histology)
                            If InStr(tHist, strName) = 0 Then
                                tHist = tHist & ":" & strName
                            End If
                        End If

                    End If
                End If
            End While
        End If

        '7. PATHCOMMENTSECTION
        If AutocodeTextSection("PATHCOMMENTSECTION") Then
            histology = ""
            text = textsection(6)

            indexoftextstart = 0
            indexofstartdelimiter = 0

            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'text normally looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)
                        strName = DataService.GetHistologybyid(histology)
                        If strName <> "" Then
                            strName = strName & " - " & DataService.gethistologytermbyid(histology)
                            If InStr(tHist, strName) = 0 Then
                                tHist = tHist & ":" & strName
                            End If
                        End If

                    End If
                End If
            End While
        End If

        '8. PathSupplReports
        If AutocodeTextSection("PathSupplReports") Then
            histology = ""
            text = textsection(7)

            indexoftextstart = 0
            indexofstartdelimiter = 0

            While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
                indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
                If indexofstartdelimiter >= 0 Then
                    indexoftextstart = indexofstartdelimiter + 1
                    indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                    histology = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                    'text normally looks like 35242/2:9823/3
                    'if text normally is excluded, ignore the term
                    If InStr(negterms, histology) = 0 Then
                        'strip off the term id part
                        indexofenddelimiter = histology.IndexOf(":")
                        histology = histology.Substring(indexofenddelimiter + 1)

                        If UCase(histology) = "ALL" Then
                            'handle the special ALL statement
                            If section.IndexOf(" marrow ", StringComparison.OrdinalIgnoreCase) > 0 And section.IndexOf(" smear ", StringComparison.OrdinalIgnoreCase) > 0 Then
                                tHist = tHist & ":9821/3,1 - ALL" 'use for ICDO3  code for acute lymphoblastic leukemia for ALL
                            End If
                        Else
                            strName = DataService.GetHistologybyid(histology)
                            If strName <> "" Then
                                strName = strName & " - " & DataService.gethistologytermbyid(histology)
                                If InStr(tHist, strName) = 0 Then
                                    tHist = tHist & ":" & strName
                                End If
                            End If
                        End If


                    End If
                End If
            End While
        End If
        'get rid of beginning seperator
        If tHist <> "" Then tHist = tHist.Substring(1)
        Return tHist
    End Function


    'autocodes primary site codes
    'assigns autocodes to text sections with reportable codes
    Public Function GetSitecodesEx(ByVal Msgid As Integer, ByVal ReportType As Integer, ByVal Texts As String, ByVal NegatedTerms As String) As String
        Dim mytable As DataTable
        Dim myrow As DataRow
        Dim strName As String
        Dim nDotLoc As Integer
        Dim i As Integer
        Dim sitecodes_right_column As String
        Dim section As String
        Dim pathid As Integer
        Dim spmid As Integer
        Dim indexoftextstart As Integer
        Dim indexoftextend As Integer
        Dim relativeindex As Integer
        Dim text As String
        Dim confirmationsplit As Integer
        Dim site As String

        'make sure text has been initialized. If not, call SaveHistologyIndexedText with the proper parameters
        'if the texts are not populated yet, get the data from the upa_path tables
        If Texts = "" Then
            If ReportType = 1 Then 'HL7
                mytable = DataService.getpathtexts(Msgid)
            Else 'Pipe
                mytable = DataService.Getpipedpathdata(Msgid)
            End If

            If mytable.Rows.Count = 0 Then Return ""

            ' Unlike in GetHistcodesEx, FINALDIAGNOSIS comes first here, so in this function index
            ' 0 is the final diagnosis and index 1 is the text diagnosis.
            section = IIf(IsDBNull(mytable.Rows(0)("PATHFINALDIAGNOSIS")), "", mytable.Rows(0)("PATHFINALDIAGNOSIS"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHTEXTDIAGNOSIS")), "", mytable.Rows(0)("PATHTEXTDIAGNOSIS"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHNATUREOFSPECIMEN")), "", mytable.Rows(0)("PATHNATUREOFSPECIMEN"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHCLINICALHISTORY")), "", mytable.Rows(0)("PATHCLINICALHISTORY"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHGROSSPATHOLOGY")), "", mytable.Rows(0)("PATHGROSSPATHOLOGY"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHMICROPATHOLOGY")), "", mytable.Rows(0)("PATHMICROPATHOLOGY"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PATHCOMMENTSECTION")), "", mytable.Rows(0)("PATHCOMMENTSECTION"))
            section = section & (vbVerticalTab) & " "
            section = section & IIf(IsDBNull(mytable.Rows(0)("PathSupplReports")), "", mytable.Rows(0)("PathSupplReports"))
            g_oNegEx.MakeMelanomaSkinNonreportable = g_MakeMelanomaSkinNonreportable
            If ReportType = 1 Then 'HL7
                pathid = mytable.Rows(0)("Pathid")
                spmid = mytable.Rows(0)("SPMID")
            Else
                pathid = Msgid
                spmid = 0
            End If

            g_oNegEx.SearchText = DataService.getfilterindexedtext(pathid, spmid, ReportType)
            'if no filter indexed text was saved, search the section texts
            If g_oNegEx.SearchText = "" Then g_oNegEx.SearchText = section
            g_oNegEx.ParseTermsEx(3, 1)
            Texts = g_oNegEx.SearchStringWithTermIDs

            'save sites
            DataService.savesiteindexedtext(pathid, spmid, Texts, ReportType)

        End If
        'assign autocodes to appropriate text sections with reportable terms
        'the sections are assigned the corresponding codes in the order they are received in
        'this is so that abstractor can choose which site should be assigned to which
        'collaborative staging item.
        'now assign autocodes to appropriate text sections with reportable terms
        'parse out site terms from texts


        Dim lHist As Integer
        ' Site terms are wrapped in Chr(15) and Chr(16), and the sections are split on the same
        ' vertical tab as in GetHistcodesEx.
        Const startdelimiter = Chr(15)
        Const enddelimiter = Chr(16)
        Const separator = Chr(&HB)
        Dim indexofstartdelimiter As Integer = 0
        Dim indexofenddelimiter As Integer = 0
        Dim textsection() As String

        indexoftextstart = 0
        indexofenddelimiter = 0
        site = ""
        sitecodes_right_column = ""

        textsection = Split(Texts, separator)

        If UBound(textsection) < 7 Then
            MsgBox("Text sections assertion failed in GetSiteCodesEx." & vbNewLine & "Texts = " & Texts & vbNewLine & "sections = " & UBound(textsection), , )
            Debugger.Break()
        End If
        site = ""
        text = textsection(7) 'PathSupplReports
        indexofstartdelimiter = 0
        indexoftextstart = 0

        While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
            indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
            If indexofstartdelimiter >= 0 Then
                indexoftextstart = indexofstartdelimiter + 1
                indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                site = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                'text normally looks like 35242/2:9823/3 - Esophagus NOS
                nDotLoc = site.IndexOf(":")
                If nDotLoc >= 0 Then
                    site = site.Substring(nDotLoc + 1)
                    ' A site counts as confirmed when a confirming term's last occurrence in the
                    ' section lies before the site's start marker and no further back than the
                    ' term's length plus 4 characters. For the term "biopsy" (6 letters) and a
                    ' marker at 50, that occurrence must lie between 40 and 49.
                    For Each myrow In dtSiteConfirmation.Rows
                        confirmationsplit = text.LastIndexOf(myrow("confirmingterm"))
                        If confirmationsplit >= 0 And confirmationsplit >= indexofstartdelimiter - Len(myrow("confirmingterm")) - 4 And confirmationsplit < indexofstartdelimiter Then
                            strName = DataService.getsitebyid(site)
                            strName = strName & " - " & DataService.getsitetermbyid(site)
                            If strName <> "" Then
                                If InStr(sitecodes_right_column, strName) = 0 Then
                                    sitecodes_right_column = sitecodes_right_column & ":" & strName
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End While

        ' Returning here means weaker evidence in later sections is never consulted once a
        ' confirmed site exists.
        If sitecodes_right_column <> "" Then Return sitecodes_right_column

        'next search comments with confirmation
        site = ""
        text = textsection(6) 'PATHCOMMENTSECTION
        indexofstartdelimiter = 0
        indexoftextstart = 0

        While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
            indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
            If indexofstartdelimiter >= 0 Then
                indexoftextstart = indexofstartdelimiter + 1
                indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                site = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                'text normally looks like 35242/2:9823/3 - Esophagus NOS
                nDotLoc = site.IndexOf(":")
                If nDotLoc >= 0 Then
                    site = site.Substring(nDotLoc + 1)
                    For Each myrow In dtSiteConfirmation.Rows
                        confirmationsplit = text.LastIndexOf(myrow("confirmingterm"))
                        If confirmationsplit >= 0 And confirmationsplit >= indexofstartdelimiter - Len(myrow("confirmingterm")) - 4 And confirmationsplit < indexofstartdelimiter Then
                            strName = DataService.getsitebyid(site)
                            strName = strName & " - " & DataService.getsitetermbyid(site)
                            If InStr(sitecodes_right_column, strName) = 0 Then
                                sitecodes_right_column = sitecodes_right_column & ":" & strName
                            End If
                        End If
                    Next
                End If
            End If
        End While

        If sitecodes_right_column <> "" Then Return sitecodes_right_column

        'search final diagnosis with confirmation
        site = ""
        text = textsection(0) 'PATHFINALDIAGNOSIS
        indexofstartdelimiter = 0
        indexoftextstart = 0

        While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
            indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
            If indexofstartdelimiter >= 0 Then
                indexoftextstart = indexofstartdelimiter + 1
                indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                site = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                'text normally looks like 35242/2:9823/3 - Esophagus NOS
                nDotLoc = site.IndexOf(":")
                If nDotLoc >= 0 Then
                    site = site.Substring(nDotLoc + 1)
                    For Each myrow In dtSiteConfirmation.Rows
                        confirmationsplit = text.LastIndexOf(myrow("confirmingterm"))
                        If confirmationsplit >= 0 And confirmationsplit >= indexofstartdelimiter - Len(myrow("confirmingterm")) - 4 And confirmationsplit < indexofstartdelimiter Then
                            strName = DataService.getsitebyid(site)
                            strName = strName & " - " & DataService.getsitetermbyid(site)
                            If strName <> "" Then
                                If InStr(sitecodes_right_column, strName) = 0 Then
                                    sitecodes_right_column = sitecodes_right_column & ":" & strName
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End While

        If sitecodes_right_column <> "" Then Return sitecodes_right_column

        'search supplemental reports when no confirmation exists
        site = ""
        text = textsection(7) 'PathSupplReports
        indexofstartdelimiter = 0
        indexoftextstart = 0

        While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
            indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
            If indexofstartdelimiter >= 0 Then
                indexoftextstart = indexofstartdelimiter + 1
                indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                site = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                'text normally looks like 35242/2:9823/3 - Esophagus NOS
                nDotLoc = site.IndexOf(":")
                If nDotLoc >= 0 Then
                    site = site.Substring(nDotLoc + 1)

                    strName = DataService.getsitebyid(site)
                    strName = strName & " - " & DataService.getsitetermbyid(site)
                    If strName <> "" Then
                        If InStr(sitecodes_right_column, strName) = 0 Then
                            sitecodes_right_column = sitecodes_right_column & ":" & strName
                        End If
                    End If


                End If
            End If
        End While

        If sitecodes_right_column <> "" Then Return sitecodes_right_column

        'search final diagnosis when no confirmation exists
        site = ""
        text = textsection(0) 'PATHFINALDIAGNOSIS
        indexofstartdelimiter = 0
        indexoftextstart = 0

        While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
            indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
            If indexofstartdelimiter >= 0 Then
                indexoftextstart = indexofstartdelimiter + 1
                indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                site = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                'text normally looks like 35242/2:9823/3 - Esophagus NOS
                nDotLoc = site.IndexOf(":")
                If nDotLoc >= 0 Then
                    site = site.Substring(nDotLoc + 1)

                    strName = DataService.getsitebyid(site)
                    strName = strName & " - " & DataService.getsitetermbyid(site)
                    If strName <> "" Then
                        If InStr(sitecodes_right_column, strName) = 0 Then
                            sitecodes_right_column = sitecodes_right_column & ":" & strName
                        End If
                    End If
                End If
            End If
        End While

        If sitecodes_right_column <> "" Then Return sitecodes_right_column

        'search text diagnosis when no confirmation exists
        site = ""
        text = textsection(1) 'PATHTEXTDIAGNOSIS
        indexofstartdelimiter = 0
        indexoftextstart = 0

        While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
            indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
            If indexofstartdelimiter >= 0 Then
                indexoftextstart = indexofstartdelimiter + 1
                indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                site = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                'text normally looks like 35242/2:9823/3 - Esophagus NOS
                nDotLoc = site.IndexOf(":")
                If nDotLoc >= 0 Then
                    site = site.Substring(nDotLoc + 1)

                    strName = DataService.getsitebyid(site)
                    strName = strName & " - " & DataService.getsitetermbyid(site)
                    If strName <> "" Then
                        If InStr(sitecodes_right_column, strName) = 0 Then
                            sitecodes_right_column = sitecodes_right_column & ":" & strName
                        End If
                    End If
                End If
            End If
        End While

        If sitecodes_right_column <> "" Then Return sitecodes_right_column

        'search comments when no confirmation exists
        site = ""
        text = textsection(6) 'PATHCOMMENTSECTION
        indexofstartdelimiter = 0
        indexoftextstart = 0

        While indexofstartdelimiter >= 0 And indexoftextstart < Len(text)
            indexofstartdelimiter = text.IndexOf(startdelimiter, indexoftextstart)
            If indexofstartdelimiter >= 0 Then
                indexoftextstart = indexofstartdelimiter + 1
                indexofenddelimiter = text.IndexOf(enddelimiter, indexofstartdelimiter)
                site = text.Substring(indexofstartdelimiter + 1, indexofenddelimiter - indexofstartdelimiter - 1)
                'text normally looks like 35242/2:9823/3 - Esophagus NOS
                nDotLoc = site.IndexOf(":")
                If nDotLoc >= 0 Then
                    site = site.Substring(nDotLoc + 1)

                    strName = DataService.getsitebyid(site)
                    strName = strName & " - " & DataService.getsitetermbyid(site)
                    If strName <> "" Then
                        If InStr(sitecodes_right_column, strName) = 0 Then
                            sitecodes_right_column = sitecodes_right_column & ":" & strName
                        End If
                    End If
                End If
            End If
        End While

        If sitecodes_right_column <> "" Then Return sitecodes_right_column


        ' If no section yielded a site, the empty string is returned.
        Return sitecodes_right_column
    End Function


    ''' <summary>
    ''' FontStyle 5 combines Bold (1) and Underline (4), so a hovered "selected" entry keeps its
    ''' bold and gains an underline, while others are only underlined. Red text and the hand cursor
    ''' show that the entry can be clicked.
    ''' </summary>
    Public Sub MakeSelectable(ByVal sender As Object, ByVal e As EventArgs)
        Dim click As Boolean
        If sender.tag = "selected" Then click = True
        sender.font = New Font("Verdana", 8, IIf(click, 5, FontStyle.Underline), GraphicsUnit.Point)
        sender.forecolor = Color.Red
        sender.cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' This undoes MakeSelectable, keeping bold for the entry tagged "selected" and regular text
    ''' for the others.
    ''' </summary>
    Public Sub MakeUnSelectable(ByVal sender As Object, ByVal e As EventArgs)
        Dim click As Boolean
        If sender.tag = "selected" Then click = True
        sender.font = New Font("Verdana", 8, IIf(click, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point)
        sender.forecolor = Color.Black
        sender.cursor = Cursors.Arrow
    End Sub





    ''' <summary>
    ''' The part of the clicked text before " -" is split on "/" when it holds exactly one slash,
    ''' and only the part before the slash is written to field 522 on the current tab. "1234/3 -
    ''' term" puts "1234" in the field. The tip panel is hidden afterwards.
    ''' </summary>
    Public Sub AddHistologyBehaviorCode(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim histology_and_behavior As String
        Dim behavior As String
        Dim ctl As Control
        Dim selectedpage As TabPage = CType(frmWorkbench.tababstracts.SelectedTab, TabPage)
        Dim panel1 As Panel
        Dim selectedhistology As String
        histology_and_behavior = ""
        behavior = ""

        'grab only the histology and behavior portion
        selectedhistology = Split(sender.text, " -")(0)
        If selectedhistology <> "" Then

            If UBound(Split(selectedhistology, "/")) = 1 Then
                histology_and_behavior = Split(selectedhistology, "/")(0)
                behavior = Split(selectedhistology, "/")(1)
            Else
                histology_and_behavior = selectedhistology
                behavior = ""
            End If
        End If

        panel1 = selectedpage.Controls.Find("pnl" & selectedpage.Name, False)(0)

        'add the histology code to the abstract
        If panel1.Controls.Find("522", False).Length > 0 Then
            ctl = panel1.Controls.Find("522", False)(0)
            ctl.Text = histology_and_behavior
        End If

        HideToolTip(sender, e)

    End Sub

    ''' <summary>
    ''' The part of the clicked text before " -" goes into field 400 on the current tab: "AB12 -
    ''' term" puts "AB12". The tip panel is then hidden.
    ''' </summary>
    Public Sub AddSiteCode(ByVal sender As Object, ByVal e As EventArgs)
        Dim selectedpage As TabPage = CType(frmWorkbench.tababstracts.SelectedTab, TabPage)

        Dim site As String
        Dim site_and_content As String
        Dim selectedsite As String
        Dim ctl As Control
        Dim panel1 As Panel

        selectedsite = Split(sender.text, " -")(0)
        'grab only the site portion
        site = selectedsite
        site_and_content = selectedsite
        panel1 = selectedpage.Controls.Find("pnl" & selectedpage.Name, False)(0)
        'add the autocoded site to the abstract
        If panel1.Controls.Find("400", False).Length > 0 Then
            ctl = panel1.Controls.Find("400", False)(0)
            ctl.Text = site
        End If

        HideToolTip(sender, e)

    End Sub
    ''' <summary>
    ''' An exchange sort in ascending string order works on the caller's array itself, since arrays
    ''' are passed by reference. Each entry with a comma then loses the text from the comma to " -
    ''' ": "1234/3,2 - term" becomes "1234/3 - term". An entry with a comma but no " - " after it
    ''' raises an exception.
    ''' </summary>
    Public Function SortHistcodes(ByVal histcodes() As String, Optional ByVal blnEliminateLowerCodes As Boolean = False) As String()
        'sort in ascending order
        Dim i As Integer
        Dim j As Integer
        Dim temp As String = CStr(0)
        Dim mydot As Integer

        For i = 0 To UBound(histcodes)
            For j = i + 1 To UBound(histcodes)
                If histcodes(j) < histcodes(i) Then
                    temp = histcodes(i)
                    histcodes(i) = histcodes(j)
                    histcodes(j) = temp
                End If
            Next
        Next

        'get rid of everything after the comma if it exists
        'because we only want to see the term
        For i = 0 To UBound(histcodes)
            mydot = histcodes(i).IndexOf(",")
            If mydot > 0 Then
                histcodes(i) = histcodes(i).Substring(0, mydot) & histcodes(i).substring(histcodes(i).indexof(" - "))
            End If
        Next

        Return histcodes

    End Function

    ''' <summary>
    ''' This is the same in-place exchange sort as SortHistcodes, without the trimming step.
    ''' GetPreferredSites uses it on its copy.
    ''' </summary>
    Public Function SortSites(ByVal sitecodes() As String) As String()
        'sort in ascending order
        Dim i As Integer
        Dim j As Integer
        Dim temp As String = CStr(0)

        For i = 0 To UBound(sitecodes)
            For j = i + 1 To UBound(sitecodes)
                If sitecodes(j) < sitecodes(i) Then
                    temp = sitecodes(i)
                    sitecodes(i) = sitecodes(j)
                    sitecodes(j) = temp
                End If
            Next
        Next

        Return sitecodes
    End Function
    'the hierarchy is the number between the comma and the " - " separator
    Private Function GetHierarchy(ByVal hist As String) As String
        Dim cartindex As Integer
        Dim lastdotindex As Integer

        'get the index of the comma if it exists
        cartindex = hist.IndexOf(",")

        'get the index of the " - " separator
        lastdotindex = hist.IndexOf(" - ")

        ' "1234/3,2 - term" gives 2 and "1234/3 - term" gives 0, while empty text gives 99. The
        ' numbers are returned as text because the function's type is String.
        If hist = "" Then
            Return 99 'Null criteria
        ElseIf cartindex > 0 Then 'neighborhood exists
            Return CInt(hist.Substring(cartindex + 1, lastdotindex - cartindex - 1))
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' The option is read and split on every call, so GetHistcodesEx reads it once per section.
    ''' Matching is whole-name and case-insensitive, as in ReportableTextSection.
    ''' </summary>
    Private Function AutocodeTextSection(ByVal Section As String) As Boolean
        Dim i As Integer
        Dim AutocodeSections As String
        AutocodeSections = configoption.GetOption("texts_for_autocode")
        Dim sections As Object
        sections = Split(AutocodeSections, ";")

        For i = 0 To UBound(sections)
            If UCase(Section) = UCase(sections(i)) Then Return True
        Next

        Return False
    End Function

#End Region
#Region "Preferred sites and histologies"
    ' Get the most preferred histology 
    Public Function GetPreferredHistologies(ByVal histcodes() As String, ByVal SiteTable As String) As String()
        Dim pref() As String
        Dim prefcount As Integer
        Dim firstindex As Integer
        Dim secondindex As Integer
        Dim firstcode As Integer
        Dim secondcode As Integer
        Dim firstentry As String
        Dim secondentry As String
        Dim preferredreduceStatus As Boolean
        Dim preferred As Integer
        Dim mycopy(UBound(histcodes)) As String
        Dim i As Integer

        'make a copy of the array of histcodes so that it won't be affected by other functions.
        For i = 0 To UBound(histcodes)
            mycopy(i) = histcodes(i)
        Next

        If UBound(mycopy) > 0 Then
            For firstindex = 0 To UBound(mycopy) - 1

                firstentry = mycopy(firstindex)

                If mycopy(firstindex).IndexOf("/") > 0 Then
                    firstcode = CInt(mycopy(firstindex).Substring(0, mycopy(firstindex).IndexOf("/")))
                Else
                    firstcode = CInt(mycopy(firstindex).Substring(0, 4))
                End If

                For secondindex = firstindex + 1 To UBound(mycopy)
                    If mycopy(secondindex).IndexOf("/") > 0 Then
                        secondcode = CInt(mycopy(secondindex).Substring(0, mycopy(secondindex).IndexOf("/")))
                    Else
                        secondcode = CInt(mycopy(secondindex).Substring(0, 4))
                    End If

                    secondentry = mycopy(secondindex)
                    preferred = DataService.GetPreferredHistology(SiteTable, firstcode, secondcode)

                    'we found a preference
                    If preferred > 0 Then
                        preferredreduceStatus = True
                        'replace first preferred entry with 0000 and break the inner loop.
                        If CDbl(mycopy(secondindex).Substring(0, 4)) = preferred Then
                            mycopy(firstindex) = "0000/0"
                            Exit For
                        Else 'replace second entry with 0000
                            firstentry = mycopy(firstindex)

                            ' Marked entries stay in the array, so later comparisons pass code 0
                            ' for them.
                            mycopy(secondindex) = "0000/0"
                            Exit For
                        End If


                    End If
                Next
            Next

            'return only the histcodes that have been filtered to be preferredreduceStatus
            For firstindex = 0 To UBound(mycopy)

                If mycopy(firstindex) <> "0000/0" Then
                    ReDim Preserve pref(prefcount)
                    pref(prefcount) = mycopy(firstindex)
                    prefcount = prefcount + 1
                End If

            Next
        Else
            'if there is only one histology just
            'return it since there is no comparison.
            ReDim Preserve pref(0)
            pref(0) = mycopy(0)
        End If

        Return pref

    End Function

    ' Get the most preferred site code from an array of codes (for primary site, but not histology)
    Public Function GetPreferredSites(ByVal sitecodes() As String, ByVal SiteTable As String) As String()
        Dim pref() As String
        Dim prefcount As Integer
        Dim firstindex As Integer
        Dim secondindex As Integer
        Dim firstentry As String
        Dim secondentry As String
        Dim preferredreduceStatus As Boolean
        Dim preferred As String
        Dim mycopy(UBound(sitecodes)) As String
        Dim site As Integer
        Dim i As Integer

        'make a copy of the array of sitecodes so that it won't be affected by other functions.
        For i = 0 To UBound(sitecodes)
            site = sitecodes(i).IndexOf("-")
            If site > 0 Then
                mycopy(i) = sitecodes(i).Substring(0, 4)
            Else
                mycopy(i) = "0000"
            End If
        Next

        'sort array
        mycopy = SortSites(mycopy)

        If UBound(mycopy) > 0 Then
            For firstindex = 0 To UBound(mycopy) - 1

                firstentry = mycopy(firstindex)

                For secondindex = firstindex + 1 To UBound(mycopy)

                    secondentry = mycopy(secondindex)
                    preferred = DataService.GetPreferredSite(SiteTable, firstentry, secondentry)

                    'we found a preference
                    If preferred <> "" Then
                        preferredreduceStatus = True
                        'replace first preferred entry with 0000 and break the inner loop.
                        If mycopy(secondindex) = preferred Then
                            mycopy(firstindex) = "0000"
                            Exit For
                        Else 'replace second entry with 0000
                            mycopy(secondindex) = "0000"
                            Exit For
                        End If


                    End If
                Next
            Next

            'return only the sitecodes that have been filtered to be preferredreduceStatus
            For firstindex = 0 To UBound(mycopy)

                ' Entries reduced to "0000", including those that had no "-", are dropped, though
                ' a single-entry array is returned even when it is "0000".
                If mycopy(firstindex) <> "0000" Then
                    ReDim Preserve pref(prefcount)
                    pref(prefcount) = mycopy(firstindex)
                    prefcount = prefcount + 1
                End If

            Next
        Else
            'if there is only one site just
            'return it since there is no comparison.
            ReDim Preserve pref(0)
            pref(0) = mycopy(0)
        End If

        Return pref

    End Function

#End Region
#End Region


End Module
