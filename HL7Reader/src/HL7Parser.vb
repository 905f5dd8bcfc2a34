' Turns a pipe-delimited HL7 message into an XML tree held in objXmlDocument, then answers queries
' against that tree for single fields, components and subcomponents. NewParse or NewParseEx must
' run first, or LoadXML must load a saved tree, because the lookup, count and WriteXML methods all
' read objXmlDocument. Field names, data types, component lists and the element-to-item map come
' from DataService, which the constructor points at a data map. GetMapTable copies the map into a
' DataTable with fixed columns. The GetDataTable and GetDataBySegment methods fill each row's
' Value, IsDataValid and Error by calling GetDataElementValue, which reports problems through
' ItemValueErr rather than by throwing.
Option Strict Off
Option Explicit On
Imports Entities
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.IO
Imports OleDb
Public Class HL7Parser
    ''' <summary>
    ''' Name of the map column that GetMapTable reads into NAACCROptionality; a value of "R" there
    ''' marks an item as required when the data tables are filled.
    ''' </summary>
    Dim strOptionalColumn As String

    Public Shared file As String
    Public Shared stream As StreamReader

    ''' <summary>
    ''' The parsed message. NewParse, NewParseEx and LoadXML each replace it, and every lookup reads
    ''' it, so a lookup made before any of those finds no document.
    ''' </summary>
    Private objXmlDocument As XmlDocument

    ''' <summary>
    ''' Message from the last GetDataElementValue call, reset to empty at the start of each call. It
    ''' is the only failure signal for a missing segment, field, occurrence or component, since
    ''' those cases return an empty string.
    ''' </summary>
    Public ItemValueErr As String
    Dim baseerror As Integer = 50000
    Dim m_datamap As String
    ''' <summary>
    ''' The data map is stored on DataService itself, not on this instance, and the DataService
    ''' lookups made by this class's methods use it.
    ''' </summary>
    Sub New(ByVal OptionalColumn As String, ByVal DataMap As String)
        strOptionalColumn = OptionalColumn
        DataService.m_datamap = DataMap
    End Sub



    ''' <summary>
    ''' Builds the grouped tree. MSH, PID and PV1 sit directly under segments, ORC, OBR and OBX go
    ''' into GROUP1 elements, and SPM with its following OBX goes into GROUP2 elements, each group
    ''' numbered by a repeat attribute. Other segment types are dropped. Nothing is returned; the
    ''' result stays in objXmlDocument for GetDataElementValue, GetSegmentsCount and WriteXML.
    ''' </summary>
    Public Function NewParse(ByVal strMessage As String) As String
        Dim hl7Array As Object
        Dim firstOBR As Boolean
        Dim prevOBX As Boolean
        Dim xmlGroup As XmlNode
        Dim xmlGroupAttr As XmlAttribute
        Dim groupRepeat As Integer
        Dim xmlSegment As XmlNode
        Dim xmlAttr As XmlAttribute
        Dim i, groupCount, spmCount, spmRepeat As Integer
        Dim Seq As String
        hl7Array = Split(strMessage, vbCrLf)
        objXmlDocument = New XmlDocument
        'Create the main decleration for xml message
        Dim objXmlDeclare As XmlDeclaration
        objXmlDeclare = objXmlDocument.CreateXmlDeclaration("1.0", "", "no")
        objXmlDocument.AppendChild(objXmlDeclare)
        Dim xmlMessage As XmlNode
        xmlMessage = objXmlDocument.CreateNode(XmlNodeType.Element, "hl7message", "")
        'Process new format
        hl7Array = Split(strMessage, vbCrLf)
        ' Terminators are tried in the order CR LF, CR, LF, and UBound 0 means the split found no
        ' terminator. A one-segment message with no terminator at all therefore fails all three
        ' checks and raises the exception below.
        If UBound(hl7Array) = 0 Then
            'For HL7 using \r segment terminator
            hl7Array = Split(strMessage, vbCr)
        End If
        If UBound(hl7Array) = 0 Then
            'For HL7 using \n segment terminator
            hl7Array = Split(strMessage, vbLf)
        End If
        If UBound(hl7Array) = 0 Then
            Throw New Exception("Invalid message format. No segment delimiter found in the message.")
        End If
        groupCount = 0
        spmRepeat = 0
        objXmlDocument.AppendChild(xmlMessage)
        Dim segment As String 'Name of segment
        Dim xmlSegments As XmlNode
        xmlSegments = objXmlDocument.CreateNode(XmlNodeType.Element, "segments", "")
        xmlMessage.AppendChild(xmlSegments)
        For i = 0 To UBound(hl7Array)
            ' Empty entries come from a trailing terminator or blank lines:
            ' "MSH|...\r\nPID|...\r\n" splits into three items, and the last one is empty.
            If hl7Array(i) = "" Then
                Continue For
            End If
            Dim hl7Fields As Object
            hl7Fields = Split(hl7Array(i), "|")
            ' The segment name is the first three characters. hl7Fields(0) holds the same name,
            ' and the field loop below skips it by starting at index 1.
            segment = Mid(hl7Array(i), 1, 3)
            If segment <> "MSH" And segment <> "PID" And segment <> "OBR" And _
               segment <> "OBX" And segment <> "ORC" And segment <> "PV1" And segment <> "SPM" Then
                Continue For
            End If

            'Detect if it is new group/set
            If segment = "ORC" Or segment = "OBR" And firstOBR = False Then
                ' Reached for every ORC, and for an OBR only while firstOBR is False, because And
                ' binds tighter than Or. firstOBR stays True until an SPM clears it, so in ORC,
                ' OBR, OBX, OBR the second OBR joins the group the ORC opened. groupRepeat numbers
                ' GROUP1 elements from 1.
                groupRepeat = groupRepeat + 1
                xmlGroup = objXmlDocument.CreateNode(XmlNodeType.Element, "GROUP1", "")
                xmlGroupAttr = objXmlDocument.CreateAttribute("repeat")
                xmlGroupAttr.InnerText = groupRepeat
                xmlGroup.Attributes.Append(xmlGroupAttr)
                firstOBR = True
            End If
            If segment = "SPM" Then
                ' Each SPM opens a new GROUP2 and switches OBX numbering from the GROUP1 counter
                ' to spmRepeat. It restarts that count at 0, so the next OBX under this specimen
                ' gets repeat 1.
                spmCount = spmCount + 1
                xmlGroup = objXmlDocument.CreateNode(XmlNodeType.Element, "GROUP2", "")
                xmlGroupAttr = objXmlDocument.CreateAttribute("repeat")
                xmlGroupAttr.InnerText = spmCount
                xmlGroup.Attributes.Append(xmlGroupAttr)
                prevOBX = True
                firstOBR = False
                spmRepeat = 0
            End If

            xmlSegment = objXmlDocument.CreateNode(XmlNodeType.Element, segment, "")
            xmlAttr = objXmlDocument.CreateAttribute("repeat")
            ' groupCount is never reset, so OBX repeat values in GROUP1 keep counting across all
            ' GROUP1 elements: ORC, OBX, OBX, ORC, OBX gives the OBX segments repeats 1, 2 and 3.
            If segment = "OBX" And firstOBR = True Then
                groupCount = groupCount + 1
            End If
            ' prevOBX stays True once an SPM has been seen. This counter only decides the repeat
            ' value while firstOBR is False, which holds until a later ORC or OBR opens a GROUP1
            ' again.
            If segment = "OBX" And prevOBX = True Then
                spmRepeat = spmRepeat + 1
            End If
            ' Non-OBX segments are marked "no". An OBX that comes before any ORC, OBR or SPM
            ' matches neither branch and keeps an empty repeat attribute.
            If segment = "MSH" Or segment = "PID" Or segment = "OBR" Or segment = "ORC" Or segment = "PV1" Or segment = "SPM" Then
                xmlAttr.InnerText = "no"
            ElseIf segment = "OBX" And firstOBR = True Then
                xmlAttr.InnerText = groupCount
            ElseIf segment = "OBX" And prevOBX = True Then
                xmlAttr.InnerText = spmRepeat
            End If
            xmlSegment.Attributes.Append(xmlAttr)
            ' The segment goes into whichever group was opened last, so an OBX needs an earlier
            ' ORC, OBR or SPM to have set xmlGroup. Appending a group that is already a child of
            ' segments moves it to the end, so a group ends up after any top-level segment that
            ' comes before its last member.
            If segment = "OBR" Or segment = "ORC" Or segment = "OBX" Or segment = "SPM" Then
                xmlGroup.AppendChild(xmlSegment)
                xmlSegments.AppendChild(xmlGroup)
            Else
                xmlSegments.AppendChild(xmlSegment)
            End If
            Dim j As Integer
            'Add the field separator for MSH segment
            If segment = "MSH" Then
                ' MSH-1 is the field separator itself, so Split never yields it as a field; it is
                ' added by hand, and the loop below shifts MSH ids by one. For "MSH|^~\&|LAB",
                ' hl7Fields(1) "^~\&" becomes MSH-2 and "LAB" becomes MSH-3, while in "PID|1|X"
                ' the "1" is PID-1.
                Dim xmlField1 As XmlNode
                xmlField1 = objXmlDocument.CreateNode(XmlNodeType.Element, "field", "")
                xmlAttr = objXmlDocument.CreateAttribute("id")
                xmlAttr.InnerText = "MSH-1"
                xmlField1.Attributes.Append(xmlAttr)
                xmlField1.InnerText = "|"
                xmlSegment.AppendChild(xmlField1)
            End If
            For j = 1 To UBound(hl7Fields)
                Dim xmlField As XmlNode
                If segment = "MSH" Then
                    Seq = segment & "-" & CStr(j + 1)
                Else
                    Seq = segment & "-" & CStr(j)
                End If
                xmlField = objXmlDocument.CreateNode(XmlNodeType.Element, "field", "")
                xmlAttr = objXmlDocument.CreateAttribute("id")
                xmlAttr.InnerText = Seq
                xmlField.Attributes.Append(xmlAttr)
                ' The raw field text is kept whole, with repetitions, components and subcomponents
                ' still joined by their separators; GetDataElementValue splits them at query time.
                xmlField.InnerText = hl7Fields(j)
                xmlSegment.AppendChild(xmlField)
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a flat tree with no GROUP elements. Each field carries a name and data type from
    ''' DataService and is broken into named components. Only CR LF is used as terminator and SPM is
    ''' not kept, so trees from this method and from NewParse differ in shape and in which group
    ''' lookups succeed.
    ''' </summary>
    Public Function NewParseEx(ByVal strMessage As String) As String
        Dim hl7Array As Object
        Dim xmlSegment As XmlNode
        Dim xmlComponent As XmlNode
        Dim xmlAttr As XmlAttribute
        Dim i, j, k, l As Integer
        Dim Seq As String
        Dim Rep As String
        Dim fieldValue As Object
        hl7Array = Split(strMessage, vbCrLf)
        objXmlDocument = New XmlDocument
        'Create the main decleration for xml message
        Dim objXmlDeclare As XmlDeclaration
        objXmlDeclare = objXmlDocument.CreateXmlDeclaration("1.0", "", "no")
        objXmlDocument.AppendChild(objXmlDeclare)
        Dim xmlMessage As XmlNode
        xmlMessage = objXmlDocument.CreateNode(XmlNodeType.Element, "hl7message", "")
        'Process new format
        hl7Array = Split(strMessage, vbCrLf)
        objXmlDocument.AppendChild(xmlMessage)
        Dim segment As String 'Name of segment
        Dim xmlSegments As XmlNode
        xmlSegments = objXmlDocument.CreateNode(XmlNodeType.Element, "segments", "")
        xmlMessage.AppendChild(xmlSegments)
        For i = 0 To UBound(hl7Array)
            If hl7Array(i) = "" Then
                Continue For
            End If
            Dim hl7Fields As Object
            hl7Fields = Split(hl7Array(i), "|")
            segment = Mid(hl7Array(i), 1, 3)
            If segment <> "MSH" And segment <> "PID" And segment <> "OBR" And segment <> "OBX" And segment <> "ORC" And segment <> "PV1" Then
                Continue For
            End If
            xmlSegment = objXmlDocument.CreateNode(XmlNodeType.Element, segment, "")
            xmlSegments.AppendChild(xmlSegment)
            If segment = "MSH" Then
                Dim xmlField As XmlNode
                xmlField = objXmlDocument.CreateNode(XmlNodeType.Element, "field", "")
                xmlAttr = objXmlDocument.CreateAttribute("id")
                xmlAttr.InnerText = "MSH-1"
                xmlField.Attributes.Append(xmlAttr)
                xmlAttr = objXmlDocument.CreateAttribute("description")
                xmlAttr.InnerText = "Field Separator"
                xmlField.Attributes.Append(xmlAttr)
                xmlAttr = objXmlDocument.CreateAttribute("datatype")
                xmlAttr.InnerText = GetFieldType(segment, 1)
                xmlField.Attributes.Append(xmlAttr)
                xmlField.InnerText = "|"
                xmlSegment.AppendChild(xmlField)
            End If

            For j = 1 To UBound(hl7Fields)
                Dim xmlField As XmlNode
                If segment = "MSH" Then
                    ' The MSH delimiter is a multi-character sequence, so Split leaves each MSH
                    ' field whole unless that exact sequence appears, and the "~" inside MSH-2 is
                    ' not read as a repetition separator. Other fields yield one entry per "~"
                    ' repetition, and each entry becomes its own field element with the same id.
                    fieldValue = Split(hl7Fields(j), "&^%$#")
                Else
                    fieldValue = Split(hl7Fields(j), "~")
                End If
                For k = 0 To UBound(fieldValue)
                    Dim fieldName As String
                    If segment = "MSH" Then
                        fieldName = GetFieldName(j + 1, segment)
                    Else
                        fieldName = GetFieldName(j, segment)
                    End If
                    If segment = "MSH" Then
                        Seq = segment & "-" & CStr(j + 1)
                    Else
                        Seq = segment & "-" & CStr(j)
                    End If
                    ' A field that has no name in DataService ends only the repetition loop. That
                    ' field is left out, and the next field position is still processed.
                    If fieldName Is Nothing Or fieldName = "" Then
                        Exit For
                    End If
                    xmlField = objXmlDocument.CreateNode(XmlNodeType.Element, "field", "")
                    xmlAttr = objXmlDocument.CreateAttribute("id")
                    xmlAttr.InnerText = Seq
                    xmlField.Attributes.Append(xmlAttr)
                    xmlAttr = objXmlDocument.CreateAttribute("description")
                    xmlAttr.InnerText = fieldName
                    xmlField.Attributes.Append(xmlAttr)
                    xmlAttr = objXmlDocument.CreateAttribute("datatype")
                    Dim datatype As String
                    If segment = "MSH" Then
                        datatype = GetFieldType(segment, j + 1)
                    Else
                        datatype = GetFieldType(segment, j)
                    End If
                    xmlAttr.InnerText = datatype
                    xmlField.Attributes.Append(xmlAttr)
                    Dim m As DataTable
                    Dim strComponent As Object
                    Dim v As Integer
                    ' Each row of the component table names one component, in order, from its
                    ' first column. Values are matched by position: with three rows and the value
                    ' "A^B", the components get "A", "B" and "", and values past the last row are
                    ' dropped. With no rows, the repetition's text is stored unchanged.
                    m = GetComponents(datatype)
                    strComponent = Split(fieldValue(k), "^")
                    v = UBound(strComponent)
                    If m.Rows.Count > 0 Then
                        For l = 0 To m.Rows.Count - 1
                            Dim compName As String
                            compName = m.Rows(l).Item(0)
                            xmlComponent = objXmlDocument.CreateNode(XmlNodeType.Element, "component", "")
                            xmlAttr = objXmlDocument.CreateAttribute("name")
                            xmlAttr.InnerText = compName
                            xmlComponent.Attributes.Append(xmlAttr)
                            If l <= v Then
                                xmlComponent.InnerText = strComponent(l)
                            Else
                                xmlComponent.InnerText = ""
                            End If
                            xmlField.AppendChild(xmlComponent)
                        Next
                    Else
                        xmlField.InnerText = fieldValue(k)
                    End If
                    xmlSegment.AppendChild(xmlField)
                Next
            Next
        Next
        Return Nothing
    End Function

    Public Function GetFieldName(ByVal seq As Integer, ByVal segment As String) As String
        Return DataService.GetHL7FieldName(seq, segment)
    End Function

    Public Function GetComponents(ByVal datatype As String) As DataTable
        Return DataService.GetHL7Components(datatype)
    End Function

    Public Function GetFieldOrdinal(ByVal Segment As String, ByVal FieldName As String) As String
        Return DataService.GetHL7FieldOrdinal(Segment, FieldName)
    End Function
    'Return the HL7 element of a data item in DB mapping
    Public Function GetDataElementValue(ByVal strItemSpecifier As String, Optional ByVal GroupRepeat As Integer = 1, Optional ByVal SegmentRepeat As Integer = 1, Optional ByVal FieldRepeat As Integer = 1, Optional ByVal FieldSelection As String = "", Optional ByVal GroupName As String = "") As String
        Dim componentNumber As Integer = -1
        Dim strValue As String
        Dim fieldPos As Integer
        Dim xmlNodeList As XmlNodeList
        Dim segment As String
        Dim subcomponentNumber As Integer = -1
        Dim groupAttr As String
        Dim repeatStr As String
        'Reset the error var
        ItemValueErr = ""

        'Split the item specifier into segment and field name
        Dim s As Object
        Dim lvCount As Integer
        ' The specifier is SEGMENT.field[.component[.subcomponent]] with 1-based numbers, made
        ' 0-based here. "PID.5.1" gives segment PID, fieldPos 4 and componentNumber 0, and -1
        ' means no component or subcomponent was asked for. A specifier without a field part makes
        ' s(1) out of range and raises.
        s = Split(strItemSpecifier, ".")
        lvCount = UBound(s)
        segment = s(0)
        fieldPos = s(1) - 1
        If lvCount >= 2 Then
            componentNumber = s(2) - 1
        End If
        If lvCount >= 3 Then
            subcomponentNumber = s(3) - 1
        End If
        ' GroupName, when given, picks the GroupRepeat-th group of that name and the
        ' SegmentRepeat-th segment inside it; both repeats are 1-based. Without it, ORC, OBX and
        ' OBR default to GROUP1, and any other segment, SPM included, is looked for directly under
        ' segments. Segments that NewParse placed in GROUP2 therefore need GroupName.
        If GroupName <> "" Then
            xmlNodeList = objXmlDocument.SelectNodes("hl7message/segments/" & GroupName)
            If xmlNodeList.Count < GroupRepeat Then
                Return SegmentNotFound(strItemSpecifier, GroupRepeat, SegmentRepeat)
            End If
            xmlNodeList = xmlNodeList(GroupRepeat - 1).SelectNodes(segment)
            If xmlNodeList.Count < SegmentRepeat Then
                Return SegmentNotFound(strItemSpecifier, GroupRepeat, SegmentRepeat)
            End If
            xmlNodeList = xmlNodeList(SegmentRepeat - 1).SelectNodes("field")
        ElseIf segment = "ORC" Or segment = "OBX" Or segment = "OBR" Then
            xmlNodeList = objXmlDocument.SelectNodes("hl7message/segments/" & "GROUP1")
            If xmlNodeList.Count < GroupRepeat Then
                Return SegmentNotFound(strItemSpecifier, GroupRepeat, SegmentRepeat)
            End If
            xmlNodeList = xmlNodeList(GroupRepeat - 1).SelectNodes(segment)
            If xmlNodeList.Count < SegmentRepeat Then
                Return SegmentNotFound(strItemSpecifier, GroupRepeat, SegmentRepeat)
            End If
            xmlNodeList = xmlNodeList(SegmentRepeat - 1).SelectNodes("field")
        Else
            xmlNodeList = objXmlDocument.SelectNodes("hl7message/segments/" & segment)
            If xmlNodeList.Count = 0 Or xmlNodeList.Count < SegmentRepeat Then
                Return SegmentNotFound(strItemSpecifier, GroupRepeat, SegmentRepeat)
            End If
            xmlNodeList = xmlNodeList(SegmentRepeat - 1).SelectNodes("field")
        End If

        ' fieldPos indexes the segment's field elements in document order. Because NewParse adds
        ' an MSH-1 element, "MSH.2" lands on index 1, the MSH-2 element; for other segments, index
        ' 0 is field 1.
        If fieldPos >= xmlNodeList.Count Then
            ItemValueErr = "Requested field does not exist. Parameters passed: ItemSpecifier = " & strItemSpecifier & ", GroupRepeat = " & CStr(GroupRepeat) & ", SegmentRepeat = " & CStr(SegmentRepeat)
            Return ""
        End If

        strValue = xmlNodeList(fieldPos).InnerText

        ' MSH-2 holds the encoding characters themselves, so splitting it on "~", "^" or "&" below
        ' would break it apart; it is returned whole.
        If strItemSpecifier = "MSH.2" Then
            Return strValue
        End If
        s = Split(strValue, "~")
        ' FieldSelection has the form "SPEC=value". The first repetition whose SPEC item equals
        ' value is chosen. The inner lookup uses the same group and segment occurrence and resets
        ' ItemValueErr.
        If FieldSelection = "" Then
            ' Without a selection, the caller's 1-based FieldRepeat becomes 0-based. A FieldRepeat
            ' of 0 becomes -1 and is reported below as a missing occurrence.
            FieldRepeat = FieldRepeat - 1
        Else
            Dim strFieldValue As String
            ' With a selection, the FieldRepeat argument is ignored. A selection without "=" makes
            ' index 1 out of range and raises. When no repetition matches, FieldRepeat stays -1,
            ' and the error text reports FieldRepeat 0.
            strFieldValue = Split(FieldSelection, "=")(1)
            FieldRepeat = -1
            Dim index As Integer
            For index = 0 To UBound(s)
                If GetDataElementValue(Split(FieldSelection, "=")(0), GroupRepeat, SegmentRepeat, index + 1, "", GroupName) = strFieldValue Then
                    FieldRepeat = index
                    Exit For
                End If
            Next
        End If
        If FieldRepeat = -1 Then
            ItemValueErr = "Requested occurrence of field does not exist. Parameters passed: ItemSpecifier = " & strItemSpecifier & ", GroupRepeat = " & CStr(GroupRepeat) & ", SegmentRepeat = " & CStr(SegmentRepeat) & ", FieldRepeat = " & CStr(FieldRepeat + 1) & ", FieldSelection=" & FieldSelection
            Return ""
        End If
        ' Split on an empty string gives one empty entry. An empty field therefore still yields ""
        ' for occurrence 1 with no error, while occurrence 2 reports a missing occurrence.
        If FieldRepeat > UBound(s) Then
            ItemValueErr = "Requested occurrence of field does not exist. Parameters passed: ItemSpecifier = " & strItemSpecifier & ", GroupRepeat = " & CStr(GroupRepeat) & ", SegmentRepeat = " & CStr(SegmentRepeat) & ", FieldRepeat = " & CStr(FieldRepeat + 1)
            Return ""
        End If
        strValue = s(FieldRepeat)

        ' Components are split on "^", then subcomponents on "&". For the value "DOE^JOHN&X",
        ' component 2 and subcomponent 2 take "JOHN&X" and then "X"; asking for component 3 of
        ' "DOE^JOHN" sets ItemValueErr and returns "".
        If componentNumber >= 0 Then
            s = Split(strValue, "^")
            If componentNumber > UBound(s) Then
                ItemValueErr = "Requested component does not exist. Parameters passed: ItemSpecifier = " & strItemSpecifier & ", GroupRepeat = " & CStr(GroupRepeat) & ", SegmentRepeat = " & CStr(SegmentRepeat)
                Return ""
            End If
            strValue = s(componentNumber)
        End If

        If subcomponentNumber >= 0 Then
            s = Split(strValue, "&")
            If subcomponentNumber > UBound(s) Then
                ItemValueErr = "Requested subcomponent does not exist. Parameters passed: ItemSpecifier = " & strItemSpecifier & ", GroupRepeat = " & CStr(GroupRepeat) & ", SegmentRepeat = " & CStr(SegmentRepeat)
                Return ""
            End If
            strValue = s(subcomponentNumber)
        End If

        Return strValue
    End Function

    ''' <summary>
    ''' Shared exit for the three segment lookups. It records which specifier and repeats were asked
    ''' for and returns the empty string that callers treat as no value.
    ''' </summary>
    Private Function SegmentNotFound(ByVal strItemSpecifier As String, ByVal GroupRepeat As Integer, ByVal SegmentRepeat As Integer) As String
        ItemValueErr = "Requested segment does not exist. Parameters passed: ItemSpecifier = " & strItemSpecifier & ", GroupRepeat = " & CStr(GroupRepeat) & ", SegmentRepeat = " & CStr(SegmentRepeat)
        Return ""
    End Function

    Public Function GetDataElementAttributes(ByVal strItemSpecifier As String, Optional ByVal blnShowFullPath As Boolean = False) As DataTable
        Return DataService.GetHL7DataElementAttributes(strItemSpecifier)
    End Function

    Public Function GetFieldType(ByVal Segment As String, ByVal FieldPosition As Integer) As String
        Return DataService.GetHL7FieldType(Segment, FieldPosition)
    End Function

    ''' <summary>
    ''' Component is 1-based; 0, a negative number or a number past the last component gives "". For
    ''' "A^B^C" and 2 the result is "B".
    ''' </summary>
    Public Function GetComponentValue(ByVal FieldValue As String, ByVal Component As Integer) As String
        Dim strComponentValue As String = ""
        Dim s As Object
        s = Split(FieldValue, "^")
        If Component > 0 Then
            Component = Component - 1
            If Component <= UBound(s) Then
                strComponentValue = s(Component)
                Return strComponentValue
            End If
        End If
        Return strComponentValue
    End Function

    ''' <summary>
    ''' Same rule for subcomponents split on "&amp;": "X&amp;Y" with 2 gives "Y", and with 3 gives
    ''' "".
    ''' </summary>
    Public Function GetSubComponentValue(ByVal ComponentValue As String, ByVal Subcomponent As Integer) As String
        Dim strSubComponentValue As String = ""
        Dim s As Object
        s = Split(ComponentValue, "&")
        If Subcomponent > 0 Then
            Subcomponent = Subcomponent - 1
            If Subcomponent <= UBound(s) Then
                strSubComponentValue = s(Subcomponent)
                Return strSubComponentValue
            End If
        End If
        Return strSubComponentValue
    End Function

    ''' <summary>
    ''' With a group, counts Segment inside the GroupRepeat-th group, and GroupRepeat must lie
    ''' between 1 and the group count. When no group of that name exists at all, the count of zero
    ''' groups is returned.
    ''' </summary>
    Public Function GetSegmentsCount(ByVal Segment As String, Optional ByVal Group As String = "", Optional ByVal GroupRepeat As Integer = 1) As Integer
        Dim xmlNodeList As XmlNodeList
        If Group = "" Then
            xmlNodeList = objXmlDocument.SelectNodes("hl7message/segments/" & Segment)
        Else
            xmlNodeList = objXmlDocument.SelectNodes("hl7message/segments/" & Group)
            If xmlNodeList.Count > 0 Then
                xmlNodeList = xmlNodeList(GroupRepeat - 1).SelectNodes(Segment)
            End If
        End If
        Return xmlNodeList.Count
    End Function

    ''' <summary>
    ''' Counts the group elements of this name directly under segments, such as the number of GROUP1
    ''' elements that ORC or OBR segments opened during NewParse.
    ''' </summary>
    Public Function GetGroupCount(ByVal Group As String) As Integer
        Dim xmlNodeList As XmlNodeList
        xmlNodeList = objXmlDocument.SelectNodes("hl7message/segments/" & Group)
        Return xmlNodeList.Count
    End Function

    ''' <summary>
    ''' Writes the document's children, declaration included, as UTF-16 text. The Finally block
    ''' closes the file even when writing fails.
    ''' </summary>
    Public Sub WriteXML(ByVal FileNameAndPath As String)
        Dim objXmlTextWriter As XmlTextWriter
        objXmlTextWriter = New XmlTextWriter(FileNameAndPath, System.Text.Encoding.Unicode)
        Try
            objXmlDocument.WriteContentTo(objXmlTextWriter)
        Finally
            objXmlTextWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the current document, so later lookups read the loaded tree as if it had just been
    ''' parsed. The resolver is cleared before Load so that external DTDs and entities referenced by
    ''' the file are not resolved.
    ''' </summary>
    Public Function LoadXML(ByVal filenamepath As String) As XmlDocument
        objXmlDocument = New XmlDocument
        objXmlDocument.XmlResolver = Nothing
        objXmlDocument.Load(filenamepath)
        Return objXmlDocument
    End Function

    Public Function GetNAACCRItem(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Return DataService.GetNAACCRItemByHL7Element(ElementSpecifier, iSeq)
    End Function

    Public Function GetNAACCRName(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Return DataService.GetNAACCRNameByHL7Element(ElementSpecifier, iSeq)
    End Function

    Public Function GetHL7Name(ByVal ElementSpecifier As String, ByVal iSeq As Integer) As String
        Return DataService.GetHL7NameByHL7Element(ElementSpecifier, iSeq)
    End Function

    ''' <summary>
    ''' Builds the result table with a fixed set of columns and one row per DataService map row,
    ''' turning DBNull into "" or, for FieldLength, into 0. Value, IsDataValid and Error stay empty
    ''' here; GetDataTable or GetDataBySegment fills them.
    ''' </summary>
    Public Function GetMapTable() As DataTable
        Dim mapTable As DataTable
        Dim col As DataColumn
        Dim dr As DataRow
        Dim drMap As DataRow

        mapTable = New DataTable("datamap")
        col = New DataColumn("HL7Element")
        mapTable.Columns.Add(col)

        col = New DataColumn("HL7ElementName")
        mapTable.Columns.Add(col)

        col = New DataColumn("DataFieldName")
        mapTable.Columns.Add(col)

        col = New DataColumn("DataTableName")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCRItemNo")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCRItemName")
        mapTable.Columns.Add(col)

        col = New DataColumn("Value")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCROptionality")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCRDefault")
        mapTable.Columns.Add(col)

        col = New DataColumn("IsDataValid")
        mapTable.Columns.Add(col)

        col = New DataColumn("DataType")
        mapTable.Columns.Add(col)

        col = New DataColumn("Error")
        mapTable.Columns.Add(col)

        col = New DataColumn("Seq")
        mapTable.Columns.Add(col)

        col = New DataColumn("Print")
        mapTable.Columns.Add(col)

        col = New DataColumn("FieldLength")
        mapTable.Columns.Add(col)

        col = New DataColumn("FieldSelection")
        mapTable.Columns.Add(col)
        Dim dtMap As DataTable
        dtMap = DataService.GetMapTable()
        For Each drMap In dtMap.Rows
            dr = mapTable.NewRow
            dr.Item("HL7Element") = drMap.Item("hl7element")
            dr.Item("HL7ElementName") = drMap.Item("hl7elementname")
            ' DataRow column names match without regard to case, so "dataTableName" fills the
            ' DataTableName column.
            dr.Item("dataTableName") = IIf(IsDBNull(drMap.Item("Datatablename")), "", drMap.Item("Datatablename"))
            dr.Item("DataFieldName") = IIf(IsDBNull(drMap.Item("DataFieldName")), "", drMap.Item("DataFieldName"))
            ' Optionality comes from the map column named in the constructor; that column must
            ' exist in the map, or this lookup raises.
            dr.Item("NAACCROptionality") = IIf(IsDBNull(drMap.Item(strOptionalColumn)), "", drMap.Item(strOptionalColumn))
            dr.Item("NAACCRItemNo") = IIf(IsDBNull(drMap.Item("NAACCRItemNo")), "", drMap.Item("NAACCRItemNo"))
            dr.Item("NAACCRItemName") = IIf(IsDBNull(drMap.Item("NAACCRItemName")), "", drMap.Item("NAACCRItemName"))
            dr.Item("NAACCRDefault") = IIf(IsDBNull(drMap.Item("NAACCRDefault")), "", drMap.Item("NAACCRDefault"))
            ' Seq is copied without a DBNull check. The fill methods pass it to
            ' GetDataElementValue as the field repetition to read.
            dr.Item("Seq") = drMap.Item("Seq")
            dr.Item("FieldLength") = IIf(IsDBNull(drMap.Item("FieldLength")), 0, drMap.Item("FieldLength"))
            ' Print records whether DataService marks this element for display; it plays no part
            ' in reading values.
            If DataService.ShowHL7Element(dr.Item("hl7element")) Then
                dr.Item("Print") = True
            Else
                dr.Item("Print") = False
            End If
            dr.Item("FieldSelection") = IIf(IsDBNull(drMap.Item("FieldSelection")), "", drMap.Item("FieldSelection"))
            mapTable.Rows.Add(dr)
        Next

        Return mapTable
    End Function

    ''' <summary>
    ''' Fills each mapping row from the first group and segment occurrence. On Error Resume Next
    ''' keeps the loop going past a failing row, and the row's Error column receives
    ''' Err.Description, or ItemValueErr when nothing was raised.
    ''' </summary>
    Public Function GetDataTable() As DataTable
        Dim mapTable As DataTable
        mapTable = GetMapTable()
        Dim piValue As String
        ' After an error, execution resumes at the next statement, so a row whose lookup raises
        ' keeps a DBNull Value. The IsDBNull check below turns that into "", and the row is judged
        ' as empty.
        On Error Resume Next
        Dim i As Integer
        For i = 0 To mapTable.Rows.Count - 1
            ' Clearing the error for each row keeps an error from an earlier row from being
            ' reported against this one.
            Err.Clear()
            ' Every row is read from group 1 and segment occurrence 1, with the row's Seq as the
            ' field repetition.
            mapTable.Rows(i).Item("Value") = GetDataElementValue(mapTable.Rows(i).Item("HL7Element"), 1, 1, mapTable.Rows(i).Item("seq"))
            piValue = IIf(IsDBNull(mapTable.Rows(i).Item("Value")), "", mapTable.Rows(i).Item("Value"))
            ' A row is invalid only when its optionality is "R" and no value was found; optional
            ' rows with empty values count as valid.
            If mapTable.Rows(i).Item("NAACCROptionality") = "R" And piValue = "" Then
                mapTable.Rows(i).Item("IsDataValid") = 0
            Else
                mapTable.Rows(i).Item("IsDataValid") = 1
            End If
            ' A raised error takes precedence over ItemValueErr. Otherwise ItemValueErr holds the
            ' message from this row's lookup, or "" on success.
            mapTable.Rows(i).Item("Error") = IIf(Err.Number <> 0, Err.Description, ItemValueErr)
        Next
        Return mapTable
    End Function

    ''' <summary>
    ''' Works like GetDataTable but covers only the map rows of one segment, read from group 1 at
    ''' the given segment occurrence.
    ''' </summary>
    Public Function GetDataBySegment(ByVal segment As String, ByVal SegmentRepeat As Integer) As DataTable
        Dim mapTable As DataTable
        mapTable = GetMapTable(segment)
        Dim piValue As String
        On Error Resume Next
        Dim i As Integer
        For i = 0 To mapTable.Rows.Count - 1
            Err.Clear()
            mapTable.Rows(i).Item("Value") = GetDataElementValue(mapTable.Rows(i).Item("HL7Element"), 1, SegmentRepeat, mapTable.Rows(i).Item("seq"))
            piValue = IIf(IsDBNull(mapTable.Rows(i).Item("Value")), "", mapTable.Rows(i).Item("Value"))
            If mapTable.Rows(i).Item("NAACCROptionality") = "R" And piValue = "" Then
                mapTable.Rows(i).Item("IsDataValid") = 0
            Else
                mapTable.Rows(i).Item("IsDataValid") = 1
            End If
            mapTable.Rows(i).Item("Error") = IIf(Err.Number <> 0, Err.Description, ItemValueErr)
        Next
        Return mapTable
    End Function

    ''' <summary>
    ''' Same columns and conversions as the parameterless GetMapTable, with the map rows taken from
    ''' DataService for the given segment only.
    ''' </summary>
    Public Function GetMapTable(ByVal Segment As String) As DataTable
        Dim mapTable As DataTable
        Dim col As DataColumn
        Dim dr As DataRow
        Dim drMap As DataRow

        mapTable = New DataTable("datamap")
        col = New DataColumn("HL7Element")
        mapTable.Columns.Add(col)

        col = New DataColumn("HL7ElementName")
        mapTable.Columns.Add(col)

        col = New DataColumn("DataFieldName")
        mapTable.Columns.Add(col)

        col = New DataColumn("DataTableName")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCRItemNo")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCRItemName")
        mapTable.Columns.Add(col)

        col = New DataColumn("Value")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCROptionality")
        mapTable.Columns.Add(col)

        col = New DataColumn("NAACCRDefault")
        mapTable.Columns.Add(col)

        col = New DataColumn("IsDataValid")
        mapTable.Columns.Add(col)

        col = New DataColumn("DataType")
        mapTable.Columns.Add(col)

        col = New DataColumn("Error")
        mapTable.Columns.Add(col)

        col = New DataColumn("Seq")
        mapTable.Columns.Add(col)

        col = New DataColumn("Print")
        mapTable.Columns.Add(col)

        col = New DataColumn("FieldLength")
        mapTable.Columns.Add(col)

        col = New DataColumn("FieldSelection")
        mapTable.Columns.Add(col)
        Dim dtMap As DataTable
        dtMap = DataService.GetMapTable(Segment)
        For Each drMap In dtMap.Rows
            dr = mapTable.NewRow
            dr.Item("HL7Element") = drMap.Item("hl7element")
            dr.Item("HL7ElementName") = drMap.Item("hl7elementname")
            dr.Item("dataTableName") = IIf(IsDBNull(drMap.Item("Datatablename")), "", drMap.Item("Datatablename"))
            dr.Item("DataFieldName") = IIf(IsDBNull(drMap.Item("DataFieldName")), "", drMap.Item("DataFieldName"))
            dr.Item("NAACCROptionality") = IIf(IsDBNull(drMap.Item(strOptionalColumn)), "", drMap.Item(strOptionalColumn))
            dr.Item("NAACCRItemNo") = IIf(IsDBNull(drMap.Item("NAACCRItemNo")), "", drMap.Item("NAACCRItemNo"))
            dr.Item("NAACCRItemName") = IIf(IsDBNull(drMap.Item("NAACCRItemName")), "", drMap.Item("NAACCRItemName"))
            dr.Item("NAACCRDefault") = IIf(IsDBNull(drMap.Item("NAACCRDefault")), "", drMap.Item("NAACCRDefault"))
            dr.Item("Seq") = drMap.Item("Seq")
            dr.Item("FieldLength") = IIf(IsDBNull(drMap.Item("FieldLength")), 0, drMap.Item("FieldLength"))
            If DataService.ShowHL7Element(dr.Item("hl7element")) Then
                dr.Item("Print") = True
            Else
                dr.Item("Print") = False
            End If
            dr.Item("FieldSelection") = IIf(IsDBNull(drMap.Item("FieldSelection")), "", drMap.Item("FieldSelection"))
            mapTable.Rows.Add(dr)
        Next

        Return mapTable
    End Function

    ''' <summary>
    ''' Fills the segment's map rows from the chosen group and segment occurrences. For ORC, OBR and
    ''' OBX these select within GROUP1; for other segments GroupRepeat has no effect, because no
    ''' GroupName is passed.
    ''' </summary>
    Public Function GetDataTable(ByVal Segment As String, Optional ByVal GroupRepeat As Integer = 1, Optional ByVal SegmentRepeat As Integer = 1) As DataTable
        Dim mapTable As DataTable
        mapTable = GetMapTable(Segment)
        Dim piValue As String
        On Error Resume Next
        Dim i As Integer
        For i = 0 To mapTable.Rows.Count - 1
            Err.Clear()
            mapTable.Rows(i).Item("Value") = GetDataElementValue(mapTable.Rows(i).Item("HL7Element"), GroupRepeat, SegmentRepeat, mapTable.Rows(i).Item("seq"))
            piValue = IIf(IsDBNull(mapTable.Rows(i).Item("Value")), "", mapTable.Rows(i).Item("Value"))
            If mapTable.Rows(i).Item("NAACCROptionality") = "R" And piValue = "" Then
                mapTable.Rows(i).Item("IsDataValid") = 0
            Else
                mapTable.Rows(i).Item("IsDataValid") = 1
            End If
            mapTable.Rows(i).Item("Error") = IIf(Err.Number <> 0, Err.Description, ItemValueErr)
        Next
        Return mapTable
    End Function
End Class
