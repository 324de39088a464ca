Namespace Updater
''' <summary>
''' Declares no members of its own in this file.
''' </summary>
Public Class ApplicationUpdaterNotificationBox

End Class
End Namespace
