Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Web.Services.Protocols

Imports Obvono.Utils.ObvonoGlobal


Namespace Updater.UpdateProcess
''' <summary>
''' Runs the update for one application as a fixed chain: the service URL is set, the current
''' version is requested asynchronously, its completion requests the file list, and that completion
''' downloads every file synchronously and then writes them beside the running assembly. Status
''' lines and the progress bar go through SetState, which also pumps messages so the cancel button
''' still works during the blocking downloads. FIsInProccess is the flag shared between the chain
''' and the closing handler: clearing it stops the download loop, and once it is false, closing the
''' form starts the application.
''' </summary>
Public Class FrmUpdater

    'Global vars filled by class
    Public ServerUrl As String
    Public ApplicationID As String

    'Internal
    Private FAppVersionInfo As AppUpdaterServer.AppVersionInfo
    ''' <summary>
    ''' True until the run ends by error, abort or completion; while it is true, closing the form
    ''' asks for confirmation.
    ''' </summary>
    Private FIsInProccess As Boolean = True
    Private FFiles() As AppUpdaterServer.FileInfo
    ''' <summary>
    ''' One entry per file in the same order as FFiles; an entry stays Nothing if the server
    ''' answered Not Modified.
    ''' </summary>
    Private FFileStreams() As String                                             'Array of the Download file contents

    '*********************************************************************************************************************
    'Helper methods
    '*********************************************************************************************************************
    Private Sub InitWS()
        AppUpdaterWS.Url = StrAddRight(ServerUrl.ToLower(), "/update.asmx")
    End Sub

    Private Sub GetVersion()
        SetState("Request latest version information", 0)
        Try
            AppUpdaterWS.GetCurrentVersionAsync(ApplicationID)
        Catch ex As Exception
            EndOnError(ex)
        End Try
    End Sub

    Private Sub AppUpdaterWS_GetCurrentVersionCompleted(ByVal sender As Object, ByVal e As Obvono.Updater.UpdateProcess.AppUpdaterServer.GetCurrentVersionCompletedEventArgs) Handles AppUpdaterWS.GetCurrentVersionCompleted
        If Assigned(e.Error) Then
            EndOnError(e.Error)
        Else
            ' Kept for the file list request and for LaunchApp.
            FAppVersionInfo = e.Result
            LblName.Text = e.Result.ApplicationName
            LblVersion.Text = FAppVersionInfo.CurrentVersion
            LblDate.Text = e.Result.ReleaseDate.ToShortDateString

            GetFileList()
        End If
    End Sub

    Private Sub GetFileList()
        SetState("Request Files List", 5)
        Try
            AppUpdaterWS.GetFileListAsync(FAppVersionInfo.CurrentVersionGuid.ToString("D"))
        Catch ex As Exception
            EndOnError(ex)
        End Try
    End Sub

    Private Sub AppUpdaterWS_GetFileListCompleted(ByVal sender As Object, ByVal e As Obvono.Updater.UpdateProcess.AppUpdaterServer.GetFileListCompletedEventArgs) Handles AppUpdaterWS.GetFileListCompleted
        If Assigned(e.Error) Then
            EndOnError(e.Error)
        Else
            FFiles = e.Result
            ' Sized to match FFiles so ReadFileStream can store by index; once assigned, it also
            ' tells the closing handler that the download phase has begun.
            ReDim FFileStreams(FFiles.Length - 1)                                'Array of File Contents
            DownloadFiles()
        End If
    End Sub

    Private Sub DownloadFiles()
        Try
            SetState("Downloading " & FFiles.Length & " Files", 10)
            Dim DwnUrl As String
            DwnUrl = StrAddRight(ServerUrl.ToLower(), "/download.aspx?id=")

            For Index As Integer = 0 To FFiles.Length - 1
                ' Progress spreads the indexes from 15 toward 95; with 4 files the steps are 15,
                ' 35, 55 and 75. SetState pumps messages here, so a cancel click can clear the
                ' flag checked next.
                SetState("Downloading File " & FFiles(Index).FileName & " (" & FFiles(Index).Size.ToString("#,##0") & " bytes)", CInt(15 + (80 / FFiles.Length) * Index))
                If Not FIsInProccess Then 'Aborted by the user
                    Close()
                    Exit Sub
                End If
                ' Blocks the UI thread until the whole file has been read.
                ReadFileStream(DwnUrl & FFiles(Index).FileGuid.ToString("D"), Index)
            Next
            FinalizeUpdate()
        Catch ex As Exception
            EndOnError(ex)
        End Try
    End Sub

    Public Sub ReadFileStream(ByVal url As String, ByVal index As Integer)
        Dim request As HttpWebRequest = HttpWebRequest.Create(url)
        Dim response As HttpWebResponse
        Try
            response = request.GetResponse()
        Catch e As WebException
            ' Since we allow WebException, the response for some
            ' error codes (ie 304/404/506) will still return data
            If e.Response Is Nothing Then
                ' This is a problem that we cannot resolve
                Throw New Exception("Error accessing Url " + url, e)
            End If

            ' Not Modified leaves the slot empty and the loop continues; any other status stops
            ' the whole download with an exception that DownloadFiles catches.
            Dim httpResponse As HttpWebResponse = e.Response
            If httpResponse.StatusCode = HttpStatusCode.NotModified Then
                e.Response.Close()
                Return
            Else
                e.Response.Close()
                Throw New Exception("Error accessing Url " + url, e)
            End If
        End Try

        Dim stream As Stream = Nothing
        Try
            stream = response.GetResponseStream()
            ' Uses the same code page as the write in FinalizeUpdate, so the text written back
            ' holds the same characters that were read.
            Dim reader As StreamReader = New StreamReader(stream, Encoding.GetEncoding(28591))
            FFileStreams(index) = reader.ReadToEnd()
            reader.Close()
            reader = Nothing
        Catch ex As Exception
            Throw
        Finally
            If (stream IsNot Nothing) Then
                stream.Close()
            End If
            If (response IsNot Nothing) Then
                response.Close()
            End If
        End Try
    End Sub

    Private Sub FinalizeUpdate()
        ' Writing can no longer be cancelled from the button; the flag check below still catches
        ' an abort made during the last download.
        BtnCancel.Enabled = False
        SetState("Download complete, writing files", 95)
        If Not FIsInProccess Then 'Aborted by the user
            Close()
            Exit Sub
        End If

        Try
            For Index As Integer = 0 To FFiles.Length - 1
                ' In VB, Nothing compares equal to an empty string, so files answered Not Modified
                ' are skipped along with empty ones.
                If FFileStreams(Index) <> "" Then   'We got the file
                    Dim BaseFolder As String = ExtractFilePart(Me.GetType.Assembly.Location, FileSubPart.OnlyPath, Path.DirectorySeparatorChar)
                    Dim FilePath As String = BaseFolder
                    If FFiles(Index).SubDirectory <> "" Then FilePath = IO.Path.Combine(FilePath, FFiles(Index).SubDirectory)
                    FilePath = IO.Path.Combine(FilePath, FFiles(Index).FileName)

                    ' Rejects a subdirectory or file name from the server that resolves outside
                    ' the program folder, for example one starting with ..\.
                    If Not IsInsideFolder(BaseFolder, FilePath) Then
                        SetState("Skipped file '" & StrTrimmLeft(FFiles(Index).SubDirectory & "\" & FFiles(Index).FileName, "\", False) & "'", -1)
                    Else
                        ' Up to ten attempts, one second apart, for files locked by another
                        ' process; success sets Counter to 99 to leave the loop, so Counter equal
                        ' to 10 afterwards means every attempt failed.
                        Dim Counter As Integer = 0
                        Do
                            Try
                                Counter += 1
                                File.WriteAllText(FilePath, FFileStreams(Index), System.Text.Encoding.GetEncoding(28591))
                                Counter = 99
                            Catch ex As IO.IOException
                                Thread.Sleep(1000)
                                SetState("Could not write to file '" & StrTrimmLeft(FFiles(Index).SubDirectory & "\" & FFiles(Index).FileName, "\", False) & "'", -1)
                            End Try
                        Loop While Counter < 10
                        If Counter = 10 Then SetState("Skipped file '" & StrTrimmLeft(FFiles(Index).SubDirectory & "\" & FFiles(Index).FileName, "\", False) & "'", -1)
                    End If
                End If
            Next
        Catch ex As Exception
            EndOnError(ex)
            Exit Sub
        End Try
        SetState("Update Complete", 100)

        ' Cleared before exiting so the closing handler skips the confirmation and launches the
        ' application.
        FIsInProccess = False
        Thread.Sleep(1000)
        System.Windows.Forms.Application.Exit()
    End Sub

    Private Sub LaunchApp()
        ' Does nothing if the version was never received or names no main file; start errors are
        ' ignored so closing still completes.
        If Assigned(FAppVersionInfo) AndAlso FAppVersionInfo.ApplicationMainExeFile <> "" Then
            Try
                Dim BaseFolder As String = ExtractFilePart(Me.GetType.Assembly.Location, FileSubPart.OnlyPath, Path.DirectorySeparatorChar)
                Dim FilePath As String = Path.Combine(BaseFolder, FAppVersionInfo.ApplicationMainExeFile)
                If IsInsideFolder(BaseFolder, FilePath) Then Process.Start(FilePath, "")
            Catch ex As Exception
                'Error starting App
            End Try
        End If
    End Sub

    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal filePath As String) As Boolean
        Dim BaseFull As String = Path.GetFullPath(baseFolder)
        ' The trailing separator keeps a sibling such as C:\App2\x from matching a base of C:\App.
        If Not BaseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then BaseFull &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(filePath).StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub SetState(ByVal textLine As String, Optional ByVal progress As Integer = -1)
        TxtStatus.AppendText(textLine & vbNewLine)
        TxtStatus.SelectionStart = TxtStatus.TextLength - 1
        TxtStatus.ScrollToCaret()
        ' Repaints and processes pending input while the caller blocks the UI thread; every call
        ' also waits half a second.
        Me.Update()
        Application.DoEvents()
        ' A value of -1 leaves the bar unchanged.
        If progress > -1 Then BarStatus.Value = progress
        Thread.Sleep(500)
    End Sub

    Private Sub EndOnError(ByVal ex As Exception)
        SetState("Error: " & ex.Message, 100)
        BtnCancel.Text = "Close"
        ' Clearing the flag lets the user close without a prompt, and closing then tries to launch
        ' the application.
        FIsInProccess = False
    End Sub

#Region "From handle"
    Private Sub FrmUpdater_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Declining the prompt keeps the form open and the update running.
        If FIsInProccess Then
            If MsgBox("Realy abort current Update Procedure?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
            FIsInProccess = False
            'While the files come in, the download loop stops and closes the window itself
            If Assigned(FFileStreams) Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' Reached on a normal close, after an error, after completion, or on an abort confirmed
        ' before any download began.
        LaunchApp()
    End Sub

    Private Sub FrmUpdater_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        ' The chain starts once the window handle exists, so its handlers can update controls.
        InitWS()
        GetVersion()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Close()
    End Sub
#End Region

End Class
End Namespace
