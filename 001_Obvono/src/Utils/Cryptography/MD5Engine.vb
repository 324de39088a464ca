Imports System
Imports System.Security.Cryptography
Imports Obvono.Utils

Namespace Utils.Cryptography
    Friend Class MD5Engine

        ''' <summary>
        ''' Hashes the string's bytes under the CodeANSI codeset and turns the 16-byte digest back
        ''' into a string with that same codeset, not hex.
        ''' </summary>
        Public Shared Function MakeHash(ByVal theString As String) As String
            Dim md5 As New MD5CryptoServiceProvider()
            Dim res As String = ObvonoGlobal.StringDecode(md5.ComputeHash(ObvonoGlobal.StringEncode(theString, ObvonoGlobal.StringCodesets.CodeANSI).ToArray()), ObvonoGlobal.StringCodesets.CodeANSI)
            md5.Dispose()
            Return res
        End Function

    End Class
End Namespace
