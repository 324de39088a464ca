Imports Obvono.Utils.Parser
Imports ElementType = Obvono.Utils.Parser.HtmlSuperElement.ZalrazoHtmlelementTypes

''' <summary>
''' Checks how HtmlSuperElementList splits markup into text parts and elements, nests paired tags,
''' writes the tree back, and finds, removes, replaces and edits elements.
''' </summary>
Public Class HtmlParserTests

    Private Const Page As String = "Hello <B class=""x y"" id=a>bold <i>it</i></b> <br> tail"

    Private Shared Function Describe(ByVal list As HtmlSuperElementList) As String
        Return String.Join(" ", list.Cast(Of HtmlSuperElement).Select(Function(element) element.ElementType.ToString() & ":" & element.Name))
    End Function

    <Fact>
    Public Sub G3_CreateSplitsTextTagsAndNestedElements()
        Dim list As HtmlSuperElementList = HtmlSuperElementList.Create(Page)

        ' The opening B pairs with the lower-case "</b>", so b becomes a SuperElement holding its
        ' content, while br has no close and stays a NormalElement; the lone space between "</b>"
        ' and "<br>" yields no part.
        Assert.Equal("StreamOnly: SuperElement:b NormalElement:br StreamOnly:", Describe(list))
        Assert.Equal("<B class=""x y"" id=a>bold <i>it</i></b>", list(1).SourceStream)
        Assert.Equal("StreamOnly: SuperElement:i", Describe(list(1).SubElements))
        Assert.Equal("it", list(1).SubElements(1).SubElements(0).SourceStream)
        ' Writing back lowers tag names and quotes every attribute value, while SourceStream keeps
        ' the markup as found.
        Assert.Equal("Hello <b class=""x y"" id=""a"">bold <i>it</i></b><br> tail", list.GetStream())
        ' Texts are joined with "<br>" level by level: the two top-level parts first, then "bold "
        ' from b, then "it" from i.
        Assert.Equal("Hello <br> tail<br>bold <br>it", list.GetHTMLTexts(True))
        Assert.False(list.IsSingleStreamOnly)
        Assert.True(HtmlSuperElementList.Create("just text").IsSingleStreamOnly)
    End Sub

    <Fact>
    Public Sub G3_SameTagNestingUnclosedTagsScriptsCommentsAndServerBlocks()
        Dim nested As HtmlSuperElementList = HtmlSuperElementList.Create("<div><div>in</div><p>p</p></div>")
        Assert.Equal("SuperElement:div", Describe(nested))
        Assert.Equal("SuperElement:div SuperElement:p", Describe(nested(0).SubElements))

        Dim unclosed As HtmlSuperElementList = HtmlSuperElementList.Create("<p>open <b>x</b>")
        ' An unclosed opening tag becomes a NormalElement without SubElements, and what followed
        ' it stays on the same level.
        Assert.Equal("NormalElement:p StreamOnly: SuperElement:b", Describe(unclosed))
        Assert.Null(unclosed(0).SubElements)

        Dim blocks As HtmlSuperElementList = HtmlSuperElementList.Create("<script>if (a<b) x();</script><!-- note --><% asp %>text<? php ?><!DOCTYPE html><% open")
        ' The "<" inside the script opens no tag, DOCTYPE is kept as an HTMLComment, and the
        ' trailing "<% open" still becomes an ASP block, with "%>" added to its source.
        Assert.Equal("ClientScript:script HTMLComment: ServerScriptASP: StreamOnly: ServerScriptPHP: HTMLComment: ServerScriptASP:", Describe(blocks))
        Assert.Equal("<script>if (a<b) x();</script>", blocks(0).GetStream())
        Assert.Equal("<!-- note -->", blocks(1).GetStream())
        Assert.Equal("<!DOCTYPE html>", blocks(5).GetStream())
        Assert.Equal("<? php ?>", blocks(4).GetStream())
        Assert.Equal("<% open%>", blocks(6).SourceStream)

        Dim multiLine As HtmlSuperElementList = HtmlSuperElementList.Create("<div" & vbCrLf & "class=a><div" & vbLf & "id=b>in</div></div>")
        Assert.Equal("SuperElement:div", Describe(multiLine))
        Assert.Equal("a", multiLine(0).ReadTag("class"))
        Assert.Equal("SuperElement:div", Describe(multiLine(0).SubElements))
    End Sub

    <Fact>
    Public Sub G3_FindGetAllRemoveReplaceAndRemoveEmpty()
        Dim list As HtmlSuperElementList = HtmlSuperElementList.Create(Page & "<i>second</i>")
        ' The default search ignores case and goes into nested elements; with False only the
        ' second, top-level i is found.
        Assert.Equal(2, list.FindElements("I").Count)
        Assert.Equal(1, list.FindElements("i", False).Count)
        Assert.Equal("NormalElement:br", Describe(list.GetAllElements(ElementType.NormalElement)))
        ' There are five text parts in all: "Hello ", " tail", "bold ", "it" and "second".
        Assert.Equal(5, list.GetAllElements(ElementType.StreamOnly, True).Count)

        list.ReplaceElements("I", "em")
        Assert.Equal(0, list.FindElements("i").Count)
        list.RemoveElements("b")
        ' RemoveElements drops the b tags but keeps their content in place.
        Assert.Equal("Hello bold <em>it</em><br> tail<em>second</em>", list.GetStream())

        Dim nested As HtmlSuperElementList = HtmlSuperElementList.Create("<p>Hello <b>bold <i>deep</i></b> world</p>")
        nested.RemoveElements("i", True, False)
        ' With these flags the i goes together with its text.
        Assert.Equal("<p>Hello <b>bold </b> world</p>", nested.GetStream())
        Dim sameInside As HtmlSuperElementList = HtmlSuperElementList.Create("<b>a<b>b<b>c</b></b></b>")
        sameInside.RemoveElements("b")
        Assert.Equal("abc", sameInside.GetStream())

        Dim empty As HtmlSuperElementList = HtmlSuperElementList.Create("<div><p></p></div><b>x</b><p> </p>")
        empty.RemoveEmptyElements()
        ' The div that only held an empty p goes as well, and a p holding only a space counts as
        ' empty.
        Assert.Equal("<b>x</b>", empty.GetStream())
    End Sub

    <Fact>
    Public Sub G3_TagsAreReadEditedAndDeleted()
        Dim list As HtmlSuperElementList = HtmlSuperElementList.Create(Page)
        Dim bold As HtmlSuperElement = list(1)
        Assert.Equal("x y", bold.ReadTag("CLASS"))
        Assert.Equal("none", bold.ReadTag("title", "none"))
        ' A text part has no attributes and gives "", not the default.
        Assert.Equal("", list(0).ReadTag("title", "none"))

        bold.EditTag("id", "b")
        bold.EditTag("title", "'t'")
        bold.EditTag("lang", "de", False)
        bold.DeleteTag("class")
        list(0).EditTag("id", "ignored")
        ' EditTag changes id, adds title without its single quotes, and with False does not add
        ' the missing lang; on a text part it does nothing.
        Assert.Equal("Hello <b id=""b"" title=""t"">bold <i>it</i></b><br> tail", list.GetStream())
        ' A single-quoted value holding double quotes is written with double quotes and each inner
        ' quote as &quot;.
        Assert.Equal("<a onclick=""say(&quot;hi&quot;)"">x</a>", HtmlSuperElementList.Create("<a onclick='say(""hi"")'>x</a>").GetStream())

        bold.ShadowElement = HtmlSuperElement.Create("<u>shown</u>")
        Assert.Equal("Hello <u>shown</u><br> tail", list.GetDisplay())
    End Sub

End Class
