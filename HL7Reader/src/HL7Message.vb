Imports System.Windows.Forms

Public Class HL7Message
    Private Sub rtfHL7_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtfHL7.KeyUp

        ' Check the type of file - hl7 or pipe
        Dim peekinto As String = Strings.Left(rtfHL7.Text, 200)
        If InStr(peekinto, "MSH|") > 0 Then
            ShowHL7Pos()
        Else
            ShowPipePos()
        End If
    End Sub

    Private Sub rtfHL7_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtfHL7.MouseDown

        ' Check the type of file - hl7 or pipe
        Dim peekinto As String = Strings.Left(rtfHL7.Text, 200)
        If InStr(peekinto, "MSH|") > 0 Then
            ShowHL7Pos()
        Else
            ShowPipePos()
        End If
    End Sub

    Private Sub ShowHL7Pos()
        Dim goback As Integer
        Dim tmpPos As Integer
        Dim fieldPos As Integer
        Dim endField As Integer
        Dim fieldName As String
        Dim start As Integer
        Dim tmpStart As Integer
        Dim iName As Boolean
        Dim iRepeat As Integer
        Dim hl7name As String

        start = 0
        tmpStart = 0

        ' Set initial values
        fieldPos = rtfHL7.SelectionStart

        ' Look for first pipe
        Do While (fieldPos >= 1)
            ' SelectionStart is 0-based and Mid is 1-based, so this reads the character just left
            ' of the caret. The walk moves left to the line break, counting pipes as the field
            ' number.
            If Mid(rtfHL7.Text, fieldPos, 1) = "|" Then
                goback = goback + 1
            End If

            ' The first pipe met is the nearest one left of the caret. The current field runs from
            ' just after it to the next pipe.
            If (goback = 1 And start = 0) Then
                start = fieldPos + 1
                tmpStart = InStr(start, rtfHL7.Text, "|", CompareMethod.Text)
                ' If no pipe follows anywhere in the text, the field runs to the end of the text.
                If (tmpStart = 0) Then
                    tmpStart = Len(rtfHL7.Text) + 1
                End If
                fieldName = Mid(rtfHL7.Text, start, tmpStart - start)
            End If

            If (Mid(rtfHL7.Text, fieldPos, 1) = Chr(13)) Or (Mid(rtfHL7.Text, fieldPos, 1) = Chr(10)) Then
                endField = fieldPos
                Exit Do
            End If
            fieldPos = fieldPos - 1
        Loop

        ' Get field name
        Dim notapipename As String
        ' If no line break was found, endField stays 0 and the segment name is read from the start
        ' of the text.
        notapipename = Mid(rtfHL7.Text, endField + 1, 3)

        ' Field
        If goback = 0 Then
            lblField.Text = notapipename
            Exit Sub
        End If


        ' Check for ^ for repeating groups
        iRepeat = 0
        ' Carets before the caret give the component: after "A^B^" two are counted, so component
        ' 3.
        For fieldPos = start To rtfHL7.SelectionStart
            If Mid(rtfHL7.Text, fieldPos, 1) = "^" Then
                iRepeat = iRepeat + 1
            End If
        Next

        ' Look for ^ in field name
        If fieldName.IndexOf("^") = -1 Then
            iName = False
        Else
            iName = True
        End If


        ' Show Message.Field.Component.Subcomponent
        If goback > 0 Then
            ' In MSH the separator itself is field 1, so the pipe count runs one behind. Field 2
            ' holds the encoding characters, whose ^ is not a component break, so it stops there.
            If notapipename = "MSH" Then
                goback = goback + 1
                lblField.Text = notapipename & "." & goback
                If goback = 2 Then
                    Exit Sub
                End If
            Else
                lblField.Text = notapipename & "." & goback
            End If
        End If


        ' Check for ^ for repeating groups
        If iRepeat > 0 Then
            iRepeat = iRepeat + 1
            lblField.Text = lblField.Text & "." & iRepeat
        Else
            ' If no ^ then show first repeat
            If iName Then
                iRepeat = 1
                lblField.Text = lblField.Text & ".1"
            End If
        End If

        Dim p As New HL7Parser(g_OptionalColumn, g_maptable)
        If goback > 0 Then
            lblField.Text = lblField.Text & " : " & p.GetHL7Name(notapipename & "." & goback, 1) & " : " & p.GetHL7Name(notapipename & "." & goback & "." & iRepeat, 1)
        End If

    End Sub
    Private Sub ShowPipePos()
        ' Check for | to show pipe sequence
        Dim getpipe As String, arr
        ' Pipes are counted from the start of the caret's line. With "a|b" before the caret the split gives two
        ' pieces, so field 2.
        getpipe = rtfHL7.Text.Substring(0, rtfHL7.SelectionStart)
        getpipe = getpipe.Substring(getpipe.LastIndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) + 1)
        arr = getpipe.Split("|")
        lblField.Text = "Field: " & UBound(arr) + 1 & " NAACCR Name: " & DataService.GetNAACCRNameByPipeSeq(UBound(arr) + 1)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub HL7Message_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Check the type of file
        Dim peekinto As String = Strings.Left(rtfHL7.Text, 200)
        If InStr(peekinto, "MSH|") > 0 Then
            Me.Text = "Raw Data - HL7 format"
        ElseIf Strings.Left(peekinto, 1) = "L" Then
            Me.Text = "Raw Data - Pipe-delimited pathlab"
        End If
    End Sub

    Private Sub rtfHL7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtfHL7.TextChanged

    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click

        FindText.Show(Me)

    End Sub

    Private Sub btnAscii_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAscii.Click
        If rtfHL7.SelectedText.Length > 0 Then
            ' AscW gives the code of the first selected character only.
            MsgBox(AscW(rtfHL7.SelectedText))
        End If
    End Sub
End Class
