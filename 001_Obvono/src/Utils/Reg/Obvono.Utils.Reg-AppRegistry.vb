' Keeps per-application settings in the Windows registry under SOFTWARE\company\application, in
' the current-user hive by default or else the local-machine hive. ReadString, WriteString and
' DeleteKey open the base key on each call, while GetAppRootKey and GetCategoryKey hand an open
' key to the caller, who must close it. StoreWindow and LoadWindow save and restore a form's state
' and bounds through WriteString and ReadString, in a subkey named after the window.
Option Infer On
Option Strict On

Imports Obvono.Interfaces
Imports Microsoft.Win32

Namespace Utils.Reg


Class AppRegistry

    Private FCompany As String
    Private FApplication As String


    Public Sub New(ByVal companyName As String, ByVal applicationName As String)
        FCompany = companyName
        FApplication = applicationName
    End Sub


    ''' <summary>
    ''' Returns Nothing when the key is missing and allowWriteAccess is False; with write access a
    ''' missing key is created. Only the base key is closed here.
    ''' </summary>
    Public Function GetAppRootKey(Optional ByVal useCurrentUser As Boolean = True, Optional ByVal allowWriteAccess As Boolean = True) As RegistryKey
        Dim RootKey As RegistryKey
        If useCurrentUser Then
            RootKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default)
        Else : RootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default)
        End If
        Dim AppKey As RegistryKey = RootKey.OpenSubKey("SOFTWARE\" & FCompany & "\" & FApplication, allowWriteAccess)
        If Not ObvonoGlobal.Assigned(AppKey) Then
            If allowWriteAccess Then AppKey = RootKey.CreateSubKey("SOFTWARE\" & FCompany & "\" & FApplication)
        End If
        RootKey.Close()
        Return AppKey
    End Function


    ''' <summary>
    ''' subPath is relative to the application key and used as passed. Returns Nothing if the
    ''' application key is unavailable or the subkey is missing under read-only access.
    ''' </summary>
    Public Function GetCategoryKey(ByVal subPath As String, Optional ByVal useCurrentUser As Boolean = True, Optional ByVal allowWriteAccess As Boolean = True) As RegistryKey
        Dim RootKey As RegistryKey = Me.GetAppRootKey(useCurrentUser, allowWriteAccess)
        Dim AppKey As RegistryKey
        If ObvonoGlobal.Assigned(RootKey) Then
            AppKey = RootKey.OpenSubKey(subPath, allowWriteAccess)
            If Not ObvonoGlobal.Assigned(AppKey) Then
                If allowWriteAccess Then AppKey = RootKey.CreateSubKey(subPath)
            End If
            RootKey.Close()
        End If
        Return AppKey
    End Function


    ''' <summary>
    ''' Returns defaultValue when the key or value is missing or when any exception occurs, such as
    ''' denied access or a value CStr cannot convert.
    ''' </summary>
    Public Function ReadString(ByVal subPath As String, ByVal valueName As String, ByVal defaultValue As String, Optional ByVal useCurrentUser As Boolean = True) As String
        Dim RootKey As RegistryKey
        If useCurrentUser Then
            RootKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default)
        Else : RootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default)
        End If

        ' StrAddLeft and StrTrimmRight prepare subPath to follow the application name directly; an
        ' empty subPath reads from the application key itself.
        If Not subPath = "" Then subPath = ObvonoGlobal.StrTrimmRight(ObvonoGlobal.StrAddLeft(subPath, "\"), "\", False)

        Dim AppKey As RegistryKey = Nothing
        Try
            AppKey = RootKey.OpenSubKey("SOFTWARE\" & FCompany & "\" & FApplication & subPath, False)
            If ObvonoGlobal.Assigned(AppKey) Then Return CStr(AppKey.GetValue(valueName, defaultValue))
            Return defaultValue
        Catch e As Exception
            Return defaultValue
        Finally
            ' Both keys are closed on every path through the Try, after the Return value is
            ' computed.
            If ObvonoGlobal.Assigned(AppKey) Then AppKey.Close()
            RootKey.Close()
        End Try
    End Function


    Public Sub WriteString(ByVal subPath As String, ByVal valueName As String, ByVal value As String, Optional ByVal useCurrentUser As Boolean = True)
        Dim RootKey As RegistryKey
        If useCurrentUser Then
            RootKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default)
        Else : RootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default)
        End If

        If Not subPath = "" Then subPath = ObvonoGlobal.StrTrimmRight(ObvonoGlobal.StrAddLeft(subPath, "\"), "\", False)
        ' Opens the key for writing or creates it; CreateSubKey also creates missing parent keys,
        ' so the first write needs no setup.
        Dim AppKey As RegistryKey = RootKey.OpenSubKey("SOFTWARE\" & FCompany & "\" & FApplication & subPath, True)
        If Not ObvonoGlobal.Assigned(AppKey) Then AppKey = RootKey.CreateSubKey("SOFTWARE\" & FCompany & "\" & FApplication & subPath)
        AppKey.SetValue(valueName, value)
        AppKey.Close()
        RootKey.Close()
    End Sub


    ''' <summary>
    ''' Deletes keyName with everything below it under the application key plus subPath; if that
    ''' parent key does not exist, nothing is deleted. DeleteSubKeyTree throws when keyName is
    ''' missing, and the Finally still closes both keys.
    ''' </summary>
    Public Sub DeleteKey(ByVal subPath As String, ByVal keyName As String, Optional ByVal useCurrentUser As Boolean = True)
        Dim RootKey As RegistryKey
        If useCurrentUser Then
            RootKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default)
        Else : RootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default)
        End If
        If Not subPath = "" Then subPath = ObvonoGlobal.StrTrimmRight(ObvonoGlobal.StrAddLeft(subPath, "\"), "\", False)
        Dim AppKey As RegistryKey = RootKey.OpenSubKey("SOFTWARE\" & FCompany & "\" & FApplication & subPath, True)
        If ObvonoGlobal.Assigned(AppKey) Then
            Try
                AppKey.DeleteSubKeyTree(keyName)
            Finally
                AppKey.Close()
                RootKey.Close()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Only a normal window writes its bounds. A minimized one is stored as "Normal" without
    ''' bounds, so the last saved bounds remain; a maximized one stores only its state.
    ''' </summary>
    Public Sub StoreWindow(ByVal windowName As String, ByVal window As Form)
        Select Case window.WindowState
            Case System.Windows.Forms.FormWindowState.Normal
                'asInteger
                Me.WriteString(windowName, "Form_Top", CStr(window.Top))
                Me.WriteString(windowName, "Form_Left", CStr(window.Left))
                Me.WriteString(windowName, "Form_Height", CStr(window.Height))
                Me.WriteString(windowName, "Form_Width", CStr(window.Width))

                'WindowState
                Me.WriteString(windowName, "Form_State", "Normal")
            Case System.Windows.Forms.FormWindowState.Minimized
                Me.WriteString(windowName, "Form_State", "Normal")
            Case System.Windows.Forms.FormWindowState.Maximized
                Me.WriteString(windowName, "Form_State", "Maximized")
        End Select
    End Sub


    ''' <summary>
    ''' Returns whether a state was stored. With none, the form is set to Normal and any stored
    ''' bounds are applied; a stored state other than "Normal" or "Maximized" changes nothing but
    ''' still returns True.
    ''' </summary>
    Public Function LoadWindow(ByVal windowName As String, ByVal window As Form) As Boolean
        Dim AppState As String = Me.ReadString(windowName, "Form_State", "")
        Dim KeyExist As Boolean
        If AppState = "" Then
            KeyExist = False
            AppState = "Normal"
        Else
            KeyExist = True
        End If
        Select Case AppState
            Case "Normal"
                window.WindowState = System.Windows.Forms.FormWindowState.Normal
                Dim help As String
                help = Me.ReadString(windowName, "Form_Top", "")
                ' An empty value skips that bound; CInt throws on text that is not a number.
                If Not help = "" Then window.Top = CInt(help)
                help = Me.ReadString(windowName, "Form_Left", "")
                If Not help = "" Then window.Left = CInt(help)
                help = Me.ReadString(windowName, "Form_Height", "")
                If Not help = "" Then window.Height = CInt(help)
                help = Me.ReadString(windowName, "Form_Width", "")
                If Not help = "" Then window.Width = CInt(help)
            Case "Maximized"
                window.WindowState = System.Windows.Forms.FormWindowState.Maximized
        End Select
        Return KeyExist
    End Function


End Class
End Namespace
