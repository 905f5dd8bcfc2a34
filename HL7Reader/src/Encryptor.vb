''' <summary>
''' Encrypts and decrypts strings with Rijndael under a 32-character key built from the caller's key
''' string, and hashes text with MD5. Encrypt and Decrypt derive the key the same way and use the
''' same 16-byte IV table, so text encrypted under a key string decrypts only with that same key
''' string. Encrypt returns Base64 text that Decrypt takes back. Decrypt then calls
''' StripNullCharacters to drop the zero bytes left in its oversized buffer. GenerateHash stands
''' apart and shares no state with the others.
''' </summary>
Public Class Encryptor
    Private key() As Byte = New Byte(23) {} ' placeholder key
    Private iv() As Byte = {65, 110, 68, 26, 69, 178, 200, 219}

    Public Function Encrypt(ByVal plainText As String, _
                              ByVal EncryptionKey As String) As String
        Dim cipherBytes() As Byte
        Dim sourcearr() As Byte = {121, 241, 10, 1, 132, 74, 11, 39, 255, 91, _
                                   45, 78, 14, 211, 22, 62}

        Dim outStream As System.IO.MemoryStream = New System.IO.MemoryStream()
        Dim encStream As System.Security.Cryptography.CryptoStream

        Dim plainBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(plainText.ToCharArray)
        Dim encinty As Integer
        Dim return_text As Integer

        ' The key text is cut or padded to exactly 32 characters, giving 32 ASCII bytes, which
        ' RijndaelManaged takes as a 256-bit key. For example, a 20-character key gains 12 "X"s,
        ' and a 40-character key keeps its first 32.
        encinty = Len(EncryptionKey)
        If encinty >= 32 Then
            EncryptionKey = Left(EncryptionKey, 32)
        Else
            encinty = Len(EncryptionKey)
            return_text = CInt(32 - encinty)
            EncryptionKey = EncryptionKey & StrDup(return_text, "X")

        End If

        Dim secretKey() As Byte = System.Text.Encoding.ASCII.GetBytes(EncryptionKey.ToCharArray)

        Dim objAlg As System.Security.Cryptography.RijndaelManaged = _
            New System.Security.Cryptography.RijndaelManaged

        Try
            ' With the default 128-bit block size, the 16-byte table serves as the IV.
            encStream = _
                New System.Security.Cryptography.CryptoStream(outStream, objAlg.CreateEncryptor(secretKey, sourcearr), System.Security.Cryptography.CryptoStreamMode.Write)
            encStream.Write(plainBytes, 0, plainBytes.Length)
            ' FlushFinalBlock writes the last, padded block; without it the output would lack its
            ' final bytes.
            encStream.FlushFinalBlock()
            cipherBytes = outStream.ToArray()
            outStream.Close()
            encStream.Close()
        Catch

        End Try
        Encrypt = Convert.ToBase64String(cipherBytes)
    End Function

    Public Function Decrypt(ByVal CipherText As String, _
                              ByVal Key As String) As String

        Dim cipherBytes() As Byte = Convert.FromBase64String(CipherText)
        Dim secretKey() As Byte = Nothing
        Dim sourcearr() As Byte = {121, 241, 10, 1, 132, 74, 11, 39, 255, 91, _
                                   45, 78, 14, 211, 22, 62}

        Dim objAlg As System.Security.Cryptography.RijndaelManaged = _
            New System.Security.Cryptography.RijndaelManaged()
        Dim outStream As System.IO.MemoryStream
        Dim encStream As System.Security.Cryptography.CryptoStream = Nothing
        Dim origBytes() As Byte
        Decrypt = String.Empty

        Dim tcnt As Integer
        Dim valret As Integer

        tcnt = Len(Key)

        If tcnt >= 32 Then
            Key = Left(Key, 32)
        Else
            tcnt = Len(Key)
            valret = CInt((32 - tcnt))
            Key = Key & StrDup(valret, "X")
        End If

        secretKey = System.Text.Encoding.ASCII.GetBytes(Key.ToCharArray)

        ' ReDim with upper bound Length makes Length+1 bytes, more than the plain text needs
        ' because padding makes the cipher text at least as long. The unused tail stays zero.
        ReDim origBytes(cipherBytes.Length)
        outStream = New System.IO.MemoryStream(cipherBytes)

        Try
            encStream = _
                New System.Security.Cryptography.CryptoStream(outStream, objAlg.CreateDecryptor(secretKey, sourcearr), System.Security.Cryptography.CryptoStreamMode.Read)
            encStream.Read(origBytes, 0, origBytes.Length)
            If encStream.CanWrite Then encStream.FlushFinalBlock()
            outStream.Close()
            encStream.Close()
        Catch
            Throw
        Finally
            outStream.Close()
            If encStream IsNot Nothing Then encStream.Close()
        End Try
        Return Me.StripNullCharacters( _
                    System.Text.Encoding.ASCII.GetString(origBytes))
    End Function

    Public Function StripNullCharacters(ByVal vstrStringWithNulls As String) As String
        ' ** Replace Null characters (ChrW(0)) in passed string with vbnullstring.
        ' ** Null characters in strings can be troublesome, and hard to find/replace.
        Dim intReplaceMarker As Integer
        Dim strStringWithoutNulls As String
        intReplaceMarker = 1
        strStringWithoutNulls = vstrStringWithNulls
        ' Each null found is cut out, and the next search starts at the same position, where the
        ' following character has moved. For example, "ab" followed by two nulls: marker 3 removes
        ' one null, the next search from 3 removes the other, then 3 exceeds the new length 2 and
        ' the loop ends.
        Do While intReplaceMarker > 0
            intReplaceMarker = InStr(intReplaceMarker, strStringWithoutNulls, ChrW(0))
            If intReplaceMarker > 0 Then
                strStringWithoutNulls = Left(strStringWithoutNulls, intReplaceMarker - 1) & _
                    Right(strStringWithoutNulls, Len(strStringWithoutNulls) - intReplaceMarker)
            End If
            If intReplaceMarker > strStringWithoutNulls.Length Then
                Exit Do
            End If
        Loop
        StripNullCharacters = strStringWithoutNulls
    End Function

    Public Function GenerateHash(ByVal SourceText As String) As String

        'Create Byte Encoding Of Source Text 
        Dim Ue As New System.Text.UnicodeEncoding()
        ' UnicodeEncoding is UTF-16 little-endian, so two bytes per character are hashed. The
        ' 16-byte MD5 digest becomes a 24-character Base64 string.
        Dim ByteSourceText() As Byte = Ue.GetBytes(SourceText)

        'Compute Hash Value 
        Dim Md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim ByteHash() As Byte = Md5.ComputeHash(ByteSourceText)

        GenerateHash = Convert.ToBase64String(ByteHash)
    End Function
End Class
