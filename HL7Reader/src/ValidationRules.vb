''' <summary>
''' Checks HL7 messages and records each failure as a row in an error table passed in by the caller.
''' ValidateMessage reads one data item value per rule from the parser and picks a check from the
''' rule's function name. On failure it adds a row with a new error ID, the message ID, a timestamp
''' and a validation error code. isValidMessage checks segment layout in order: MSH, then PID, then
''' OBR and OBX, and the last two depend on the earlier results. Both return False on any failure
''' and collect the texts for one message box, which the shared g_blnHideErrors flag can suppress in
''' later calls.
''' </summary>
Public Class ValidationRules

    Public Shared Function IsNumber(ByVal Val As String) As Boolean

        ' Backs the ISNUMBER rule by calling the Visual Basic IsNumeric function.
        Return IsNumeric(Val)

    End Function

    Shared Function IsDateValue(ByVal val As String) As Boolean
        'Note that if the format of data is in YYYYMMDD, the convertion 
        'can be explicit without assuming delimiter format
        Return IsDate(val) OrElse Date.TryParseExact(val, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Nothing)
    End Function

    ''' <summary>
    ''' Returns True on the first row whose "code" column equals Val. If no row matches, including
    ''' when the table is empty, the loop ends and the function returns the default False.
    ''' </summary>
    Shared Function IsValidLookupValue(ByVal Val As String, ByVal Table As String) As Boolean
        'This rules determines if the value received is valid for the collection of values in the lookup table
        Dim dr As DataRow
        ' The table name comes from the rule's FunctionParameter, and the table is fetched again
        ' on every call.
        Dim DT As DataTable = DataService.getLookupTable(Table)
        For Each dr In DT.Rows
            If dr("code") = Val Then Return True
        Next
    End Function

    ''' <summary>
    ''' Both dates are read by position: year from characters 1-4, month from 5-6, day from 7-8. Any
    ''' characters after the eighth are ignored, so a value with a time suffix still parses. The
    ''' string pieces are converted implicitly to the Integer arguments of DateTime.
    ''' </summary>
    Shared Function IsPreviousDate(ByVal date1 As String, Optional ByVal date2 As String = "") As Boolean
        'This rule determines if the value of date1 is prior to the value of date2
        'if date2 = "", meaning current date.
        Dim d2 As DateTime
        Dim d1 As DateTime
        If date2 = "" Then
            ' Today has a midnight time part, so a date1 equal to today's date is not prior and
            ' the check returns False.
            d2 = Today
        Else
            Try
                ' date2 is parsed before date1, so when both are malformed the date2 message is
                ' the one raised.
                d2 = New DateTime(date2.Substring(0, 4), date2.Substring(4, 2), date2.Substring(6, 2))
            Catch ex As Exception
                ' A short string, non-digit text or an out-of-range month or day all end up as
                ' this generic exception. ValidateMessage has no handler, so it propagates out of
                ' the whole validation.
                Throw New Exception("Invalid date format for date2")
            End Try
        End If

        Try
            d1 = New DateTime(date1.Substring(0, 4), date1.Substring(4, 2), date1.Substring(6, 2))
        Catch ex As Exception
            Throw New Exception("Invalid date format for date1")
        End Try
        ' The comparison is strict, so equal dates fail the rule.
        Return d1 < d2

    End Function

    ''' <summary>
    ''' Works on a copy of dtRules with two extra columns, so the caller's rule table is never
    ''' changed. The copy's Error and FunctionName cells are filled per failed rule and dropped at
    ''' return. Rows need dataitem and validationfunction, plus FunctionParameter for the date and
    ''' lookup rules. A function name that matches no Case is skipped without error.
    ''' </summary>
    Shared Function ValidateMessage(ByVal MsgID As Integer, ByVal objHL7 As HL7Parser, ByVal dtRules As DataTable, ByVal dtErrors As DataTable) As Boolean
        Dim msg As String
        Dim ErrCount As Integer
        Dim Val As String = ""
        Dim FunctionName As String = ""
        Dim dr As DataRow
        Dim dt As New DataTable
        Dim drError As DataRow

        dt = dtRules.Copy
        dt.Columns.Add("Error")
        dt.Columns.Add("FunctionName")

        For Each dr In dt.Rows 'loop through rules to do validations

            ' The value is fetched once per rule, always with the same fixed trailing arguments,
            ' and is shared by whichever check follows.
            Val = objHL7.GetDataElementValue(dr("dataitem"), 1, 1, 1, "", "")
            FunctionName = dr("validationfunction")
            ' Upper-casing makes rule names case-insensitive, so "IsNumber" and "ISNUMBER" select
            ' the same branch.
            Select Case FunctionName.ToString.ToUpper
                Case "ISNUMBER"
                    If Not IsNumber(Val) Then
                        ErrCount += 1
                        dr("Error") = dr("dataitem") & " value = " & Val & " is not a number."
                        dr("FunctionName") = FunctionName
                        'write error record to the db
                        drError = dtErrors.NewRow
                        ' Each error row takes a fresh ID from DataService before it is added. The
                        ' timestamp is stored as text on a 24-hour clock.
                        drError("ErrorID") = DataService.GetUpdateErrorID
                        drError("MsgID") = MsgID
                        drError("ErrorMessage") = FunctionName & ":" & dr("error")
                        drError("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                        drError("ErrorCode") = ErrType.UserTypeDataItemValidation
                        ' Messages are appended back to back with no separator. The combined text
                        ' is shown only in the summary box at the end.
                        msg &= drError("ErrorMessage")
                        dtErrors.Rows.Add(drError)
                    End If

                Case "ISVALIDDATE"
                    If Not IsDateValue(Val) Then
                        ErrCount += 1
                        dr("Error") = dr("dataitem") & " value = " & Val & " is not a date."
                        dr("FunctionName") = FunctionName
                        'write error record to the db
                        drError = dtErrors.NewRow
                        drError("ErrorID") = DataService.GetUpdateErrorID
                        drError("MsgID") = MsgID
                        drError("ErrorMessage") = FunctionName & ":" & dr("error")
                        drError("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                        drError("ErrorCode") = ErrType.UserTypeDataItemValidation
                        msg &= drError("ErrorMessage")
                        dtErrors.Rows.Add(drError)
                    End If

                Case "ISPRIORDATE"
                    'This rule determines if the value is prior to the date given as parameter
                    'if the parameter = "", meaning current date.
                    Dim Params As String = IIf(IsDBNull(dr("FunctionParameter")), "", dr("FunctionParameter"))
                    Dim date1 As String
                    date1 = ""
                    ' If the parameter holds << and >>, the trimmed text between them names
                    ' another data item, and that item's value becomes the comparison date. For
                    ' "<< ABC >>": the text after << is " ABC >>", cutting at >> gives " ABC ",
                    ' and trimming gives "ABC". The >> must come after the <<. Without the
                    ' markers, Params itself is used as a yyyyMMdd date.
                    If ((Params.IndexOf("<<") >= 0) And (Params.IndexOf(">>") >= 0)) Then
                        date1 = Params.Substring(Params.IndexOf("<<") + 2)
                        date1 = date1.Substring(0, date1.IndexOf(">>"))
                        date1 = date1.Trim
                        'check if date1 = a referenced dataelement
                        Params = objHL7.GetDataElementValue(date1, 1, 1, 1, "", "")
                    End If

                    ' If the referenced item is empty, Params is "" and the value is compared with
                    ' today. Malformed dates throw instead of adding an error row.
                    If Not IsPreviousDate(Val, Params) Then
                        ErrCount += 1
                        ' date1 stays "" when no reference was used, so the text then reads "is
                        ' not prior to  = " followed by the literal parameter.
                        dr("Error") = dr("dataitem") & " value = " & Val & " is not prior to " & date1 & " = " & Params
                        dr("FunctionName") = FunctionName
                        'write error record to the db
                        drError = dtErrors.NewRow
                        drError("ErrorID") = DataService.GetUpdateErrorID
                        drError("MsgID") = MsgID
                        drError("ErrorMessage") = FunctionName & ":" & dr("error")
                        drError("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                        drError("ErrorCode") = ErrType.UserTypeDataItemValidation
                        msg &= drError("ErrorMessage")
                        dtErrors.Rows.Add(drError)
                    End If

                Case "ISVALIDLOOKUPVALUE"
                    Dim validLookupTable As String = IIf(IsDBNull(dr("FunctionParameter")), "", dr("FunctionParameter"))
                    If validLookupTable = "" Then
                        'there is no validation lookup table specified as a parameter for this validation test
                        MsgBox("Validation table is not specified as a parameter. Please check your validation rules.")
                        ' Leaves at once and returns the default False. Later rules and the
                        ' summary box are skipped, and error rows already added stay in dtErrors.
                        Exit Function
                    End If
                    If Not IsValidLookupValue(Val, validLookupTable) Then
                        ErrCount += 1
                        dr("Error") = dr("dataitem") & " value = " & Val & " was not found in the lookup table: " & validLookupTable
                        dr("FunctionName") = FunctionName
                        'write error record to the db
                        drError = dtErrors.NewRow
                        drError("ErrorID") = DataService.GetUpdateErrorID
                        drError("MsgID") = MsgID
                        drError("ErrorMessage") = FunctionName & ":" & dr("error")
                        drError("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                        drError("ErrorCode") = ErrType.UserTypeDataItemValidation
                        msg &= drError("ErrorMessage")
                        dtErrors.Rows.Add(drError)
                    End If
                Case "ISNOTEMPTY"
                    ' Only a truly empty string fails. A value of spaces passes this rule.
                    If Val = "" Then
                        ErrCount += 1
                        dr("Error") = dr("dataitem") & " is empty"
                        dr("FunctionName") = FunctionName
                        'write error record to the db
                        drError = dtErrors.NewRow
                        drError("ErrorID") = DataService.GetUpdateErrorID
                        drError("MsgID") = MsgID
                        drError("ErrorMessage") = FunctionName & ":" & dr("error")
                        drError("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                        drError("ErrorCode") = ErrType.UserTypeDataItemValidation
                        msg &= drError("ErrorMessage")
                        dtErrors.Rows.Add(drError)
                    End If
            End Select
        Next

        If ErrCount > 0 Then
            ' The box appears only when the handler allows messages and the user has not hidden
            ' them. Answering No sets the shared flag, which silences boxes in later calls of both
            ' validation functions.
            If g_ExceptionHandler.ShowMessage Then
                If Not g_blnHideErrors Then
                    If MsgBox(msg & vbCrLf & "Continue to show other error messages?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        g_blnHideErrors = True
                    End If
                End If
            End If
            ' False is returned whether or not the box was shown.
            Return False
        End If
        Return True
    End Function
    Shared Function isValidBatch(ByVal BatchString As String) As Boolean

        ' Accepts every batch without looking at BatchString.
        Return True
    End Function

    Shared Function isValidMessage(ByVal MSGID As Integer, ByVal Message As String, ByVal dtErr As DataTable) As Boolean

        ' Splitting on CR LF only means segments separated by a lone CR stay joined in one string
        ' and are checked as one segment.
        Dim lstSegments() As String = Split(Message, vbCrLf)
        'validate MSH - block one - subsetID = 0
        Dim bMSH As Boolean = False
        Dim BlockCount As Integer = 1
        ' MSH passes only when the very first segment starts with "MSH".
        If Mid(lstSegments(0), 1, 3) = "MSH" Then bMSH = True

        For Each strSegment In lstSegments
            If BlockCount > 1 Then
                ' Any later segment starting with "MSH" clears the flag for good, so a message
                ' with two MSH segments fails.
                If Mid(strSegment, 1, 3) = "MSH" Then
                    If bMSH = True Then
                        bMSH = False
                    End If
                End If
            End If
            BlockCount += 1
        Next
        Dim msg As String
        Dim dr As DataRow
        If Not bMSH Then
            dr = dtErr.NewRow
            dr("ErrorID") = DataService.GetUpdateErrorID
            dr("MsgID") = MSGID
            dr("ErrorMessage") = "MSH segment missing or improperly placed."
            dr("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            dr("ErrorCode") = ErrType.SegmentError
            msg &= dr("ErrorMessage")
            dtErr.Rows.Add(dr)
        End If

        'validate PID
        Dim bPID As Boolean = False
        BlockCount = 1
        For Each strSegment In lstSegments
            ' Segments whose first three characters, trimmed of spaces, are empty or only a line
            ' break are skipped and not counted. Blank lines therefore do not shift the positions
            ' checked below.
            If ((Not Trim(Mid(strSegment, 1, 3)) = Chr(13)) And (Not Trim(Mid(strSegment, 1, 3)) = vbLf) And (Not Trim(Mid(strSegment, 1, 3)) = vbCrLf) And (Not Trim(Mid(strSegment, 1, 3)) = "")) Then
                If Trim(Mid(strSegment, 1, 3)) = "PID" Then
                    If bPID = False Then
                        ' PID is accepted only as the second or third counted segment. For MSH,
                        ' EVN, X, PID it sits at position 4 and fails. A second PID anywhere
                        ' resets the flag to False.
                        If (BlockCount = 2) Or (BlockCount = 3) Then
                            bPID = True
                        End If
                    Else
                        bPID = False
                    End If
                End If
                BlockCount += 1
            End If
        Next
        If Not bPID Then
            dr = dtErr.NewRow
            dr("ErrorID") = DataService.GetUpdateErrorID
            dr("MsgID") = MSGID
            dr("ErrorMessage") = "PID segment missing or improperly placed."
            dr("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            dr("ErrorCode") = ErrType.SegmentError
            msg &= dr("ErrorMessage")
            dtErr.Rows.Add(dr)
        End If
        'validate OBR
        Dim bOBR As Boolean = False
        BlockCount = 1
        For Each strSegment In lstSegments
            If ((Not Trim(Mid(strSegment, 1, 3)) = Chr(13)) And (Not Trim(Mid(strSegment, 1, 3)) = vbLf) And (Not Trim(Mid(strSegment, 1, 3)) = vbCrLf) And (Not Trim(Mid(strSegment, 1, 3)) = "")) Then
                If Trim(Mid(strSegment, 1, 3)) = "OBR" Then
                    ' OBR's position is not checked. It passes anywhere once the MSH and PID
                    ' checks have passed, so an MSH failure also produces an OBR error row.
                    If bMSH And bPID Then
                        bOBR = True
                    End If
                End If
            End If
        Next
        If Not bOBR Then
            dr = dtErr.NewRow
            dr("ErrorID") = DataService.GetUpdateErrorID
            dr("MsgID") = MSGID
            dr("ErrorMessage") = "OBR segment missing or improperly placed."
            dr("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            dr("ErrorCode") = ErrType.SegmentError
            msg &= dr("ErrorMessage")
            dtErr.Rows.Add(dr)
        End If
        'validate OBX
        Dim bOBX As Boolean = False
        BlockCount = 1
        For Each strSegment In lstSegments
            If ((Not Trim(Mid(strSegment, 1, 3)) = Chr(13)) And (Not Trim(Mid(strSegment, 1, 3)) = vbLf) And (Not Trim(Mid(strSegment, 1, 3)) = vbCrLf) And (Not Trim(Mid(strSegment, 1, 3)) = "")) Then
                If Trim(Mid(strSegment, 1, 3)) = "OBX" Then
                    ' OBX depends on all three earlier flags. A message whose first segment is not
                    ' MSH but whose other segments are correct gets three rows: MSH, OBR and OBX.
                    If bMSH And bPID And bOBR Then
                        bOBX = True
                    End If
                End If
            End If
        Next
        If Not bOBX Then
            dr = dtErr.NewRow
            dr("ErrorID") = DataService.GetUpdateErrorID
            dr("MsgID") = MSGID
            dr("ErrorMessage") = "OBX segment missing or improperly placed."
            dr("StampDateTime") = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            dr("ErrorCode") = ErrType.SegmentError
            msg &= dr("ErrorMessage")
            dtErr.Rows.Add(dr)
        End If

        ' True needs all four checks. Otherwise the collected texts go to the same optional
        ' summary box used by ValidateMessage.
        If (bMSH And bPID And bOBR And bOBX) Then
            Return True
        Else
            If g_ExceptionHandler.ShowMessage Then
                If Not g_blnHideErrors Then
                    If MsgBox(msg & vbCrLf & "Continue to show other error messages?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        g_blnHideErrors = True
                    End If
                End If
            End If

            Return False
        End If
    End Function
End Class
