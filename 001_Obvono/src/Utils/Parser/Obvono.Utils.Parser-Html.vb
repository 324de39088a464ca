' Splits HTML text into a tree of elements. HtmlSuperElement.ParseStream sorts the start of a
' string into one of these kinds: plain text, comment or declaration, ASP or PHP block, client
' script, lone tag, or tag with a matching closing tag. For that last kind it hands the inner text
' to HtmlSuperElementList.Create for its children. HtmlElement keeps the tag name and an
' HtmlTagList of HtmlTag name/value pairs and rebuilds the tag from them, so attribute edits show
' up in the output, while raw types return their text as parsed. Option Compare Text makes the =
' comparisons of strings here ignore case.
Option Compare Text
Option Infer On
Option Strict On

Imports Obvono.Interfaces
Namespace Utils.Parser


Class HtmlSuperElement

    Inherits HtmlElement


    ''' <summary>
    ''' Raw types (StreamOnly, HTMLComment and the two server-script kinds) keep their text; the
    ''' rest are treated as tags by IsClientHtml. StreamOnly is the zero value, so a fresh instance
    ''' counts as plain text.
    ''' </summary>
    Public Enum ZalrazoHtmlelementTypes
        StreamOnly
        NormalElement
        SuperElement
        ClientScript
        HTMLComment
        ServerScriptASP
        ServerScriptPHP
    End Enum


    ''' <summary>
    ''' Exact text ParseStream took from the input, closing tag included for SuperElement and
    ''' ClientScript; Clone and the raw output use it.
    ''' </summary>
    Private FSourceStream As String
    Private FElementType As ZalrazoHtmlelementTypes
    Private FSubElements As HtmlSuperElementList


#Region " Properties "


    Public ReadOnly Property ElementType() As ZalrazoHtmlelementTypes
        Get
            Return FElementType
        End Get
    End Property


    Public ReadOnly Property SourceStream() As String
        Get
            Return FSourceStream
        End Get
    End Property


    ''' <summary>
    ''' Only a SuperElement exposes children; for other types the getter returns Nothing and the
    ''' setter does nothing.
    ''' </summary>
    Public Property SubElements() As HtmlSuperElementList
        Get
            If FElementType = ZalrazoHtmlelementTypes.SuperElement Then Return FSubElements
            Return Nothing
        End Get
        Set(ByVal value As HtmlSuperElementList)
            If FElementType = ZalrazoHtmlelementTypes.SuperElement Then FSubElements = value
        End Set
    End Property


    ''' <summary>
    ''' Typed view of the base shadow; CType throws if the base property was given a plain
    ''' HtmlElement.
    ''' </summary>
    Public Shadows Property ShadowElement() As HtmlSuperElement
        Get
            Return CType(MyBase.ShadowElement, HtmlSuperElement)
        End Get
        Set(ByVal value As HtmlSuperElement)
            MyBase.ShadowElement = value
        End Set
    End Property


#End Region

    Public Shared Function Create(ByVal htmlStream As String) As HtmlSuperElement
        Dim Result As New HtmlSuperElement
        Result.ParseStream(htmlStream)
        Return Result
    End Function


    ''' <summary>
    ''' Reparses the source text as first parsed, so edits made through EditTag or DeleteTag are not
    ''' in the clone, unlike HtmlElement.Clone, which reparses GetStream.
    ''' </summary>
    Public Overloads Function Clone() As HtmlSuperElement
        Return Create(FSourceStream)
    End Function


#Region " Function "


    ''' <summary>
    ''' Takes only the leading piece of stream and records exactly that text in FSourceStream. The
    ''' result is the base tag parse in the tag branch and False in every other branch, where
    ''' nothing assigns it.
    ''' </summary>
    Public Overloads Overrides Function ParseStream(ByVal stream As String) As Boolean
        Dim Pos As Integer, Pos1 As Integer, Pos2 As Integer
        Dim Stream2Parse As String
        Pos1 = stream.IndexOf("<")
        ' A stream that is just "<%" fails Length > 2 and ends in the plain-text branch.
        If Pos1 = 0 AndAlso stream.Length > 2 AndAlso stream.Substring(0, 2) = "<%" Then
            'Asp-Key
            Pos2 = stream.IndexOf("%>", 2)
            ' The end mark is appended whether or not it was found: "<% a %>b" finds "%>" at 5 and
            ' keeps "<% a %>", while an unterminated "<% x" becomes "<% x%>". The PHP branch below
            ' follows the same rule.
            If Pos2 = -1 Then Pos2 = stream.Length
            FElementType = ZalrazoHtmlelementTypes.ServerScriptASP
            FSourceStream = stream.Substring(0, Pos2) + "%>"
        ElseIf Pos1 = 0 AndAlso stream.Length > 2 AndAlso stream.Substring(0, 2) = "<?" Then
            'Php-Key
            Pos2 = stream.IndexOf("?>", 2)
            If Pos2 = -1 Then Pos2 = stream.Length
            FElementType = ZalrazoHtmlelementTypes.ServerScriptPHP
            FSourceStream = stream.Substring(0, Pos2) + "?>"
        ElseIf Pos1 = 0 AndAlso stream.Length > 2 AndAlso stream.Substring(0, 2) = "<!" Then
            'Comment or declaration, kept as written
            Dim EndMark As String = If(stream.StartsWith("<!--", StringComparison.Ordinal), "-->", ">")
            ' A comment ends at the first "-->", any other declaration at the first ">";
            ' "<!DOCTYPE html><p>" finds ">" at 14 and keeps "<!DOCTYPE html>".
            Pos2 = stream.IndexOf(EndMark, 2)
            ' Same rule as the ASP branch, with the end mark.
            If Pos2 = -1 Then Pos2 = stream.Length
            FElementType = ZalrazoHtmlelementTypes.HTMLComment
            FSourceStream = stream.Substring(0, Pos2) + EndMark
        Else
            If Pos1 > -1 Then
                'Not found -1
                Pos2 = stream.IndexOf(">", Pos1)
            Else
                Pos2 = -1
            End If
            FSubElements = Nothing
            FSourceStream = ""
            Me.Name = ""
            ' A tag needs "<" at index 0 and a ">" after it; anything else is plain text.
            If Pos1 = 0 AndAlso Pos2 > -1 Then
                Stream2Parse = stream.Substring(0, Pos2 + 1)
                ParseStream = MyBase.ParseStream(Stream2Parse)
                ' Searches a lowercased copy so closing tags in any case match the lowercase name
                ' set by the base parse; the index is then used on the original stream.
                Pos = FindEndPos(stream.ToLower, Me.Name, Pos2)
                ' For "<b>hi</b>x", Pos2 is 2 and the closing tag is at 5, so the children come
                ' from "hi" (start 3, length 5-2-1 = 2) and the source is the first 5+1+3 = 9
                ' characters, "<b>hi</b>".
                If Pos > -1 Then
                    'SuperElement
                    If Me.Name = "script" Then
                        ' Script content is kept whole in the source and not split into children.
                        FElementType = ZalrazoHtmlelementTypes.ClientScript
                    Else
                        FElementType = ZalrazoHtmlelementTypes.SuperElement
                        Stream2Parse = stream.Substring(Pos2 + 1, Pos - Pos2 - 1)
                        FSubElements = HtmlSuperElementList.Create(Stream2Parse)
                    End If
                    Pos = Pos + Me.Name.Length + 3 '</>
                    FSourceStream = stream.Substring(0, Pos)
                Else
                    'NormalElement
                    FElementType = ZalrazoHtmlelementTypes.NormalElement
                    FSourceStream = Stream2Parse 'Weil QuikFix fehlschlug!
                End If
            Else
                ' Plain text runs to the next "<", or to the end when there is no "<" or no ">"
                ' after it: "abc<p>" keeps "abc", "a<b" keeps "a<b".
                If Pos1 = -1 OrElse Pos2 = -1 Then
                    Pos = stream.Length
                Else
                    Pos = Pos1
                End If
                FElementType = ZalrazoHtmlelementTypes.StreamOnly
                FSourceStream = stream.Substring(0, Pos)
            End If
        End If
    End Function


    Public Overloads Overrides Function GetStream() As String
        If Me.IsClientHtml Then
            Return GetSuperElementStream()
        Else
            Return FSourceStream
        End If
    End Function


    ''' <summary>
    ''' Renders the shadow, or this element when none is set, and uses each child's GetDisplay in
    ''' turn, so shadows apply all the way down.
    ''' </summary>
    Public Overloads Overrides Function GetDisplay() As String
        Dim Help As HtmlSuperElement = Me.ShadowElement
        If Help.IsClientHtml Then
            Return Help.GetSuperElementStream(True)
        Else
            Return Help.FSourceStream
        End If
    End Function


    ''' <summary>
    ''' Raw types return an empty string, not theDefaultValue.
    ''' </summary>
    Public Overloads Overrides Function ReadTag(ByVal theName As String, Optional ByVal theDefaultValue As String = "") As String
        Dim Result As String = ""
        If Me.IsClientHtml Then Result = MyBase.ReadTag(theName, theDefaultValue)
        Return Result
    End Function


    Public Overloads Overrides Sub EditTag(ByVal theName As String, ByVal TheValue As String, Optional ByVal AppendIfNotExists As Boolean = True)
        If Me.IsClientHtml Then MyBase.EditTag(theName, TheValue, AppendIfNotExists)
    End Sub


    Public Overloads Overrides Sub DeleteTag(ByVal theName As String)
        If Me.IsClientHtml Then MyBase.DeleteTag(theName)
    End Sub


    ''' <summary>
    ''' Tags, comments and scripts always count; plain text counts only if it holds a character
    ''' other than tab, LF, CR or space. Empty or all-whitespace text falls through to False, the
    ''' function's default.
    ''' </summary>
    Public Function HasDataToStore() As Boolean
        Dim i As Integer, Stream As String
        If FElementType = ZalrazoHtmlelementTypes.StreamOnly Then
            For i = 0 To FSourceStream.Length - 1
                Stream = FSourceStream.Substring(i, 1)
                If Me.CharIsNothing(Stream) = False Then
                    Return True
                End If
            Next
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Returns the direct children with that name in list order, then each child's matches. The
    ''' nested call uses the default, so below the first level the search is recursive regardless of
    ''' SearchRecursive.
    ''' </summary>
    Public Function FindSubElements(ByVal theElementName As String, Optional ByVal SearchRecursive As Boolean = True) As HtmlSuperElementList
        Dim Pos As Integer
        Dim Result As New HtmlSuperElementList
        If ObvonoGlobal.Assigned(FSubElements) Then
            Pos = FSubElements.IndexOf(theElementName, 0)
            Do While Pos > -1
                Result.AddItem(FSubElements(Pos), -1)
                Pos = FSubElements.IndexOf(theElementName, Pos + 1)
            Loop
            If SearchRecursive Then
                For Pos = 0 To FSubElements.Count - 1
                    Result.AddList(FSubElements(Pos).FindSubElements(theElementName))
                Next
            End If
        End If
        Return Result
    End Function


    ''' <summary>
    ''' Walks like FindSubElements but filters on element type when Assigned accepts exclusiveType;
    ''' the default filter value is StreamOnly, and nested calls are recursive regardless of
    ''' SearchRecursive.
    ''' </summary>
    Public Function GetAllElements(Optional ByVal exclusiveType As HtmlSuperElement.ZalrazoHtmlelementTypes = HtmlSuperElement.ZalrazoHtmlelementTypes.StreamOnly, Optional ByVal SearchRecursive As Boolean = True) As HtmlSuperElementList
        Dim i As Integer
        Dim Use As Boolean = True
        Dim Result As New HtmlSuperElementList
        If ObvonoGlobal.Assigned(FSubElements) Then
            For i = 0 To FSubElements.Count - 1
                If ObvonoGlobal.Assigned(exclusiveType) Then Use = (FSubElements(i).ElementType = exclusiveType)
                If Use Then Result.AddItem(FSubElements(i), -1)
            Next
            If SearchRecursive Then
                For i = 0 To FSubElements.Count - 1
                    Result.AddList(FSubElements(i).GetAllElements(exclusiveType))
                Next
            End If
        End If
        Return Result
    End Function


#End Region

    ''' <summary>
    ''' A SuperElement is rebuilt as its opening tag from HTMLTags, then each child's stream (or
    ''' display when GetOnlyShadow), then "&lt;/name&gt;" with the lowercase name. Script blocks are
    ''' written from their source text, so their attribute list does not enter the output; a
    ''' NormalElement is only its rebuilt opening tag.
    ''' </summary>
    Private Function GetSuperElementStream(Optional ByVal GetOnlyShadow As Boolean = False) As String
        Dim i As Integer
        If FElementType = ZalrazoHtmlelementTypes.SuperElement Then
            GetSuperElementStream = MyBase.GetStream
            For i = 0 To FSubElements.Count - 1
                If GetOnlyShadow Then
                    GetSuperElementStream &= FSubElements(i).GetDisplay
                Else
                    GetSuperElementStream &= FSubElements(i).GetStream
                End If
            Next
            GetSuperElementStream &= "</" & Me.Name & ">"
        ElseIf FElementType = ZalrazoHtmlelementTypes.ClientScript Then
            GetSuperElementStream = FSourceStream
        Else
            GetSuperElementStream = MyBase.GetStream
        End If
    End Function


    Private Function CharIsNothing(ByVal theChar As String) As Boolean
        Dim i As Integer, Chars(3) As String
        Chars(0) = vbTab
        Chars(1) = vbLf
        Chars(2) = vbCr
        Chars(3) = " "
        Dim Result As Boolean = False
        For i = 0 To 3
            If Chars(i) = theChar Then
                Result = True
                Exit For
            End If
        Next
        Return Result
    End Function


    ''' <summary>
    ''' Returns the index of the "&lt;/name&gt;" that closes the element whose opening tag ends at
    ''' startPos, or -1. ElementStartCount starts at 1 for that element; each closing tag raises
    ''' ElementCount and each opening tag before it raises ElementStartCount, until the counts meet.
    ''' For "&lt;div&gt;&lt;div&gt;x&lt;/div&gt;&lt;/div&gt;" with startPos 4, the first
    ''' "&lt;/div&gt;" at 11 follows one more "&lt;div" at 5 (counts 2 to 1), so the search goes on
    ''' and returns the "&lt;/div&gt;" at 17.
    ''' </summary>
    Private Function FindEndPos(ByVal theHtmlStr As String, ByVal theElementName As String, ByVal startPos As Integer) As Integer
        Dim ElementCount As Integer = 0, ElementStartCount As Integer = 1
        Dim Result As Integer = -1
        Dim Pos As Integer = startPos, SubPos As Integer = startPos
        Dim CheckFollow As String
        Dim Found As Boolean

        Do
            SubPos = theHtmlStr.IndexOf("</" & theElementName & ">", SubPos + 1)
            If SubPos > -1 Then
                ObvonoGlobal.Inc(ElementCount, 1)
                Do
                    ' After each round Pos restarts just past the current closing tag, so an
                    ' opening tag beyond it is counted in a later round and none is counted twice.
                    Pos = theHtmlStr.IndexOf("<" & theElementName, Pos + 1)
                    Found = (Pos < SubPos AndAlso Pos > -1)
                    If Found Then
                        ' Only "<name" followed by a space, a line break or ">" counts, so "<bold" is
                        ' not taken as an opening "<b".
                        CheckFollow = theHtmlStr.Substring(Pos + 1 + theElementName.Length, 1)
                        If CheckFollow = " " OrElse CheckFollow = vbLf OrElse CheckFollow = vbCr OrElse CheckFollow = ">" Then ObvonoGlobal.Inc(ElementStartCount, 1)
                    End If
                Loop While Found
                Pos = SubPos + 1
            End If
        Loop While ElementStartCount > ElementCount AndAlso SubPos > -1
        Result = SubPos
        Return Result
    End Function


    ''' <summary>
    ''' Text, comments and server script parts stay raw text. Every other type is handled as a tag
    ''' with attributes.
    ''' </summary>
    Private Function IsClientHtml() As Boolean
        If FElementType = ZalrazoHtmlelementTypes.StreamOnly OrElse _
            FElementType = ZalrazoHtmlelementTypes.HTMLComment OrElse _
            FElementType = ZalrazoHtmlelementTypes.ServerScriptASP OrElse _
            FElementType = ZalrazoHtmlelementTypes.ServerScriptPHP Then
            Return False
        Else : Return True
        End If
    End Function


End Class


Class HtmlElementList

    Inherits ObjBaseList


    Public Sub New()
        MyBase.New(False, False, False)
    End Sub


    Default Public Shadows Property Item(ByVal index As Integer) As HtmlElement
        Get
            Return CType(MyBase.Item(index), HtmlElement)
        End Get
        Set(ByVal value As HtmlElement)
            MyBase.Item(index) = value
        End Set
    End Property


    Default Public Shadows Property Item(ByVal itemName As String) As HtmlElement
        Get
            Return CType(MyBase.Item(itemName), HtmlElement)
        End Get
        Set(ByVal value As HtmlElement)
            MyBase.Item(itemName) = value
        End Set
    End Property


End Class


''' <summary>
''' One tag: a lowercase name plus attributes, parsed from "&lt;name attr=value ...&gt;" and written
''' back in normalized form by GetStream.
''' </summary>
Class HtmlElement

    Inherits ObjListItemBase


    Public HTMLTags As New HtmlTagList
    Private FShadowElement As HtmlElement


    Public Shared Function Create(ByVal htmlStream As String) As HtmlElement
        Dim Result As New HtmlElement
        Result.ParseStream(htmlStream)
        Return Result
    End Function


#Region " Properties "


    ''' <summary>
    ''' Falls back to this element when no shadow is assigned, so GetDisplay always has something to
    ''' render.
    ''' </summary>
    Public Property ShadowElement() As HtmlElement
        Get
            If ObvonoGlobal.Assigned(FShadowElement) Then
                Return Me.FShadowElement
            Else
                Return Me
            End If
        End Get
        Set(ByVal value As HtmlElement)
            Me.FShadowElement = value
        End Set
    End Property


#End Region

    Public Overloads Function Clone() As HtmlElement
        Return Create(GetStream)
    End Function


#Region " Function "


    Public Overridable Function ParseStream(ByVal SimpleTagStream As String) As Boolean
        Dim Pos As Integer

        HTMLTags.Clear()

        'Einzeiliger html code
        SimpleTagStream = SimpleTagStream.Replace(vbLf, " ").Replace(vbCr, " ")
        ' Line breaks become spaces above, so a tag spread over several lines parses as one. Returns
        ' True only if the text starts with "<" and ends with ">". An empty stream makes Substring
        ' throw.
        ParseStream = SimpleTagStream.Substring(0, 1) = "<" And SimpleTagStream.Substring(SimpleTagStream.Length - 1, 1) = ">"
        If ParseStream Then
            SimpleTagStream = SimpleTagStream.Substring(1, SimpleTagStream.Length - 2)
            ' The name ends at the first space; with none, the whole inner text is the name. "<a
            ' href="x">" gives the name "a" and passes href="x" on to TagsOfCombinedStream.
            Pos = SimpleTagStream.IndexOf(" ", 1)
            If Pos = -1 Then
                MyBase.Name = SimpleTagStream.ToLower
                SimpleTagStream = ""
            Else
                MyBase.Name = SimpleTagStream.Substring(0, Pos).ToLower
                SimpleTagStream = SimpleTagStream.Substring(Pos + 1, SimpleTagStream.Length - (Pos + 1))
            End If
            TagsOfCombinedStream(SimpleTagStream, HTMLTags)
        End If

    End Function


    Public Overridable Function GetStream() As String
        Dim i As Integer
        Dim Result As String = "<" & MyBase.Name
        Dim AktTag As HtmlTag
        For i = 0 To HTMLTags.Count - 1
            AktTag = HTMLTags(i)
            ' Every value is written in double quotes after its own quotes are stripped, so 'x'
            ' and x both come out as "x", and a double quote inside as &quot;. A valueless
            ' attribute comes out as name="name".
            Result &= " " & AktTag.Name & "=""" & AktTag.QuotelessValue.Replace("""", "&quot;") & """"
        Next
        Return Result & ">"
    End Function


    Public Overridable Function GetDisplay() As String
        Return Me.ShadowElement.GetStream
    End Function


    Public Overridable Function ReadTag(ByVal theName As String, Optional ByVal theDefaultValue As String = "") As String
        Dim Pos As Integer
        Dim Result As String = theDefaultValue
        Pos = HTMLTags.IndexOf(theName, 0)
        If Pos > -1 Then Result = HTMLTags(Pos).QuotelessValue
        Return Result
    End Function


    ''' <summary>
    ''' TheValue is stored without quotes, which GetStream adds; only the first attribute of that
    ''' name is changed, and a missing one is added only when AppendIfNotExists.
    ''' </summary>
    Public Overridable Sub EditTag(ByVal theName As String, ByVal TheValue As String, Optional ByVal AppendIfNotExists As Boolean = True)
        Dim Pos As Integer = HTMLTags.IndexOf(theName, 0)
        If Pos = -1 Then
            If AppendIfNotExists Then HTMLTags.AddItem(HtmlTag.Create(theName, TheValue), -1)
        Else : HTMLTags(Pos).Value = TheValue
        End If
    End Sub


    Public Overridable Sub DeleteTag(ByVal theName As String)
        Dim Pos As Integer = HTMLTags.IndexOf(theName, 0)
        If Pos > -1 Then HTMLTags.RemoveItem(Pos)
    End Sub


#End Region

    ''' <summary>
    ''' Cuts one name[=value] piece per call and recurses on the rest. A space inside double quotes
    ''' does not end a piece: in title="a b" id=x the first space lies inside the quotes, so the
    ''' piece runs to the space after the closing quote, and the call repeats on " id=x". Single
    ''' quotes are not honoured, and an unclosed double quote leaves the first space as the end. An
    ''' empty piece adds nothing and ends the recursion.
    ''' </summary>
    Friend Sub TagsOfCombinedStream(ByVal tagsString As String, ByVal targetList As HtmlTagList)
        Dim Pos As Integer
        'Nur einmal soll getrimmt werden ( blanks nach dem ersten > in stream verhindern entsprechende aufgabe.
        tagsString = ObvonoGlobal.StrTrimmLeft(tagsString, " ", True)

        'Spaces inerhalb von "" zählen nicht
        Pos = tagsString.IndexOf(" ")
        Dim SearchPos As Integer = tagsString.IndexOf("""")
        If Pos > -1 AndAlso SearchPos > -1 AndAlso SearchPos < Pos Then
            SearchPos = tagsString.IndexOf("""", SearchPos + 1)
            If SearchPos > -1 Then Pos = tagsString.IndexOf(" ", SearchPos)
        End If

        Dim ActName As String
        If Pos = -1 Then
            ActName = tagsString
        Else : ActName = tagsString.Substring(0, Pos)
        End If
        If ActName.Length > 0 Then targetList.AddItem(Me.TagOfStream(ActName), -1)

        'Weiter machen wenn vorhanden
        If tagsString.Length > ActName.Length Then
            ActName = tagsString.Substring(ActName.Length, tagsString.Length - ActName.Length)
            Me.TagsOfCombinedStream(ActName, targetList)
        End If
    End Sub


    ''' <summary>
    ''' Splits at the first "=", so the value may itself contain "=" and keeps its quotes. Without
    ''' "=", the name doubles as the value, so disabled is written back as disabled="disabled".
    ''' </summary>
    Friend Function TagOfStream(ByVal tagString As String) As HtmlTag
        Dim Pos As Integer
        Dim theName As String
        Dim theValue As String
        Dim Result As New HtmlTag
        Pos = tagString.IndexOf("=")
        If Pos > -1 Then
            theName = tagString.Substring(0, Pos)
            theValue = tagString.Substring(Pos + 1, tagString.Length - Pos - 1)
        Else
            theName = tagString
            theValue = tagString
        End If
        Result.Name = theName
        Result.Value = theValue
        Return Result
    End Function

End Class


Class HtmlTagList

    Inherits ObjBaseList


    Public Sub New()
        MyBase.New(False, False, False)
    End Sub


    Default Public Shadows Property Item(ByVal index As Integer) As HtmlTag
        Get
            Return CType(MyBase.Item(index), HtmlTag)
        End Get
        Set(ByVal value As HtmlTag)
            MyBase.Item(index) = value
        End Set
    End Property


    Default Public Shadows Property Item(ByVal tagName As String) As HtmlTag
        Get
            Return CType(MyBase.Item(tagName), HtmlTag)
        End Get
        Set(ByVal value As HtmlTag)
            MyBase.Item(tagName) = value
        End Set
    End Property


End Class


Class HtmlTag

    Inherits ObjListItemBase


    Public Value As String


    Public Shared Function Create(ByVal theName As String, ByVal theValue As String) As HtmlTag
        Dim Result As New HtmlTag
        Result.Name = theName
        Result.Value = theValue
        Return Result
    End Function


    ''' <summary>
    ''' Strips the first and last characters when the value starts with a double or single quote,
    ''' without checking the last one: "x" in quotes gives x; other values come back unchanged.
    ''' </summary>
    Public ReadOnly Property QuotelessValue() As String
        Get
            If Left(Me.Value, 1) = """" Or Left(Me.Value, 1) = "'" Then
                Return Me.Value.Substring(1, Me.Value.Length - 2)
            Else
                Return Me.Value
            End If
        End Get
    End Property


End Class
End Namespace
