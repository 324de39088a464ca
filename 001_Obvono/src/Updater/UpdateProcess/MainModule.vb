Namespace Updater.UpdateProcess
''' <summary>
''' Entry point that opens the updater form only when given exactly a server URL and an application
''' ID.
''' </summary>
Public Module MainModule

    ''' <summary>
    ''' The main entry point for the application.
    ''' </summary>
    <STAThread()> _
    Public Sub Main(ByVal argumentList As String())
        ' Any other argument count shows the usage text instead.
        If argumentList.Length = 2 Then
            Dim FrmUpdate As New FrmUpdater
            FrmUpdate.ServerUrl = argumentList(0)
            FrmUpdate.ApplicationID = argumentList(1)

            Application.Run(FrmUpdate)
        Else
            MsgBox("Arguments: [ServerURL] [ApplicationID]", MsgBoxStyle.Information)
        End If
    End Sub

End Module
End Namespace
