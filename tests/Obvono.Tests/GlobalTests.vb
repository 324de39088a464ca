Imports System.IO
Imports Obvono.Utils.ObvonoGlobal

''' <summary>
''' Checks the shared helpers of ObvonoGlobal: codeset conversion between strings, streams and byte
''' arrays, stream copying, string trimming and splitting, file name parts, temp file names, and the
''' time and increment helpers.
''' </summary>
Public Class GlobalTests

    <Theory>
    <InlineData(StringCodesets.CodeUnicode)>
    <InlineData(StringCodesets.CodeUTF8)>
    <InlineData(StringCodesets.CodeUTF7)>
    <InlineData(StringCodesets.CodeASCII)>
    <InlineData(StringCodesets.CodeANSI)>
    Public Sub G1_StringsGoThroughStreamsAndBytesInEachCodeset(ByVal codesetNumber As Integer)
        Dim codeset As StringCodesets = CType(codesetNumber, StringCodesets)
        ' Longer than the 512 characters and 2048 bytes the functions work in.
        Dim text As String = StrDup(700, "ab") & "-end"
        Dim stream As MemoryStream = StringEncode(text, codeset)
        Assert.Equal(text, StringDecode(stream, codeset))
        Assert.Equal(text, StringDecode(stream.ToArray(), codeset))

        ' StringEncodeTo writes at the target's position.
        Dim target As New MemoryStream()
        target.WriteByte(AscW("x"c))
        StringEncodeTo("y", target, StringCodesets.CodeASCII)
        ' Writing leaves the target's position at 2, yet the decode gives "xy", so StringDecode of
        ' a stream reads from its start rather than from its current position.
        Assert.Equal("xy", StringDecode(target, StringCodesets.CodeASCII))
    End Sub

    <Fact>
    Public Sub G1_ACharacterSplitBetweenTwoChunksComesBackWhole()
        ' Two-byte characters and surrogate pairs straddle the 512-character, 512-byte and 2048-byte chunks.
        Dim text As String = "x" & StrDup(1100, "ä") & String.Concat(Enumerable.Repeat(Char.ConvertFromUtf32(&H1F600), 300))
        For Each codeset As StringCodesets In {StringCodesets.CodeUTF8, StringCodesets.CodeUnicode}
            Dim stream As MemoryStream = StringEncode(text, codeset)
            Assert.Equal(text, StringDecode(stream, codeset))
            Assert.Equal(text, StringDecode(stream.ToArray(), codeset))
        Next
    End Sub

    <Fact>
    Public Sub G1_CopyStreamCopiesTheWholeSourceToTheStartOfTheTarget()
        Dim source As MemoryStream = StringEncode(StrDup(1100, "s"), StringCodesets.CodeASCII)
        Dim target As MemoryStream = StringEncode(StrDup(1200, "t"), StringCodesets.CodeASCII)
        CopyStream(source, target)
        ' The 1100 "s" bytes overwrite the first 1100 of the 1200 "t" bytes; the target is not
        ' cut, so its last 100 "t" remain.
        Assert.Equal(StrDup(1100, "s") & StrDup(100, "t"), StringDecode(target, StringCodesets.CodeASCII))
    End Sub

    <Fact>
    Public Sub G1_StringHelpers()
        ' With True the case is ignored and both "AB" and "ab" are stripped, leaving "-x"; without
        ' it the leading "AB" does not match, so nothing is trimmed.
        Assert.Equal("-x", StrTrimmLeft("ABab-x", "ab", True))
        Assert.Equal("ab-x", StrTrimmLeft("ABab-x", "ab"))
        Assert.Equal("x-", StrTrimmRight("x-ABab", "ab", True))
        Assert.Equal("x", StrTrimmRight("x", "longer"))
        Assert.Equal("HTTP://x", StrAddLeft("HTTP://x", "http://"))
        Assert.Equal("http://x", StrAddLeft("x", "http://"))
        Assert.Equal("C:\Temp\", StrAddRight("C:\Temp", "\"))
        Assert.Equal("C:\Temp\", StrAddRight("C:\Temp\", "\"))
        ' StrLeftPart cuts at the first separator and StrRightPart after the last; with no
        ' separator the whole string comes back.
        Assert.Equal("a", StrLeftPart("a.b.c", "."))
        Assert.Equal("c", StrRightPart("a.b.c", "."))
        Assert.Equal("abc", StrRightPart("abc", "."))
        Assert.Equal("a\b", StrCombine("a", "b", "\"))
        Assert.Equal("a", StrCombine("a", Nothing, "\"))
        ' Each "<...>" range becomes "-", while the last "<" has no closing ">" and stays as text.
        Assert.Equal("a-b-c<d", StrReplaceRange("a<x>b<y>c<d", "<", ">", "-"))
        Assert.Equal("skif", GetPhoeneticString("Schiff"))
    End Sub

    ''' <summary>
    ''' The split uses the last separator, so the dot in the folder "a.b" gives no extension, and a
    ''' name without any separator has an empty path.
    ''' </summary>
    <Theory>
    <InlineData("C:\dir\name.tar.gz", "\", "C:\dir", "name.tar", "gz", "name.tar.gz")>
    <InlineData("/home/a.b/readme", "/", "/home/a.b", "readme", "", "readme")>
    <InlineData("plain.txt", "\", "", "plain", "txt", "plain.txt")>
    Public Sub G1_ExtractFilePartSplitsAtTheLastSeparator(ByVal fileName As String, ByVal separator As Char, ByVal onlyPath As String, ByVal onlyFile As String, ByVal extension As String, ByVal fullName As String)
        Assert.Equal(onlyPath, ExtractFilePart(fileName, FileSubPart.OnlyPath, separator))
        Assert.Equal(onlyFile, ExtractFilePart(fileName, FileSubPart.OnlyFile, separator))
        Assert.Equal(extension, ExtractFilePart(fileName, FileSubPart.OnlyExtension, separator))
        Assert.Equal(fullName, ExtractFilePart(fileName, FileSubPart.FullFilename, separator))
    End Sub

    <Fact>
    Public Sub G1_GetFreeTempFileCountsUpPastFilesItMayNotDelete()
        Dim baseName As String = "obvono" & Guid.NewGuid().ToString("N")
        ' The folder "pkg" of the given path is dropped: the name goes into the temp folder
        ' itself, with the counter "_001" before the extension.
        Dim first As String = GetFreeTempFile(Path.Combine(Path.GetTempPath(), "pkg", baseName & ".exe"))
        Assert.Equal(Path.Combine(Path.GetTempPath(), baseName & "_001.exe"), first)
        File.WriteAllText(first, "taken")
        ' With False an existing file is kept and the counter moves past it to "_002"; the default
        ' call instead deletes "_001" and hands it back, as the last check confirms.
        Assert.EndsWith(baseName & "_002.exe", GetFreeTempFile(baseName & ".exe", False))
        Assert.Equal(first, GetFreeTempFile(baseName & ".exe"))
        Assert.False(File.Exists(first))
    End Sub

    <Fact>
    Public Sub G1_TimeOfDateAndInc()
        Dim moment As New DateTime(2026, 12, 16, 13, 45, 30, 500)
        ' Only hours, minutes and seconds survive; the 500 milliseconds are dropped, and the
        ' second argument chooses which base day carries the time.
        Assert.Equal(New DateTime(1900, 1, 1, 13, 45, 30), TimeOfDate(moment))
        Assert.Equal(New DateTime(1, 1, 1, 13, 45, 30), TimeOfDate(moment, False))
        Dim count As Integer = 1
        Inc(count)
        Inc(count, 5)
        Assert.Equal(7, count)
        Dim amount As Double = 0.5
        Inc(amount, 0.25)
        Assert.Equal(0.75, amount)
    End Sub

End Class
