Namespace Updater
Public Class ApplicationUpdateEventArgs
    Inherits System.EventArgs

    Friend FHasErrors As Boolean = False
    Friend FCancel As Boolean = False

    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Gets whether any error occurred during execute of asyncrhonous procedure
    ''' </summary>
    Public ReadOnly Property ErrorOccured() As Boolean
        Get
            Return FHasErrors
        End Get
    End Property

    ''' <summary>
    ''' You can set this to True if you want to cancel the executed procedure
    ''' </summary>
    Public Property CancelUpdateProcess() As Boolean
        Get
            Return FCancel
        End Get
        Set(ByVal Value As Boolean)
            FCancel = Value
        End Set
    End Property

End Class
End Namespace
