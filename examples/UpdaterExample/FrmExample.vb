' The Obvono library's short example: one form holding an ApplicationUpdater and its
' notification box, which checks the update server three seconds after the start and offers
' the newer version. Start: mono UpdaterExample.exe <ServerURL> <ApplicationID>
Imports Obvono.Updater

Public Class FrmExample
    Inherits Form

    ''' <summary>
    ''' WithEvents is what lets the Handles clause of Updater_ApplicationUpdateResponse attach to
    ''' this updater's ApplicationUpdateResponse event.
    ''' </summary>
    Private WithEvents Updater As New ApplicationUpdater()
    Private ReadOnly NotificationBox As New ApplicationUpdaterNotificationBox()
    Private ReadOnly LblResponse As New Label()

    Public Sub New(ByVal serverUrl As String, ByVal applicationId As String)
        Text = "Updater Example " & Application.ProductVersion
        ClientSize = New Size(420, 100)
        NotificationBox.Location = New Point(8, 8)
        LblResponse.SetBounds(48, 8, 360, 84)
        LblResponse.Text = "Checking for updates in three seconds..."
        Controls.Add(NotificationBox)
        Controls.Add(LblResponse)

        Updater.ServerURL = serverUrl
        Updater.ApplicationId = applicationId
        ' With AutoCheckOnStartup the updater runs one check by itself. The L2 test finds that
        ' check comes at least three seconds after start, which is the delay the label announces.
        Updater.AutoCheckOnStartup = True
        Updater.AutoUpdateOnNewVersion = True
    End Sub

    Private Sub Updater_ApplicationUpdateResponse(ByVal sender As Object, ByVal e As ApplicationUpdateEventArgs) Handles Updater.ApplicationUpdateResponse
        ' The updater's error text is shown in place of the version details, which are not read at
        ' all on error.
        If e.ErrorOccured Then
            LblResponse.Text = "Error: " & Updater.LastError
        Else
            LblResponse.Text = Updater.ApplicationName & vbCrLf & "Newest version: " & Updater.NewestVersion & vbCrLf & _
                "Newer than this one: " & Updater.NewerVersionAvailable
        End If
    End Sub

    <STAThread()> _
    Public Shared Sub Main(ByVal args As String())
        ' Exactly two arguments are needed. Any other count shows the usage box and ends without
        ' opening a form.
        If args.Length = 2 Then
            Application.Run(New FrmExample(args(0), args(1)))
        Else
            MsgBox("Arguments: [ServerURL] [ApplicationID]", MsgBoxStyle.Information)
        End If
    End Sub

End Class
