' Keeps object lists in two forms. BaseList is an ArrayList that can insert at a given position
' and can return an array typed after its first item. The named lists pair a name with an object
' or a string, and look entries up by position or by name. Reading by name falls back to a
' caller-given default when the lookup gives Nothing. Writing by name updates the found entry or
' appends a new one, so WriteObject and WriteString never add a second entry for a name they can
' find.
Namespace Utils

#Region "Base List"
	Friend Class BaseList
		Inherits ArrayList

#Region "Overridable List functionality"
		''' <summary>
		''' Inserts rather than appends, so items from index onward move up by one. The index must
		''' lie from 0 to Count, and the returned value is that index, not a new count.
		''' </summary>
		Public Overridable Overloads Function Add(ByVal value As Object, ByVal index As Integer) As Integer
			MyBase.Insert(index, value)
			Add = index
		End Function

		''' <summary>
		''' A Nothing array is ignored; otherwise items are appended one by one in array order
		''' through Add.
		''' </summary>
		Public Overridable Sub AddArray(ByVal theItems() As Object)
			If Assigned(theItems) Then
				For i As Integer = 0 To theItems.Length - 1
					Add(theItems(i))
				Next
			End If
		End Sub
#End Region

#Region "ArrayList functions"
		''' <summary>
		''' The result's element type comes from the first item, so every item must be assignable to
		''' it. A list starting with a String yields a String array seen as Object(), and an empty
		''' list yields an empty Object array.
		''' </summary>
		Public Overrides Function ToArray() As Object()
			If Count > 0 Then
				' CreateInstance auf Typo[0]
				ToArray = DirectCast(Array.CreateInstance(Me(0).GetType(), Count), Object())
				For i As Integer = 0 To Count - 1
					ToArray.SetValue(Me(i), i)
				Next
			Else
				ToArray = New Object() {}
			End If
		End Function
#End Region

	End Class
#End Region

#Region "Benamte Liste und Listenelement"
	Friend Class NamedItem
		Inherits ObjListItemBase

#Region "Private Variablen"
		Private FObject As Object

#End Region

#Region "Konstruktoren"
		Public Sub New(Optional ByVal name As String = "", Optional ByVal [object] As Object = Nothing)
			Me.Name = name
			Me.Object = [object]
		End Sub
#End Region

#Region "Getter und Setter"
		Public Property [Object]() As Object
			Get
				Return (FObject)
			End Get
			Set(ByVal value As Object)
				FObject = value
			End Set
		End Property
#End Region

	End Class

	Friend Class NamedItemList
		Inherits ObjBaseList(Of NamedItem)

#Region "Konstruktoren"
		Public Sub New()
			MyBase.New(True, False, False)
		End Sub
#End Region

#Region "Indexers"
		Default Public Overloads Property Item(ByVal index As Integer) As NamedItem
			Get
				Return (MyBase.Item(index))
			End Get
			Set(ByVal value As NamedItem)
				MyBase.Item(index) = value
			End Set
		End Property

		Default Public Overloads Property Item(ByVal name As String) As NamedItem
			Get
				Item = MyBase.Item(name)
			End Get
			Set(ByVal value As NamedItem)
				MyBase.Item(name) = value
			End Set
		End Property
#End Region

#Region "Stringhandling"
		Public Sub AddItem(ByVal name As String, ByVal value As Object)
			Dim newItem As NamedItem

			newItem = New NamedItem()
			newItem.Name = name
			newItem.Object = value

			MyBase.AddItem(newItem, -1)
		End Sub

		''' <summary>
		''' Returns defaultObject only when the name lookup gives Nothing; a stored Nothing is
		''' returned as is.
		''' </summary>
		Public Function ReadObject(ByVal name As String, Optional ByVal defaultObject As Object = Nothing) As Object
			Dim theItem As NamedItem

			' Init
			ReadObject = defaultObject

			' Read
			theItem = MyBase.Item(name)
			If Assigned(theItem) Then
				ReadObject = theItem.Object
			End If
		End Function

		''' <summary>
		''' Writing "a" twice leaves one entry holding the second value, because only the first
		''' write reaches AddItem.
		''' </summary>
		Public Sub WriteObject(ByVal name As String, ByVal value As Object)
			Dim theItem As NamedItem

			' Write
			theItem = MyBase.Item(name)
			If Assigned(theItem) Then
				theItem.Object = value
			Else
				AddItem(name, value)
			End If
		End Sub
#End Region

	End Class
#End Region

#Region "Benamte String-Liste und Listenelement"
	Friend Class NamedString
		Inherits ObjListItemBase

#Region "Private Variablen"
		Private FString As String
#End Region

#Region "Konstruktoren"
		Public Sub New()

		End Sub
#End Region

#Region "Getter und Setter"
		Public Property [String]() As String
			Get
				Return (FString)
			End Get
			Set(ByVal value As String)
				FString = value
			End Set
		End Property
#End Region

	End Class

	''' <summary>
	''' Its base is the untyped ObjBaseList, so each lookup is cast to NamedString with DirectCast,
	''' which throws if an entry of another type was stored there.
	''' </summary>
	Friend Class NamedStringList
		Inherits ObjBaseList
		' Benenne eine Liste anhand von Strings und verwalte die Objekte somit einer Liste von Strings zugehörig.

#Region "Konstruktoren"
		Public Sub New()
			MyBase.New(False, False, False)
		End Sub
#End Region

#Region "Indexers"
		Default Public Overloads Property Item(ByVal index As Integer) As NamedString
			Get
				Item = DirectCast(MyBase.Item(index), NamedString)
			End Get
			Set(ByVal value As NamedString)
				MyBase.Item(index) = value
			End Set
		End Property

		Default Public Overloads Property Item(ByVal name As String) As NamedString
			Get
				Item = DirectCast(MyBase.Item(name), NamedString)
			End Get
			Set(ByVal value As NamedString)
				MyBase.Item(name) = value
			End Set
		End Property
#End Region

#Region "Stringhandling"
		Public Sub AddItem(ByVal name As String, ByVal value As String)
			Dim newItem As NamedString

			newItem = New NamedString()
			newItem.Name = name
			newItem.String = value

			MyBase.AddItem(newItem, -1)
		End Sub

		''' <summary>
		''' A missing name gives defaultString, which is "" unless passed. An entry whose String was
		''' never set reads as Nothing, not as the default.
		''' </summary>
		Public Function ReadString(ByVal name As String, Optional ByVal defaultString As String = "") As String
			Dim theItem As NamedString

			' Init
			ReadString = defaultString

			' Read
			theItem = DirectCast(MyBase.Item(name), NamedString)
			If Assigned(theItem) Then
				ReadString = theItem.String
			End If
		End Function

		''' <summary>
		''' Updates the found entry in place, else appends one, the same way WriteObject does.
		''' </summary>
		Public Sub WriteString(ByVal name As String, ByVal value As String)
			Dim theItem As NamedString

			' Write
			theItem = DirectCast(MyBase.Item(name), NamedString)
			If Assigned(theItem) Then
				theItem.String = value
			Else
				AddItem(name, value)
			End If
		End Sub
#End Region

	End Class
#End Region

End Namespace
