Namespace Interfaces
    ''' <summary>An element of the named lists: every item has a Name.</summary>
    Friend Interface IObjListItem
        Property Name() As String
    End Interface
End Namespace
