Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Obvono.Updater.UpdateProcess
Imports Obvono.Updater.UpdateProcess.AppUpdaterServer

''' <summary>
''' Tests of the updater client; xUnit builds one UpdateServerFixture for the whole class and passes
''' it to each test instance through this constructor.
''' </summary>
Public Class UpdaterClientTests
    Implements IClassFixture(Of UpdateServerFixture)

    ''' <summary>
    ''' The shared server; each test that needs a release adds its own application with
    ''' AddApplication, so no test relies on another's files.
    ''' </summary>
    Private ReadOnly Server As UpdateServerFixture

    Public Sub New(ByVal server As UpdateServerFixture)
        Me.Server = server
    End Sub

    ''' <summary>A folder holding AppUpdaterClient.exe and its libraries.</summary>
    Private Shared Function NewClientFolder() As String
        Dim folder As String = NewProgramFolder()
        File.WriteAllBytes(Path.Combine(folder, "AppUpdaterClient.exe"), ClientProgram())
        Return folder
    End Function

    <Fact>
    Public Sub U1_WithoutTwoArgumentsTheArgumentsAreShown()
        ' The answerer replies "OK" to message boxes and keeps their texts; Assert.Single also
        ' checks that exactly one box was shown.
        Using answerer As New MessageBoxAnswerer("OK")
            MainModule.Main(New String() {})
            Assert.Contains("Arguments: [ServerURL] [ApplicationID]", Assert.Single(answerer.Texts))
        End Using
    End Sub

    <Fact>
    Public Sub U2_TheClientBringsTheReleaseIntoItsFolderAndEnds()
        ' The release holds three files, one of them in a subfolder.
        Dim applicationId As String = Server.AddApplication("2.0.0.0", "app.txt", "sub/data.txt", "every.bin")
        Dim released As String = Path.Combine(Server.DataFolder, applicationId, "files")
        ' every.bin is replaced with the bytes 0 to 255, so every byte value has to arrive
        ' unchanged.
        File.WriteAllBytes(Path.Combine(released, "every.bin"), Enumerable.Range(0, 256).Select(Function(b) CByte(b)).ToArray())
        Dim folder As String = NewClientFolder()
        Directory.CreateDirectory(Path.Combine(folder, "sub"))

        ' UseShellExecute False starts the executable directly; its two arguments are the server
        ' URL and then the application id, as the usage text asks.
        Using client As Process = Process.Start(New ProcessStartInfo(Path.Combine(folder, "AppUpdaterClient.exe"), Server.Url & " " & applicationId) With {.UseShellExecute = False})
            ' WaitForExit returns False if the client still runs after 60 seconds, which fails the
            ' test instead of leaving it hanging.
            Assert.True(client.WaitForExit(60000), "the client did not end by itself")
        End Using
        ' Each file is compared byte for byte, the subfolder one through Path.Combine.
        For Each fileName As String In New String() {"app.txt", Path.Combine("sub", "data.txt"), "every.bin"}
            Assert.Equal(File.ReadAllBytes(Path.Combine(released, fileName)), File.ReadAllBytes(Path.Combine(folder, fileName)))
        Next
    End Sub

    <Fact>
    Public Sub U3_AnUnknownApplicationEndsInTheErrorState()
        ' A fresh GUID is an application id the server was never given.
        Dim updater As New FrmUpdater() With {.ServerUrl = Server.Url, .ApplicationID = Guid.NewGuid().ToString("D")}
        ' Files in the test folder are counted before the run, so the test can check that a failed
        ' update wrote nothing there.
        Dim filesBefore As Integer = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Length

        ' The form counts as finished once its cancel button reads "Close".
        Assert.True(RunForm(updater, Function() updater.BtnCancel.Text = "Close"))
        Assert.Contains("Error: Unknown application", updater.TxtStatus.Text)
        Assert.Equal(filesBefore, Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Length)
    End Sub

    <Fact>
    Public Sub U3_AnUnreachableServerEndsInTheErrorState()
        Dim updater As New FrmUpdater() With {.ServerUrl = "http://localhost:" & FreePort(), .ApplicationID = Guid.NewGuid().ToString("D")}

        Assert.True(RunForm(updater, Function() updater.BtnCancel.Text = "Close"))
        Assert.Contains("Error: ", updater.TxtStatus.Text)
    End Sub

    <Fact>
    Public Sub U4_ClosingDuringTheUpdateAsksNoKeepsTheWindowAndYesStopsIt()
        ' A server that takes the call and never answers keeps the update running.
        Dim silent As New TcpListener(Net.IPAddress.Loopback, 0)
        silent.Start()
        Dim updater As New FrmUpdater() With {.ServerUrl = "http://localhost:" & CType(silent.LocalEndpoint, Net.IPEndPoint).Port, .ApplicationID = Guid.NewGuid().ToString("D")}
        Dim stillOpen As Boolean = False

        Using answerer As New MessageBoxAnswerer("No")
            ' After the No answer the window's state is recorded, and the answer switches to Yes
            ' for any later close prompt.
            RunForm(updater, Function()
                                 updater.Close()
                                 stillOpen = Not updater.IsDisposed AndAlso updater.Visible
                                 answerer.Answer = "Yes"
                                 Return True
                             End Function)
            Assert.True(stillOpen, "No closed the window")
            Assert.Contains("Realy abort current Update Procedure?", answerer.Texts(0))
        End Using
        silent.Stop()

        ' Yes while the files come in: the update stops and writes nothing. Its window runs beside
        ' a main window of the test, which closes after ten seconds or when the program exits.
        Dim fileName As String = "aborted-" & Guid.NewGuid().ToString("N") & ".txt"
        ' Unique file names keep the File.Exists check below from seeing files left by another
        ' run.
        Dim aborted As New FrmUpdater() With {.ServerUrl = Server.Url, .ApplicationID = Server.AddApplication("2.0.0.0", fileName, "next-" & fileName)}
        Dim main As New Form()
        ' The updater is shown from the main window's Load handler, so it runs beside the window
        ' that RunForm drives.
        AddHandler main.Load, Sub() aborted.Show()
        Dim asked As Boolean = False
        Using answerer As New MessageBoxAnswerer("Yes")
            ' The callback always returns False, so only the limit of 10 or the end of the program
            ' stops the loop; asked makes sure the window is closed only once, at the first
            ' "Downloading File" status.
            RunForm(main, Function()
                              If Not asked AndAlso aborted.TxtStatus.Text.Contains("Downloading File") Then
                                  asked = True
                                  aborted.Close()
                              End If
                              Return False
                          End Function, 10)
        End Using
        Assert.True(asked AndAlso aborted.IsDisposed, "the window was not closed")
        ' The check looks in the folder of the FrmUpdater assembly.
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(GetType(FrmUpdater).Assembly.Location), fileName)), "the aborted update wrote its files")
    End Sub

    <Fact>
    Public Sub U5_InitTakesTheAddressFromTheRegistry()
        ' With False, DeleteSubKeyTree does not throw when the key is absent, so this starts from
        ' the built-in address.
        Registry.LocalMachine.DeleteSubKeyTree("Obvono", False)
        Assert.Equal("http://www.apphost.example/w/whef/ws/AppUpdater/AppUpdaterWCF.asmx", AppUpdaterWCF.Init().Url)

        ' Init appends AppUpdaterWCF.asmx to the registry value.
        Registry.LocalMachine.CreateSubKey("Obvono").SetValue("AppUpdaterClient", "http://localhost:8086/updates/")
        Assert.Equal("http://localhost:8086/updates/AppUpdaterWCF.asmx", AppUpdaterWCF.Init().Url)
        ' The key is removed again so that later runs start from the built-in address.
        Registry.LocalMachine.DeleteSubKeyTree("Obvono", False)
    End Sub

End Class
