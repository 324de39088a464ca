Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports Obvono.Utils.ObvonoGlobal
Imports AppUpdaterServer = Obvono.Updater.UpdateProcess.AppUpdaterServer

Namespace Updater
''' <summary>
''' Wraps an update web service as a designer component. A check, started by the caller or by the
''' startup timer, sends an asynchronous version query. The completion handler stores the server's
''' answer, compares it with the local assembly version and raises ApplicationUpdateResponse. It may
''' then extract the embedded updater client, launch it and exit the application.
''' </summary>
Public Class ApplicationUpdater
    Inherits System.ComponentModel.Component

    ''' <summary>
    ''' The same name is used for the embedded manifest resource and for the file written next to
    ''' the version assembly; CleanUpdaterClient later deletes that same file.
    ''' </summary>
    Private Const cUpdateExeFile As String = "AppUpdaterClient.exe"

    ''' <summary>
    ''' Sent to the server as the query key and passed to the updater client; it stays Guid.Empty
    ''' until ApplicationId is set.
    ''' </summary>
    Private FApplicationId As Guid = Guid.Empty
    Private FServerUrl As String = ""
    ''' <summary>
    ''' Selects the assembly GetVersionAssembly returns, which decides both the local version that
    ''' is compared and the directory the client executable is written to.
    ''' </summary>
    Private FVersionAssemblyLocation As AppVersionAssemblyLocation = AppVersionAssemblyLocation.EntryPointAssembly
    Private FVersionAssemblyName As String = ""
    Private FAutoUpdateOnNewVersion As Boolean = False
    Private FAutoCheckOnStartup As Boolean = False
    ''' <summary>
    ''' Set by ExecuteCheckForUpdates so the startup tick skips its own check if a check was already
    ''' started before the timer fired.
    ''' </summary>
    Private FCheckForUpdatesDone As Boolean = False

    ''' <summary>
    ''' "?" means no successful server response has arrived yet; ExecuteUpdateProcess tests for it
    ''' to choose its message texts.
    ''' </summary>
    Private FAppName As String = "?"
    Private FNewestVersion As String = "0"
    Private FNewestVersionGuid As Guid = Guid.Empty
    Private FNewerVersionAvailable As Boolean = False
    Private FNewFeatures As String = ""
    ''' <summary>
    ''' The server fields are overwritten only on a successful completion; an error response leaves
    ''' their earlier values in place.
    ''' </summary>
    Private FReleaseDate As Date = #1/1/1900#
    Private FLastError As String = ""

    Public Event ApplicationUpdateResponse(ByVal sender As Object, ByVal e As ApplicationUpdateEventArgs)

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        ' Adding to the container lets the container dispose this component together with its
        ' owner.
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.AppUpdaterWS = New Obvono.Updater.UpdateProcess.AppUpdaterServer.UpdateService
        Me.TmrStartup = New System.Windows.Forms.Timer(Me.components)
        '
        'AppUpdaterWS
        '
        Me.AppUpdaterWS.Credentials = Nothing
        Me.AppUpdaterWS.Url = "http://localhost/appupdater/update.asmx"
        Me.AppUpdaterWS.UseDefaultCredentials = False
        '
        'TmrStartup
        '
        Me.TmrStartup.Enabled = True
        Me.TmrStartup.Interval = 3000

    End Sub
    Friend WithEvents AppUpdaterWS As Obvono.Updater.UpdateProcess.AppUpdaterServer.UpdateService
    ''' <summary>
    ''' Created enabled with a 3000 ms interval, so each instance ticks about three seconds after
    ''' construction; the handler disables it on that first tick.
    ''' </summary>
    Friend WithEvents TmrStartup As System.Windows.Forms.Timer

    <Category("Update Configuration")> _
    Public Property ApplicationId() As String
        Get
            Return FApplicationId.ToString("D")
        End Get
        Set(ByVal Value As String)
            ' The Guid constructor throws on a malformed string, and then the previous id is kept.
            FApplicationId = New Guid(Value)
        End Set
    End Property

    <Category("Update Configuration"), _
    System.ComponentModel.DefaultValue("")> _
    Public Property ServerURL() As String
        Get
            Return FServerUrl
        End Get
        Set(ByVal Value As String)
            FServerUrl = StrTrimmRight(Value, "/", False)
        End Set
    End Property

    <Category("Update Configuration"), _
    System.ComponentModel.DefaultValue(GetType(AppVersionAssemblyLocation), "EntryPointAssembly")> _
    Public Property VersionAssemblyLocation() As AppVersionAssemblyLocation
        Get
            Return FVersionAssemblyLocation
        End Get
        Set(ByVal Value As AppVersionAssemblyLocation)
            FVersionAssemblyLocation = Value
            ' Clearing the name when switching away stops a stale name from being used if
            ' SpecifiedAssemblyName is chosen again later.
            If FVersionAssemblyLocation <> AppVersionAssemblyLocation.SpecifiedAssemblyName Then
                FVersionAssemblyName = ""
            End If
        End Set
    End Property

    <Category("Update Configuration"), _
    System.ComponentModel.DefaultValue("")> _
    Public Property VersionAssemblyName() As String
        Get
            Return FVersionAssemblyName
        End Get
        Set(ByVal Value As String)
            ' The value is ignored unless the location is already SpecifiedAssemblyName, so the
            ' location must be set first; the other order silently drops the name.
            If FVersionAssemblyLocation = AppVersionAssemblyLocation.SpecifiedAssemblyName Then
                FVersionAssemblyName = Value
            End If
        End Set
    End Property

    <Category("Update Configuration"), _
    System.ComponentModel.DefaultValue(False)> _
    Public Property AutoCheckOnStartup() As Boolean
        Get
            Return FAutoCheckOnStartup
        End Get
        Set(ByVal Value As Boolean)
            FAutoCheckOnStartup = Value
        End Set
    End Property

    <Category("Update Configuration"), _
    System.ComponentModel.DefaultValue(False)> _
     Public Property AutoUpdateOnNewVersion() As Boolean
        Get
            Return FAutoUpdateOnNewVersion
        End Get
        Set(ByVal Value As Boolean)
            FAutoUpdateOnNewVersion = Value
        End Set
    End Property

    <Category("Retrived Version Info")> _
    Public ReadOnly Property ApplicationName() As String
        Get
            Return FAppName
        End Get
    End Property

    <Category("Retrived Version Info")> _
    Public ReadOnly Property NewestVersion() As String
        Get
            Return FNewestVersion
        End Get
    End Property

    <Category("Retrived Version Info")> _
   Public ReadOnly Property NewestVersionId() As String
        Get
            Return FNewestVersionGuid.ToString("D")
        End Get
    End Property

    <Category("Retrived Version Info")> _
    Public ReadOnly Property NewerVersionAvailable() As Boolean
        Get
            Return FNewerVersionAvailable
        End Get
    End Property

    <Category("Retrived Version Info")> _
    Public ReadOnly Property NewFeatures() As String
        Get
            Return FNewFeatures
        End Get
    End Property

    <Category("Retrived Version Info")> _
    Public ReadOnly Property ReleaseDate() As Date
        Get
            Return FReleaseDate
        End Get
    End Property

    <Category("Retrived Version Info")> _
    Public ReadOnly Property LastError() As String
        Get
            Return FLastError
        End Get
    End Property


#Region " Public functions "

    ''' <summary>
    ''' Returns True once the asynchronous request is sent, not when an answer arrives; results come
    ''' later through the completed handler and ApplicationUpdateResponse. An exception while
    ''' starting is stored in LastError and gives False.
    ''' </summary>
    Public Function ExecuteCheckForUpdates() As Boolean
        ExecuteCheckForUpdates = False
        Try
            FLastError = ""
            ' Set before the call, so even a start that fails suppresses the automatic startup
            ' check.
            FCheckForUpdatesDone = True
            InitWebService()
            AppUpdaterWS.GetCurrentVersionAsync(FApplicationId.ToString("D"))
            ExecuteCheckForUpdates = True
        Catch ex As Exception
            FLastError = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns True both when the client was launched and when the user declined the prompt; only
    ''' an exception gives False, with its message in LastError.
    ''' </summary>
    Public Function ExecuteUpdateProcess(Optional ByVal showMessage As Boolean = False) As Boolean
        ExecuteUpdateProcess = False
        Dim newerVersionsText As String = ""
        Try
            FLastError = ""
            'collect newer version informations for your application, we will display it in the message

            Dim newerVerNumber As String
            Dim messageTitle As String

            ' The method can run before any check has finished; FAppName is then still "?" and
            ' generic texts are shown.
            If FAppName <> "?" Then
                newerVerNumber = FNewestVersion
                messageTitle = FAppName
            Else
                newerVerNumber = "(Unknown)"
                messageTitle = "Application Updater"
            End If

            If FNewFeatures <> "" Then
                newerVersionsText = "New major features:" & vbCrLf & FNewFeatures & vbCrLf
            End If

            Dim startUpdate As Boolean = True
            If showMessage Then
                If MsgBox("The new Version " & newerVerNumber & " is available." & vbCrLf & newerVersionsText & vbCrLf & "Download and Install new Version now?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, messageTitle) <> MsgBoxResult.Yes Then
                    'exit this process of execute update
                    startUpdate = False
                End If
            End If

            If startUpdate Then
                'extract the wraper .exe (AppUpdaterClient.exe) to the same directory as VersionAssemblyName

                Dim fiApplicationAssembly As New FileInfo(GetVersionAssembly.Location)
                Dim applicationDirectory = fiApplicationAssembly.DirectoryName
                Dim updaterClientFilename As String = Path.Combine(applicationDirectory, cUpdateExeFile)

                ' The resource is looked up relative to this type, so its name is this type's
                ' namespace plus cUpdateExeFile; File.Create overwrites any existing copy.
                Using fsUpdaterClient As FileStream = File.Create(updaterClientFilename), resUpdaterClient As Stream = Me.GetType.Assembly.GetManifestResourceStream(Me.GetType, cUpdateExeFile)
                    CopyStream(resUpdaterClient, fsUpdaterClient)
                End Using

                'execute the wraper with two params

                'AppUpdaterClient.exe "ServerUrl" "AppId"

                'First param is URL to this Update Server
                Dim firstParam As String = """" & FServerUrl.Replace("""", "") & """ """

                'Second param is Application GUID
                Dim secondParam As String = FApplicationId.ToString("D") & """"

                Process.Start(updaterClientFilename, firstParam & secondParam)
                ' Closes the application right after the client starts; the function still goes on
                ' to return True.
                Application.Exit()
            End If

            ExecuteUpdateProcess = True
        Catch ex As Exception

            FLastError = ex.Message
        End Try
    End Function

#End Region

#Region " Private functions "

    ''' <summary>
    ''' Replaces the designer's default endpoint only when ServerURL is set; the URL is lowercased
    ''' and "/update.asmx" is added through StrAddRight. ExecuteCheckForUpdates calls it before
    ''' every request, so later changes to ServerURL take effect.
    ''' </summary>
    Private Sub InitWebService()
        If FServerUrl.Length > 0 Then
            Dim lowerUrl As String = FServerUrl.ToLower
            Dim applicationServiceUrl As String = StrAddRight(lowerUrl, "/update.asmx")
            Me.AppUpdaterWS.Url = applicationServiceUrl
        End If
    End Sub

    ''' <summary>
    ''' Removes a client left by an earlier update run; any error, for example a file still in use,
    ''' is swallowed.
    ''' </summary>
    Private Sub CleanUpdaterClient()
        Try
            Dim fiApplicationAssembly As New FileInfo(GetVersionAssembly.Location)
            Dim applicationDirectory = fiApplicationAssembly.DirectoryName
            Dim updaterClientFilename As String = Path.Combine(applicationDirectory, cUpdateExeFile)
            If File.Exists(updaterClientFilename) Then
                File.Delete(updaterClientFilename)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function IsCurrentVersionOlderThan(ByVal versionNumber As String) As Boolean

        Return IsVersionBNewer(GetVersionAssembly().GetName.Version.ToString(4), versionNumber)

    End Function

    ''' <summary>
    ''' Used both for the version comparison and for finding the directory the client is written to;
    ''' any location other than SpecifiedAssemblyName falls back to the entry assembly.
    ''' </summary>
    Private Function GetVersionAssembly() As Reflection.Assembly
        Select Case FVersionAssemblyLocation
            Case AppVersionAssemblyLocation.SpecifiedAssemblyName
                Return System.Reflection.Assembly.Load(FVersionAssemblyName)
            Case Else
                Return System.Reflection.Assembly.GetEntryAssembly()
        End Select
    End Function

    'input should be a system assembly version or file version of AssemblyVersion like in format: 1.2.0.0
    'return false including when versionA versionB are equal
    'return true only when version B is larger then A
    Private Function IsVersionBNewer(ByVal versionA As String, ByVal versionB As String) As Boolean
        Dim newer As Boolean = False

        ' An empty server version always gives False, so it never reports an update.
        If versionB <> "" Then
            Dim aParts As String() = versionA.Split("."c)
            Dim bParts As String() = versionB.Split("."c)

            For i As Integer = 0 To bParts.Length - 1
                Dim aPartValue As Integer
                If aParts.Length < i + 1 Then
                    aPartValue = 0
                Else
                    aPartValue = Integer.Parse(aParts(i))
                End If
                If Integer.Parse(bParts(i)) > aPartValue Then
                    newer = True
                    Exit For
                Else
                    If Integer.Parse(bParts(i)) < aPartValue Then
                        Exit For
                    End If
                End If
            Next
        End If

        Return newer
    End Function

#End Region

#Region " Event Handlers "

    Private Sub AppUpdaterWS_GetCurrentVersionCompleted(ByVal sender As Object, ByVal e As AppUpdaterServer.GetCurrentVersionCompletedEventArgs) Handles AppUpdaterWS.GetCurrentVersionCompleted

        ' The same args object is raised to subscribers and read back afterwards, so a handler can
        ' set CancelUpdateProcess to stop the automatic update.
        Dim info As New ApplicationUpdateEventArgs()
        If Assigned(e.Error) Then
            'If there was an error

            FLastError = e.Error.Message
            ' The error path keeps the previously retrieved version fields and never starts an
            ' update.
            info.FHasErrors = True

            RaiseEvent ApplicationUpdateResponse(Me, info)
        Else 'If there was no error

            'retrieve all info from server
            FNewestVersion = e.Result.CurrentVersion
            FNewestVersionGuid = e.Result.CurrentVersionGuid
            FNewFeatures = e.Result.NewFeatures
            FReleaseDate = e.Result.ReleaseDate
            FAppName = e.Result.ApplicationName

            'check is version newer and set output value
            'and report this info that is sent by server

            FNewerVersionAvailable = IsCurrentVersionOlderThan(FNewestVersion)
            ' Raised before the auto-update decision, so subscribers see the new values and can
            ' still cancel; the update then runs only if a newer version exists, nothing cancelled
            ' it and AutoUpdateOnNewVersion is on.
            RaiseEvent ApplicationUpdateResponse(Me, info)

            'if check is OK
            If FNewerVersionAvailable _
                AndAlso Not info.CancelUpdateProcess _
                AndAlso FAutoUpdateOnNewVersion Then

                'if should auto update, do update automaticly
                ExecuteUpdateProcess(True)

            End If

        End If

    End Sub

    Private Sub TmrStartup_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrStartup.Tick
        ' Disabled first so the startup work runs only once.
        TmrStartup.Enabled = False
        ' The timer also ticks in the designer; skipping there avoids deleting files or contacting
        ' the server at design time.
        If Not DesignMode Then
            CleanUpdaterClient()
            If FAutoCheckOnStartup AndAlso Not FCheckForUpdatesDone Then
                ExecuteCheckForUpdates()
            End If
        End If

    End Sub

#End Region


End Class
End Namespace
