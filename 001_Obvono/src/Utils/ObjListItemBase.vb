' A minimal IObjListItem whose Name is a plain overridable property backed by the protected FName
' field, which starts empty and raises no change notice.
Option Explicit On 

Namespace Utils
    ''' <summary>Base class for TBSContext elements.</summary>
    <Serializable(), System.ComponentModel.DefaultProperty("Name")> _
    Friend Class ObjListItemBase : Implements IObjListItem
        Protected FName As String = ""
        ''' <summary>Component Name</summary>
        Public Overridable Property Name() As String Implements IObjListItem.Name
            Get
                Return FName
            End Get
            Set(ByVal Value As String)
                FName = Value
            End Set
        End Property
    End Class
End Namespace
