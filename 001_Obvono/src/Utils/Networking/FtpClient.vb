Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Namespace Utils.Networking
	Class FtpClient
		Private Const FBufferSize As Integer = 512

		Private FEncoding As Text.Encoding = Text.Encoding.Default
		Private Fserver As String = ""
		Private FremotePath As String = "."
		Private Fusername As String = "anonymous"
		Private Fpassword As String = "anonymous@anonymous.net"
		Private FLocalPath As String = Path.GetTempPath
		Private Fmessage As String = ""
		Private Fresult As String = ""
		Private FPort As Integer = 21
		Private FBytes As Integer = 0
		Private FResultCode As Integer = 0
		Private FBinMode As Boolean = False
		Private FBuffer(FBufferSize) As Byte
		Private FClientSocket As Socket = Nothing
		Private FTimeoutSeconds As Integer = 30
		Private FIsConnected As Boolean = False
		Private FPending As String = ""

		' simple Factory Method
		Public Shared Function Create(ByVal theServer As String, Optional ByVal theUser As String = "", Optional ByVal thePassword As String = "", Optional ByVal InitalDir As String = "", Optional ByVal TimeoutSecs As Integer = 30, Optional ByVal PortNr As Integer = 21, Optional ByVal theLocalPath As String = "") As FtpClient

			' create Instance
			Dim rObj As New FtpClient

			With rObj
				' import values
				.Fserver = theServer
				If theUser <> "" Then  ' custom username was specified
					.Fusername = theUser
				End If
				If thePassword <> "" Then  ' custom password was specified
					.Fpassword = thePassword
				End If
				If theLocalPath <> "" Then
					.FLocalPath = theLocalPath
				End If
				.FTimeoutSeconds = TimeoutSecs
				.FPort = PortNr

				' open connection
				.Connect()

				' go to initial directory
				If InitalDir <> "" Then
					.ChangeDir(InitalDir)
				End If
			End With

			' deliver instance
			Return rObj
		End Function

		''' <summary>
		''' port number
		''' </summary>
		Public ReadOnly Property Port() As Integer
			Get
				Return FPort
			End Get
		End Property

		''' <summary>
		''' host/server name or ip
		''' </summary>
		Public ReadOnly Property Server() As String
			Get
				Return Fserver
			End Get
		End Property

		''' <summary>
		''' current path on remote server (for download/upload/dir)
		''' </summary>
		Public ReadOnly Property CurrentPath() As String
			Get
				Return FremotePath
			End Get
		End Property

		''' <summary>
		''' currently logged in username
		''' </summary>
		Public ReadOnly Property Username() As String
			Get
				Return Fusername
			End Get
		End Property

		''' <summary>
		''' currently local working path (for uplaoding/downloading)
		''' </summary>
		Public Property LocalPath() As String
			Get
				Return FLocalPath
			End Get
			Set(ByVal value As String)
				FLocalPath = value
			End Set
		End Property

		''' <summary>
		''' number of seconds to use as timeout interval
		''' </summary>
		Public Property Timeout() As Integer
			Get
				Return FTimeoutSeconds
			End Get
			Set(ByVal value As Integer)
				FTimeoutSeconds = value
			End Set
		End Property

		''' <summary>
		''' changes binary mode -- doesn't post any notification
		''' if a transfer is already in progress, setting this 
		''' property will not affect the transfer in progress!
		''' </summary>
		Public Property BinaryMode() As Boolean
			Get
				Return FBinMode
			End Get
			Set(ByVal value As Boolean)
				If value <> FBinMode Then
					' update value
					FBinMode = value
					' update BM only if allready connected
					If FIsConnected Then
						ChangeBinMode()
					End If
				End If
			End Set
		End Property


#Region " Asynchron variants"

		'' define the callbacks to inform method's completion
		Private Delegate Sub ConnectCallback()
		Private Delegate Sub QuitCallback()
		Private Delegate Sub DownloadFileCallback(ByVal RemoteFileName As String, ByVal LocalFileName As String, ByVal ResumeFile As Boolean)
		Private Delegate Function DownloadStreamCallback(ByVal RemoteFileName As String) As IO.MemoryStream
		Private Delegate Sub UploadFileCallback(ByVal LocalFileName As String, ByVal RemoteFileName As String, ByVal ResumeFile As Boolean)
		Private Delegate Sub UploadStreamCallback(ByVal theStream As IO.Stream, ByVal RemoteFileName As String)

		''' <summary>
		''' open connection asynchronous
		''' </summary>
		''' <param name="theCallback">delegate address of calling method</param>
		''' <returns>IAsyncResult</returns>
		Public Function BeginConnect(ByVal theCallback As AsyncCallback) As IAsyncResult
			Dim myC As New ConnectCallback(AddressOf Connect)
			Return myC.BeginInvoke(theCallback, Nothing)
		End Function

		''' <summary>
		''' quitting ftp connection asynchronous
		''' </summary>
		''' <param name="theCallback">delegate of calling method</param>
		''' <returns>IAsyncResult</returns>
		''' <remarks>use control.invoke() for control level accessing</remarks>
		Public Function BeginQuit(ByVal theCallback As AsyncCallback) As IAsyncResult
			Dim myC As New QuitCallback(AddressOf Quit)
			Return myC.BeginInvoke(theCallback, Nothing)
		End Function

		''' <summary>
		''' downloads a remote file asynchronous
		''' </summary>
		''' <param name="RemoteFileName">filename on remote server</param>
		''' <param name="LocalFileName">local filename or blank if you want to use the same name</param>
		''' <param name="ResumeFile">blank or false if you dont want to resume a previous unfinished download</param>
		''' <param name="theCallback">delegate of calling method</param>
		''' <returns>IAsyncResult</returns>
		''' <remarks>use control.invoke() for control level accessing</remarks>
		Public Function BeginDownloadFile(ByVal RemoteFileName As String, ByVal LocalFileName As String, ByVal ResumeFile As Boolean, ByVal theCallback As AsyncCallback) As IAsyncResult
			Dim myC As New DownloadFileCallback(AddressOf DownloadFile)
			Return myC.BeginInvoke(RemoteFileName, LocalFileName, ResumeFile, theCallback, Nothing)
		End Function

		''' <summary>
		''' downloads a remote file and returns it as a stream
		''' </summary>
		''' <param name="RemoteFileName">remote file name</param>
		''' <param name="theCallback">delegate of calling method</param>
		''' <returns>IAsyncResult</returns>
		Public Function BeginDownloadStream(ByVal RemoteFileName As String, ByVal theCallback As AsyncCallback) As IAsyncResult
			Dim myC As New DownloadStreamCallback(AddressOf DownloadStream)
			Return myC.BeginInvoke(RemoteFileName, theCallback, Nothing)
		End Function

		''' <summary>
		''' uploads a local file to the server asynchronous
		''' </summary>
		''' <param name="LocalFileName">local file name</param>
		''' <param name="RemoteFileName">remote filename or blank if you want to use the same name</param>
		''' <param name="ResumeFile">true if you want to try to resume an unfinished upload</param>
		''' <param name="theCallback">delegate of calling method</param>
		''' <returns>IAsyncResult</returns>
		''' <remarks>use control.invoke() for control level accessing</remarks>
		Public Function BeginUploadFile(ByVal LocalFileName As String, ByVal RemoteFileName As String, ByVal ResumeFile As Boolean, ByVal theCallback As AsyncCallback) As IAsyncResult
			Dim myC As New UploadFileCallback(AddressOf UploadFile)
			Return myC.BeginInvoke(LocalFileName, RemoteFileName, ResumeFile, theCallback, Nothing)
		End Function

		''' <summary>
		''' uploads a stream to the server
		''' </summary>
		''' <param name="theStream">stream to upload</param>
		''' <param name="RemoteFileName">remote file name</param>
		''' <param name="theCallback">delegate of calling method</param>
		''' <remarks>use control.invoke() for control level accessing</remarks>
		Public Function BeginUploadStream(ByVal theStream As IO.Stream, ByVal RemoteFileName As String, ByVal theCallback As AsyncCallback) As IAsyncResult
			Dim myC As New UploadStreamCallback(AddressOf UploadStream)
			Return myC.BeginInvoke(theStream, RemoteFileName, theCallback, Nothing)
		End Function

#End Region

#Region " Connection Methods "

		''' <summary>
		''' only used for connection compatibility
		''' </summary>
		Public Sub Connect()
			OpenConnection()
		End Sub

		''' <summary>
		''' closing ftp connection
		''' </summary>
		''' <remarks>always call this if done</remarks>
		Public Sub Quit()
			If Assigned(FClientSocket) Then SendCommand("QUIT")
			CloseConnection()
		End Sub

#End Region

#Region " Commands "

		''' <summary>
		''' retrieves file list from server current working dir
		''' </summary>
		''' <returns>string list</returns>
		Public Function GetFileList() As StringList
			Return GetFileList("*.*")
		End Function

		''' <summary>
		''' retrieves file list of server current working dir
		''' </summary>
		''' <param name="FileMask">only files with this mask</param>
		''' <returns>string list</returns>
		Public Function GetFileList(ByVal FileMask As String) As StringList
			If Not FIsConnected Then OpenConnection()

			' init data connection
			Dim FTPDataSocket As Socket = CreateDataSocket()

			' request file list
			SendCommand("NLST " & FileMask)
			' check for success
			If Not ((FResultCode = 150) Or (FResultCode = 125)) Then
				FTPDataSocket.Close()
				ThrowDefaultException()
			End If

			Fmessage = ""
			Dim ProcessExit As Date = Now.AddSeconds(FTimeoutSeconds)
			Dim BytesTransferred As Integer
			Do Until ProcessExit <= Now
				BytesTransferred = FTPDataSocket.Receive(FBuffer, FBuffer.Length, SocketFlags.None)
				Fmessage &= FEncoding.GetString(FBuffer, 0, BytesTransferred)

				If BytesTransferred <= 0 Then Exit Do

				Threading.Thread.Sleep(10)
			Loop
			FTPDataSocket.Close()

			Dim RetVal As StringList
			If Fmessage.IndexOf("No such file or directory") > -1 Then
				' we got no files
				RetVal = New StringList
			Else
				' we got files
				Dim TmpNames As String() = Fmessage.Replace(vbCr, "").Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
				RetVal = StringList.CreateByArray(TmpNames)
			End If

			ReadResponse()

			If FResultCode <> 226 Then
				RetVal.Clear()
			End If

			Return RetVal
		End Function

		''' <summary>
		''' gets the bytesize of Filename on remote server
		''' </summary>
		''' <param name="theFileName">file to check size of</param>
		''' <returns>size of remote file</returns>
		Public Function GetFileSize(ByVal theFileName As String) As Long
			Dim RetVal As Long = 0

			If Not FIsConnected Then OpenConnection()

			SendCommand("SIZE " & theFileName)
			If FResultCode = 213 Then ' ok
				RetVal = Long.Parse(Fresult.Substring(4))
			Else
				ThrowDefaultException()
			End If

			Return RetVal
		End Function

		''' <summary>
		''' deletes a file on remote server
		''' </summary>
		''' <param name="theFileName">file to delete</param>
		Public Sub DeleteFile(ByVal theFileName As String)
			If Not FIsConnected Then OpenConnection()
			SendCommand("DELE " & theFileName)
			If FResultCode <> 250 Then ThrowDefaultException()
		End Sub

		''' <summary>
		''' renames a file on the remote server
		''' </summary>
		''' <param name="oldFileName">current file name</param>
		''' <param name="newFileName">new file name</param>
		''' <param name="OverwriteTarget">false if you want to check if target file allready exists</param>
		''' <remarks>
		''' renaming means also file move, so you can move a file to another
		''' directory by specifing a full path in the newfilename
		''' </remarks>
		Public Sub RenameFile(ByVal oldFileName As String, ByVal newFileName As String, Optional ByVal OverwriteTarget As Boolean = False)
			If Not FIsConnected Then OpenConnection()

			If (Not OverwriteTarget) AndAlso (GetFileList.IndexOf(newFileName) > -1) Then
				Throw New Exception("File '" & newFileName & "' already exists")
			Else
				SendCommand("RNFR " & oldFileName)
				If FResultCode <> 350 Then ThrowDefaultException()
				SendCommand("RNTO " & newFileName)
				If FResultCode <> 250 Then ThrowDefaultException()
			End If
		End Sub

		''' <summary>
		''' make directory on remote
		''' </summary>
		''' <param name="DirName">directory name to create</param>
		Public Sub MakeDir(ByVal DirName As String)
			If Not FIsConnected Then OpenConnection()
			SendCommand("MKD " & DirName)
			If (FResultCode <> 250) And (FResultCode <> 257) Then ThrowDefaultException()
		End Sub

		''' <summary>
		''' removes a directory on remote
		''' </summary>
		''' <param name="DirName">directory to remove</param>
		Public Sub RemoveDir(ByVal DirName As String)
			If Not FIsConnected Then OpenConnection()
			SendCommand("RMD " & DirName)
			If FResultCode <> 250 Then ThrowDefaultException()
		End Sub

		''' <summary>
		''' changeding directory on remote if not exist creates it
		''' </summary>
		''' <param name="DirName">directory to changeding (created, if not avail)</param>
		''' <remarks>
		''' set is optional parameter,CreateIfNotExists to false if you 
		''' don't want to create the new directory and throw exception instead
		''' </remarks>
		Public Sub ChangeDir(ByVal DirName As String, Optional ByVal CreateIfNotExists As Boolean = True)
			If (DirName <> "") And (DirName <> ".") Then
				If Not FIsConnected Then OpenConnection()
				SendCommand("CWD " & DirName)
				If (FResultCode = 550) And CreateIfNotExists Then
					' we can't change to a directory that doen't exist
					' so attempt to create it and then change to it
					MakeDir(DirName)
					ChangeDir(DirName)
					' and the end of the line for this call anyway
					Exit Sub
				ElseIf FResultCode <> 250 Then
					ThrowDefaultException()
				End If
				SendCommand("PWD")
				If FResultCode <> 257 Then ThrowDefaultException()
				FremotePath = Fmessage.Split(""""c)(1)
			End If
		End Sub

		''' <summary>
		''' downloads a file
		''' </summary>
		''' <param name="RemoteFileName">name of file on server</param>
		''' <param name="LocalFileName">name of local file</param>
		''' <param name="ResumeFile">true if you want to try to resume an unfinished download</param>
		Public Sub DownloadFile(ByVal RemoteFileName As String, Optional ByVal LocalFileName As String = "", Optional ByVal ResumeFile As Boolean = False)
			Dim StartPos As Integer = 0

			If Not FIsConnected Then OpenConnection()
			If LocalFileName = "" Then LocalFileName = RemoteFileName

			Dim LocalP As String = GetLocalFilePath(LocalFileName)
			Dim myStream As New FileStream(LocalP, FileMode.OpenOrCreate)

			'init data connection
			Dim FTPDataSocket As Socket = CreateDataSocket()

			If ResumeFile Then
				StartPos = CType(myStream.Length, Integer)
				If StartPos > 0 Then
					SendCommand("REST " & StartPos)
					If FResultCode <> 350 Then
						StartPos = 0
					Else
						myStream.Seek(StartPos, SeekOrigin.Begin)
					End If
				End If
			End If
			' a download that does not resume replaces the local file's content
			If StartPos = 0 Then myStream.SetLength(0)

			SendCommand("RETR " & RemoteFileName)
			If Not ((FResultCode = 150) Or (FResultCode = 125)) Then
				myStream.Close()
				FTPDataSocket.Close()
				ThrowDefaultException()
			End If
			Dim ProcessExit As Date = Now.AddHours(1)
			Do Until ProcessExit <= Now
				FBytes = FTPDataSocket.Receive(FBuffer, FBuffer.Length, SocketFlags.None)
				myStream.Write(FBuffer, 0, FBytes)
				If FBytes <= 0 Then Exit Do
				Threading.Thread.Sleep(10)
			Loop
			myStream.Close()
			If FTPDataSocket.Connected Then FTPDataSocket.Close()
			ReadResponse()
			If (FResultCode <> 226) And (FResultCode <> 250) Then ThrowDefaultException()
		End Sub

		''' <summary>
		''' downloads a file in stream
		''' </summary>
		''' <param name="RemoteFileName">remote name of file</param>
		''' <returns>a memory stream</returns>
		Public Function DownloadStream(ByVal RemoteFileName As String) As IO.MemoryStream
			Dim RetVal As New MemoryStream()
			If Not FIsConnected Then OpenConnection()

			' start download
			Dim FTPDataSocket As Socket = CreateDataSocket()
			SendCommand("RETR " & RemoteFileName)
			If Not ((FResultCode = 150) Or (FResultCode = 125)) Then
				FTPDataSocket.Close()
				ThrowDefaultException()
			End If
			Dim ProcessExit As Date = Now.AddHours(1)
			Do Until ProcessExit <= Now
				FBytes = FTPDataSocket.Receive(FBuffer, FBuffer.Length, SocketFlags.None)
				RetVal.Write(FBuffer, 0, FBytes)
				If FBytes <= 0 Then Exit Do
			Loop

			If FTPDataSocket.Connected Then FTPDataSocket.Close()

			' download report
			ReadResponse()
			If (FResultCode <> 226) And (FResultCode <> 250) Then ThrowDefaultException()

			' deliver from its start
			RetVal.Position = 0
			Return RetVal
		End Function

		''' <summary>
		''' uploads a file
		''' </summary>
		''' <param name="LocalFileName">name of local file</param>
		''' <param name="RemoteFileName">remote file name</param>
		''' <param name="ResumeFile">true, if you want to resume an unfinished upload</param>
		Public Sub UploadFile(ByVal LocalFileName As String, Optional ByVal RemoteFileName As String = "", Optional ByVal ResumeFile As Boolean = False)
			Dim StartPos As Integer = 0
			If Not FIsConnected Then OpenConnection()
			If RemoteFileName = "" Then RemoteFileName = LocalFileName

			Dim LocalP As String = FLocalPath & Path.DirectorySeparatorChar & LocalFileName
			Dim myStream As New FileStream(LocalP, FileMode.Open)

			'check if we want to resume a file
			If ResumeFile Then
				Try
					BinaryMode = True
					StartPos = CType(GetFileSize(RemoteFileName), Integer)
					If myStream.Length < StartPos Then
						StartPos = 0
					ElseIf myStream.Length = StartPos Then
						myStream.Close()
						' file already fully transfered
						Exit Sub
					End If
				Catch ex As Exception
					StartPos = 0
				End Try
			End If

			'set the startpos if the upload is resumed
			Dim FTPDataSocket As Socket = CreateDataSocket()

			If StartPos > 0 Then
				SendCommand("REST " & StartPos)
				If FResultCode <> 350 Then
					StartPos = 0
				Else
					myStream.Seek(StartPos, SeekOrigin.Begin)
				End If
			End If

			SendCommand("STOR " & RemoteFileName)
			If Not ((FResultCode = 125) Or (FResultCode = 150)) Then
				myStream.Close()
				FTPDataSocket.Close()
				ThrowDefaultException()
			End If
			Dim ProcessExit As Date = Now.AddHours(1)
			Do Until ProcessExit <= Now
				FBytes = myStream.Read(FBuffer, 0, FBuffer.Length)
				If FBytes <= 0 Then Exit Do
				FTPDataSocket.Send(FBuffer, FBytes, SocketFlags.None)
				Threading.Thread.Sleep(10)
			Loop
			myStream.Close()
			If FTPDataSocket.Connected Then FTPDataSocket.Close()
			ReadResponse()
			If (FResultCode <> 226) And (FResultCode <> 250) Then ThrowDefaultException()
		End Sub

		''' <summary>
		''' uploads a stream to the server
		''' </summary>
		''' <param name="theStream">stream to upload</param>
		''' <param name="RemoteFileName">remote file name</param>
		Public Sub UploadStream(ByVal theStream As IO.Stream, ByVal RemoteFileName As String)
			If Not FIsConnected Then OpenConnection()

			Dim FTPDataSocket As Socket = CreateDataSocket()

			SendCommand("STOR " & RemoteFileName)
			If Not ((FResultCode = 125) Or (FResultCode = 150)) Then
				FTPDataSocket.Close()
				ThrowDefaultException()
			End If
			Dim ProcessExit As Date = Now.AddHours(1)

			theStream.Seek(0, SeekOrigin.Begin)
			Do Until ProcessExit <= Now
				FBytes = theStream.Read(FBuffer, 0, FBuffer.Length)
				If FBytes <= 0 Then Exit Do
				Try
					FTPDataSocket.Send(FBuffer, FBytes, SocketFlags.None)
				Catch ex As Exception
					Threading.Thread.Sleep(50)
					FTPDataSocket.Send(FBuffer, FBytes, SocketFlags.None)
				End Try
				Threading.Thread.Sleep(10)
			Loop

			If FTPDataSocket.Connected Then FTPDataSocket.Close()

			ReadResponse()

			If (FResultCode <> 226) And (FResultCode <> 250) Then ThrowDefaultException()
		End Sub

#End Region

#Region " Helper Methods "

		''' <summary>
		''' open FtpClientSocket connection and wait for OK
		''' </summary>
		Private Sub OpenConnection()
			Dim myServerAddress As IPAddress
			Dim myEndPoint As IPEndPoint
			Try
				FClientSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
				myServerAddress = Array.Find(Dns.GetHostEntry(Fserver).AddressList, Function(a) a.AddressFamily = AddressFamily.InterNetwork)
				myEndPoint = New IPEndPoint(myServerAddress, FPort)
				FClientSocket.Connect(myEndPoint)
			Catch ex As Exception
				CloseConnection()
				Throw New Exception("Couldn't connect to remote server '" & Fserver & "'", ex)
			End Try

			ReadResponse()

			If FResultCode <> 220 Then
				Quit()
				ThrowDefaultException()
			End If

			SendCommand("USER " & Fusername)

			If FResultCode <> 331 And FResultCode <> 230 Then ' login ok - no pwd needed...
				CloseConnection()
				ThrowDefaultException()
			End If

			If FResultCode <> 230 Then ' only work if no password is needed...
				SendCommand("PASS " & Fpassword)
				If FResultCode <> 202 And FResultCode <> 230 Then
					CloseConnection()
					ThrowDefaultException()
				End If
			End If

			ChangeBinMode()

			FIsConnected = True
		End Sub

		''' <summary>
		''' builds the local file path below the local working path
		''' </summary>
		''' <param name="theFileName">local file name</param>
		''' <returns>local file path</returns>
		Private Function GetLocalFilePath(ByVal theFileName As String) As String
			Dim LocalP As String = FLocalPath & Path.DirectorySeparatorChar & theFileName
			Dim BaseDir As String = Path.GetFullPath(FLocalPath & Path.DirectorySeparatorChar)
			If Not Path.GetFullPath(LocalP).StartsWith(BaseDir, StringComparison.OrdinalIgnoreCase) Then
				Throw New Exception("Local file '" & theFileName & "' is outside of '" & FLocalPath & "'")
			End If
			Return LocalP
		End Function

		''' <summary>
		''' close connection and release socket
		''' </summary>
		Private Sub CloseConnection()
			If Assigned(FClientSocket) Then
				FClientSocket.Close()
				FClientSocket = Nothing
			End If
			FPending = ""
			FIsConnected = False
		End Sub

		''' <summary>
		''' send a command to the ftp server
		''' </summary>
		''' <param name="theCmd">command string</param>
		''' <param name="DoReadResponse">optional flag if read response is executed on command send</param>
		''' <returns>true if trasmission complete</returns>
		Private Function SendCommand(ByVal theCmd As String, Optional ByVal DoReadResponse As Boolean = True) As Boolean
			Dim RetVal As Boolean = False
			Dim myCmd As String = theCmd & vbNewLine
			Dim myBytes As Byte() = FEncoding.GetBytes(myCmd.ToCharArray)
			If Assigned(FClientSocket) Then
				If FClientSocket.Send(myBytes, myBytes.Length, SocketFlags.None) = myBytes.Length Then RetVal = True
				If DoReadResponse Then ReadResponse()
			End If
			Return RetVal
		End Function

		''' <summary>
		''' read a response from the ftp Server
		''' </summary>
		''' <remarks>only for internal use</remarks>
		Private Sub ReadResponse()
			Fmessage = ""
			Fresult = ReadLine() 'get result of server response
			If Fresult.Length > 3 Then
				FResultCode = Integer.Parse(Fresult.Substring(0, 3))
			Else
				Fresult = ""
				FResultCode = 0
			End If
		End Sub

		''' <summary>
		''' read a line of response from the server
		''' </summary>
		''' <returns>a string containing a single line of response</returns>
		Private Function ReadLine() As String
			Dim RetV As String = ""
			' replies that arrive together wait in FPending, each call takes the next line
			Dim LineEnd As Integer = FPending.IndexOf(vbLf)

			Do While LineEnd = -1
				FBytes = FClientSocket.Receive(FBuffer, FBuffer.Length, SocketFlags.None)
				If FBytes = 0 Then FPending &= vbLf ' connection closed
				FPending &= FEncoding.GetString(FBuffer, 0, FBytes)
				LineEnd = FPending.IndexOf(vbLf)
			Loop
			Fmessage = FPending.Substring(0, LineEnd).Replace(vbCr, "")
			FPending = FPending.Substring(LineEnd + 1)

			If Fmessage.Length > 4 And Not Fmessage.Substring(3, 1).Equals(" ") Then
				RetV = ReadLine()
			Else
				RetV = Fmessage
			End If

			Return RetV
		End Function

		''' <summary>
		''' creates a new socket for data transfer
		''' PASV-Command is used
		''' </summary>
		''' <returns>new data transfer socket</returns>
		''' <remarks>opens a PASV connection bz reading the PASV respond and extracts the IP and port details from it</remarks>
		Private Function CreateDataSocket() As Socket
			Dim PortSplit(6) As Integer

			Dim intIndex As Integer = 0
			Dim strTemp As String = ""

			SendCommand("PASV")
			If FResultCode <> 227 Then ThrowDefaultException()

			' Get the PASV line
			Dim intBeginPos As Integer = Fresult.IndexOf("(")
			Dim intEndPos As Integer = Fresult.IndexOf(")")

			Dim strString As String = Fresult.Substring(intBeginPos + 1, intEndPos - intBeginPos - 1)

			Dim I As Integer
			Dim c As Char

			For I = 0 To strString.Length - 1
				If intIndex > 6 Then Exit For
				c = Char.Parse(strString.Substring(I, 1))
				If Char.IsDigit(c) Then
					strTemp = strTemp + c
				ElseIf c <> "," Then
					Throw New Exception("Malformed PASV result: " & Fresult)
				End If

				If c = "," Or I + 1 = strString.Length Then
					Try
						PortSplit(intIndex) = Integer.Parse(strTemp)
						strTemp = ""
						intIndex += 1
					Catch ex As Exception
						Throw New Exception("Malformed PASV result (not supported?): " & Fresult, ex)
					End Try
				End If
			Next

			' Concatenate the IP address, and calculate the port
			Dim strIP As String = PortSplit(0) & "." & PortSplit(1) & "." & PortSplit(2) & "." & PortSplit(3)
			Dim intPort As Integer = (PortSplit(4) << 8) + PortSplit(5)

			Dim RetData As Socket

			Try
				RetData = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
				Dim myEndPoint As New IPEndPoint(Dns.GetHostEntry(strIP).AddressList(0), intPort)
				RetData.Connect(myEndPoint)
			Catch ex As Exception
				If Assigned(RetData) Then RetData.Close()
				Throw New Exception("Can't connect to remote server", ex)
			End Try

			Return RetData
		End Function

		''' <summary>
		''' changes transfer mode to binary or ascii
		''' </summary>
		''' <remarks>
		''' for download resume or upload resume the mode _
		''' must be binary otherwise the restart point _
		''' will be corrupted by CrLf translation 
		''' </remarks>
		Private Sub ChangeBinMode()
			If FBinMode Then
				SendCommand("TYPE I")
			Else
				SendCommand("TYPE A")
			End If
			If FResultCode <> 200 Then ThrowDefaultException()
		End Sub

		''' <summary>
		''' creates an exception corresponding to resulting string
		''' </summary>
		Private Sub ThrowDefaultException()
			Throw New FTPClientException("FTPClient Runtime Error: " & Mid(Fresult, 5), FResultCode)
		End Sub

#End Region

	End Class

#Region " extended exceptions "

	Class FTPClientException
		Inherits Exception

		Private FCode As Integer

		Public Sub New(ByVal theMessage As String, ByVal resCode As Integer)
			MyBase.New(theMessage)
			FCode = resCode
		End Sub

		Public ReadOnly Property FTPResultCode() As Integer
			Get
				Return FCode
			End Get
		End Property

	End Class

#End Region

End Namespace
