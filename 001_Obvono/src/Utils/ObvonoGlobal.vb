Namespace Utils

	Friend Module ObvonoGlobal

#Region "Enums"

		''' <summary>
		''' CodeANSI maps to Encoding.Default, which on .NET Framework is the machine's active ANSI
		''' code page. Bytes written with it can decode differently on another machine, so only this
		''' codeset depends on system settings.
		''' </summary>
		Public Enum StringCodesets
			CodeUnicode
			CodeUTF8
			CodeUTF7
			CodeASCII
			CodeANSI
		End Enum

		Public Enum FileSubPart
			OnlyPath
			OnlyFile
			OnlyExtension
			FullFilename
		End Enum
#End Region

#Region "Date/Time"
		''' <summary>
		''' Only hour, minute and second are kept. Milliseconds and the input date are dropped, so
		''' two times within the same second compare equal.
		''' </summary>
		Public Function TimeOfDate(ByVal theDateTime As DateTime, Optional ByVal Use_1_1_1900 As Boolean = True) As DateTime
			If Use_1_1_1900 Then
				' Die Zeit anhand eines Datums laden xy, 01.01.1900, HH:MM:SS
				Dim res As DateTime
				' Both branches return the same time on different dates, because TimeSerial uses
				' the minimum date. Results from the two branches must not be compared with each
				' other.
				res = #1/1/1900#
				res = res.AddHours(theDateTime.Hour)
				res = res.AddMinutes(theDateTime.Minute)
				res = res.AddSeconds(theDateTime.Second)
				Return res
			Else
				' Die Zeit anhand eines Datums laden xy, xy, HH:MM:SS
				Return (TimeSerial(theDateTime.Hour, theDateTime.Minute, theDateTime.Second))
			End If
		End Function
#End Region

#Region "Object-Utils"
		Public Function Assigned(ByVal obj As Object) As Boolean
			Return obj IsNot Nothing
		End Function
#End Region

#Region "Streams"
		''' <summary>
		''' The returned stream is left positioned after the last written byte. A reader must seek
		''' to 0 first; StringDecode does this itself.
		''' </summary>
		Public Function StringEncode(ByVal theString As String, Optional ByVal UseCodeset As StringCodesets = StringCodesets.CodeANSI) As System.IO.MemoryStream
			Dim tmpStream As System.IO.MemoryStream

			' Init
			tmpStream = New System.IO.MemoryStream()
			' Operation
			StringEncodeTo(theString, tmpStream, UseCodeset)
			' Return
			Return (tmpStream)
		End Function

		''' <summary>
		''' Encodes in chunks of 512 characters and writes each chunk at the target's current
		''' position; a surrogate pair split between two chunks is carried by the encoder. GetBytes
		''' never emits a byte order mark, so UTF-8 and Unicode output carries no preamble. A null
		''' string throws on the Length access.
		''' </summary>
		Public Sub StringEncodeTo(ByVal theString As String, ByVal targetStream As System.IO.Stream, Optional ByVal UseCodeset As StringCodesets = StringCodesets.CodeANSI)
			' Variablen
			Dim subStrings As Byte()
			Dim stringPosition As Integer
			Dim stringLength As Integer
			Dim bytesEncoded As Integer
			Dim encoding As System.Text.Encoding
			Dim encoder As System.Text.Encoder
			' Init
			stringPosition = 0
			' Codeset festlegen
			encoding = System.Text.Encoding.Default
			Select Case UseCodeset
				Case StringCodesets.CodeUnicode
					encoding = System.Text.Encoding.Unicode
				Case StringCodesets.CodeUTF8
					encoding = System.Text.Encoding.UTF8
				Case StringCodesets.CodeUTF7
					encoding = System.Text.Encoding.UTF7
				Case StringCodesets.CodeASCII
					encoding = System.Text.Encoding.ASCII
				Case StringCodesets.CodeANSI
					encoding = System.Text.Encoding.Default
			End Select
			encoder = encoding.GetEncoder()
			' Puffer für die maximale Bytezahl von 512 Zeichen
			ReDim subStrings(encoding.GetMaxByteCount(512))
			Do
				' Menge bestimmen
				If stringPosition <= theString.Length - 512 Then
					stringLength = 512
				Else
					stringLength = theString.Length - stringPosition
				End If
				' Substring binär bereitstellen
				bytesEncoded = encoder.GetBytes(theString.ToCharArray(), stringPosition, stringLength, subStrings, 0, stringLength < 512)
				' Substring schreiben
				targetStream.Write(subStrings, 0, bytesEncoded)
				stringPosition += stringLength
				' Schleife prüfen
			Loop While stringLength = 512
		End Sub

		''' <summary>
		''' Rewinds first, so the whole stream is decoded whatever its position, and the stream must
		''' support Seek and Length. A 1300-byte stream is read as 512, 512 and 276 bytes; a character
		''' split between two chunks is carried by the decoder.
		''' </summary>
		Public Function StringDecode(ByVal theStream As System.IO.Stream, Optional ByVal UseCodeset As StringCodesets = StringCodesets.CodeANSI) As String
			' Variablen
			Dim subStrings As Byte()
			Dim stringPosition As Integer
			Dim stringLength As Integer
			Dim bytesRead As Integer
			Dim theStringBuilder As System.Text.StringBuilder
			Dim encoding As System.Text.Encoding
			Dim decoder As System.Text.Decoder
			Dim chars As Char()
			' Init
			ReDim subStrings(512)
			stringPosition = 0
			theStringBuilder = New System.Text.StringBuilder()
			' Codeset festlegen
			Select Case UseCodeset
				Case StringCodesets.CodeUnicode
					encoding = System.Text.Encoding.Unicode
				Case StringCodesets.CodeUTF8
					encoding = System.Text.Encoding.UTF8
				Case StringCodesets.CodeUTF7
					encoding = System.Text.Encoding.UTF7
				Case StringCodesets.CodeASCII
					encoding = System.Text.Encoding.ASCII
				Case StringCodesets.CodeANSI
					encoding = System.Text.Encoding.Default
			End Select
			decoder = encoding.GetDecoder()
			' Room for a chunk and the bytes carried from the chunk before
			ReDim chars(encoding.GetMaxCharCount(1024))
			' Stream zurückspulen
			theStream.Seek(0, IO.SeekOrigin.Begin)
			' Dekodierungsschleifen
			Do
				' Menge bestimmen
				If stringPosition <= theStream.Length - 512 Then
					stringLength = 512
				Else
					stringLength = CInt(theStream.Length - stringPosition)
				End If
				' Stream auslesen
				bytesRead = theStream.Read(subStrings, 0, stringLength)
				' Substring schreiben
				theStringBuilder.Append(chars, 0, decoder.GetChars(subStrings, 0, bytesRead, chars, 0, bytesRead < 512))
				stringPosition += stringLength
				' Schleife prüfen
			Loop Until bytesRead < 512

			Return (theStringBuilder.ToString())
		End Function

		''' <summary>
		''' Decodes the whole array in 2048-byte chunks. For example, 5000 bytes are decoded as
		''' 2048, 2048 and 904; a character split between two chunks is carried by the decoder. An
		''' empty array gives "" after one zero-length pass.
		''' </summary>
		Public Function StringDecode(ByVal theByteArray As Byte(), Optional ByVal UseCodeset As StringCodesets = StringCodesets.CodeANSI) As String
			' Variablen
			Dim stringPosition As Integer
			Dim stringLength As Integer
			Dim decoding As System.Text.Encoding
			Dim theStringBuilder As System.Text.StringBuilder
			Dim decoder As System.Text.Decoder
			Dim chars As Char()
			' Init
			stringPosition = 0
			decoding = System.Text.Encoding.Default
			theStringBuilder = New System.Text.StringBuilder()
			' Codeset festlegen
			Select Case UseCodeset
				Case StringCodesets.CodeUnicode
					decoding = System.Text.Encoding.Unicode
				Case StringCodesets.CodeUTF8
					decoding = System.Text.Encoding.UTF8
				Case StringCodesets.CodeUTF7
					decoding = System.Text.Encoding.UTF7
				Case StringCodesets.CodeASCII
					decoding = System.Text.Encoding.ASCII
				Case StringCodesets.CodeANSI
					decoding = System.Text.Encoding.Default
			End Select
			decoder = decoding.GetDecoder()
			' Room for a chunk and the bytes carried from the chunk before
			ReDim chars(decoding.GetMaxCharCount(4096))
			Do
				' Menge bestimmen
				If stringPosition <= theByteArray.Length - 2048 Then
					stringLength = 2048
				Else
					stringLength = theByteArray.Length - stringPosition
				End If
				' Substring schreiben
				theStringBuilder.Append(chars, 0, decoder.GetChars(theByteArray, stringPosition, stringLength, chars, 0, stringLength < 2048))
				stringPosition += stringLength
				' Schleife prüfen
			Loop Until stringLength < 2048

			Return (theStringBuilder.ToString())
		End Function

		''' <summary>
		''' Both streams are rewound, so the whole source is copied to the start of the target, and
		''' both must be seekable. The target is not truncated, so bytes beyond the copied length
		''' stay in place.
		''' </summary>
		Public Sub CopyStream(ByVal sourceStream As System.IO.Stream, ByVal targetStream As System.IO.Stream)
			' Variablen
			Dim globalBuffer As Byte()
			Dim globalPosition As Integer
			Dim globalLength As Integer
			Dim bytesRead As Integer
			' Init
			ReDim globalBuffer(512)
			globalPosition = 0
			sourceStream.Seek(0, IO.SeekOrigin.Begin)
			targetStream.Seek(0, IO.SeekOrigin.Begin)
			Do
				' Menge bestimmen 
				If globalPosition <= sourceStream.Length - 512 Then
					globalLength = 512
				Else
					globalLength = CInt(sourceStream.Length - globalPosition)
				End If
				' Stream auslesen
				bytesRead = sourceStream.Read(globalBuffer, 0, globalLength)
				' Stream schreiben
				targetStream.Write(globalBuffer, 0, bytesRead)
				' Count incrementieren
				globalPosition += globalLength
			Loop Until bytesRead < 512
		End Sub
#End Region

#Region "Mathematics"
		Public Sub Inc(ByRef theNum As Integer, Optional ByVal incAmount As Integer = 1)
			theNum += incAmount
		End Sub

		Public Sub Inc(ByRef theNum As Double, Optional ByVal incAmount As Double = 1)
			theNum += incAmount
		End Sub

		''' <summary>
		''' Prefix comparison ignores case because both sides are lowered. With trimmRecursive,
		''' repeated prefixes are removed too: "ABab-x" trimmed by "ab" gives "-x", while without it
		''' the result is "ab-x".
		''' </summary>
		Public Function StrTrimmLeft(ByVal sourceString As String, ByVal leftTrimmString As String, Optional ByVal trimmRecursive As Boolean = False) As String
			If (sourceString.Length >= leftTrimmString.Length) AndAlso (Microsoft.VisualBasic.Left(sourceString, leftTrimmString.Length).ToLower() = leftTrimmString.ToLower()) Then
				' Trimm!
				StrTrimmLeft = Microsoft.VisualBasic.Right(sourceString, sourceString.Length - leftTrimmString.Length)
				' Neue String checken
				If trimmRecursive Then
					StrTrimmLeft = StrTrimmLeft(StrTrimmLeft, leftTrimmString, True)
				End If
			Else
				' Nichts trimmen
				StrTrimmLeft = sourceString
			End If
		End Function

		Public Function StrTrimmRight(ByVal sourceString As String, ByVal rightTrimmString As String, Optional ByVal trimmRecursive As Boolean = False) As String
			If (sourceString.Length >= rightTrimmString.Length) AndAlso (Microsoft.VisualBasic.Right(sourceString, rightTrimmString.Length).ToLower() = rightTrimmString.ToLower()) Then
				' Trimm!
				StrTrimmRight = Microsoft.VisualBasic.Left(sourceString, sourceString.Length - rightTrimmString.Length)
				' Neue String checken
				If trimmRecursive Then
					StrTrimmRight = StrTrimmRight(StrTrimmRight, rightTrimmString, True)
				End If
			Else
				' Nichts trimmen
				StrTrimmRight = sourceString
			End If
		End Function

		''' <summary>
		''' Adds the prefix only when it is not already there, ignoring case. A second call
		''' therefore never doubles it.
		''' </summary>
		Public Function StrAddLeft(ByVal sourceString As String, ByVal leftAddString As String) As String
			If Microsoft.VisualBasic.Left(sourceString, leftAddString.Length).ToLower() <> leftAddString.ToLower() Then
				' Add!
				StrAddLeft = leftAddString & sourceString
			Else
				' Nix addieren
				StrAddLeft = sourceString
			End If
		End Function

		''' <summary>
		''' For example, "C:\Temp" becomes "C:\Temp\", and "C:\Temp\" is returned unchanged.
		''' </summary>
		Public Function StrAddRight(ByVal sourceString As String, ByVal rightAddString As String) As String
			If Microsoft.VisualBasic.Right(sourceString, rightAddString.Length).ToLower() <> rightAddString.ToLower() Then
				' Add!
				StrAddRight = sourceString & rightAddString
			Else
				' Nix addieren
				StrAddRight = sourceString
			End If
		End Function

		''' <summary>
		''' Splits at the last separator: "a.b.c" with "." gives "c". Without a separator the whole
		''' string is returned.
		''' </summary>
		Public Function StrRightPart(ByVal sourceString As String, ByVal theSeperator As String) As String
			' Variablen
			Dim theIndex As Integer
			' Init
			theIndex = sourceString.LastIndexOf(theSeperator)
			' Entweder gestückelt, oder ganzer string!
			If theIndex > -1 Then
				Return (sourceString.Substring(theIndex + theSeperator.Length, sourceString.Length - theIndex - theSeperator.Length))
			Else
				Return (sourceString)
			End If
		End Function

		''' <summary>
		''' Splits at the first separator, unlike StrRightPart: "a.b.c" with "." gives "a".
		''' </summary>
		Public Function StrLeftPart(ByVal sourceString As String, ByVal theSeperator As String) As String
			' Variablen
			Dim theIndex As Integer
			' Init
			theIndex = sourceString.IndexOf(theSeperator)
			' Entweder gestückelt, oder ganzer string!
			If theIndex > -1 Then
				Return (sourceString.Substring(0, theIndex))
			Else
				Return (sourceString)
			End If
		End Function

		''' <summary>
		''' The separator is used only when both sides are non-empty. VB treats Nothing as "" here,
		''' so ("a", Nothing, "\") gives "a".
		''' </summary>
		Public Function StrCombine(ByVal left As String, ByVal right As String, ByVal separator As String) As String
			If left <> "" AndAlso right <> "" Then
				Return (left & separator & right)
			Else
				Return (left & right)
			End If
		End Function

		''' <summary>
		''' Removes every range from a start tag through the next end tag, tags included, and puts
		''' replaceWith in its place. For example, "a&lt;x&gt;b&lt;y&gt;c" with "&lt;" and "&gt;"
		''' gives "abc".
		''' </summary>
		Public Function StrReplaceRange(ByVal sourceString As String, ByVal startTag As String, ByVal endTag As String, Optional ByVal replaceWith As String = "") As String
			' Variablen
			Dim res As String
			Dim startIndex As Integer
			Dim searchIndex As Integer
			Dim firstPart As String
			Dim scndPart As String
			' Init
			res = sourceString
			' Loop
			Do
				' Each round searches from the start of the rebuilt string. The loop ends once
				' there is no start tag, or no end tag follows it.
				startIndex = res.IndexOf(startTag)
				If startIndex > -1 Then
					' Suche bei startIndex+startTag.Length starten
					searchIndex = res.IndexOf(endTag, startIndex + startTag.Length)
					If searchIndex > -1 Then
						' Hier gehe ich mal von einer Hälfte aus
						If startIndex > 0 Then
							firstPart = res.Substring(0, startIndex)
						Else
							firstPart = ""
						End If
						' Hier gehe ich mal von der anderen Hälfte aus
						If res.Length > searchIndex + endTag.Length Then
							scndPart = res.Substring(searchIndex + endTag.Length, res.Length - (searchIndex + endTag.Length))
						Else
							scndPart = ""
						End If
						' Ersetzen
						res = firstPart & replaceWith & scndPart
					End If
				Else
					searchIndex = -1
				End If
			Loop Until searchIndex < 0
			Return (res)
		End Function

		''' <summary>
		''' The order of the replacements matters. Removing "h" first turns "ch" into "c" and then
		''' "k". "ck" becomes "k" before c becomes k, so it never turns into "kk". Doubled letters
		''' collapse last, so "bb" ends as "p". For example, "Schiff" becomes "skif".
		''' </summary>
		Public Function GetPhoeneticString(ByVal theString As String) As String
			' Init
			GetPhoeneticString = theString.ToLower()
			' Füllzeichen weg
			GetPhoeneticString = GetPhoeneticString.Replace(" ", "").Replace(".", "").Replace(",", "").Replace("(", "").Replace(")", "").Replace("'", "")
			' Irrelevante Sonderzeichen weg
			GetPhoeneticString = GetPhoeneticString.Replace("+", "").Replace("#", "").Replace("@", "").Replace("-", "").Replace("_", "").Replace("&", "")
			' Irrelevante Sonderzeichen weg
			GetPhoeneticString = GetPhoeneticString.Replace("!", "").Replace("?", "").Replace(";", "").Replace(":", "").Replace("/", "").Replace("\", "")
			' Irrelevante Sonderzeichen weg (Bezeichnungen/Währungen/Einheiten/Sonstiges)
			GetPhoeneticString = GetPhoeneticString.Replace("€", "").Replace("$", "").Replace("£", "").Replace("%", "").Replace("§", "").Replace("°", "")
			' Ignore some specific consonants
			GetPhoeneticString = GetPhoeneticString.Replace("h", "").Replace("q", "")
			' Lautübergänge
			GetPhoeneticString = GetPhoeneticString.Replace("ü", "u").Replace("ö", "o").Replace("ä", "a").Replace("ç", "c")
			' ck entspricht k
			GetPhoeneticString = GetPhoeneticString.Replace("ck", "k")
			' Ähnlich klingende Laute angleichen
			GetPhoeneticString = GetPhoeneticString.Replace("y", "i").Replace("j", "i").Replace("c", "k").Replace("v", "w").Replace("b", "p").Replace("x", "k")
			' Dehnungskonsonanten weg
			GetPhoeneticString = GetPhoeneticString.Replace("ll", "l").Replace("tt", "t").Replace("ss", "s").Replace("ff", "f").Replace("pp", "p").Replace("nn", "n")
		End Function
#End Region

#Region "Filenames"
		''' <summary>
		''' Scans from the end for the rightmost "." and stops at the last separator, so dots in
		''' folder names never count as an extension. Positions are 1-based, and 0 means not found.
		''' </summary>
		Public Function ExtractFilePart(ByVal FileName As String, ByVal SelPart As FileSubPart, Optional ByVal PathSeparator As Char = "\"c) As String
			Dim i As Integer
			Dim k As Integer
			Dim StartOfExtension As Integer
			Dim StartOfFile As Integer
			Dim [Char] As String

			' Suche die schließende \-Klammer!
			StartOfExtension = 0
			StartOfFile = 0
			For i = 0 To Len(FileName) - 1
				k = Len(FileName) - i
				[Char] = Mid(FileName, k, 1)
				If [Char] = "." Then
					If StartOfExtension = 0 Then
						StartOfExtension = k
					End If
				ElseIf [Char] = PathSeparator.ToString() Then
					If StartOfFile = 0 Then
						StartOfFile = k
						Exit For
					End If
				End If
			Next

			' Divisions
			Select Case SelPart
				Case FileSubPart.OnlyPath
					If StartOfFile = 0 Then
						Return ("")
					Else
						Return (Left(FileName, StartOfFile - 1))
					End If
				Case FileSubPart.OnlyFile
					If StartOfExtension = 0 Then
						Return (Right(FileName, Len(FileName) - StartOfFile))
					Else
						' For "C:\dir\name.tar.gz", the separator is at 7 and the dot at 16.
						' OnlyPath gives "C:\dir", OnlyFile gives "name.tar", OnlyExtension gives
						' "gz", and FullFilename gives "name.tar.gz".
						Return (Left(Right(FileName, Len(FileName) - StartOfFile), Len(FileName) - StartOfFile - (Len(FileName) - StartOfExtension) - 1))
					End If
				Case FileSubPart.OnlyExtension
					If StartOfExtension = 0 Then
						Return ("")
					Else
						Return (Right(FileName, Len(FileName) - StartOfExtension))
					End If
				Case FileSubPart.FullFilename
					Return (Right(FileName, Len(FileName) - StartOfFile))
			End Select
			' Reached only when SelPart is outside the enum.
			Return Nothing
		End Function
#End Region

#Region "TempFiles"
		''' <summary>
		''' Drops the source path and keeps only the name and extension. The counter starts at 1 and
		''' gives "&lt;temp&gt;\setup_001.exe" for "D:\pkg\setup.exe". No file is created here.
		''' </summary>
		Public Function GetFreeTempFile(ByVal theFileName As String, Optional ByVal tryDeleteExisting As Boolean = True) As String
			' Variablen
			Dim targetFileName As String
			Dim targetFileExt As String
			Dim targetFileCount As Integer
			' Init
			targetFileName = ExtractFilePart(theFileName, FileSubPart.OnlyFile, IO.Path.DirectorySeparatorChar)
			targetFileExt = ExtractFilePart(theFileName, FileSubPart.OnlyExtension, IO.Path.DirectorySeparatorChar)
			targetFileCount = 0
			GetFreeTempFile = ""
			While GetFreeTempFile = ""
				Try
					Inc(targetFileCount)
					' "000" pads to three digits; from 1000 on, the number simply grows longer.
					GetFreeTempFile = StrAddRight(System.IO.Path.GetTempPath(), IO.Path.DirectorySeparatorChar) & targetFileName & "_" & targetFileCount.ToString("000") & "." & targetFileExt
					If IO.File.Exists(GetFreeTempFile) Then
						If tryDeleteExisting Then
							' After a successful delete, the name just freed is returned. A delete
							' that throws moves on to the next number through the Catch.
							IO.File.Delete(GetFreeTempFile)
						Else
							GetFreeTempFile = ""
						End If
					End If
				Catch ex As Exception
					' Any failure clears the result, so the loop tries the next counter value.
					GetFreeTempFile = ""
				End Try
			End While
		End Function
#End Region

	End Module

End Namespace
