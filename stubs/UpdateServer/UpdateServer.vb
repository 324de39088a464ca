' STAND-IN: the update web service that AppUpdaterClient and ApplicationUpdater call can't be had,
' so this small HttpListener program answers in its place, from a data folder:
'   POST <prefix>update.asmx       SOAP 1.1 GetCurrentVersion(applicationGuid), GetFileList(versionId)
'   GET  <prefix>download.aspx?id= the bytes of the file with that FileGuid
' The data folder holds one folder per application, named by its GUID, with version.txt
' (ApplicationName, ApplicationMainExeFile, CurrentVersion, CurrentVersionGuid, NewFeatures,
' ReleaseDate as key=value lines) and the release's files below files/.
' Start: mono UpdateServer.exe <prefix such as http://localhost:8085/appupdater/> <data folder>
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

Public Module UpdateServer

    Private Const cSoap As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const cService As String = "http://updater.example/"

    Public Sub Main(ByVal args As String())
        If args.Length <> 2 Then
            Console.WriteLine("Usage: UpdateServer.exe <prefix such as http://localhost:8085/appupdater/> <data folder>")
            Environment.Exit(1)
        End If
        Dim listener As New HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Console.WriteLine("Update server stand-in listening on " & args(0))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context, args(1))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal dataFolder As String)
        Dim requestPath As String = context.Request.Url.AbsolutePath.ToLowerInvariant()
        If requestPath.EndsWith("/update.asmx") AndAlso context.Request.HttpMethod = "POST" Then
            Dim request As New XmlDocument()
            request.Load(context.Request.InputStream)
            Dim names As New XmlNamespaceManager(request.NameTable)
            names.AddNamespace("soap", cSoap)
            Dim operation As XmlElement = CType(request.SelectSingleNode("/soap:Envelope/soap:Body/*", names), XmlElement)
            Dim argument As String = operation.InnerText.Trim()
            Try
                Dim answerBody As Action(Of XmlWriter)
                Select Case operation.LocalName
                    Case "GetCurrentVersion"
                        Dim info As Dictionary(Of String, String) = ReadInfo(FindApplication(dataFolder, argument))
                        answerBody = Sub(writer) WriteVersionInfo(writer, info)
                    Case "GetFileList"
                        Dim files As List(Of String()) = ListFiles(FindVersion(dataFolder, argument))
                        answerBody = Sub(writer) WriteFileList(writer, files)
                    Case Else
                        Throw New ArgumentException("Unknown operation '" & operation.LocalName & "'")
                End Select
                WriteSoap(context.Response, 200, Sub(writer)
                                                     writer.WriteStartElement(operation.LocalName & "Response", cService)
                                                     writer.WriteStartElement(operation.LocalName & "Result", cService)
                                                     answerBody(writer)
                                                     writer.WriteEndElement()
                                                     writer.WriteEndElement()
                                                 End Sub)
            Catch ex As Exception
                WriteSoap(context.Response, 500, Sub(writer)
                                                     writer.WriteStartElement("soap", "Fault", cSoap)
                                                     writer.WriteElementString("faultcode", "soap:Server")
                                                     writer.WriteElementString("faultstring", ex.Message)
                                                     writer.WriteEndElement()
                                                 End Sub)
            End Try
        ElseIf requestPath.EndsWith("/download.aspx") Then
            Dim filePath As String = FindFile(dataFolder, context.Request.QueryString("id"))
            If filePath Is Nothing Then
                context.Response.StatusCode = 404
            Else
                Dim content As Byte() = File.ReadAllBytes(filePath)
                context.Response.ContentType = "application/octet-stream"
                context.Response.ContentLength64 = content.Length
                context.Response.OutputStream.Write(content, 0, content.Length)
            End If
        Else
            context.Response.StatusCode = 404
        End If
    End Sub

    Private Sub WriteSoap(ByVal response As HttpListenerResponse, ByVal status As Integer, ByVal body As Action(Of XmlWriter))
        response.StatusCode = status
        response.ContentType = "text/xml; charset=utf-8"
        Using writer As XmlWriter = XmlWriter.Create(response.OutputStream, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            writer.WriteStartElement("soap", "Envelope", cSoap)
            writer.WriteStartElement("soap", "Body", cSoap)
            body(writer)
            writer.WriteEndElement()
            writer.WriteEndElement()
        End Using
    End Sub

    Private Sub WriteVersionInfo(ByVal writer As XmlWriter, ByVal info As Dictionary(Of String, String))
        For Each name As String In New String() {"ApplicationGuid", "ApplicationName", "ApplicationMainExeFile", "CurrentVersionGuid", "CurrentVersion", "NewFeatures", "ReleaseDate"}
            If info.ContainsKey(name) Then
                Dim value As String = info(name)
                If name = "ReleaseDate" Then value = Date.Parse(value, CultureInfo.InvariantCulture).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
                writer.WriteElementString(name, cService, value)
            End If
        Next
    End Sub

    Private Sub WriteFileList(ByVal writer As XmlWriter, ByVal files As List(Of String()))
        For Each fileEntry As String() In files
            writer.WriteStartElement("FileInfo", cService)
            writer.WriteElementString("FileGuid", cService, fileEntry(0))
            writer.WriteElementString("VersionGuid", cService, fileEntry(1))
            writer.WriteElementString("FileName", cService, fileEntry(2))
            writer.WriteElementString("SubDirectory", cService, fileEntry(3))
            writer.WriteElementString("Size", cService, fileEntry(4))
            writer.WriteEndElement()
        Next
    End Sub

    ''' <summary>The application's folder, whose name is its GUID.</summary>
    Private Function FindApplication(ByVal dataFolder As String, ByVal applicationGuid As String) As String
        Dim wanted As Guid
        If Guid.TryParse(applicationGuid, wanted) Then
            For Each folder As String In Directory.GetDirectories(dataFolder)
                Dim found As Guid
                If Guid.TryParse(Path.GetFileName(folder), found) AndAlso found = wanted Then Return folder
            Next
        End If
        Throw New ArgumentException("Unknown application '" & applicationGuid & "'")
    End Function

    ''' <summary>The folder of the application whose current version has this id.</summary>
    Private Function FindVersion(ByVal dataFolder As String, ByVal versionId As String) As String
        Dim wanted As Guid
        If Guid.TryParse(versionId, wanted) Then
            For Each folder As String In Directory.GetDirectories(dataFolder)
                Dim info As Dictionary(Of String, String) = ReadInfo(folder)
                If info.ContainsKey("CurrentVersionGuid") AndAlso New Guid(info("CurrentVersionGuid")) = wanted Then Return folder
            Next
        End If
        Throw New ArgumentException("Unknown version '" & versionId & "'")
    End Function

    Private Function FindFile(ByVal dataFolder As String, ByVal fileId As String) As String
        Dim wanted As Guid
        If Guid.TryParse(fileId, wanted) Then
            For Each folder As String In Directory.GetDirectories(dataFolder)
                If File.Exists(Path.Combine(folder, "version.txt")) Then
                    For Each fileEntry As String() In ListFiles(folder)
                        If New Guid(fileEntry(0)) = wanted Then Return fileEntry(5)
                    Next
                End If
            Next
        End If
        Return Nothing
    End Function

    Private Function ReadInfo(ByVal applicationFolder As String) As Dictionary(Of String, String)
        Dim info As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        info("ApplicationGuid") = Path.GetFileName(applicationFolder)
        For Each line As String In File.ReadAllLines(Path.Combine(applicationFolder, "version.txt"))
            Dim pos As Integer = line.IndexOf("="c)
            If pos > 0 Then info(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
        Next
        Return info
    End Function

    ''' <summary>
    ''' Each file below files/: FileGuid, VersionGuid, FileName, SubDirectory, Size and its path.
    ''' The FileGuid is the MD5 of version and relative path, so it stays the same between runs.
    ''' </summary>
    Private Function ListFiles(ByVal applicationFolder As String) As List(Of String())
        Dim versionGuid As String = New Guid(ReadInfo(applicationFolder)("CurrentVersionGuid")).ToString("D")
        Dim filesFolder As String = Path.Combine(applicationFolder, "files")
        Dim result As New List(Of String())
        If Not Directory.Exists(filesFolder) Then Return result
        Dim paths As String() = Directory.GetFiles(filesFolder, "*", SearchOption.AllDirectories)
        Array.Sort(paths, StringComparer.Ordinal)
        For Each filePath As String In paths
            Dim relative As String = filePath.Substring(filesFolder.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c)
            Dim subDirectory As String = ""
            If relative.Contains("/") Then subDirectory = relative.Substring(0, relative.LastIndexOf("/"c))
            Dim fileGuid As New Guid(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(versionGuid & "/" & relative)))
            result.Add(New String() {fileGuid.ToString("D"), versionGuid, Path.GetFileName(filePath), subDirectory, New FileInfo(filePath).Length.ToString(CultureInfo.InvariantCulture), filePath})
        Next
        Return result
    End Function

End Module
