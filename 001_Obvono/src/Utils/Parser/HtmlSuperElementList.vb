Option Compare Text

Namespace Utils.Parser

	''' <summary>
	''' HtmlSuperElementList
	''' </summary>
	Class HtmlSuperElementList
		Inherits ObjBaseList

		''' <summary>
		''' creates Instance (extended)
		''' </summary>
		Public Sub New()
			MyBase.New(False, False, False)
		End Sub

		''' <summary>
		''' factory to create and load the html stream
		''' </summary>
		''' <param name="htmlStream">complete html stream</param>
		''' <returns>readed instance</returns>
		Public Shadows Shared Function Create(ByVal htmlStream As String) As HtmlSuperElementList
			' create instance
			Dim result As New HtmlSuperElementList
			' load from stream
			result.ParseStream(htmlStream)
			' return instance
			Return result
		End Function

		''' <summary>
		''' Indexer by position
		''' </summary>
		''' <param name="index">Item's index</param>
		''' <value>Item</value>
		''' <returns>HtmlSuperElement</returns>
		Default Public Shadows Property Item(ByVal index As Integer) As HtmlSuperElement
			Get
				Return CType(MyBase.Item(index), HtmlSuperElement)
			End Get
			Set(ByVal value As HtmlSuperElement)
				MyBase.Item(index) = value
			End Set
		End Property

		''' <summary>
		''' Indexer by name
		''' </summary>
		''' <param name="ItemName">ItemName</param>
		''' <value>Item's Name</value>
		''' <returns>HtmlSuperElement</returns>
		Default Public Shadows Property Item(ByVal ItemName As String) As HtmlSuperElement
			Get
				Return CType(MyBase.Item(ItemName), HtmlSuperElement)
			End Get
			Set(ByVal value As HtmlSuperElement)
				MyBase.Item(ItemName) = value
			End Set
		End Property

		''' <summary>
		''' flag if list has one single StreamOnly object (no tags)
		''' </summary>
		Public ReadOnly Property IsSingleStreamOnly() As Boolean
			Get
				Dim RetVal As Boolean = False
				If Me.Count = 1 Then
					RetVal = (Me(0).ElementType = HtmlSuperElement.ZalrazoHtmlelementTypes.StreamOnly)
				End If
				Return RetVal
			End Get
		End Property

		''' <summary>
		''' gets contained stream
		''' </summary>
		''' <returns>joined stream of items</returns>
		Public Function GetStream() As String
			Dim RetVal As String = ""
			Dim I As Integer
			For I = 0 To Me.Count - 1
				RetVal &= Me(I).GetStream
			Next
			Return RetVal
		End Function

		''' <summary>
		''' gets the displayable stream
		''' </summary>
		''' <returns>joined displayable stream</returns>
		''' <remarks>StreamOnly Objects include &amp;nbsp;<br></remarks>
		Public Function GetDisplay() As String
			Dim RetVal As String = ""
			Dim I As Integer
			For I = 0 To Me.Count - 1
				RetVal &= Me(I).GetDisplay
			Next
			Return RetVal
		End Function

		''' <summary>
		''' gets a html text representation of list items
		''' </summary>
		''' <returns>stream of source elements</returns>
		''' <remarks>this is a none smart method - just returns the sources</remarks>
		Public Function GetHTMLTexts(Optional ByVal htmlBreakSeperator As Boolean = False) As String
			Dim myApd As New System.Text.StringBuilder
			Dim myColl As HtmlSuperElementList = Me.FindElements("", True)
			Dim I As Integer
			For I = 0 To myColl.Count - 1
				If htmlBreakSeperator AndAlso (I > 0) Then
					myApd.Append("<br>")
				End If
				myApd.Append(myColl(I).SourceStream)
			Next
			Return myApd.ToString
		End Function

		''' <summary>
		''' gets all Elements
		''' </summary>
		''' <param name="exclusiveType">if not nothing return only elements with type</param>
		''' <param name="SearchRecursive">go recursive in sub elements</param>
		''' <returns>the mashed up list</returns>
		''' <remarks>HTML3_2 include</remarks>
		Public Function GetAllElements(Optional ByVal exclusiveType As HtmlSuperElement.ZalrazoHtmlelementTypes = HtmlSuperElement.ZalrazoHtmlelementTypes.StreamOnly, Optional ByVal SearchRecursive As Boolean = True) As HtmlSuperElementList
			Dim needAddData As Boolean = True
			Dim RetVal As New HtmlSuperElementList
			Dim I As Integer
			'': first pass, add own elements
			For I = 0 To Me.Count - 1
				' check exclusive first
				If Assigned(exclusiveType) Then
					' set need add
					needAddData = (Me(I).ElementType = exclusiveType)
				End If
				' need to add ?
				If needAddData Then
					' add that data
					RetVal.AddItem(Me(I), -1)
				End If
			Next
			'''' second pass, add sub elements 
			If SearchRecursive Then
				For I = 0 To Me.Count - 1
					RetVal.AddList(Me(I).GetAllElements(exclusiveType, True))
				Next
			End If
			' deliver it
			Return RetVal
		End Function

		''' <summary>
		''' Finds all Elements addressed by name
		''' </summary>
		''' <param name="theElementName">Name of the element</param>
		''' <param name="SearchRecursive">go into sub elements when found</param>
		''' <returns>a list with elements</returns>
		''' <remarks>
		''' when NOT SearchRecursive this method does look for first level elements only
		''' that is why top level items should have the parameter="TH3L-INNER"
		''' </remarks>
		Public Function FindElements(ByVal theElementName As String, Optional ByVal SearchRecursive As Boolean = True) As HtmlSuperElementList
			Dim RetVal As New HtmlSuperElementList
			Dim K As Integer
			'' first pass add own elements
			K = Me.IndexOf(theElementName, 0)
			Do While K > -1
				RetVal.AddItem(Me(K), -1)
				K = Me.IndexOf(theElementName, K + 1)
			Loop
			''' second pass add subElements
			If SearchRecursive Then
				For K = 0 To Me.Count - 1
					RetVal.AddList(Me(K).FindSubElements(theElementName, True))
				Next
			End If
			Return RetVal
		End Function

		''' <summary>
		''' finds elements in sub level
		''' </summary>
		''' <param name="theElementName">result name</param>
		''' <param name="SearchRecursive">search recursive in levels</param>
		''' <returns>list of finds</returns>
		''' <remarks>this searches in first level items sub elements</remarks>
		Public Function FindSubElements(ByVal theElementName As String, Optional ByVal SearchRecursive As Boolean = True) As HtmlSuperElementList
			Dim RetVal As New HtmlSuperElementList
			Dim K As Integer
			For K = 0 To Me.Count - 1
				RetVal.AddList(Me(K).FindSubElements(theElementName, SearchRecursive))
			Next
			Return RetVal
		End Function

		''' <summary>
		''' removes empty elements
		''' </summary>
		Public Sub RemoveEmptyElements()
			Dim ElementCount As Integer = Me.Count
			Dim I As Integer
			Dim Element As HtmlSuperElement
			For I = 1 To ElementCount
				Element = Me(ElementCount - I)
				If Assigned(Element.SubElements) Then
					Element.SubElements.RemoveEmptyElements()
					If Element.SubElements.Count = 0 Then Me.RemoveItem(ElementCount - I)
				End If
			Next
		End Sub

		''' <summary>
		''' removes unwanted elements
		''' </summary>
		''' <param name="theElementName">new element's name</param>
		Public Sub RemoveElements(ByVal theElementName As String, Optional ByVal SearchRecursive As Boolean = True, Optional ByVal PreserveSubElements As Boolean = True)
			Dim ElementCount As Integer = Me.Count
			Dim I As Integer
			Dim Element As HtmlSuperElement
			Dim SubIndex As Integer
			For I = 1 To ElementCount
				Element = Me(ElementCount - I)
				If Element.Name = theElementName.ToLower Then
					Me.RemoveItem(ElementCount - I)
					If Assigned(Element.SubElements) Then
						If PreserveSubElements Then
							' promoted elements land behind this loop's position, so they are cleared first
							If SearchRecursive Then Element.SubElements.RemoveElements(theElementName, True, True)
							For SubIndex = 0 To Element.SubElements.Count - 1
								Me.AddItem(Element.SubElements(SubIndex), ElementCount - I + SubIndex)
							Next
						End If
					End If
				ElseIf Assigned(Element.SubElements) Then
					If SearchRecursive Then
						Element.SubElements.RemoveElements(theElementName, True, PreserveSubElements)
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' replaces an unwanted element with a new element
		''' </summary>
		''' <param name="oldElementName">old element's name to search</param>
		''' <param name="newElementName">new element's name</param>
		Public Sub ReplaceElements(ByVal oldElementName As String, ByVal newElementName As String, Optional ByVal SearchRecursive As Boolean = True)
			Dim ElementCount As Integer = Me.Count
			Dim I As Integer
			Dim Element As HtmlSuperElement
			'' do the part for my cells
			For I = 0 To ElementCount - 1
				Element = Me(I)
				If Element.Name = oldElementName.ToLower Then
					Element.Name = newElementName.ToLower
				End If
				If Assigned(Element.SubElements) Then
					If SearchRecursive Then
						Element.SubElements.ReplaceElements(oldElementName, newElementName, True)
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' parses the list from a html stream
		''' </summary>
		''' <param name="htmlStream">html stream to parse as information blocks</param>
		Public Sub ParseStream(ByVal htmlStream As String)
			' init list
			Me.Clear()
			' init starting values
			Dim Pos As Integer = 0
			Dim Element As HtmlSuperElement
			Dim RestStream As String
			Do While Pos < htmlStream.Length
				RestStream = htmlStream.Substring(Pos, htmlStream.Length - Pos)
				Element = HtmlSuperElement.Create(RestStream)
				Pos += Element.SourceStream.Length
				If Element.HasDataToStore Then Me.AddItem(Element, -1)
			Loop
		End Sub

	End Class

End Namespace
