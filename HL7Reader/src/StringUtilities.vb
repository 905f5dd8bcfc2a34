Module StringUtilities
    Public Function StrTok(Optional ByVal ScanString As String = "", _
           Optional ByVal Token As String = "", _
           Optional ByVal SyncTok As Boolean = False, _
           Optional ByVal SkipQuotes As Boolean = False, _
           Optional ByVal QuoteChar As String = """", _
           Optional ByVal EscapeChar As String = "\") As String

        On Error Resume Next

        ' Static keeps the unconsumed text between calls, so later calls can pass an empty
        ' ScanString to get the next token. All callers share this one copy.
        Static sString As String  ' Stores string being parsed.
        Dim sToken As String  ' Stores token being parsed on.
        Dim sChar As String
        Dim sNewString As String  ' Stores parsed token.
        Dim lIndex As Long      ' Used as loop counter.
        Dim bInQuotes As Boolean
        Dim sTestEscape As String
        Dim lLastChar As Long
        Dim theQuote As String
        Dim results As String

        If QuoteChar = "" Then
            theQuote = """"
        Else
            theQuote = QuoteChar
        End If

        ' With SyncTok, an empty ScanString returns the remaining text; otherwise the text is
        ' stored and nothing is tokenized.
        If SyncTok Then
            If ScanString = "" Then
                StrTok = sString
                Exit Function
            Else
                sString = ScanString
                StrTok = ""
                Exit Function
            End If
        End If

        If Token = "" Then
            ' Null token, just return total string.
            StrTok = results
            Exit Function
        End If

        If ScanString <> vbNullString Then
            ' Set global copy of string being scanned.
            sString = ScanString
        End If

        If sString = vbNullString Then
            ' No string, return null.
            StrTok = results
            Exit Function
        End If

        If sString.Length >= Token.Length Then
            If sString.Substring(0, Token.Length - 1) = Token Then
                ' Token is just reached, chop off head and move on.
                sString = sString.Substring(Token.Length - 1)
                StrTok = ""
                Exit Function
            End If
        End If

        bInQuotes = False

        lLastChar = (sString.Length) - 1
        For lIndex = 0 To lLastChar
            sChar = sString.Substring(lIndex, Len(Token))

            If sChar = Token And _
                    (bInQuotes = False Or SkipQuotes = False) Then
                ' A token in the final position is not treated as a separator, so the text
                ' gathered so far is returned below.
                If (lIndex + Len(Token)) <= lLastChar Then

                    StrTok = sNewString
                    sString = sString.Substring(lIndex + Len(Token))
                    Exit Function
                Else
                    ' At end of string, return all.
                    Exit For
                End If
            Else
                ' Increment counter by length of token in case it's more than one 
                ' character in length.
                sChar = sString.Substring(lIndex, 1)
                sNewString = sNewString & sChar

                If sChar = theQuote And SkipQuotes = True Then
                    bInQuotes = Not bInQuotes

                    If lIndex > 0 Then
                        ' Check for escaped quote (two quotes in a row).
                        sTestEscape = sString.Substring(lIndex - 1, 1)
                        ' A quote right after EscapeChar flips the state back, so escaped quotes
                        ' leave quoting unchanged.
                        If sTestEscape = EscapeChar Then
                            bInQuotes = Not bInQuotes
                        End If
                    End If
                End If
            End If
        Next

        StrTok = sNewString
        ' Clearing the stored text means the next call without a new ScanString returns an empty
        ' string.
        sString = vbNullString
    End Function

End Module
