Imports System.Security.Cryptography
Imports Obvono.Utils.Cryptography

Public Class CryptographyTests

    <Fact>
    Public Sub G6_AesRoundTripsWithTheSameKeyOnly()
        Dim secret As String = "Meet at noon, " & StrDup(40, "x")
        Dim cipher As String = AESEngine.EncryptString(secret, "short key")
        Assert.NotEqual(secret, cipher)
        Assert.Equal(secret, AESEngine.DecryptString(cipher, "short key"))
        ' The short key and the same key followed by X characters decrypt alike.
        Assert.Equal(secret, AESEngine.DecryptString(cipher, "short keyXXXXXXXXXXXXXXXXXXXXXXX"))
        Assert.Equal("Grüße, 5 €", AESEngine.DecryptString(AESEngine.EncryptString("Grüße, 5 €", "short key"), "short key"))
        ' A wrong key yields an empty string rather than an exception.
        Assert.Equal("", AESEngine.DecryptString(cipher, "another key"))

        Dim longKey As String = StrDup(32, "k")
        ' Key characters past the 32nd make no difference to the cipher text.
        Assert.Equal(AESEngine.EncryptString("text", longKey), AESEngine.EncryptString("text", longKey & "ignored"))
        Assert.Equal("ab", AESEngine.StripNullCharacters("a" & vbNullChar & "b" & vbNullChar))
    End Sub

    <Fact>
    Public Sub G6_Md5HashesTheAnsiBytesIntoText()
        ' The expected value turns the hash bytes back into text with the same default encoding
        ' that turned the input into bytes.
        Dim expected As String = Text.Encoding.Default.GetString(MD5.Create().ComputeHash(Text.Encoding.Default.GetBytes("Obvono")))
        Assert.Equal(expected, MD5Engine.MakeHash("Obvono"))
        ' The hash is case sensitive.
        Assert.NotEqual(MD5Engine.MakeHash("Obvono"), MD5Engine.MakeHash("obvono"))
    End Sub

End Class
