Imports Obvono.Utils.Parser

''' <summary>
''' Checks the name index, case rule, change monitoring and the copy, range and move helpers of
''' ObjBaseList and its derived lists, plus BaseList, ObjCollectionBase and the item comparer.
''' </summary>
Public Class ListTests

    Private Shared Function Named(ByVal name As String) As NamedString
        Return New NamedString() With {.Name = name, .String = name & "-value"}
    End Function

    Private Shared Function Names(ByVal list As ObjBaseList) As String
        Return String.Join(",", list.Cast(Of Interfaces.IObjListItem).Select(Function(item) item.Name))
    End Function

    <Fact>
    Public Sub G2_TheUniqueNameIndexFollowsInsertAndRemove()
        Dim list As New ObjBaseList(True)
        list.Add(Named("a"))
        list.Add(Named("b"))
        list.Add(Named("c"))
        ' With unique names on, a name matching an existing one regardless of case is refused and
        ' Add answers -1; Insert refuses "B" the same way, silently.
        Assert.Equal(-1, list.Add(Named("A")))

        list.Insert(1, Named("x"))
        list.Insert(0, Named("B"))
        Assert.Equal("a,x,b,c", Names(list))
        Assert.Equal(3, list.IndexOf("C"))

        list.RemoveItem("x")
        Assert.Equal(2, list.IndexOf("c"))
        ' MoveDown(0, 2) turns a,b,c into c,b,a, and MoveUp(1) then swaps b and c, giving b,c,a.
        list.MoveDown(0, 2)
        list.MoveUp(1)
        Assert.Equal("b,c,a", Names(list))
        Assert.Equal(2, list.IndexOf("a"))
        Assert.Equal("b-value", CType(list("B"), NamedString).String)
        Assert.Null(list("x"))

        list.Add(Named("d"))
        list.Add(Named("e"))
        list.Add(Named("f"))
        ' Each removal renumbers the index: after c goes from b,c,a,d,e,f, a sits at 1;
        ' RemoveAt(0) moves it to 0; RemoveRange(0, 1) leaves d,e,f.
        list.Remove(list("c"))
        Assert.Equal(1, list.IndexOf("a"))
        Assert.False(list.Contains("c"))
        list.RemoveAt(0)
        Assert.Equal(0, list.IndexOf("a"))
        list.RemoveRange(0, 1)
        Assert.Equal(0, list.IndexOf("d"))
        Dim removed As New ObjBaseList()
        removed.Add(list("d"))
        list.RemoveList(removed)
        Assert.Equal("e,f", Names(list))
        Assert.Equal(1, list.IndexOf("f"))

        ' Setting an item replaces e with g in the index, so a further g is refused while e can be
        ' added again, at 2.
        list(0) = Named("g")
        Assert.Equal(0, list.IndexOf("g"))
        Assert.Equal(-1, list.Add(Named("g")))
        Assert.Equal(2, list.Add(Named("e")))

        list.Clear()
        Assert.Equal(0, list.Add(Named("a")))
    End Sub

    <Fact>
    Public Sub G2_TheCaseRuleAndListsWithoutIndex()
        ' With the second argument True names are compared with case, so "a" and "A" both fit.
        Dim caseSensitive As New ObjBaseList(True, True)
        caseSensitive.Add(Named("a"))
        caseSensitive.Add(Named("A"))
        Assert.Equal(1, caseSensitive.IndexOf("A"))
        Assert.Equal(-1, caseSensitive.IndexOf("b"))

        Dim plain As New ObjBaseList()
        plain.Add(Named("a"))
        plain.Add(Named("A"))
        Assert.Equal(2, plain.Count)
        Assert.Equal(1, plain.IndexOf("a", 1))
        plain.NamesUnique = True
        Assert.False(plain.NamesUnique)
        Assert.Throws(Of ArgumentException)(Sub() plain.Add("no item"))
    End Sub

    <Fact>
    Public Sub G2_MonitoredListsCountTheirChanges()
        ' The third argument turns on change counting and the HasChanged event; the list built
        ' without it below counts nothing.
        Dim monitored As New ObjBaseList(True, False, True)
        Dim raised As Integer = 0
        AddHandler monitored.HasChanged, Sub(sender, e) raised += 1
        monitored.Add(Named("a"))
        monitored.AddItem(Named("b"), 0)
        monitored.Add(Named("a"))
        monitored("c") = Named("c")
        monitored.RemoveItem(0)
        monitored.Clear()
        Assert.Equal(6, monitored.ChangeCount)
        Assert.Equal(6, raised)

        Dim quiet As New ObjBaseList(True)
        quiet.Add(Named("a"))
        Assert.Equal(0, quiet.ChangeCount)
    End Sub

    <Fact>
    Public Sub G2_CloneIntersectRangeFilterMoveAndDuplicates()
        Dim list As New NamedStringList()
        For Each name As String In {"a", "b", "c"}
            list.AddItem(name, name & "-value")
        Next

        Dim copy As ObjBaseList = CType(list.Clone(), ObjBaseList)
        copy.Add(Named("d"))
        Assert.Equal("a,b,c", Names(list))
        Assert.IsType(Of NamedStringList)(copy)
        ' Clone copies the list but not the items: the copy has its own order and the same type,
        ' yet holds the same objects.
        Assert.Same(list(0), copy(0))
        ' The argument holds new objects, so the match is not by reference, and the result follows
        ' the argument's order, c,b.
        Assert.Equal("c,b", Names(copy.Intersect(New NamedStringList() From {Named("c"), Named("b")})))
        ' The count is cut at the end of the list, and a start equal to Count gives an empty
        ' range.
        Assert.Equal("b,c", Names(list.GetRange(1, 10)))
        Assert.Equal("", Names(list.GetRange(3, 1)))
        Assert.True(list.EqualsList(CType(list.Clone(), ObjBaseList)))

        list.Add(New INIValue() With {.Name = "ini"})
        ' A NamedStringList also takes an INIValue, and filtering by type returns only that item.
        Assert.Equal("ini", Names(list.GetFilteredList(GetType(INIValue))))
        Dim typed As New ObjBaseList(Of NamedString)(True) From {Named("a"), Named("b")}
        Assert.IsType(Of ObjBaseList(Of NamedString))(typed.Clone())
        Assert.Equal("a,b", Names(typed.Intersect(typed)))

        list.MoveDown(0, 2)
        Assert.Equal("c,b,a,ini", Names(list))
        list.MoveUp(3)
        list.MoveUp(0)
        Assert.Equal("c,b,ini,a", Names(list))

        list.Add(Named("b"))
        list.Add(Named("B"))
        ' The later "b" goes and the first one stays, but "B" remains, so duplicates are matched
        ' with case here.
        list.RemoveDublicates()
        Assert.Equal("c,b,ini,a,B", Names(list))
    End Sub

    <Fact>
    Public Sub G2_NamedListsReadAndWrite()
        Dim objects As New NamedItemList()
        objects.WriteObject("Size", 3)
        objects.WriteObject("size", 4)
        objects.AddItem("Color", "red")
        Assert.Equal(2, objects.Count)
        Assert.Equal(4, objects.ReadObject("SIZE"))
        Assert.Equal("none", objects.ReadObject("missing", "none"))
        Assert.Equal("Color", objects(1).Name)
        Assert.IsType(Of NamedItemList)(objects.Clone())

        Dim strings As New NamedStringList()
        strings.WriteString("Name", "first")
        strings.WriteString("Name", "second")
        Assert.Equal(1, strings.Count)
        Assert.Equal("second", strings.ReadString("name"))
        Assert.Equal("default", strings.ReadString("other", "default"))
    End Sub

    <Fact>
    Public Sub G2_BaseListArraysAndStringList()
        Dim list As New BaseList()
        ' An empty list gives an Object array; once it holds strings, ToArray gives a String
        ' array, and AddArray(Nothing) adds nothing.
        Assert.IsType(Of Object())(list.ToArray())
        list.AddArray(New String() {"a", "b"})
        list.AddArray(Nothing)
        Assert.Equal(0, list.Add("first", 0))
        Dim items As Object() = list.ToArray()
        Assert.IsType(Of String())(items)
        Assert.Equal(New String() {"first", "a", "b"}, items)

        Dim files As StringList = StringList.CreateByArray(New String() {"x.txt", "y.txt"})
        Assert.Equal(1, files.IndexOf("y.txt"))
    End Sub

    <Fact>
    Public Sub G2_ObjCollectionBaseLooksUpByKeyAndReportsChanges()
        Dim collection As New ObjCollectionBase()
        Dim changes As Integer = 0
        AddHandler collection.AfterCollectionChanged, Sub(sender, e) changes += 1
        collection.Add(Named("a"))
        collection.Add(Named("b"))
        collection("b") = Named("b2")
        ' Setting a key that no item has adds nothing; the five calls raise four events and leave
        ' one item.
        collection("missing") = Named("c")
        collection.RemoveAt(0)
        Assert.Equal(4, changes)
        Assert.Equal("b2", collection(0).Name)
        Assert.True(collection.Contains("b2"))
        Assert.Null(collection("a"))
        Assert.Equal("(1 Items)", collection.ToString())
        collection.Clear()
        Assert.Equal(5, changes)
    End Sub

    <Theory>
    <InlineData(ObjListItemComparer.CompareType.NameDes, -1)>
    <InlineData(ObjListItemComparer.CompareType.NameAsc, 0)>
    <InlineData(ObjListItemComparer.CompareType.NameSame, 0)>
    <InlineData(ObjListItemComparer.CompareType.NameNotSame, -1)>
    <InlineData(ObjListItemComparer.CompareType.LCNameDes, 0)>
    <InlineData(ObjListItemComparer.CompareType.LCNameAsc, -1)>
    <InlineData(ObjListItemComparer.CompareType.LCNameSame, 0)>
    <InlineData(ObjListItemComparer.CompareType.LCNameNotSame, -1)>
    Public Sub G2_TheComparerAnswersEachCompareType(ByVal compareType As Integer, ByVal expected As Integer)
        Dim comparer As New ObjListItemComparer(CType(compareType, ObjListItemComparer.CompareType))
        ' Each row pins what Compare answers for "a" against "B" under one compare type.
        Assert.Equal(expected, comparer.Compare(Named("a"), Named("B")))
    End Sub

End Class
