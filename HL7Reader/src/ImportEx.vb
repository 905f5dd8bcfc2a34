' Lists the messages of one import batch and, for the message the user selects, shows its logged
' errors, its raw HL7 text, a formatted RTF report and a grid of mapped abstract fields. Load
' reads the per-segment map tables and fills the message list. Selecting a row runs ShowDetails,
' which fills the error grid and puts the raw message into rtfHL7, then calls GetRTF and
' LoadAbstracts. Each of these opens its own database connection and keys on the message ID in the
' selected row's second column. Moving the caret in rtfHL7 or clicking there labels the HL7 field
' under the caret. The importid field must be set before the form loads, and GetRTF relies on the
' map tables that Load fills.
Imports OleDb
Imports Entities.dataview

Public Class ImportEx
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Per-segment map tables, filled once in Load and read by GetRTF. Their row order is the order
    ''' in which fields are printed, and GetRTF reads their Print, HL7Element, HL7ElementName,
    ''' NAACCRItemName and DataFieldName columns.
    ''' </summary>
    Dim datamap_pid As DataTable
    Dim datamap_msh As DataTable
    Dim datamap_pv1 As DataTable
    Dim datamap_orc As DataTable
    Dim datamap_obr As DataTable
    Dim datamap_obx As DataTable
    ''' <summary>
    ''' Batch whose messages are listed. Its value is concatenated into the Load query, so it has to
    ''' be assigned before the form is shown.
    ''' </summary>
    Public importid As Long

    Private Sub ImportEx_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmd As New OleDbCommand
        Dim columnHeader1 As ColumnHeader
        Dim OleDbConnection1 As New OleDbConnection

        Try
            Dim item As ListViewItem
            ' A single parser supplies all six map tables, so GetRTF later sees one consistent set
            ' of mappings.
            Dim o As New HL7Parser(g_OptionalColumn, g_maptable)
            datamap_pid = o.GetMapTable("PID")
            datamap_msh = o.GetMapTable("MSH")
            datamap_pv1 = o.GetMapTable("PV1")
            datamap_orc = o.GetMapTable("ORC")
            datamap_obr = o.GetMapTable("OBR")
            datamap_obx = o.GetMapTable("OBX")

            OleDbConnection1.ConnectionString = GetOption("dbconnectionstring")
            OleDbConnection1.Open()
            cmd.Connection = OleDbConnection1
            ' Joins each message to its import log row for this one batch and lists the newest
            ' imports first.
            cmd.CommandText = "select MSGID, ImportLog.ImportID, FileName, LabName, ImportDateTime, hl7messages.status as status from hl7messages, importlog where hl7messages.importid = importlog.importid and importlog.importid = " & importid & " order by ImportDateTime Desc"

            Dim reader As OleDbDataReader = cmd.ExecuteReader

            ListView1.View = View.Details
            Me.WindowState = FormWindowState.Maximized

            columnHeader1 = New ColumnHeader
            columnHeader1.Text = "BatchID"
            columnHeader1.Width = 100
            ListView1.Columns.Add(columnHeader1)

            columnHeader1 = New ColumnHeader
            columnHeader1.Text = "MessageID"
            columnHeader1.Width = 100
            ListView1.Columns.Add(columnHeader1)

            columnHeader1 = New ColumnHeader
            columnHeader1.Text = "Lab"
            columnHeader1.Width = 200
            ListView1.Columns.Add(columnHeader1)

            columnHeader1 = New ColumnHeader
            columnHeader1.Text = "Import Date/Time"
            columnHeader1.Width = 200
            ListView1.Columns.Add(columnHeader1)

            columnHeader1 = New ColumnHeader
            columnHeader1.Text = "Status"
            columnHeader1.Width = 200
            ListView1.Columns.Add(columnHeader1)

            ' Sub-item order has to match the headers added above. ImportID appears under
            ' "BatchID", and MsgID becomes sub-item 1, which ShowDetails, LoadAbstracts and GetRTF
            ' read as the selected message ID.
            Do While reader.Read
                Dim s As String
                s = reader("ImportID")
                item = New ListViewItem(s)

                s = reader("MsgID")
                item.SubItems.Add(s)

                s = reader("LabName")
                item.SubItems.Add(s)

                s = reader("ImportDateTime")
                item.SubItems.Add(s)

                s = reader("Status")
                item.SubItems.Add(s)

                ' At this point s holds the Status value, and only an exact "Error" turns the row
                ' red.
                If s = "Error" Then
                    item.ForeColor = Color.Red
                End If
                ListView1.Items.Add(item)
            Loop

        Catch ex As Exception
            ' Any failure, such as a connection, query or missing-column error, ends up here; rows
            ' already added stay in the list.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Changes one column's width in a DataGrid table style and redraws the grid. An index with no
    ''' column style, or any other error, is reported in a message box instead of being thrown.
    ''' </summary>
    Public Function SetColWidth(ByVal tableStyle As DataGridTableStyle, ByVal colNum As Integer, ByVal width As Integer)
        Try
            'set new width for column number colNum
            tableStyle.GridColumnStyles(colNum).Width = width
            'refreash datagrid to show new width
            tableStyle.DataGrid.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Sub rtfHL7_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtfHL7.KeyUp
        ShowHL7Pos()
    End Sub

    Private Sub rtfHL7_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtfHL7.MouseDown
        ShowHL7Pos()
    End Sub

    ''' <summary>
    ''' Labels the HL7 position under the caret as SEG.field[.component] and adds the mapped names.
    ''' For "PID|1||A^B^C|" with the caret just after "B", it counts three pipes to the left (field
    ''' 3) and one "^" inside the field, giving "PID.3.2". It scans leftward from the caret to the
    ''' line start and takes the first three characters of that line as the segment name.
    ''' </summary>
    Private Sub ShowHL7Pos()
        Dim result As Boolean
        Dim i, c, z, p, pp As Integer
        Dim n, m As Integer
        Dim hl7seg As String

        'n = number of | ("pipe") 
        'p = position of closest previous "|"
        n = 0
        p = 0
        ' SelectionStart is zero-based and Mid is one-based, so Mid at i reads the character just
        ' left of the caret; the loop then walks left toward the start of the line.
        i = rtfHL7.SelectionStart
        While i >= 1
            If Mid(rtfHL7.Text, i, 1) = "|" Then
                n = n + 1
            End If
            ' The first pipe met on the way left marks the start of the current field. p is the
            ' field's first character and z is the next pipe after it, so hl7seg holds the whole
            ' field text.
            If n = 1 And p = 0 Then
                p = i + 1
                z = InStr(p, rtfHL7.Text, "|", CompareMethod.Text)
                ' With no pipe anywhere after the field, the label is left unchanged.
                If z = 0 Then
                    Exit Sub
                End If
                hl7seg = Mid(rtfHL7.Text, p, z - p)
            End If
            ' The scan stops at the first CR or LF. On the first line none is found, pp stays 0,
            ' and the segment name is read from the start of the text.
            If Mid(rtfHL7.Text, i, 1) = vbCr Or Mid(rtfHL7.Text, i, 1) = vbLf Then
                pp = i
                Exit While
            End If
            i = i - 1
        End While
        Dim seg As String = Mid(rtfHL7.Text, pp + 1, 3)

        ' No pipe lies between the line start and the caret, so the caret is on the segment name
        ' itself and only that name is shown.
        If n = 0 Then
            lblField.Text = seg
            Exit Sub
        End If

        'please see if there is field.component.subcomponent formatting
        'n=37.1.1,  37.1, 36.WBC
        'm (subcomponent number)
        m = 0
        'find out if the field itself contains "^" or not
        ' this can cover all cases, such as 'MSH.3', 'PID.3.7, 'Wbc', 'OBR.2', etc
        For i = p To rtfHL7.SelectionStart
            ' Counts "^" from the field start up to the character left of the caret. m carets
            ' means the caret is in component m+1.
            If Mid(rtfHL7.Text, i, 1) = "^" Then
                m = m + 1
            End If
        Next

        ' Records whether the field has components at all, so a caret in the first component of a
        ' composite field still gets a ".1" suffix.
        If hl7seg.IndexOf("^") = -1 Then
            result = False
        Else
            result = True
        End If

        'n=37.1. "|" means it is about MSH.3, 4, etc
        If n > 0 Then
            'for MSH.3 and 4, Field number = n+1 (for others n<2)
            'record the field number (n)
            If seg = "MSH" Then
                ' Per HL7 v2, MSH-1 is the field separator itself, so MSH field numbers run one
                ' higher than the pipe count.
                n = n + 1
                lblField.Text = seg & "." & n
                'do not let something like "MSH.3.6" happen
                If n = 2 Then
                    ' n = 2 is MSH-2, which holds the encoding characters including "^". Stopping
                    ' here keeps them from being read as components and skips the name lookup.
                    Exit Sub
                End If
            Else
                lblField.Text = seg & "." & n
            End If
        End If

        ' For example, two carets before the caret give "PID.5.3". A composite field with the
        ' caret before its first "^" gives ".1", and a field without "^" gets no suffix while m
        ' stays 0.
        If m > 0 Then
            'when the selected item contains "^" (while m = number of "^"), convert sub-componet to by component number
            m = m + 1
            lblField.Text = lblField.Text & "." & m
        ElseIf result Then
            'when the selected item does not contain "^" but have component
            m = 1
            lblField.Text = lblField.Text & ".1"
        End If

        Dim parser As New HL7Parser(g_OptionalColumn, g_maptable)
        If n > 0 Then
            ' When m is 0, the second lookup key ends in ".0".
            lblField.Text = lblField.Text & " : " & parser.GetHL7Name(seg & "." & n, 1) & " : " & parser.GetHL7Name(seg & "." & n & "." & m, 1)
        End If

    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        ShowDetails()
    End Sub

    Private Sub ShowDetails()
        ' Clearing the selection also raises SelectedIndexChanged, and with nothing selected there
        ' is no message ID to load.
        If ListView1.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim comm As OleDbCommand
        Dim s As startup = CType(Me.ParentForm, startup)

        Dim conn As New OleDbConnection
        conn.ConnectionString = GetOption("dbconnectionstring")
        ' OleDb binds "?" placeholders by position, so the "@msgid" name only labels the value
        ' taken from the selected row's MsgID column.
        Dim Adapter = New OleDbDataAdapter("select msgid as ""MessageID"", SendingFacility as ""Sending Facility"", ErrorMessage as Message, StampDateTime as ""Stamp Date/Time"" from errorslog where msgid = ?", conn)
        Adapter.SelectCommand.Parameters.AddWithValue("@msgid", ListView1.SelectedItems(0).SubItems(1).Text)
        Dim dataSet As New DataSet
        Dim tableStyle As New DataGridTableStyle
        ' Open connection.
        Adapter.Fill(dataSet, "loginfo")

        ' The view is read-only, so the grid offers no editing, adding or deleting of log rows.
        Dim ordersDv As New DataView(dataSet.Tables("loginfo"))

        ordersDv.AllowEdit = False
        ordersDv.AllowNew = False
        ordersDv.AllowDelete = False
        ' Bind the DataGrid to the DataView specified by the DataSource  
        ' and DataMember properties.
        DataGrid1.DataSource = ordersDv
        ' The style applies only because its MappingName equals the "loginfo" table name given to
        ' Fill. Column widths are set after the style is added, in grid column order.
        tableStyle.MappingName = "loginfo"
        DataGrid1.TableStyles.Clear()
        DataGrid1.TableStyles.Add(tableStyle)
        SetColWidth(tableStyle, 0, 100)
        SetColWidth(tableStyle, 1, 150)
        SetColWidth(tableStyle, 2, 200)
        SetColWidth(tableStyle, 3, 600)

        comm = New OleDbCommand
        comm.CommandText = "select message from hl7messages where msgid = ?"
        comm.Parameters.AddWithValue("@msgid", ListView1.SelectedItems(0).SubItems(1).Text)
        comm.Connection = conn
        ' Fill opened and closed the connection on its own, but ExecuteReader needs it opened
        ' explicitly.
        conn.Open()
        Dim reader As OleDbDataReader = comm.ExecuteReader
        ' The report and the abstracts grid are rebuilt only when the message row exists;
        ' otherwise the previous contents stay on screen.
        If reader.Read Then
            rtfHL7.Text = reader("Message")
            rtfPathReport.Rtf = GetRTF()
            LoadAbstracts()
        End If
        conn.Close()

    End Sub

    ''' <summary>
    ''' Fills DataGridView1 with one row per pathology order of the selected message. Its columns
    ''' are every datamap field that has a numeric NAACCR item number and a non-blank field name,
    ''' plus obr.pathid.
    ''' </summary>
    Private Function LoadAbstracts()
        Dim conn As New OleDbConnection
        Dim comm As New OleDbCommand
        Dim txt As String = ""
        conn.ConnectionString = GetOption("dbconnectionstring")
        comm.Connection = conn
        conn.Open()
        comm.CommandText = "select datafieldname from datamap where isnumeric(naaccritemno)=1 and ltrim(datafieldname) <> '' "
        Dim reader As OleDbDataReader = comm.ExecuteReader
        While reader.Read
            txt = txt & ", " & reader("datafieldname")
        End While
        ' Each name was appended as ", name", so dropping the first character removes the leading
        ' comma. For example, ", a, b" becomes " a, b".
        txt = Mid(txt, 2)
        reader.Close()

        ' The column list is spliced into the SQL text, and the tables are joined on msgid, with
        ' ORC and OBR also joined on pathid.
        Dim Adapter = New OleDbDataAdapter("select obr.pathid, " & txt & " from msh, pid, orc, obr, pv1 where msh.msgid = pid.msgid and pid.msgid = obr.msgid and obr.pathid = orc.pathid and pv1.msgid = msh.msgid and msh.msgid = ?", conn)
        Adapter.SelectCommand.Parameters.AddWithValue("@msgid", ListView1.SelectedItems(0).SubItems(1).Text)
        Dim dataSet As New DataSet
        Dim tableStyle As New DataGridTableStyle
        ' Open connection.
        Adapter.Fill(dataSet, "abstracts")

        ' Binding this view to DataGridView1 creates one column per selected field, and each one
        ' passes through DataGridView1_ColumnAdded, which replaces its header.
        Dim ordersDv As New DataView(dataSet.Tables("abstracts"))

        ordersDv.AllowEdit = False
        ordersDv.AllowNew = False
        ordersDv.AllowDelete = False

        ' Bind the DataGrid to the DataView specified by the DataSource  
        ' and DataMember properties.
        DataGridView1.DataSource = ordersDv
        tableStyle.MappingName = "abstracts"
        DataGrid1.TableStyles.Clear()
        DataGrid1.TableStyles.Add(tableStyle)
        conn.Close()

    End Function

    ''' <summary>
    ''' Returns the naaccrtable rows whose item number appears as a numeric naaccritemno in datamap.
    ''' Fill runs on the connection opened just above.
    ''' </summary>
    Private Function GetNAACCRDictionary() As DataTable
        Dim conn As New OleDbConnection
        conn.ConnectionString = GetOption("dbconnectionstring")
        conn.Open()

        Dim datatab As New DataTable
        Dim comm As New OleDbCommand
        Dim da As New OleDbDataAdapter

        comm.CommandText = "select * from naaccrtable where naaccr_item_no in (select naaccritemno from datamap where isnumeric(naaccritemno)=1)"
        da.SelectCommand = comm
        comm.Connection = conn

        da.Fill(datatab)

        Return datatab

    End Function

    ''' <summary>
    ''' Builds the RTF report for the selected message. For MSH, PID and PV1 it prints only the
    ''' first matching row. It then prints ORC, OBR and the combined OBX texts once per pathology
    ''' order, and each printed line pairs a mapped field label with its value.
    ''' </summary>
    Private Function GetRTF() As String
        Dim cmd As OleDbCommand
        Dim rtf As New RTF
        Dim parabold As New RTFParagraph
        Dim parbody As New RTFParagraph
        Dim conn As OleDbConnection
        Dim r As OleDbDataReader
        Dim i, ii As Integer
        Dim lastpath As Integer

        cmd = New OleDbCommand
        conn = New OleDbConnection


        'open connection
        conn.ConnectionString = GetOption("dbconnectionstring")
        cmd.Connection = conn
        conn.Open()

        'set defaults
        parabold.Justification = rtfJustify.Left
        parabold.LIndent = 400
        parabold.RIndent = 200
        parabold.FirstLineIndent = 0

        rtf.AddFont("Georgia")
        rtf.AddFont("Arial")

        rtf.AddColor("Red", "\red255\green0\blue0")
        rtf.AddColor("Green", "\red0\green255\blue0")

        ' The parameter is added once and reused, because each of the four queries below has
        ' exactly one "?" for the message ID.
        cmd.Parameters.AddWithValue("@msgid", ListView1.SelectedItems(0).SubItems(1).Text)

        'MSH
        cmd.CommandText = "select * from MSH where msgid = ?"
        r = cmd.ExecuteReader
        ' The heading depends only on the map having rows, so a mapped segment with no stored row
        ' still gets its heading with no lines under it.
        If datamap_msh.Rows.Count > 0 Then
            rtf.StartParagraph(parabold)
            rtf.AddText("M S H  S E G M E N T", "Georgia", True, False, False) 'bold font
            rtf.AddLine()
        End If
        If r.Read Then
            For i = 0 To datamap_msh.Rows.Count - 1
                'item matched and item is visible
                If (datamap_msh.Rows(i).Item("Print")) Then
                    rtf.AddText(datamap_msh.Rows(i).Item("HL7Element") & "-" & datamap_msh.Rows(i).Item("HL7ElementName") & " -- " & datamap_msh.Rows(i).Item("NAACCRItemName") & ": ", "Georgia")
                    ' The value comes from the segment row column named by DataFieldName, and a
                    ' database null prints as an empty string.
                    rtf.AddText(IIf(IsDBNull(r.Item(datamap_msh.Rows(i).Item("DataFieldName"))), "", r.Item(datamap_msh.Rows(i).Item("DataFieldName"))), "Georgia")
                    rtf.AddLine()
                End If
            Next
        End If
        If datamap_msh.Rows.Count > 0 Then
            rtf.EndParagraph()
        End If
        ' Each reader is closed before the shared command runs again on the same connection.
        r.Close()

        'PID
        cmd.CommandText = "select * from PID where msgid = ?"
        r = cmd.ExecuteReader
        If datamap_pid.Rows.Count > 0 Then
            rtf.StartParagraph(parabold)
            rtf.AddText("P I D  S E G M E N T", "Georgia", True, False, False) 'bold font
            rtf.AddLine()
        End If
        If r.Read Then
            For i = 0 To datamap_pid.Rows.Count - 1
                'item matched and item is visible
                If (datamap_pid.Rows(i).Item("Print")) Then
                    rtf.AddText(datamap_pid.Rows(i).Item("HL7Element") & "-" & datamap_pid.Rows(i).Item("HL7ElementName") & " -- " & datamap_pid.Rows(i).Item("NAACCRItemName") & ": ", "Georgia")
                    rtf.AddText(IIf(IsDBNull(r.Item(datamap_pid.Rows(i).Item("DataFieldName"))), "", r.Item(datamap_pid.Rows(i).Item("DataFieldName"))), "Georgia")
                    rtf.AddLine()
                End If
            Next
        End If

        If datamap_pid.Rows.Count > 0 Then
            rtf.EndParagraph()
        End If
        r.Close()

        'PV1
        cmd.CommandText = "select * from PV1 where msgid = ?"
        r = cmd.ExecuteReader
        If datamap_pv1.Rows.Count > 0 Then
            rtf.StartParagraph(parabold)
            rtf.AddText("P V 1  S E G M E N T", "Georgia", True, False, False) 'bold font
            rtf.AddLine()
        End If
        If r.Read Then
            For i = 0 To datamap_pv1.Rows.Count - 1
                'item matched and item is visible
                If (datamap_pv1.Rows(i).Item("Print")) Then
                    rtf.AddText(datamap_pv1.Rows(i).Item("HL7Element") & "-" & datamap_pv1.Rows(i).Item("HL7ElementName") & " -- " & datamap_pv1.Rows(i).Item("NAACCRItemName") & ": ", "Georgia")
                    rtf.AddText(IIf(IsDBNull(r.Item(datamap_pv1.Rows(i).Item("DataFieldName"))), "", r.Item(datamap_pv1.Rows(i).Item("DataFieldName"))), "Georgia")
                    rtf.AddLine()
                End If
            Next
        End If
        If datamap_pv1.Rows.Count > 0 Then
            rtf.EndParagraph()
        End If
        r.Close()

        'ORC-OBR-OBXCombinedTexts
        cmd.CommandText = "select *, ORC.PathID as PathID from ORC, OBR, OBX, OBXCombinedTexts where ORC.msgid = OBR.msgid and ORC.pathid = OBR.pathid and OBR.pathid = OBXCombinedTexts.PathID and OBR.pathid = OBX.pathid and ORC.msgid = ?"
        ' Each joined row pairs an order with one OBX row, so one pathid can come back on several
        ' rows.
        r = cmd.ExecuteReader
        ' -1 makes the first row always start a block.
        lastpath = -1

        While r.Read
            ' A block is printed once for each run of consecutive rows sharing a pathid, using the
            ' values of that run's first row.
            If lastpath <> r("pathid") Then
                'ORC
                If datamap_orc.Rows.Count > 0 Then
                    rtf.StartParagraph(parabold)
                    rtf.AddText("O R C  S E G M E N T", "Georgia", True, False, False) 'bold font
                    rtf.AddLine()
                End If
                For i = 0 To datamap_orc.Rows.Count - 1
                    'item matched and item is visible
                    If (datamap_orc.Rows(i).Item("Print")) Then
                        rtf.AddText(datamap_orc.Rows(i).Item("HL7Element") & "-" & datamap_orc.Rows(i).Item("HL7ElementName") & " -- " & datamap_orc.Rows(i).Item("NAACCRItemName") & ": ", "Georgia")
                        rtf.AddText(IIf(IsDBNull(r.Item(datamap_orc.Rows(i).Item("DataFieldName"))), "", r.Item(datamap_orc.Rows(i).Item("DataFieldName"))), "Georgia")
                        rtf.AddLine()
                    End If
                Next
                If datamap_orc.Rows.Count > 0 Then
                    rtf.EndParagraph()
                End If

                'OBR
                If datamap_obr.Rows.Count > 0 Then
                    rtf.StartParagraph(parabold)
                    rtf.AddText("O B R  S E G M E N T", "Georgia", True, False, False) 'bold font
                    rtf.AddLine()
                End If
                For i = 0 To datamap_obr.Rows.Count - 1
                    'item matched and item is visible
                    If (datamap_obr.Rows(i).Item("Print")) Then
                        rtf.AddText(datamap_obr.Rows(i).Item("HL7Element") & "-" & datamap_obr.Rows(i).Item("HL7ElementName") & " -- " & datamap_obr.Rows(i).Item("NAACCRItemName") & ": ", "Georgia")
                        rtf.AddText(IIf(IsDBNull(r.Item(datamap_obr.Rows(i).Item("DataFieldName"))), "", r.Item(datamap_obr.Rows(i).Item("DataFieldName"))), "Georgia")
                        rtf.AddLine()
                    End If
                Next
                If datamap_obr.Rows.Count > 0 Then
                    rtf.EndParagraph()
                End If

                ' These eight text sections are printed for every order, whatever the map tables
                ' hold, with empty text for null values.
                rtf.StartParagraph(parabold)
                rtf.AddText("OBX Texts", "Georgia", True, False, False) 'bold font
                rtf.AddLine()

                rtf.AddText("Pathology Final Diagnosis", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathFinalDiagnosis")), "", r("PathFinalDiagnosis")), "Georgia")
                rtf.AddLine()

                rtf.AddText("Pathology Text Diagnosis", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathTextDiagnosis")), "", r("PathTextDiagnosis")), "Georgia")
                rtf.AddLine()

                rtf.AddText("Pathology Clinical History", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathClinicalHistory")), "", r("PathClinicalHistory")), "Georgia")
                rtf.AddLine()

                rtf.AddText("Pathology Nature of Specimen", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathNatureOfSpecimen")), "", r("PathNatureOfSpecimen")), "Georgia")
                rtf.AddLine()

                rtf.AddText("Pathology Gross Pathology", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathGrossPathology")), "", r("PathGrossPathology")), "Georgia")
                rtf.AddLine()

                rtf.AddText("Pathology Micro Pathology", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathMicroPathology")), "", r("PathMicroPathology")), "Georgia")
                rtf.AddLine()

                rtf.AddText("Pathology Comment Section", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathCommentSection")), "", r("PathCommentSection")), "Georgia")
                rtf.AddLine()

                rtf.AddText("Pathology Supplement Reports", "Georgia", True, False, False) 'bold font
                rtf.AddLine()
                rtf.AddText(IIf(IsDBNull(r("PathSupplReports")), "", r("PathSupplReports")), "Georgia")
                rtf.AddLine()

            End If
            ' Updated on every row, so only a change of pathid from the previous row starts a new
            ' block.
            lastpath = r("pathid")
        End While
        r.Close()
        conn.Close()

        ' Hands back the finished RTF, which ShowDetails assigns to rtfPathReport.Rtf.
        Return rtf.ToString()
    End Function

    Private Sub ImportEx_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    End Sub

    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick

    End Sub

    Private Sub DataGridView1_ColumnAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView1.ColumnAdded
        ' Runs once for each column created when DataGridView1 is bound, replacing the database
        ' column name with its NAACCR item name.
        e.Column.HeaderText = GetColumnHeader(e.Column.Name)
    End Sub

    ''' <summary>
    ''' Looks up the NAACCR item name mapped to a data field name. Each call opens its own
    ''' connection and runs one scalar query, and the first matching row's value is returned.
    ''' </summary>
    Private Function GetColumnHeader(ByVal Name As String) As String
        Dim cmd As New OleDbCommand("select naaccritemname from datamap where datafieldname = ?")
        cmd.Parameters.AddWithValue("@name", Name)
        Dim conn As New OleDbConnection
        Dim header As String
        conn.ConnectionString = GetOption("dbconnectionstring")
        cmd.Connection = conn
        conn.Open()
        header = cmd.ExecuteScalar()
        conn.Close()
        Return header
    End Function


    Private Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    Private Sub rtfHL7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtfHL7.TextChanged

    End Sub

End Class
