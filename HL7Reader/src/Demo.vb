' Windows form that turns HL7 message files into a readable rich-text report and flags missing
' required data items in red and in a log. For text files, the convert handler splits the file
' into single messages, has ConvertToNAACCR parse each one into the shared objHL7Parser, and then
' calls LoadRTF, which hands off to GetRTF. GetRTF walks the segments in a fixed order, WriteRTF
' prints mapped fields, and GetCombinedText gathers OBX texts. All three append to the shared
' builder in test. The parser must therefore be refreshed before each report call, and test and
' para must exist before any of them run.
Imports System.IO

Public Class Demo

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Dim MessageList
    Dim objMapper As New HL7Parser(g_OptionalColumn, g_maptable)
    ''' <summary>
    ''' Replaced for every message, or once for an XML file; GetRTF and its helpers read whatever
    ''' parser was last loaded.
    ''' </summary>
    Private objHL7Parser As HL7Parser
    Private currentmessage As Integer
    ''' <summary>
    ''' One report builder per Convert click, shared by GetRTF, WriteRTF and GetCombinedText, so the
    ''' text for every message in a file accumulates in it.
    ''' </summary>
    Private test As RTF
    Private para As RTFParagraph
    ''' <summary>
    ''' Mapping rows for one segment type, fetched again from the parser for each message.
    ''' </summary>
    Private datamap_pid As DataTable
    Private datamap_msh As DataTable
    Private datamap_pv1 As DataTable
    Private datamap_orc As DataTable
    Private datamap_obr As DataTable
    Private datamap_obx As DataTable

    Private Sub Demo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' Starts a new report and resets the log, then builds one report section per message; the
    ''' finished rich text ends up in txtRept.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click

        test = New RTF
        para = New RTFParagraph

        para.Justification = rtfJustify.Left        'left-align text
        para.LIndent = 400                          'left-indent 400 twips
        para.RIndent = 200                          'right-indent 200
        para.FirstLineIndent = 0                    'indenting all lines by 400

        test.AddFont("Georgia")
        test.AddFont("Arial")
        ' Registers the "Red" colour that WriteRTF passes to AddText for missing required items.
        test.AddColor("Red", "\red255\green0\blue0")
        txtRept.Clear()
        Dim i As Integer
        Dim k As String

        Me.Cursor = Cursors.WaitCursor

        ' The extension test is case-sensitive, so a file ending in ".XML" takes the plain-text
        ' branch.
        If Microsoft.VisualBasic.Right(txtFile.Text, 4) = ".xml" Then

            objHL7Parser = New HL7Parser(g_OptionalColumn, g_maptable)
            objHL7Parser.LoadXML(txtFile.Text)
            ' An XML file is treated as a single message and reported as message 1.
            LoadRTF(1)

        Else

            Dim sr1 As StreamReader = New StreamReader(txtFile.Text, True)
            Dim str As String = sr1.ReadToEnd
            sr1.Close()
            ' Split drops the "MSH|" delimiter, so element 0 holds any text before the first MSH
            ' and elements 1 onward each hold one message body. For example,
            ' "FHS|..BHS|..MSH|a..MSH|b.." gives three elements with UBound 2.
            MessageList = Split(str, "MSH|")
            str = MessageList(0)

            ' A batch or file header before the first MSH makes the code report the message count,
            ' which is UBound, since element 0 is the header.
            If Mid(str, 1, 3) = "BHS" Or Mid(str, 1, 3) = "FHS" Then

                MsgBox("There are " & UBound(MessageList) & " messages in this file.")

            End If

            currentmessage = 1

            Logger.Setfile(Application.StartupPath & "\test.log")
            ' The log file is cleared on every conversion, so it only holds entries from the
            ' latest run.
            Logger.Reset()

            ' When the file has no "MSH|" at all, UBound is 0 and no message is parsed or
            ' reported.
            For i = 1 To UBound(MessageList)

                k = "MSH|"
                ' Puts back the "MSH|" prefix that Split removed, so the parser receives a
                ' complete message.
                str = k & MessageList(i)
                ConvertToNAACCR(str)
                ' Must run after ConvertToNAACCR, because GetRTF reads the parser that this call
                ' has just replaced.
                LoadRTF(i)
            Next

        End If

        Me.Cursor = Cursors.Arrow

    End Sub

    Private Function ConvertToNAACCR(ByVal strMessage As String) As String

        ' A fresh parser per message keeps values from an earlier message from leaking into this
        ' one.
        objHL7Parser = New HL7Parser(g_OptionalColumn, g_maptable)

        objHL7Parser.NewParse(strMessage)

    End Function


    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click

        Dim msg As String

        If txtRept.Text = "" Then
            MsgBox("There is nothing to save!", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "HL7 Mapper")
            Exit Sub

        End If

        If Me.SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        msg = Me.SaveFileDialog1.FileName
        If msg <> "" Then
            ' Writes the report as RTF, so colours and fonts are kept in the saved file.
            Me.txtRept.SaveFile(msg, RichTextBoxStreamType.RichText)
        End If

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        OpenFileDialog1.ShowDialog()
        txtFile.Text = OpenFileDialog1.FileName

    End Sub


    Private Sub LoadRTF(ByVal MsgNo As Integer)

        GetRTF(MsgNo)

    End Sub

    ''' <summary>
    ''' Opens the run log with whatever program the system associates with .log files.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        System.Diagnostics.Process.Start(Application.StartupPath & "\test.log")
    End Sub


    ''' <summary>
    ''' Adds one message's section to the shared report, then loads the whole accumulated report
    ''' into txtRept. MSH, PID and PV1 are printed once with repeat 1. For each GROUP1 repeat, ORC
    ''' and OBR are printed, every OBX is checked, and the combined OBX texts are appended.
    ''' </summary>
    Private Function GetRTF(ByVal msgno As Integer) As String

        Dim x As Integer
        Dim y As Integer

        Dim groupnums As Integer

        test.AddLine()
        test.AddText(" ----- BEGINNING OF MESSAGE " & msgno & " ------", "Georgia", True, True, True, "")
        test.AddLine()

        'get group numbers
        groupnums = objHL7Parser.GetGroupCount("GROUP1")

        datamap_pid = objHL7Parser.GetMapTable("PID")
        datamap_msh = objHL7Parser.GetMapTable("MSH")
        datamap_pv1 = objHL7Parser.GetMapTable("PV1")
        datamap_orc = objHL7Parser.GetMapTable("ORC")
        datamap_obr = objHL7Parser.GetMapTable("OBR")
        datamap_obx = objHL7Parser.GetMapTable("OBX")

        WriteRTF("MSH", 1, 1, datamap_msh, objHL7Parser, True)
        WriteRTF("PID", 1, 1, datamap_pid, objHL7Parser, True)
        WriteRTF("PV1", 1, 1, datamap_pv1, objHL7Parser, True)

        ' Groups are counted from 0 here, but the parser takes 1-based repeats, so x + 1 is
        ' passed.
        For x = 0 To groupnums - 1

            WriteRTF("ORC", x + 1, 1, datamap_orc, objHL7Parser, True)
            WriteRTF("OBR", x + 1, 1, datamap_obr, objHL7Parser, True)

            'get the number of OBX segments within each group
            Dim obxcount As Integer
            obxcount = objHL7Parser.GetSegmentsCount("OBX", "GROUP1", x + 1)

            For y = 1 To obxcount

                ' OBX rows are not printed field by field, because Write is False. Their required
                ' items are still checked and logged, and their text appears through
                ' GetCombinedText.
                WriteRTF("OBX", x + 1, y, datamap_obx, objHL7Parser, False)

            Next

            GetCombinedText(objHL7Parser, x + 1)

        Next

        test.AddLine()
        test.AddText(" ----- END OF MESSAGE " & msgno & " ------", "Georgia", True, True, True, "")
        test.AddLine()

        ' Replaces the box contents with everything built so far, so after the last message it
        ' shows all messages in the file.
        txtRept.Rtf = test.ToString()

    End Function

    ''' <summary>
    ''' Prints, or only checks, every mapping row whose DataTableName equals Segment. Each value is
    ''' fetched with the given group and segment repeats and the row's seq. Empty or failed values
    ''' on rows marked "R" or "R*" are logged, and when Write is True they are also printed in red.
    ''' </summary>
    Private Function WriteRTF(ByVal Segment As String, ByVal GroupRepeat As Integer, ByVal SegmentRepeat As Integer, ByVal maptable As DataTable, ByVal objHL7Parser As HL7Parser, ByVal Write As Boolean) As Boolean

        Dim x As Integer
        Dim datafieldname As String
        Dim itemvalue As String
        Dim color As String

        If Write = True Then
            test.StartParagraph(para)
            test.AddText(Segment, "Georgia", True, False, False, "")
            test.AddLine()
        End If

        ' Rows for other segments are skipped, so one full map table can serve every segment.
        For x = 0 To maptable.Rows.Count - 1

            If maptable.Rows(x).Item("DataTableName") = Segment Then

                datafieldname = maptable.Rows(x).Item("DataFieldName")
                itemvalue = ""
                color = ""

                ' A failing fetch does not stop the loop: itemvalue stays "" and the error is left
                ' in Err for the check below.
                On Error Resume Next
                ' get the values
                itemvalue = objHL7Parser.GetDataElementValue(maptable.Rows(x).Item("HL7Element"), GroupRepeat, SegmentRepeat, maptable.Rows(x).Item("seq"), "", "")

                ' MSH.2 holds the HL7 encoding characters themselves, so its carets are kept. In
                ' every other field, component separators become spaces, so "Smith^John" prints as
                ' "Smith John".
                If maptable.Rows(x).Item("HL7Element") <> "MSH.2" Then
                    itemvalue = Replace(itemvalue, "^", " ")
                End If

                'check for missing required items
                If (Err.Number > 0 Or itemvalue = "") And (maptable.Rows(x).Item("NAACCROptionality") = "R" Or maptable.Rows(x).Item("NAACCROptionality") = "R*") Then

                    ' The item is marked in red in the report as well as logged.
                    color = "Red"
                    ' An empty value is logged as missing by its element name. Otherwise the value
                    ' came back but an error was raised, and the error text is logged.
                    If itemvalue = "" Then
                        Logger.Write("Missing required data item " & maptable.Rows(x).Item("HL7Element"))
                    Else
                        Logger.Write(Err.Description)

                    End If

                End If

                ' From here on, any error jumps to L0 and shows a message box instead of being
                ' skipped.
                On Error GoTo L0

                If itemvalue Is Nothing Then
                    itemvalue = ""
                End If

                If Write = True Then

                    test.AddText(maptable.Rows(x).Item("HL7Element") & "-" & maptable.Rows(x).Item("HL7ElementName") & " -- " & maptable.Rows(x).Item("NAACCRItemName") & ": ", "Georgia", False, False, False, color)
                    test.AddText(itemvalue, "Georgia", False, False, False, color)
                    test.AddLine()

                End If

            End If

        Next

        If Write = True Then
            test.EndParagraph()
        End If

        Exit Function

L0:
        MsgBox(Err.Description)

    End Function


    ''' <summary>
    ''' Builds the "OBX Texts" paragraph for one GROUP1 repeat. Each OBX segment of that group is
    ''' read by its 1-based index, its OBX.5 value is added to the bucket chosen by its observation
    ''' code, and then each bucket is printed under a fixed heading.
    ''' </summary>
    Public Sub GetCombinedText(ByVal objHL7Parser As HL7Parser, ByVal iPathReport As Integer)
        'this routine is an example how to search for data elements based on other data elements

        Dim iOBXSegmentCount As Integer
        Dim i As Integer

        Dim strAlternateID As String = ""
        Dim strAlternateCodingSystem As String = ""
        Dim strCodingSystem As String = ""
        Dim strObservationID As String = ""
        Dim strMegaSubdivisionValue As String = ""
        Dim strFinalDiagnosis As String = ""
        Dim strTextDiagnosis As String = ""
        Dim strClinicalHistory As String = ""
        Dim strNatureOfSpecimen As String = ""
        Dim strGrossPathology As String = ""
        Dim strMicroPathology As String = ""
        Dim strCommentSection As String = ""
        Dim strSupplementReports As String = ""

        Dim strMessageVersionID As String = ""
        Dim strEventType As String = ""

        ' These two values are read but not used in the text built below.
        strMessageVersionID = objHL7Parser.GetDataElementValue("MSH.10", 1, 1, 1, "", "")
        strEventType = objHL7Parser.GetDataElementValue("MSH.4", 1, 1, 1, "", "")

        iOBXSegmentCount = objHL7Parser.GetSegmentsCount("OBX", "GROUP1", iPathReport)

        ' Each fetch in the loop is followed by logging and clearing Err, so a bad OBX segment is
        ' logged and the remaining segments are still read.
        On Error Resume Next

        For i = 0 To iOBXSegmentCount - 1

            Dim sTemp As String

            sTemp = ""
            strObservationID = ""
            strAlternateID = ""
            strCodingSystem = ""
            strAlternateCodingSystem = ""

            strCodingSystem = objHL7Parser.GetDataElementValue("OBX.3.3", iPathReport, i + 1, 1, "", "")  'the repeat is the OBX line item number
            If Err.Number > 0 Then

                Logger.Write(Err.Description)
                Err.Clear()

            End If

            strAlternateCodingSystem = objHL7Parser.GetDataElementValue("OBX.3.6", iPathReport, i + 1, 1, "", "")  'the repeat is the OBX line item number
            If Err.Number > 0 Then

                Logger.Write(Err.Description)
                Err.Clear()

            End If


            strObservationID = objHL7Parser.GetDataElementValue("OBX.3.1", iPathReport, i + 1, 1, "", "")  'the repeat is the OBX line item number
            If Err.Number > 0 Then

                Logger.Write(Err.Description)
                Err.Clear()

            End If

            strAlternateID = objHL7Parser.GetDataElementValue("OBX.3.4", iPathReport, i + 1, 1, "", "")  'the repeat is the OBX line item number
            If Err.Number > 0 Then

                Logger.Write(Err.Description)
                Err.Clear()

            End If

            sTemp = objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")  'the repeat is the OBX line item number
            If Err.Number > 0 Then

                Logger.Write(Err.Description)
                Err.Clear()

            End If


            'logic:if OBX:3:3 or OBX:3:6 value <>Null then OBX.3.x must = LON
            'Finding Identifier and Observation Value
            If strCodingSystem = "LN" Then

                Select Case strObservationID
                    Case "22637-3"
                        ' Values with the same code are joined with no separator: two such
                        ' segments holding "A" and "B" give "AB".
                        strFinalDiagnosis = strFinalDiagnosis & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "33746-9"
                        strTextDiagnosis = strTextDiagnosis & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22636-5"
                        strClinicalHistory = strClinicalHistory & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22633-2"
                        strNatureOfSpecimen = strNatureOfSpecimen & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22634-0"
                        strGrossPathology = strGrossPathology & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22635-7"
                        strMicroPathology = strMicroPathology & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22638-1"
                        strCommentSection = strCommentSection & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22639-9"
                        strSupplementReports = strSupplementReports & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                End Select

            ElseIf strAlternateCodingSystem = "LN" Then ' OBX:3:4 = LONIC code then the value of OBX.5 is Observation Value

                Select Case strAlternateID
                    Case "22637-3"
                        strFinalDiagnosis = strFinalDiagnosis & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "33746-9"
                        strTextDiagnosis = strTextDiagnosis & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22636-5"
                        strClinicalHistory = strClinicalHistory & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22633-2"
                        strNatureOfSpecimen = strNatureOfSpecimen & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22634-0"
                        strGrossPathology = strGrossPathology & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22635-7"
                        strMicroPathology = strMicroPathology & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22638-1"
                        strCommentSection = strCommentSection & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")
                    Case "22639-9"
                        strSupplementReports = strSupplementReports & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")

                End Select

            Else

                ' Unlike the coded branches, each value here is preceded by "\line ", so uncoded
                ' segments stay on separate lines in the text diagnosis.
                strTextDiagnosis = strTextDiagnosis & "\line " & objHL7Parser.GetDataElementValue("OBX.5", iPathReport, i + 1, 1, "", "")

            End If
            If Err.Number > 0 Then

                Logger.Write(Err.Description)
                Err.Clear()

            End If

        Next

        ' Errors while writing the paragraph go to L0 and are shown in a message box, not logged.
        On Error GoTo L0

        test.StartParagraph(para)

        test.AddText("OBX Texts", "Georgia", True, False, False, "")
        test.AddLine()

        ' Each heading is printed even when its bucket is empty, so every group's report has the
        ' same eight sections.
        test.AddText("Pathology Final Diagnosis", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strFinalDiagnosis, "Georgia", False, False, False, "")
        test.AddLine()


        test.AddText("Pathology Text Diagnosis", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strTextDiagnosis, "Georgia", False, False, False, "")
        test.AddLine()


        test.AddText("Pathology Clinical History", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strClinicalHistory, "Georgia", False, False, False, "")
        test.AddLine()


        test.AddText("Pathology Nature of Specimen", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strNatureOfSpecimen, "Georgia", False, False, False, "")
        test.AddLine()


        test.AddText("Pathology Gross Pathology", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strGrossPathology, "Georgia", False, False, False, "")
        test.AddLine()


        test.AddText("Pathology Micro Pathology", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strMicroPathology, "Georgia", False, False, False, "")
        test.AddLine()


        test.AddText("Pathology Comment Section", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strCommentSection, "Georgia", False, False, False, "")
        test.AddLine()


        test.AddText("Pathology Supplement Reports", "Georgia", True, False, False, "")
        test.AddLine()
        test.AddText(strSupplementReports, "Georgia", False, False, False, "")
        test.AddLine()


        Exit Sub

L0:
        MsgBox(Err.Description)

    End Sub

End Class
