Imports System.IO
Imports Obvono.Utils.Networking

''' <summary>A real FTP server, Debian's pyftpdlib, on a free loopback port with a temp folder.</summary>
Public Class FtpServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Each fixture gets its own temp root and loopback port. One fixture is shared by all
    ''' FtpClientTests.
    ''' </summary>
    Public ReadOnly RootFolder As String = NewTempFolder()
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly FServer As Process

    Public Sub New()
        ' pyftpdlib listens on -i/-p, -w grants write access, -d sets the served folder, and -u/-P
        ' set the one login.
        FServer = StartServer("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -w -d """ & RootFolder & """ -u tester -P secret", Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is only killed if it has not already exited.
        If Not FServer.HasExited Then FServer.Kill()
    End Sub
End Class

Public Class FtpClientTests
    Implements IClassFixture(Of FtpServerFixture)

    Private ReadOnly Server As FtpServerFixture
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets a fresh local folder.
    ''' </summary>
    Private ReadOnly LocalFolder As String = NewTempFolder()

    Public Sub New(ByVal server As FtpServerFixture)
        Me.Server = server
    End Sub

    Private Function Connect(Optional ByVal initialDir As String = "") As FtpClient
        Dim client As FtpClient = FtpClient.Create("127.0.0.1", "tester", "secret", initialDir, 10, Server.Port, LocalFolder)
        client.BinaryMode = True
        Return client
    End Function

    <Fact>
    Public Sub G5_FilesGoUpAndDownAndAreManagedOnTheServer()
        File.WriteAllText(Path.Combine(LocalFolder, "local.txt"), "local content")
        Dim client As FtpClient = Connect("docs")
        ' The initial folder is given relative to the server root and reported back as an absolute
        ' path.
        Assert.Equal("/docs", client.CurrentPath)

        client.UploadFile("local.txt")
        client.UploadStream(New MemoryStream(Text.Encoding.ASCII.GetBytes("stream content")), "stream.txt")
        Assert.Equal({"local.txt", "stream.txt"}, client.GetFileList("").Cast(Of String).OrderBy(Function(name) name))
        ' 13 is the byte length of "local content".
        Assert.Equal(13L, client.GetFileSize("local.txt"))

        ' The target is prefilled with 200 bytes. The later assertion then proves the download
        ' replaces the whole file rather than overwriting only its start.
        File.WriteAllText(Path.Combine(LocalFolder, "copy.txt"), StrDup(200, "o"))
        client.DownloadFile("local.txt", "copy.txt")
        Assert.Equal("local content", File.ReadAllText(Path.Combine(LocalFolder, "copy.txt")))
        Assert.Equal("stream content", Text.Encoding.ASCII.GetString(client.DownloadStream("stream.txt").ToArray()))

        client.RenameFile("stream.txt", "renamed.txt", True)
        client.DeleteFile("local.txt")
        ' This checks the server's folder on disk directly, not through the client's own listing.
        Assert.Equal({"renamed.txt"}, Directory.GetFiles(Path.Combine(Server.RootFolder, "docs")).Select(Function(name) Path.GetFileName(name)))

        client.MakeDir("sub")
        client.RemoveDir("sub")
        Assert.False(Directory.Exists(Path.Combine(Server.RootFolder, "docs", "sub")))
        client.Quit()
    End Sub

    <Fact>
    Public Sub G5_TheBeginVariantsRunInTheBackground()
        Dim client As FtpClient = FtpClient.Create("127.0.0.1", "tester", "secret", "", 10, Server.Port, LocalFolder)
        client.Quit()
        ' After Quit, BeginConnect opens a new session on the same client. Every Begin call is
        ' given 10 seconds to signal completion.
        Assert.True(client.BeginConnect(Nothing).AsyncWaitHandle.WaitOne(10000))
        client.BinaryMode = True
        Assert.True(client.BeginUploadStream(New MemoryStream(Text.Encoding.ASCII.GetBytes("begun")), "begun.txt", Nothing).AsyncWaitHandle.WaitOne(10000))
        ' An empty local name downloads to the same name, begun.txt, in LocalFolder.
        Assert.True(client.BeginDownloadFile("begun.txt", "", False, Nothing).AsyncWaitHandle.WaitOne(10000))
        Assert.Equal("begun", File.ReadAllText(Path.Combine(LocalFolder, "begun.txt")))
        Assert.True(client.BeginUploadFile("begun.txt", "again.txt", False, Nothing).AsyncWaitHandle.WaitOne(10000))
        Assert.True(client.BeginDownloadStream("again.txt", Nothing).AsyncWaitHandle.WaitOne(10000))
        Assert.True(client.BeginQuit(Nothing).AsyncWaitHandle.WaitOne(10000))
        Assert.Equal("begun", File.ReadAllText(Path.Combine(Server.RootFolder, "again.txt")))
    End Sub

    <Fact>
    Public Sub G5_RepliesThatArriveTogetherAreReadOneByOne()
        ' A peer that sends every reply of the login at once, and then no more.
        Dim peer As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        peer.Start()
        peer.AcceptSocketAsync().ContinueWith(Sub(accepted)
                                                  ' All five login replies arrive in one send. The
                                                  ' client must split them by line and treat
                                                  ' "220-Welcome" as the start of a multi-line reply
                                                  ' ended by "220 Ready".
                                                  accepted.Result.Send(Text.Encoding.ASCII.GetBytes("220-Welcome" & vbCrLf & "220 Ready" & vbCrLf &
                                                      "331 Password" & vbCrLf & "230 Logged in" & vbCrLf & "200 Type set" & vbCrLf))
                                                  ' After this shutdown no more data comes, so any
                                                  ' read beyond these five replies would hit the end
                                                  ' of the stream.
                                                  accepted.Result.Shutdown(Net.Sockets.SocketShutdown.Send)
                                              End Sub)

        Dim client As FtpClient = FtpClient.Create("127.0.0.1", "tester", "secret", "", 10, CType(peer.LocalEndpoint, Net.IPEndPoint).Port)
        Assert.Equal("tester", client.Username)
        peer.Stop()
    End Sub

    ''' <summary>
    ''' A peer for what pyftpdlib does not show: it sends the listing a.txt, b.txt in two parts,
    ''' and, as the protocol asks, takes RNTO only right after RNFR.
    ''' </summary>
    Private Shared Function StartScriptedPeer() As Net.Sockets.TcpListener
        Dim peer As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        peer.Start()
        Threading.Tasks.Task.Run(
            Sub()
                Using control As Net.Sockets.Socket = peer.AcceptSocket(), commands As New StreamReader(New Net.Sockets.NetworkStream(control))
                    Dim reply = Sub(line As String) control.Send(Text.Encoding.ASCII.GetBytes(line & vbCrLf))
                    Dim data As Net.Sockets.TcpListener = Nothing
                    Dim previous As String = ""
                    reply("220 Ready")
                    Dim command As String = commands.ReadLine()
                    Do Until command Is Nothing
                        Select Case command.Split(" "c)(0)
                            Case "USER" : reply("230 Logged in")
                            Case "PASV"
                                data = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
                                data.Start()
                                Dim port As Integer = CType(data.LocalEndpoint, Net.IPEndPoint).Port
                                ' The data port is sent as high byte and low byte. For example,
                                ' port 50000 gives 195,80, since 195 × 256 + 80 = 50000.
                                reply("227 Entering Passive Mode (127,0,0,1," & (port >> 8) & "," & (port And 255) & ")")
                            Case "NLST"
                                reply("150 Listing")
                                ' AcceptSocket blocks until the client opens the data connection
                                ' announced by PASV.
                                Using listing As Net.Sockets.Socket = data.AcceptSocket()
                                    For Each part As String In {"a.txt" & vbCrLf, "b.txt" & vbCrLf}
                                        ' The pauses make the two names arrive as separate sends,
                                        ' so a client that reads once would see only a.txt.
                                        Threading.Thread.Sleep(300)
                                        Try
                                            listing.Send(Text.Encoding.ASCII.GetBytes(part))
                                        Catch ex As Net.Sockets.SocketException
                                        End Try
                                    Next
                                End Using
                                data.Stop()
                                reply("226 Done")
                            Case "RNFR" : reply("350 Ready for RNTO")
                            ' RNTO is accepted only when the command just before it was RNFR.
                            Case "RNTO" : reply(If(previous.StartsWith("RNFR"), "250 Renamed", "503 Bad sequence of commands"))
                            Case Else : reply("200 OK")
                        End Select
                        previous = command
                        command = commands.ReadLine()
                    Loop
                End Using
            End Sub)
        Return peer
    End Function

    <Fact>
    Public Sub G5_AListingInPartsIsReadWholeAndRenameFollowsRightAfterItsFrom()
        Dim peer As Net.Sockets.TcpListener = StartScriptedPeer()
        ' The peer answers USER with 230, so the empty password is never asked for.
        Dim client As FtpClient = FtpClient.Create("127.0.0.1", "tester", "", "", 10, CType(peer.LocalEndpoint, Net.IPEndPoint).Port)
        Assert.Equal({"a.txt", "b.txt"}, client.GetFileList("").Cast(Of String))
        client.RenameFile("a.txt", "c.txt")
        ' The peer never sends such text, so the "already exists" refusal comes from the client
        ' itself. b.txt is one of the names the peer lists.
        Assert.Contains("already exists", Assert.ThrowsAny(Of Exception)(Sub() client.RenameFile("a.txt", "b.txt")).Message)
        client.Quit()
        peer.Stop()
    End Sub

    <Fact>
    Public Sub G5_RefusalsRaiseFTPClientExceptionWithTheServersCode()
        ' The wrong password makes the server answer 530, which surfaces as the exception's
        ' FTPResultCode.
        Assert.Equal(530, Assert.Throws(Of FTPClientException)(Sub() FtpClient.Create("127.0.0.1", "tester", "wrong", "", 10, Server.Port)).FTPResultCode)

        Dim client As FtpClient = Connect()
        Assert.Equal(550, Assert.Throws(Of FTPClientException)(Sub() client.DeleteFile("missing.txt")).FTPResultCode)
        Assert.Equal(550, Assert.Throws(Of FTPClientException)(Sub() client.ChangeDir("missing", False)).FTPResultCode)
        Dim refusal As FTPClientException = Assert.Throws(Of FTPClientException)(Sub() client.RenameFile("missing.txt", "other.txt"))
        Assert.Equal(550, refusal.FTPResultCode)
        Assert.StartsWith("FTPClient Runtime Error: ", refusal.Message)
        ' Text mode is switched on here, and a missing file still gives 550 from GetFileSize.
        client.BinaryMode = False
        Assert.Equal(550, Assert.Throws(Of FTPClientException)(Sub() client.GetFileSize("missing.txt")).FTPResultCode)
        ' "../escape.txt" would resolve outside LocalFolder, and the download is refused with a
        ' message saying so.
        Assert.Contains("outside", Assert.ThrowsAny(Of Exception)(Sub() client.DownloadFile("missing.txt", "../escape.txt")).Message)
        client.Quit()

        ' FreePort supplies a port with nothing listening, so the connection itself fails.
        Assert.Contains("Couldn't connect", Assert.ThrowsAny(Of Exception)(Sub() FtpClient.Create("127.0.0.1", "", "", "", 10, FreePort())).Message)
    End Sub

End Class
