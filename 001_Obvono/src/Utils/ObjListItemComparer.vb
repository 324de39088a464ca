Imports System.Collections

Namespace Utils

    ''' <summary>Klasse zum Vergleichen von Listenelementen anhand ihres Namens.</summary>
    Friend Class ObjListItemComparer : Implements IComparer

        ''' <summary>Comparer-Types</summary>
        Public Enum CompareType
            NameDes = 0
            NameAsc = 1
            NameSame = 2
            NameNotSame = 3
            LCNameDes = 4
            LCNameAsc = 5
            LCNameSame = 6
            LCNameNotSame = 7
        End Enum

        Dim lngCompType As CompareType

        ''' <param name="xlngCompType">Comparer-Type</param>
        Public Sub New(ByVal xlngCompType As CompareType)
            lngCompType = xlngCompType
        End Sub

        ''' <summary>Compare x and y</summary>
        ''' <param name="x">Object to compare</param>
        ''' <param name="y">Object to compare</param>
        ''' <returns>-1 (True), 0 (False)</returns>
        ''' <remarks>Siehe LCNAMExxx](LCNAMExxx) und [NAMExxx](NAMExxx)</remarks>
        Public Overridable Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Both arguments must implement IObjListItem, or the cast throws InvalidCastException.
            Dim itemX As IObjListItem = CType(x, IObjListItem)
            Dim itemY As IObjListItem = CType(y, IObjListItem)

            ' Each case converts a Boolean, so the result is -1 when the condition holds and 0
            ' otherwise, never positive. Example: NameAsc with "a","b" gives -1, and with "b","a"
            ' gives 0. The LC cases compare lowercased names.
            Select Case lngCompType
                Case CompareType.NameDes
                    ' return true if x > y 
                    Return CType(itemX.Name > itemY.Name, Integer)

                Case CompareType.NameAsc
                    ' return true if x < y 
                    Return CType(itemX.Name < itemY.Name, Integer)

                Case CompareType.NameSame
                    ' return true if x = y 
                    Return CType(itemX.Name = itemY.Name, Integer)

                Case CompareType.NameNotSame
                    ' return true if x != y 
                    Return CType(itemX.Name <> itemY.Name, Integer)

                Case CompareType.LCNameDes
                    ' return true if x > y 
                    Return CType(LCase(itemX.Name) > LCase(itemY.Name), Integer)

                Case CompareType.LCNameAsc
                    ' return true if x < y 
                    Return CType(LCase(itemX.Name) < LCase(itemY.Name), Integer)

                Case CompareType.LCNameSame
                    ' return true if x = y 
                    Return CType(LCase(itemX.Name) = LCase(itemY.Name), Integer)

                Case CompareType.LCNameNotSame
                    ' return true if x != y 
                    Return CType(LCase(itemX.Name) <> LCase(itemY.Name), Integer)
            End Select
            ' Reached only for a value outside CompareType.
            Return 0
        End Function
    End Class

End Namespace
