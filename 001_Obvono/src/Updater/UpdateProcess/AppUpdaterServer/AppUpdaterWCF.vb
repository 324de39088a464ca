Imports Obvono.Utils.Reg

Namespace Updater.UpdateProcess.AppUpdaterServer

    Partial Class AppUpdaterWCF

        Private Sub New(ByVal domain As DomainType)

            ' Trimming leaves exactly one slash before the file name, whether or not the address
            ' ends with one.
            MyBase.New(domain.Url.Trim("/"c) & "/AppUpdaterWCF.asmx")

        End Sub

        Public Shared Function Init() As AppUpdaterWCF

            Return New AppUpdaterWCF(New DomainType(RegAccess.GetValue(Microsoft.Win32.RegistryHive.LocalMachine, "Obvono", "AppUpdaterClient", "http://www.apphost.example/w/whef/ws/AppUpdater/")))

        End Function

    End Class

End Namespace
