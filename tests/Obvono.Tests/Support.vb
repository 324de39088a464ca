Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

' The tests open windows and share the registry: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Support

    Public Function NewTempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "obvono-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A temp folder holding the libraries that a program of Obvono needs beside it.</summary>
    Public Function NewProgramFolder() As String
        Dim folder As String = NewTempFolder()
        For Each library As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "System.*.dll")
            File.Copy(library, Path.Combine(folder, Path.GetFileName(library)))
        Next
        Return folder
    End Function

    ''' <summary>AppUpdaterClient.exe, as Obvono.dll carries it.</summary>
    Public Function ClientProgram() As Byte()
        Using resource As Stream = GetType(Updater.ApplicationUpdater).Assembly.GetManifestResourceStream("Obvono.Updater.AppUpdaterClient.exe"),
              bytes As New MemoryStream()
            resource.CopyTo(bytes)
            Return bytes.ToArray()
        End Using
    End Function

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Starts a program of the test's folder and waits until it listens on port.</summary>
    Public Function StartServer(ByVal fileName As String, ByVal arguments As String, ByVal port As Integer) As Process
        StartServer = Process.Start(New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False})
        Dim giveUp As Date = Now.AddSeconds(20)
        Do
            Try
                Using client As New TcpClient()
                    client.Connect(IPAddress.Loopback, port)
                    Exit Do
                End Using
            Catch ex As SocketException
                If Now > giveUp Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Runs form in a message loop and calls check every 100 ms; when it returns True, or after
    ''' timeoutSeconds, the form is closed. Returns whether check was met.
    ''' </summary>
    Public Function RunForm(ByVal form As Form, ByVal check As Func(Of Boolean), Optional ByVal timeoutSeconds As Integer = 60) As Boolean
        Dim met As Boolean = False
        Dim giveUp As Date = Now.AddSeconds(timeoutSeconds)
        ' Calls that end asynchronously come back on this loop, as in a program.
        Dim previous As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       If met Then Return
                                       met = check()
                                       If met OrElse Now > giveUp Then
                                           timer.Stop()
                                           form.Close()
                                       End If
                                   End Sub
            timer.Start()
            Application.Run(form)
        End Using
        Threading.SynchronizationContext.SetSynchronizationContext(previous)
        Return met
    End Function

    ''' <summary>
    ''' While it lives, answers each message box of this thread by clicking the button named
    ''' Answer, and keeps the box's text in Texts.
    ''' </summary>
    Public Class MessageBoxAnswerer
        Implements IDisposable

        Public Answer As String
        Public ReadOnly Texts As New List(Of String)
        Private ReadOnly FTimer As New Timer() With {.Interval = 100}

        Public Sub New(ByVal answer As String)
            Me.Answer = answer
            AddHandler FTimer.Tick, AddressOf AnswerOpenBoxes
            FTimer.Start()
        End Sub

        Private Sub AnswerOpenBoxes(ByVal sender As Object, ByVal e As EventArgs)
            For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible Then
                    Texts.Add(String.Join("|", box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(box)))))
                    box.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = Answer).PerformClick()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            FTimer.Dispose()
        End Sub
    End Class

End Module

''' <summary>
''' The update server stand-in on a free loopback port, with a data folder that the tests fill.
''' </summary>
Public Class UpdateServerFixture
    Implements IDisposable

    Public ReadOnly DataFolder As String = NewTempFolder()
    Public ReadOnly Url As String
    Private ReadOnly FServer As Process

    Public Sub New()
        Dim port As Integer = FreePort()
        Url = "http://localhost:" & port & "/appupdater"
        FServer = StartServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateServer.exe"), """" & Url & "/"" """ & DataFolder & """", port)
    End Sub

    ''' <summary>Writes an application of that version whose release holds the files named.</summary>
    Public Function AddApplication(ByVal version As String, ByVal ParamArray files As String()) As String
        Dim applicationId As String = Guid.NewGuid().ToString("D")
        Dim folder As String = Path.Combine(DataFolder, applicationId)
        Directory.CreateDirectory(Path.Combine(folder, "files"))
        File.WriteAllLines(Path.Combine(folder, "version.txt"), New String() {"ApplicationName=Test Application", "CurrentVersion=" & version,
            "CurrentVersionGuid=" & Guid.NewGuid().ToString("D"), "NewFeatures=Faster start", "ReleaseDate=2026-11-30"})
        For Each fileName As String In files
            Dim filePath As String = Path.Combine(folder, "files", fileName)
            Directory.CreateDirectory(Path.GetDirectoryName(filePath))
            File.WriteAllText(filePath, "content of " & fileName)
        Next
        Return applicationId
    End Function

    Public Function VersionIdOf(ByVal applicationId As String) As String
        Return File.ReadAllLines(Path.Combine(DataFolder, applicationId, "version.txt")).First(Function(line) line.StartsWith("CurrentVersionGuid=")).Substring(19)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not FServer.HasExited Then FServer.Kill()
    End Sub
End Class
