Option Explicit On 

Namespace Utils
    ''' <summary>Diese Klasse stellt eine synchronisierbare Liste von Objekten dar, diese Objekte 
    ''' entsprechen dem Interface IObjListItem</summary>
    ''' <remarks>IObjListItem ist das Interface für die Objekte die in der Liste gespeichert werden sollen.
    ''' Dieses Interface gewährleistet, dass jedes Element in der Liste ein Name (property Name) hat.
    ''' Die Liste kann dazu verwendet werden das Gleichschaltungsverfahren (Synchronisierung) der
    ''' Konfiguration anzuwenden. Das heißt, wenn Objekte zur Liste hinzukommen, verschwinden oder
    ''' sich ändern wird dies über das Ereignis HasChanged
    ''' bekanntgegeben. Dieser Vorgang kann beliebig kaskadiert werden.
    ''' Das Synchronisierungsverfahren kann in mehreren Modulen angewendet werden. Siehe auch
    ''' IObjListItem ("Interface, das für die Synchronisierung verwendet wird)</remarks>
    <Serializable()> Friend Class ObjBaseList : Inherits BaseList
#Region " +++++++++ Accociations ++++++++++++++++++++++++++++ "
        ''' <summary>
        ''' Maps each item's name key to its list position: the name lowercased unless
        ''' FCaseSensitive. When Nothing, there is no index and name lookups scan the list.
        ''' </summary>
        Private FNameHashes As Hashtable  ' stellt die Hashtable dar in der die Index-Positionen für jeden Name abgelegt sind
        Private FCaseSensitive, FMonitorChanges As Boolean  ' stellt die Groß-Kleinschreibung für die Vergleiche dar
        Private FChangeCount As Integer = 0

#End Region

#Region " +++++++++ Constructor ++++++++++++++++++++++++++++ "
        ''' <summary>
        ''' The name index exists only when useUniqueNamesHash is True. Without it, Add and Insert
        ''' accept items whose names are already in the list.
        ''' </summary>
        Public Sub New(Optional ByVal useUniqueNamesHash As Boolean = False, Optional ByVal isCaseSensitive As Boolean = False, Optional ByVal monitorChanges As Boolean = False)
            MyBase.New()
            If useUniqueNamesHash Then FNameHashes = New Hashtable
            FCaseSensitive = isCaseSensitive
            FMonitorChanges = monitorChanges
        End Sub
#End Region

#Region " +++++++++ Properties: Interface ++++++++++++++++++++++++++++ "
        ''' <summary>Stellt dar ob für die Positionen der Elemente Indizes geführt werden oder per
        ''' IndexOf die Liste durchsucht werden muss um die Position zu ermitteln</summary>
        ''' <value>Boolean</value>
        ''' <remarks>Idizes führen zu einer erhöhten Performance bei der Suche, kosten aber Speicherplatz</remarks>
        Public Property NamesUnique() As Boolean
            Get
                Return Assigned(FNameHashes)
            End Get
            Set(ByVal Value As Boolean)
                ' Building the index from the current items fails when two names collide, after
                ' lowercasing if the list is case-insensitive. In that case NamesUnique reads
                ' False again.
                If Value Then
                    RebuildHash()
                Else
                    FNameHashes = Nothing
                End If
            End Set
        End Property

#End Region

#Region " +++++++++ Properties: Overrides ++++++++++++++++++++++++++++ "
        Default Overloads Property Item(ByVal index As Integer) As IObjListItem
            Get
                Return CType(MyBase.Item(index), IObjListItem)
            End Get
            Set(ByVal newItem As IObjListItem)
                MyBase.Item(index) = newItem
                If Assigned(FNameHashes) Then RebuildHash()
                RaiseHasChanged()
            End Set
        End Property

        ''' <summary>
        ''' The getter returns Nothing when no item has the name. The setter replaces the first item
        ''' with that name, or appends theItem if there is none.
        ''' </summary>
        Default Overloads Property Item(ByVal itemName As String) As IObjListItem
            Get
                Return Me.GetItemByName(itemName)
            End Get
            Set(ByVal theItem As IObjListItem)
                Me.SetItemByName(itemName, theItem)
                RaiseHasChanged()
            End Set
        End Property

        ''' <summary>Wenn diese Einstellung gesetzt wird, wird immer das Ereignis "HasChanged"
        ''' ausgelöst, wenn Elemente ihre Änderungsdaten setzen, oder wenn Elementen hinzugefügt
        ''' oder entfernt werden.</summary>
        Public Property MonitorChanges() As Boolean
            Get
                Return FMonitorChanges
            End Get
            Set(ByVal Value As Boolean)
                FMonitorChanges = Value
            End Set
        End Property

        ''' <summary>Gibt die Anzahl der Änderungen an</summary>
        Public Property ChangeCount() As Integer
            Get
                Return FChangeCount
            End Get
            Set(ByVal Value As Integer)
                FChangeCount = Value
            End Set
        End Property

        ''' <summary>Fügt eine Element in die Liste ein</summary>
        ''' <param name="value">Das Element das eingefügt werden soll</param>
        ''' <returns>Ordinale Position in der Liste</returns>
        ''' <remarks>Diese Methode fügt das Element nicht ein, wenn bereits ein Element mit dem gleichen
        ''' Namen in der Liste vorhanden ist.
        ''' Wenn in der Eigenschaft NamesUnique "true" gesetzt ist werden die Elemente ebenfalls
        ''' nicht eingefügt.</remarks>
        Overrides Overloads Function Add(ByVal value As Object) As Integer
            ' Stays -1 when a name already in the index rejects the item. In that case nothing is
            ' added and no HasChanged is raised.
            Dim lngPos As Integer = -1
            If TypeOf value Is IObjListItem Then
                Dim newItem As IObjListItem = CType(value, IObjListItem)
                Dim testKey As String
                ' The key must be built the same way as in IndexOf, RebuildHash and RemoveItem, or
                ' lookups miss. Lowercasing runs even without an index, so an item whose Name is
                ' Nothing fails here in a case-insensitive list.
                If FCaseSensitive Then
                    testKey = newItem.Name
                Else
                    testKey = newItem.Name.ToLower
                End If
                If Assigned(FNameHashes) Then
                    If FNameHashes.Contains(testKey) Then Return lngPos
                End If

                lngPos = MyBase.Add(newItem)
                If Assigned(FNameHashes) Then
                    ' Stores the position that MyBase.Add returned, so IndexOf can answer without
                    ' scanning.
                    FNameHashes.Add(testKey, lngPos)
                End If
                RaiseHasChanged()
            Else
                Throw New ArgumentException(Me.GetType.Name & ".Add(value) must be provide a 'IObjListItem' for 'value'-property")
            End If
            Return lngPos
        End Function

        ''' <summary>Fügt eine Element in die Liste ein</summary>
        ''' <param name="index">Position in der Liste, wo das Element eingefügt werden soll</param>
        ''' <param name="value">Das Element das eingefügt werden soll</param>
        ''' <returns>Ordinale Position in der Liste</returns>
        ''' <remarks>Diese Methode fügt das Element nicht ein, wenn bereits ein Element mit dem gleichen
        ''' Namen in der Liste vorhanden ist.
        ''' Wenn in der Eigenschaft NamesUnique "true" gesetzt ist werden die Elemente ebenfalls
        ''' nicht eingefügt.</remarks>
        Overrides Overloads Function Add(ByVal value As Object, ByVal index As Integer) As Integer
            ' Returns index even when Insert skipped the item because its name was already
            ' present.
            Insert(index, value)
            Return index
        End Function

        Overrides Overloads Sub Insert(ByVal index As Integer, ByVal value As Object)
            If TypeOf value Is IObjListItem Then
                Dim newItem As IObjListItem = CType(value, IObjListItem)
                Dim testKey As String
                If FCaseSensitive Then
                    testKey = newItem.Name
                Else
                    testKey = newItem.Name.ToLower
                End If
                If Assigned(FNameHashes) Then
                    If FNameHashes.Contains(testKey) Then Exit Sub
                End If
                ' With an index, a duplicate name leaves the sub silently, with no exception and
                ' no event.
                MyBase.Insert(index, newItem)
                If Assigned(FNameHashes) Then
                    FNameHashes.Add(testKey, index)
                    ' Every item after the insert point moved one slot right, so its stored
                    ' position is rewritten. Example: inserting at 1 into a,b,c stores b as 2 and
                    ' c as 3.
                    If FCaseSensitive Then
                        For i As Integer = index + 1 To Count - 1
                            FNameHashes(Me(i).Name) = i
                        Next
                    Else
                        For i As Integer = index + 1 To Count - 1
                            FNameHashes(Me(i).Name.ToLower) = i
                        Next
                    End If
                End If
                RaiseHasChanged()
            Else
                Throw New ArgumentException(Me.GetType.Name & ".Insert(index, value) must be provide a 'IObjListItem' for 'value'-property")
            End If

        End Sub

#End Region

#Region " +++++++++ Public Methods ++++++++++++++++++++++++++++ "
        ''' <summary>Für Add und Insert</summary>
        Public Overridable Function AddItem(ByVal newItem As IObjListItem, Optional ByVal index As Integer = -1) As IObjListItem
            ' An index below -1 adds nothing, yet newItem is still returned. The same is true when
            ' a duplicate name is rejected.
            If index >= -1 Then
                If index = -1 OrElse index >= Count Then
                    Add(newItem)
                Else
                    Insert(index, newItem)
                End If
            End If
            Return newItem
        End Function

        ''' <summary>Traverses listToAdd and adds each item</summary>
        ''' <param name="listToAdd">ObjBaseList of ObjListItems</param>
        Public Sub AddList(ByVal listToAdd As ArrayList)
            ' Each item goes through AddItem, so duplicate names are filtered by the index and
            ' HasChanged fires once per added item. A list element that is not an IObjListItem
            ' makes the cast throw.
            For i As Integer = 0 To listToAdd.Count - 1
                AddItem(CType(listToAdd.Item(i), IObjListItem), -1)  ' immer am Ende einfügen
            Next
        End Sub

        ''' <summary>
        ''' Raises HasChanged once, after the base call returns.
        ''' </summary>
        Overrides Sub AddRange(ByVal c As ICollection)
            MyBase.AddRange(c)
            RaiseHasChanged()
        End Sub

        Overrides Sub AddArray(ByVal theItems() As Object)
            MyBase.AddArray(theItems)
            RaiseHasChanged()
        End Sub

        Overrides Sub InsertRange(ByVal index As Integer, ByVal c As ICollection)
            MyBase.InsertRange(index, c)
            RaiseHasChanged()
        End Sub

        ''' <summary>Delete all but the first object with a given name</summary>
        Sub RemoveDublicates()
            ' Keys are the names exactly as stored, so duplicates are found case-sensitively
            ' whatever FCaseSensitive says. A Nothing name makes the Hashtable throw.
            Dim foundNames As New Hashtable(Count)
            Dim idx As Integer = 0
            ' Count is re-read on every pass because removals shrink the list. After a removal idx
            ' is not advanced, since the next item has moved into idx.
            While idx < Count
                If foundNames.Contains(Me.Item(idx).Name) Then
                    ' theList already has one object with this name
                    Me.RemoveItem(idx)
                    ' keep index pointing at next item
                Else
                    foundNames.Add(Me.Item(idx).Name, idx)
                    idx = idx + 1 ' go to next item in ArrayList
                End If
                ' Runs on every pass, so one call raises HasChanged once per examined item, plus
                ' once more from each RemoveItem.
                RaiseHasChanged()
            End While
        End Sub

        ''' <summary>Löscht das Element an der Position "index" aus der Liste</summary>
        ''' <param name="index">Die Position des Objektes in der Liste</param>
        Public Sub RemoveItem(ByVal index As Integer)
            ' An out-of-range index does nothing. This lets RemoveItem(itemName) pass -1 for a
            ' name that is not present.
            If index >= 0 AndAlso index < Count Then
                If Assigned(FNameHashes) Then
                    If FCaseSensitive Then
                        FNameHashes.Remove(Me.Item(index).Name)
                    Else
                        FNameHashes.Remove(Me.Item(index).Name.ToLower)
                    End If
                    ' The loop reads the positions as they are before MyBase.RemoveAt, so each
                    ' later item's stored position is lowered by one. Example: removing index 1
                    ' from a,b,c stores c as 1.
                    If FCaseSensitive Then
                        For i As Integer = index + 1 To Count - 1
                            FNameHashes(Me(i).Name) = i - 1
                        Next
                    Else
                        For i As Integer = index + 1 To Count - 1
                            FNameHashes(Me(i).Name.ToLower) = i - 1
                        Next
                    End If
                End If
                MyBase.RemoveAt(index)
                RaiseHasChanged()
            End If
        End Sub

        ''' <summary>Löscht den Eintrag mit dem Name "itemName"</summary>
        Public Sub RemoveItem(ByVal itemName As String)
            RemoveItem(IndexOf(itemName, 0))
        End Sub

        ''' <summary>Löscht alle Elemente aus der Liste</summary>
        Public Sub RemoveList(ByVal listToRemove As ObjBaseList)
            Dim AtLeastOneTimeFound As Boolean = False
            For i As Integer = 0 To listToRemove.Count - 1
                ' Matches by object, not by name, and removes only the first occurrence of each
                ' object. MyBase.Remove goes through RemoveAt, which keeps the name index and
                ' raises HasChanged for each removed item.
                If MyBase.Contains(listToRemove.Item(i)) Then
                    MyBase.Remove(listToRemove.Item(i))
                    AtLeastOneTimeFound = True
                End If
            Next
            If AtLeastOneTimeFound Then RaiseHasChanged()
        End Sub

        Overrides Sub Remove(ByVal obj As Object)
            MyBase.Remove(obj)
            RaiseHasChanged()
        End Sub

        Overrides Sub RemoveAt(ByVal index As Integer)
            MyBase.RemoveAt(index)
            If Assigned(FNameHashes) Then RebuildHash()
            RaiseHasChanged()
        End Sub

        Overrides Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
            MyBase.RemoveRange(index, count)
            If Assigned(FNameHashes) Then RebuildHash()
            RaiseHasChanged()
        End Sub

        Overrides Sub Clear()
            ' The index is emptied together with the items, so later Adds are not rejected by
            ' names that are gone.
            If Assigned(FNameHashes) Then
                FNameHashes.Clear()
            End If
            MyBase.Clear()
            RaiseHasChanged()
        End Sub

        ''' <summary>Verschiebt das Element mit dem Index "index" um "steps" Positionen nach unten</summary>
        ''' <param name="index">Der Index des Objektes</param>
        ''' <param name="steps">Schritte um die das Objekt verrückt werden soll</param>
        Public Sub MoveDown(ByVal index As Integer, Optional ByVal steps As Integer = 1)
            ' Swaps the two items; items between them keep their places. Example: index 0, steps 2
            ' turns a,b,c into c,b,a. Nothing happens if steps is not positive or the target is
            ' past the end.
            If steps > 0 AndAlso index + steps < Count Then
                Dim lastObj As Object = MyBase.Item(index)
                MyBase.Item(index) = MyBase.Item(index + steps)
                MyBase.Item(index + steps) = lastObj
                If Assigned(FNameHashes) Then RebuildHash()
                RaiseHasChanged()
            End If
        End Sub

        Public Sub MoveUp(ByVal index As Integer, Optional ByVal steps As Integer = 1)
            ' index > steps - 1 means index - steps >= 0, so the target stays inside the list.
            ' Like MoveDown this swaps rather than shifts.
            If index > steps - 1 AndAlso steps > 0 Then
                Dim lastObj As Object = MyBase.Item(index)
                MyBase.Item(index) = MyBase.Item(index - steps)
                MyBase.Item(index - steps) = lastObj
                If Assigned(FNameHashes) Then RebuildHash()
                RaiseHasChanged()
            End If
        End Sub

        ''' <summary>Sucht die Position des Objektes mit dem Namen "itemName"</summary>
        ''' <param name="itemName">Name des zu suchenden Objektes</param>
        ''' <param name="startIndex">Startposition der Suche</param>
        ''' <returns>Position des Objektes, -1 wenn das Objekt nicht gefunden wurde</returns>
        Public Function IndexOf(ByVal itemName As String, Optional ByVal startIndex As Integer = 0) As Integer
            Dim lngPos As Integer = -1
            If Not FCaseSensitive Then itemName = itemName.ToLower
            ' With an index, startIndex is ignored and the stored position is returned wherever it
            ' lies.
            If Assigned(FNameHashes) Then
                If FNameHashes.Contains(itemName) Then
                    lngPos = CInt(FNameHashes(itemName))
                End If
            ElseIf startIndex > -1 AndAlso startIndex < Count Then
                For i As Integer = startIndex To Count - 1
                    Dim testItemName As String
                    If FCaseSensitive Then
                        testItemName = Me(i).Name
                    Else
                        testItemName = Me(i).Name.ToLower
                    End If
                    If testItemName = itemName Then
                        lngPos = i
                        Exit For
                    End If
                Next
            End If
            Return lngPos
        End Function

        ''' <summary>Untersucht ob der Name "itemName" im Schlüssel der Liste vorhanden ist</summary>
        ''' <param name="itemName">Name der zu suchenden Objektes</param>
        ''' <returns>True wenn der Name in der Liste vorhanden ist</returns>
        Public Overloads Function Contains(ByVal itemName As String) As Boolean
            Return IndexOf(itemName, 0) > -1
        End Function

        ''' <summary>Untersucht ob das Objekt "obj" in der Liste vorhanden ist</summary>
        ''' <param name="obj">Das zu suchende Objekt</param>
        ''' <returns>True wenn das Objekt vorhanden ist</returns>
        Overloads Function Contains(ByVal obj As Object) As Boolean
            ' Compares objects, not names; use the String overload to test by name.
            Return MyBase.Contains(obj)
        End Function

        ''' <summary>Returns value's index in this Collections.IList, if present.</summary>
        ''' <param name="index">Der Startindex des Suchbereiches.</param>
        ''' <param name="count">Die Elementanzahl des Suchbereiches.</param>
        ''' <param name="value">Das Element, welches gesucht werden soll</param>
        ''' <param name="comparer">Der zu verwendende Vergleichsoperator.</param>
        ''' <returns>Der Listenindex, an dem das Element vorhanden ist.</returns>
        Overridable Overloads Function BinarySearch(ByVal index As Integer, ByVal count As Integer, ByVal value As IObjListItem, ByVal comparer As IComparer) As Integer
            ' The range must already be sorted by the same comparer.
            Return MyBase.BinarySearch(index, count, value, comparer)
        End Function

        ''' <summary>Returns item's index in this Collections.IList, if present.</summary>
        ''' <param name="value">Das Element, welches gesucht werden soll</param>
        ''' <param name="comparer">Der zu verwendende Vergleichsoperator.</param>
        ''' <returns>Der Listenindex, an dem das Element vorhanden ist.</returns>
        Overridable Overloads Function BinarySearch(ByVal value As IObjListItem, _
              ByVal comparer As IComparer) As Integer
            Return MyBase.BinarySearch(value, comparer)
        End Function

#Region "Cloning Methods"
        ''' <summary>
        ''' Appends the same item instances to targetList without clearing it first. targetList's
        ''' own duplicate rules apply, and the result is always Nothing.
        ''' </summary>
        Public Function CopyTo(ByVal targetList As ObjBaseList) As Object
            For i As Integer = 0 To Count - 1
                targetList.AddItem(Me(i), -1)
            Next
            Return Nothing
        End Function
        Public Overrides Function Clone() As Object
            ' Shallow copy: the clone shares the item instances. Because items are re-added
            ' through AddItem, the clone builds its own name index.
            Dim aClone As ObjBaseList = CreateEmptyClone("Clone()")
            For i As Integer = 0 To Count - 1
                aClone.AddItem(Me(i), -1)
            Next
            Return aClone
        End Function

        Public Function CloneWithObjects() As ObjBaseList
            Dim aClone As ObjBaseList = CreateEmptyClone("Clone()")
            For i As Integer = 0 To Count - 1
                ' Only ICloneable items are copied; all others stay shared with this list. The
                ' copy's Clone result must still be an IObjListItem, or the cast throws.
                If TypeOf Me(i) Is ICloneable Then
                    aClone.AddItem(CType(CType(Me(i), ICloneable).Clone, IObjListItem), -1)
                Else
                    aClone.AddItem(Me(i), -1)
                End If
            Next
            Return aClone
        End Function
#End Region

        Public Function Intersect(ByVal withList As ObjBaseList) As ObjBaseList
            ' Unlike CreateEmptyClone, this copies no settings. The result gets only what a
            ' constructor called without arguments sets up.
            Dim aClone As ObjBaseList = CType(Activator.CreateInstance(Me.GetType, DefaultConstructorBinding, Nothing, Nothing, Nothing), ObjBaseList)
            ' Loops over the smaller list and looks names up in the other one, using that list's
            ' case rule. Result items and their order come from the looped list, which is withList
            ' when the counts are equal.
            If withList.Count > Count Then
                For i As Integer = 0 To Count - 1
                    If withList.Contains(Me.Item(i).Name) Then
                        aClone.AddItem(Me(i), -1)
                    End If
                Next
            Else
                For i As Integer = 0 To withList.Count - 1
                    If Me.Contains(withList(i).Name) Then
                        aClone.AddItem(withList(i), -1)
                    End If
                Next
            End If
            Return aClone
        End Function

        Public Function GetRange(ByVal startIndex As Integer, ByVal maxCount As Integer) As ObjBaseList
            Dim result As ObjBaseList = CreateEmptyClone("GetRange()")
            If startIndex < Count Then
                Dim stopIdx As Integer
                ' Clips the range at the end of the list. Example: Count 5, startIndex 3, maxCount
                ' 10 gives items 3 and 4. A maxCount of 0, or a startIndex at or past Count, gives
                ' an empty list.
                If startIndex + maxCount > Count Then
                    stopIdx = Count - 1
                Else
                    stopIdx = startIndex + maxCount - 1
                End If
                For i As Integer = startIndex To stopIdx
                    result.AddItem(Me(i), -1)
                Next
            End If
            Return result
        End Function

        ''' <summary>Vergleicht ob die Liste gleich der anderen Liste ist</summary>
        ''' <returns>True wenn die Liste gleich der anderen Liste ist</returns>
        Public Function EqualsList(ByVal compareWithList As ObjBaseList) As Boolean
            Dim result As Boolean = True
            ' Order is ignored; only equal counts and the presence of each name here in
            ' compareWithList are checked. So a,a against a,b gives True.
            If Count = compareWithList.Count Then
                For i As Integer = 0 To Count - 1
                    If Not compareWithList.Contains(Me.Item(i).Name) Then
                        result = False
                        Exit For
                    End If
                Next
            Else
                result = False
            End If
            Return result
        End Function
        Public Function GetFilteredList(ByVal filterByType As Type) As ObjBaseList
            Dim result As ObjBaseList = CreateEmptyClone("GetFilteredList()")
            For i As Integer = 0 To Count - 1
                ' A Nothing type gives an empty list. Items of derived types pass the filter.
                If filterByType IsNot Nothing AndAlso filterByType.IsInstanceOfType(Me(i)) Then
                    result.AddItem(Me(i), -1)
                End If
            Next
            Return result
        End Function
#End Region

#Region " +++++++++ protected Methods ++++++++++++++++++++++++++++ "
        Protected Overridable Function GetItemByName(ByVal itemName As String) As IObjListItem
            Dim itemPos As Integer = IndexOf(itemName, 0)
            If itemPos > -1 Then
                Return Me(itemPos)
            End If
            Return Nothing
        End Function

        Protected Overridable Sub SetItemByName(ByVal itemName As String, ByVal theObj As IObjListItem)
            Dim itemPos As Integer = IndexOf(itemName, 0)
            If itemPos > -1 Then
                Me(itemPos) = theObj
            Else
                AddItem(theObj, -1)
            End If
        End Sub

        ''' <summary>
        ''' Any exception, including a duplicate key or a Nothing name, drops the index altogether
        ''' rather than leaving it half built.
        ''' </summary>
        Protected Sub RebuildHash()
            FNameHashes = New Hashtable
            Try
                For i As Integer = 0 To Count - 1
                    If FCaseSensitive Then
                        FNameHashes.Add(Me.Item(i).Name, i)
                    Else
                        FNameHashes.Add(Me.Item(i).Name.ToLower, i)
                    End If
                Next
            Catch ex As Exception
                FNameHashes = Nothing
            End Try
        End Sub

        Private Const DefaultConstructorBinding As System.Reflection.BindingFlags = System.Reflection.BindingFlags.CreateInstance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.OptionalParamBinding

        ''' <summary>
        ''' Returns an empty list of the same runtime type with this list's case and monitoring
        ''' settings. It gets an empty index only when this list has one.
        ''' </summary>
        Protected Function CreateEmptyClone(ByVal callingOperationName As String) As ObjBaseList
            Dim aClone As ObjBaseList
            Try
                ' Needs a public constructor on the concrete type that can be called without
                ' arguments, one whose parameters are all Optional included. Any failure here is
                ' reported as EntryPointNotFoundException.
                aClone = CType(Activator.CreateInstance(Me.GetType, DefaultConstructorBinding, Nothing, Nothing, Nothing), ObjBaseList)
                aClone.FCaseSensitive = FCaseSensitive
                aClone.FMonitorChanges = FMonitorChanges
                If Assigned(FNameHashes) Then
                    aClone.FNameHashes = New Hashtable
                End If
            Catch ex As Exception
                Throw New EntryPointNotFoundException("The List-Class '" & Me.GetType.FullName & "' has no Default-Constructor. Operation '" & callingOperationName & "' not possible!")
            End Try
            Return aClone
        End Function

        Protected Sub RaiseHasChanged()
            ' With monitoring off, nothing is raised and ChangeCount does not grow.
            If FMonitorChanges Then
                Inc(FChangeCount, 1)
                RaiseEvent HasChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Event HasChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

    End Class

    ''' <summary>
    ''' Typed facade over ObjBaseList. The Shadows and Overloads members only cast; a call through
    ''' an ObjBaseList reference reaches the untyped members.
    ''' </summary>
    <Serializable()> Friend Class ObjBaseList(Of itemType As IObjListItem) : Inherits ObjBaseList

        Public Sub New(Optional ByVal useUniqueNamesHash As Boolean = False, Optional ByVal isCaseSensitive As Boolean = False, Optional ByVal monitorChanges As Boolean = False)
            MyBase.New(useUniqueNamesHash, isCaseSensitive, monitorChanges)
        End Sub

#Region " +++++++++ Properties: Overrides ++++++++++++++++++++++++++++ "
        ''' <summary>
        ''' The cast throws if an item of another type was stored through the untyped base members.
        ''' </summary>
        Default Shadows Property Item(ByVal index As Integer) As itemType
            Get
                Return CType(MyBase.Item(index), itemType)
            End Get
            Set(ByVal Value As itemType)
                MyBase.Item(index) = Value
            End Set
        End Property

        Default Shadows Property Item(ByVal itemName As String) As itemType
            Get
                Return CType(MyBase.Item(itemName), itemType)
            End Get
            Set(ByVal Value As itemType)
                MyBase.Item(itemName) = Value
            End Set
        End Property

        Overloads Function Add(ByVal value As itemType) As Integer
            Return MyBase.Add(value)
        End Function

        Overloads Function Add(ByVal value As itemType, ByVal index As Integer) As Integer
            Return MyBase.Add(value, index)
        End Function

        Overloads Sub Insert(ByVal index As Integer, ByVal value As itemType)
            MyBase.Insert(index, value)
        End Sub

#End Region

#Region " +++++++++ Public Methods ++++++++++++++++++++++++++++ "
        Public Overridable Overloads Function AddItem(ByVal newItem As itemType, Optional ByVal index As Integer = -1) As itemType
            Return CType(MyBase.AddItem(newItem, index), itemType)
        End Function

        Overridable Overloads Sub RemoveList(ByVal listToRemove As ObjBaseList(Of itemType))
            MyBase.RemoveList(listToRemove)
        End Sub

        Public Overridable Overloads Function Clone() As ObjBaseList(Of itemType)
            ' The cast holds because CreateEmptyClone creates Me.GetType, so the clone has this
            ' generic type.
            Return CType(MyBase.Clone(), ObjBaseList(Of itemType))
        End Function

        Public Overridable Overloads Function CloneWithObjects() As ObjBaseList(Of itemType)
            Return CType(MyBase.CloneWithObjects, ObjBaseList(Of itemType))
        End Function

        ''' <summary>
        ''' Intersect also creates Me.GetType, so the result can be cast back to this type.
        ''' </summary>
        Public Shadows Function Intersect(ByVal withList As ObjBaseList(Of itemType)) As ObjBaseList(Of itemType)
            Return CType(MyBase.Intersect(withList), ObjBaseList(Of itemType))
        End Function

        Public Shadows Function GetRange(ByVal startIndex As Integer, ByVal maxCount As Integer) As ObjBaseList(Of itemType)
            Return CType(MyBase.GetRange(startIndex, maxCount), ObjBaseList(Of itemType))
        End Function

        Public Shadows Function GetFilteredList(ByVal filterByType As Type) As ObjBaseList(Of itemType)
            Return CType(MyBase.GetFilteredList(filterByType), ObjBaseList(Of itemType))
        End Function
#End Region


    End Class
End Namespace
