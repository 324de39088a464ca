Imports System.IO
Imports System.IO.File
Imports System.Security.Cryptography
Imports System.Text
Imports Obvono.Utils

Namespace Utils.Cryptography
    ''' <summary>
    ''' Encrypts and decrypts strings with RijndaelManaged, exchanging Base64 text; both methods
    ''' derive the key the same way, so a string decrypts only with the key argument used to encrypt
    ''' it.
    ''' </summary>
    Friend Class AESEngine
        Public Overloads Shared Function EncryptString(ByVal vstrTextToBeEncrypted As String, _
                                      ByVal vstr32ByteEncryptionKey As String) As String
            Dim bytKey(15) As Byte

            bytKey(0) = &H0
            bytKey(1) = &H0
            bytKey(2) = &H0
            bytKey(3) = &H0
            bytKey(4) = &H0
            bytKey(5) = &H0
            bytKey(6) = &H0
            bytKey(7) = &H0
            bytKey(8) = &H0
            bytKey(9) = &H0
            bytKey(10) = &H0
            bytKey(11) = &H0
            bytKey(12) = &H0
            bytKey(13) = &H0
            bytKey(14) = &H0
            bytKey(15) = &H0

            Dim bytIV As Byte() = bytKey

            Dim ms As New MemoryStream()
            Dim rv As String = ""
            Dim intLength As Integer
            Dim intRemaining As Integer
            Dim strTempKey As String = vstr32ByteEncryptionKey

            ' Null characters are removed up front so that stripping the zero-filled tail after
            ' decryption never deletes characters belonging to the text.
            vstrTextToBeEncrypted = StripNullCharacters(vstrTextToBeEncrypted)

            Dim bytPlainText() As Byte = Encoding.UTF8.GetBytes(vstrTextToBeEncrypted.ToCharArray)

            ' Example: a 3-character key gets 29 X characters appended to reach 32. ASCII encoding
            ' turns any non-ASCII character into a question mark, so such keys can collide.
            intLength = Len(strTempKey)

            ' Make sure that the key is 32 bytes long. Pad with 
            ' "X" if it is less than that, or truncate it if it 
            ' is more than 32 bytes long.

            If intLength >= 32 Then
                strTempKey = Left(strTempKey, 32)
            Else
                intLength = Len(strTempKey)
                intRemaining = 32 - intLength
                strTempKey = strTempKey & StrDup(intRemaining, "X")
            End If

            ' 32 ASCII bytes give a 256-bit key.
            Dim bytKey2() As Byte = Encoding.ASCII.GetBytes(strTempKey.ToCharArray)
            Dim objRijndael As New RijndaelManaged()

            Try
                Dim objCryptoStream As New CryptoStream(ms, objRijndael.CreateEncryptor(bytKey2, bytIV), _
                               CryptoStreamMode.Write)

                objCryptoStream.Write(bytPlainText, 0, bytPlainText.Length)
                ' Writes the final padded block, so the ciphertext is always a whole number of
                ' 16-byte blocks: 5 plaintext bytes give 16, and 16 give 32.
                objCryptoStream.FlushFinalBlock()

                Dim bytCipherText() As Byte = ms.ToArray
                ms.Close()
                objCryptoStream.Close()

                ' Any failure inside the Try leaves rv as the empty string it started with.
                rv = Convert.ToBase64String(bytCipherText)
            Catch
            End Try

            Return rv
        End Function

        Public Overloads Shared Function DecryptString(ByVal vstrStringToBeDecrypted As String, _
                                       ByVal vstr32ByteDecryptionKey As String) As String
            Dim bytDKey(15) As Byte

            bytDKey(0) = &H0
            bytDKey(1) = &H0
            bytDKey(2) = &H0
            bytDKey(3) = &H0
            bytDKey(4) = &H0
            bytDKey(5) = &H0
            bytDKey(6) = &H0
            bytDKey(7) = &H0
            bytDKey(8) = &H0
            bytDKey(9) = &H0
            bytDKey(10) = &H0
            bytDKey(11) = &H0
            bytDKey(12) = &H0
            bytDKey(13) = &H0
            bytDKey(14) = &H0
            bytDKey(15) = &H0

            Dim bytDIV As Byte() = bytDKey

            Dim objRijndael As New RijndaelManaged()
            Dim rv As String = ""
            ' Runs outside the Try, so text that is not valid Base64 throws to the caller instead
            ' of returning an empty string.
            Dim bytCipherText() As Byte = Convert.FromBase64String(vstrStringToBeDecrypted)
            Dim intLength As Integer
            Dim intRemaining As Integer
            Dim strTempKey As String = vstr32ByteDecryptionKey

            intLength = Len(strTempKey)

            ' Make sure that the key is 32 bytes long. Pad with 
            ' "X" if it is less than that, or truncate it if it 
            ' is more than 32 bytes long.

            If intLength >= 32 Then
                strTempKey = Left(strTempKey, 32)
            Else
                intLength = Len(strTempKey)
                intRemaining = 32 - intLength
                strTempKey = strTempKey & StrDup(intRemaining, "X")
            End If

            Dim bytKey2() As Byte = Encoding.ASCII.GetBytes(strTempKey.ToCharArray)
            ' VB sizes the array by its upper bound, giving one byte more than the ciphertext;
            ' padding makes the plaintext shorter still, so the unused tail stays zero.
            Dim bytPlainText(bytCipherText.Length) As Byte
            Dim msDecrypt As New MemoryStream(bytCipherText)

            Try
                Dim csDecrypt As New CryptoStream(msDecrypt, _
                                  objRijndael.CreateDecryptor(bytKey2, bytDIV), CryptoStreamMode.Read)


                ' A wrong key usually fails the padding check and throws, which the Catch turns
                ' into an empty result.
                csDecrypt.Read(bytPlainText, 0, bytPlainText.Length)

                msDecrypt.Close()
                csDecrypt.Close()

                ' The zero tail decodes to null characters, which are stripped here.
                rv = StripNullCharacters(Encoding.UTF8.GetString(bytPlainText))

            Catch
            End Try

            Return rv
        End Function

        ''' <summary>
        ''' Removes each null character by rejoining the text around it, restarting the search at
        ''' the same position. Example: a, null, null, b shrinks to a, null, b, then to ab, and the
        ''' next search finds nothing.
        ''' </summary>
        Public Shared Function StripNullCharacters(ByVal vstrStringWithNulls As String) As String
            Dim intPosition As Integer
            Dim rv As String
            intPosition = 1
            rv = vstrStringWithNulls

            Do While intPosition > 0
                intPosition = InStr(intPosition, rv, vbNullChar)

                If intPosition > 0 Then
                    rv = Left$(rv, intPosition - 1) & Right$(rv, Len(rv) - intPosition)
                End If

                ' After removing a null at the end, the position passes the new length, so the
                ' loop stops.
                If intPosition > rv.Length Then
                    Exit Do
                End If
            Loop

            Return rv
        End Function

    End Class
End Namespace
