' Builds the update server's web-service proxy from a host address looked up in the LocalMachine
' registry, then points the proxy at that host's AppUpdaterWCF.asmx endpoint.
Imports Obvono.Utils.Reg

Namespace Updater.UpdateProcess.AppUpdaterServer

    Partial Class AppUpdaterWCF

        Private Sub New(ByVal domain As DomainType)

            MyBase.New()
            ' Slashes are trimmed from both ends so the join never doubles them, e.g.
            ' "host/AppUpdater/" becomes "host/AppUpdater/AppUpdaterWCF.asmx".
            Me.Url = domain.Url.Trim("/"c) & "/AppUpdaterWCF.asmx"

        End Sub

        Public Shared Function Init() As AppUpdaterWCF

            ' The constructor is private, so Init is the only way outside this class to get a
            ' proxy.
            Return New AppUpdaterWCF(New DomainType(RegAccess.GetValue(Microsoft.Win32.RegistryHive.LocalMachine, "Obvono", "AppUpdaterClient", "http://www.apphost.example/w/whef/ws/AppUpdater/")))

        End Function

    End Class

    ''' <summary>The address of the update host, as the registry holds it.</summary>
    Friend Class DomainType
        Public ReadOnly Url As String

        Public Sub New(ByVal url As String)
            Me.Url = url
        End Sub
    End Class

End Namespace
