Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports Obvono.Updater

''' <summary>
''' One UpdateServerFixture is shared by every test in this class, so each test registers its own
''' application with AddApplication rather than relying on what others added.
''' </summary>
Public Class ApplicationUpdaterTests
    Implements IClassFixture(Of UpdateServerFixture)

    Private ReadOnly Server As UpdateServerFixture

    Public Sub New(ByVal server As UpdateServerFixture)
        Me.Server = server
    End Sub

    ''' <summary>An updater that compares with versionAssembly, by default this test assembly (1.2.3.4).</summary>
    Private Function NewUpdater(ByVal applicationId As String, Optional ByVal versionAssembly As String = "Obvono.Tests") As ApplicationUpdater
        ' A "/" is appended to the fixture's URL. SpecifiedAssemblyName makes the updater take its
        ' own version from the assembly named in VersionAssemblyName.
        Return New ApplicationUpdater() With {.ServerURL = Server.Url & "/", .ApplicationId = applicationId,
            .VersionAssemblyLocation = AppVersionAssemblyLocation.SpecifiedAssemblyName, .VersionAssemblyName = versionAssembly}
    End Function

    ''' <summary>
    ''' A host program's folder: a version assembly of 1.0.0.0, whose name it returns, and the
    ''' libraries AppUpdaterClient needs.
    ''' </summary>
    Private Shared Function NewHostProgram(ByRef folder As String) As String
        Dim hostFolder As String = NewProgramFolder()
        Dim name As New AssemblyName("Host" & Guid.NewGuid().ToString("N")) With {.Version = New Version(1, 0, 0, 0)}
        Dim builder As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(name, AssemblyBuilderAccess.Save, hostFolder)
        builder.DefineDynamicModule(name.Name, name.Name & ".dll")
        builder.Save(name.Name & ".dll")
        ' The host folder is outside the test's probing path, so this resolver loads the assembly
        ' from there by name and returns Nothing for any other name. The handler is never removed,
        ' so each call adds one more.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(sender, e) If(New AssemblyName(e.Name).Name = name.Name, Assembly.LoadFrom(Path.Combine(hostFolder, name.Name & ".dll")), Nothing)
        folder = hostFolder
        Return name.Name
    End Function

    ''' <summary>
    ''' Checks inside a message loop, as a host program does, until the updater has done all it
    ''' does with the server's answer; returns the response it raised.
    ''' </summary>
    Private Shared Function CheckForUpdates(ByVal updater As ApplicationUpdater) As ApplicationUpdateEventArgs
        Dim response As ApplicationUpdateEventArgs = Nothing
        Dim handled As Boolean = False
        AddHandler updater.ApplicationUpdateResponse, Sub(sender, e) response = e
        ' Added after the updater's own handler of the answer, so it runs when that one is done.
        AddHandler updater.AppUpdaterWS.GetCurrentVersionCompleted, Sub(sender, e) handled = True
        Dim asked As Boolean = False
        ' ExecuteCheckForUpdates is called from the condition so that it runs on the message
        ' loop's thread. It is retried on each tick until it returns True, and handled ends the
        ' loop once the answer has been processed.
        Assert.True(RunForm(New Form(), Function()
                                            If Not asked Then asked = updater.ExecuteCheckForUpdates()
                                            Return handled
                                        End Function, 30))
        Return response
    End Function

    <Fact>
    Public Sub L1_ANewerVersionIsReportedWithTheServersInformation()
        Dim applicationId As String = Server.AddApplication("1.2.3.5")
        Dim updater As ApplicationUpdater = NewUpdater(applicationId)

        Assert.False(CheckForUpdates(updater).ErrorOccured)
        Assert.True(updater.NewerVersionAvailable)
        Assert.Equal("Test Application", updater.ApplicationName)
        Assert.Equal("1.2.3.5", updater.NewestVersion)
        Assert.Equal(Server.VersionIdOf(applicationId), updater.NewestVersionId)
        Assert.Equal("Faster start", updater.NewFeatures)
        Assert.Equal(#11/30/2026#, updater.ReleaseDate)
        Assert.Equal("", updater.LastError)
    End Sub

    <Fact>
    Public Sub L1_AnUnknownApplicationIsAnError()
        Dim updater As ApplicationUpdater = NewUpdater(Guid.NewGuid().ToString("D"))

        Assert.True(CheckForUpdates(updater).ErrorOccured)
        Assert.Contains("Unknown application", updater.LastError)
        Assert.False(updater.NewerVersionAvailable)
    End Sub

    <Theory>
    <InlineData("1.2.3.4", False)>
    <InlineData("1.2.3", False)>
    <InlineData("1.2.3.4.1", True)>
    <InlineData("1.3.0.0", True)>
    <InlineData("1.2.2.9", False)>
    Public Sub L1_TheVersionRuleComparesPartByPart(ByVal serverVersion As String, ByVal newer As Boolean)
        Dim updater As ApplicationUpdater = NewUpdater(Server.AddApplication(serverVersion))

        CheckForUpdates(updater)
        Assert.Equal(newer, updater.NewerVersionAvailable)
    End Sub

    <Fact>
    Public Sub L2_AtStartupALeftoverClientIsRemovedAndOneCheckRuns()
        Dim folder As String = Nothing
        Dim updater As ApplicationUpdater = NewUpdater(Server.AddApplication("1.0.0.0"), NewHostProgram(folder))
        updater.AutoCheckOnStartup = True
        File.WriteAllText(Path.Combine(folder, "AppUpdaterClient.exe"), "left over")
        Dim responses As Integer = 0
        AddHandler updater.ApplicationUpdateResponse, Sub(sender, e) responses += 1
        Dim started As Date = Now

        ' The loop ends at the first response, and the next assertion proves it came no sooner
        ' than three seconds after the start.
        Assert.True(RunForm(New Form(), Function() responses > 0, 20))
        Assert.True(Now - started >= TimeSpan.FromSeconds(3))
        Assert.False(File.Exists(Path.Combine(folder, "AppUpdaterClient.exe")))
        Assert.Equal("1.0.0.0", updater.NewestVersion)
    End Sub

    <Fact>
    Public Sub L3_TheUpdateProcessStartsTheClientWhichBringsTheRelease()
        Dim folder As String = Nothing
        Dim applicationId As String = Server.AddApplication("2.0.0.0", "app.txt")
        Dim updater As ApplicationUpdater = NewUpdater(applicationId, NewHostProgram(folder))
        Dim started As Boolean = False
        Dim exitAsked As Boolean = False
        ' The program is asked to exit; the test host stays.
        Dim program As New Form()
        AddHandler program.FormClosing, Sub(sender, e)
                                            ' OrElse keeps the flag set once an exit call has been
                                            ' seen, even if later closes have other reasons.
                                            exitAsked = exitAsked OrElse e.CloseReason = CloseReason.ApplicationExitCall
                                            e.Cancel = (e.CloseReason = CloseReason.ApplicationExitCall)
                                        End Sub

        RunForm(program, Function()
                             ' The condition returns True right away, so the loop runs just long
                             ' enough for one call made on its thread.
                             started = updater.ExecuteUpdateProcess(False)
                             Return True
                         End Function)
        updater.Dispose()
        Assert.True(started, updater.LastError)
        Assert.True(exitAsked)
        Assert.True(File.Exists(Path.Combine(folder, "AppUpdaterClient.exe")))

        ' The release file only appears after ExecuteUpdateProcess has returned. The test
        ' therefore polls every 200 ms for up to 60 seconds, and on timeout ReadAllText fails on
        ' the missing file.
        Dim giveUp As Date = Now.AddSeconds(60)
        Do Until File.Exists(Path.Combine(folder, "app.txt")) OrElse Now > giveUp
            Threading.Thread.Sleep(200)
        Loop
        Assert.Equal("content of app.txt", File.ReadAllText(Path.Combine(folder, "app.txt")))
    End Sub

    <Fact>
    Public Sub L4_ANewerVersionOffersTheUpdateUnlessCancelled()
        Dim folder As String = Nothing
        Dim applicationId As String = Server.AddApplication("2.0.0.0", "app.txt")
        Dim hostProgram As String = NewHostProgram(folder)

        ' Boxes shown while the answerer lives are collected in Texts. The first updater cancels
        ' in its response handler, so no box is recorded. The second gets the offer, and answering
        ' "No" leaves the client uncopied, as the final assertion checks.
        Using answerer As New MessageBoxAnswerer("No")
            Dim cancelled As ApplicationUpdater = NewUpdater(applicationId, hostProgram)
            cancelled.AutoUpdateOnNewVersion = True
            AddHandler cancelled.ApplicationUpdateResponse, Sub(sender, e) e.CancelUpdateProcess = True
            CheckForUpdates(cancelled)
            Assert.Empty(answerer.Texts)

            Dim offered As ApplicationUpdater = NewUpdater(applicationId, hostProgram)
            offered.AutoUpdateOnNewVersion = True
            CheckForUpdates(offered)
            Assert.Contains("The new Version 2.0.0.0 is available.", answerer.Texts(0))
        End Using
        Assert.False(File.Exists(Path.Combine(folder, "AppUpdaterClient.exe")))
    End Sub

    <Fact>
    Public Sub L5_TheNotificationBoxOpensWithItsIcon()
        Dim box As New ApplicationUpdaterNotificationBox()
        Dim form As New Form()
        form.Controls.Add(box)

        Dim iconSize As Size = Size.Empty
        Assert.True(RunForm(form, Function()
                                      ' The icon is only read once the box is visible, and its
                                      ' size is kept for the assertion after the loop ends.
                                      If box.Visible Then iconSize = box.PicCurrent.Image.Size
                                      Return box.Visible
                                  End Function))
        Assert.Equal(New Size(16, 16), iconSize)
    End Sub

End Class
