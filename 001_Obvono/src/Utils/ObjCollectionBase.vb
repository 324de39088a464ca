' Keeps IObjListItem objects in a CollectionBase and lets callers reach them by position or by
' name, with name lookups done by a linear scan rather than a stored index. Every clear, insert,
' remove or replace that passes through the inner List raises AfterCollectionChanged once the
' change is in place, so listeners get one event per operation. ObjComponentItem is a
' designer-hidden Component whose Name serves as that lookup key.
Option Explicit On 

Imports System.ComponentModel


Namespace Utils
    ''' <summary>Basisklasse Collection "Hashtable, nach Stammdaten"</summary>
    <Serializable()> Friend Class ObjCollectionBase
        Inherits System.Collections.CollectionBase

        Default Public Property Item(ByVal index As Integer) As IObjListItem
            Get
                Return CType(List(index), IObjListItem)
            End Get
            Set(ByVal Value As IObjListItem)
                List(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Raised for changes made by Add, both indexer setters, Clear and CollectionBase.RemoveAt,
        ''' since all of them go through List.
        ''' </summary>
        Public Event AfterCollectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Default Public Property Item(ByVal key As String) As IObjListItem
            Get
                Dim idx As Integer = IndexOf(key, 0)
                If idx > -1 Then
                    Return CType(List(idx), IObjListItem)
                End If
                Return Nothing
            End Get
            Set(ByVal value As IObjListItem)
                ' When no item has this name, the assignment is silently ignored and nothing is
                ' appended.
                Dim idx As Integer = IndexOf(key, 0)
                If idx > -1 Then
                    List(idx) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' These Complete hooks run only after CollectionBase has applied the change, so handlers
        ''' already see the updated list.
        ''' </summary>
        Protected Overrides Sub OnClearComplete()
            MyBase.OnClearComplete()
            RaiseEvent AfterCollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            MyBase.OnInsertComplete(index, value)
            RaiseEvent AfterCollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            MyBase.OnRemoveComplete(index, value)
            RaiseEvent AfterCollectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            MyBase.OnSetComplete(index, oldValue, newValue)
            RaiseEvent AfterCollectionChanged(Me, EventArgs.Empty)
        End Sub

        Public Function Add(ByVal item As IObjListItem) As Integer
            Return List.Add(item)
        End Function


        ''' <summary>
        ''' Returns the first match at or after startIndex, so with names a, b, a and startIndex 1,
        ''' key "a" gives 2; a startIndex outside 0 to Count-1 gives -1 without scanning.
        ''' </summary>
        Public Function IndexOf(ByVal key As String, Optional ByVal startIndex As Integer = 0) As Integer
            Dim lngPos As Integer = -1
            If startIndex > -1 AndAlso startIndex < Count Then
                For i As Integer = startIndex To Count - 1
                    If Me.Item(i).Name = key Then
                        lngPos = i
                        Exit For
                    End If
                Next
            End If
            Return lngPos
        End Function

        Public Function Contains(ByVal key As String) As Boolean
            Return IndexOf(key, 0) > -1
        End Function

        ''' <summary>
        ''' Shows only the count, for example "(3 Items)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "(" & Count.ToString & " Items)"
        End Function
    End Class


    <Serializable, DefaultProperty("Key"), ToolboxItem(False), DesignTimeVisible(False)> Friend Class ObjComponentItem
        Inherits System.ComponentModel.Component : Implements IObjListItem
        Private FKey As String = ""

        <Category("Obvono Framework")> Public Overridable Property Name() As String Implements IObjListItem.Name
            Get
                Return FKey
            End Get
            Set(ByVal Value As String)
                ' Only a real change raises KeyChanged; assigning the current name again does
                ' nothing.
                If FKey <> Value Then
                    FKey = Value
                    RaiseEvent KeyChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Protected Event KeyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Class
End Namespace
