Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Updater.UpdateProcess.AppUpdaterServer
    
    ''' <summary>
    ''' SOAP client for the UpdateService binding. Each operation has a blocking form, which calls
    ''' Invoke and casts element 0 of the returned array. It also has an Async pair, which calls
    ''' InvokeAsync and later raises a Completed event through a private callback. Both forms post
    ''' to Url, using the action and namespaces named in the method's attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="UpdateServiceSoap", [Namespace]:="http://updater.example/")>  _
    Public Class UpdateService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for GetCurrentVersionAsync, created on the first async call and
        ''' reused by every later one; GetFileListOperationCompleted below works the same way for
        ''' GetFileListAsync.
        ''' </summary>
        Private GetCurrentVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetFileListOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials, or when the constructor found a
        ''' non-local Url; while it is False, the Url setter may switch default credentials back
        ''' off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from application settings. For a localhost address on port 1024 or
        ''' above, default credentials are turned on but the flag stays False, so they remain under
        ''' the Url setter's control. For any other address the flag is set True, and later Url
        ''' changes leave credentials alone.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.AppUpdaterClient_AppUpdaterServer_UpdateService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that moving off localhost undoes the constructor's credential
        ''' choice. Example: built with a localhost address on port 8080, defaults are on and the
        ''' flag is False. Setting a URL whose host is another machine then turns them off, while a
        ''' localhost address on port 5000 keeps them.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any direct assignment, even of the current value, marks the choice as explicit,
                ' so the Url setter never overrides it afterwards.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event GetCurrentVersionCompleted As GetCurrentVersionCompletedEventHandler
        
        Public Event GetFileListCompleted As GetFileListCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://updater.example/GetCurrentVersion", RequestNamespace:="http://updater.example/", ResponseNamespace:="http://updater.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCurrentVersion(ByVal applicationGuid As String) As AppVersionInfo
            Dim results() As Object = Me.Invoke("GetCurrentVersion", New Object() {applicationGuid})
            Return CType(results(0),AppVersionInfo)
        End Function
        
        Public Overloads Sub GetCurrentVersionAsync(ByVal applicationGuid As String)
            Me.GetCurrentVersionAsync(applicationGuid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns without waiting; userState travels to the Completed event and is what
        ''' CancelAsync matches to find this call, while the one-argument overload passes Nothing.
        ''' </summary>
        Public Overloads Sub GetCurrentVersionAsync(ByVal applicationGuid As String, ByVal userState As Object)
            If (Me.GetCurrentVersionOperationCompleted Is Nothing) Then
                Me.GetCurrentVersionOperationCompleted = AddressOf Me.OnGetCurrentVersionOperationCompleted
            End If
            Me.InvokeAsync("GetCurrentVersion", New Object() {applicationGuid}, Me.GetCurrentVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetCurrentVersionOperationCompleted(ByVal arg As Object)
            ' The event's backing delegate is checked first, so with no handler attached the
            ' outcome, error included, is dropped; otherwise the raw InvokeCompletedEventArgs are
            ' rewrapped in typed args whose Result casts element 0.
            If (Not (Me.GetCurrentVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetCurrentVersionCompleted(Me, New GetCurrentVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://updater.example/GetFileList", RequestNamespace:="http://updater.example/", ResponseNamespace:="http://updater.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFileList(ByVal versionId As String) As FileInfo()
            ' Same request path as GetCurrentVersion with versionId as the only parameter; element
            ' 0 is cast to an array of this namespace's FileInfo.
            Dim results() As Object = Me.Invoke("GetFileList", New Object() {versionId})
            Return CType(results(0),FileInfo())
        End Function
        
        Public Overloads Sub GetFileListAsync(ByVal versionId As String)
            Me.GetFileListAsync(versionId, Nothing)
        End Sub
        
        ''' <summary>
        ''' Mirrors GetCurrentVersionAsync with its own lazily created callback, so the two
        ''' operations report through separate events.
        ''' </summary>
        Public Overloads Sub GetFileListAsync(ByVal versionId As String, ByVal userState As Object)
            If (Me.GetFileListOperationCompleted Is Nothing) Then
                Me.GetFileListOperationCompleted = AddressOf Me.OnGetFileListOperationCompleted
            End If
            Me.InvokeAsync("GetFileList", New Object() {versionId}, Me.GetFileListOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFileListOperationCompleted(ByVal arg As Object)
            ' As in OnGetCurrentVersionOperationCompleted, nothing is raised when no handler is
            ' attached.
            If (Not (Me.GetFileListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetFileListCompleted(Me, New GetFileListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call started with the same userState; its Completed event then
        ''' reports Cancelled, and reading Result from those args throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the host is localhost in any letter case and the port is 1024 or
        ''' higher. A localhost address on port 8080 gives True, and one on default HTTP port 80
        ''' gives False. A loopback IP address gives False because only the host name is compared.
        ''' Nothing and String.Empty give False; other text goes to New Uri, which throws for a
        ''' relative or malformed URL.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Response body of GetCurrentVersion. XmlSerializer fills the public properties from elements
    ''' in the service namespace. An element missing from the response leaves its field at the
    ''' default: Guid.Empty for the GUIDs, Nothing for the strings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://updater.example/")>  _
    Public Class AppVersionInfo
        
        Private applicationGuidField As System.Guid
        
        Private applicationNameField As String
        
        Private applicationMainExeFileField As String
        
        Private currentVersionGuidField As System.Guid
        
        Private currentVersionField As String
        
        Private newFeaturesField As String
        
        Private releaseDateField As Date
        
        Public Property ApplicationGuid() As System.Guid
            Get
                Return Me.applicationGuidField
            End Get
            Set
                Me.applicationGuidField = value
            End Set
        End Property
        
        Public Property ApplicationName() As String
            Get
                Return Me.applicationNameField
            End Get
            Set
                Me.applicationNameField = value
            End Set
        End Property
        
        Public Property ApplicationMainExeFile() As String
            Get
                Return Me.applicationMainExeFileField
            End Get
            Set
                Me.applicationMainExeFileField = value
            End Set
        End Property
        
        Public Property CurrentVersionGuid() As System.Guid
            Get
                Return Me.currentVersionGuidField
            End Get
            Set
                Me.currentVersionGuidField = value
            End Set
        End Property
        
        Public Property CurrentVersion() As String
            Get
                Return Me.currentVersionField
            End Get
            Set
                Me.currentVersionField = value
            End Set
        End Property
        
        Public Property NewFeatures() As String
            Get
                Return Me.newFeaturesField
            End Get
            Set
                Me.newFeaturesField = value
            End Set
        End Property
        
        Public Property ReleaseDate() As Date
            Get
                Return Me.releaseDateField
            End Get
            Set
                Me.releaseDateField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One entry of the GetFileList response. Inside this namespace the unqualified name FileInfo
    ''' means this class, not System.IO.FileInfo, so code mixing both must qualify one of them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://updater.example/")>  _
    Public Class FileInfo
        
        Private fileGuidField As System.Guid
        
        Private versionGuidField As System.Guid
        
        Private fileNameField As String
        
        Private subDirectoryField As String
        
        Private sizeField As Long
        
        Public Property FileGuid() As System.Guid
            Get
                Return Me.fileGuidField
            End Get
            Set
                Me.fileGuidField = value
            End Set
        End Property
        
        Public Property VersionGuid() As System.Guid
            Get
                Return Me.versionGuidField
            End Get
            Set
                Me.versionGuidField = value
            End Set
        End Property
        
        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
        
        Public Property SubDirectory() As String
            Get
                Return Me.subDirectoryField
            End Get
            Set
                Me.subDirectoryField = value
            End Set
        End Property
        
        Public Property Size() As Long
            Get
                Return Me.sizeField
            End Get
            Set
                Me.sizeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries a GetCurrentVersion outcome to event handlers. Result calls
    ''' RaiseExceptionIfNecessary first, so it throws when the call was cancelled or failed;
    ''' handlers should test Error and Cancelled before reading it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetCurrentVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As AppVersionInfo
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),AppVersionInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same contract as GetCurrentVersionCompletedEventArgs, with Result casting element 0 to the
    ''' FileInfo array returned by GetFileList.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetFileListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As FileInfo()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),FileInfo())
            End Get
        End Property
    End Class
End Namespace
