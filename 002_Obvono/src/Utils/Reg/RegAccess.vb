Imports Microsoft.Win32
Namespace Utils.Reg
Friend Class RegAccess
    Public Shared Function SetValue(ByVal RegRoot As RegistryHive, ByVal Path As String, ByVal Name As String, ByVal Value As Object, Optional CreateKeyIfNotExist As Boolean = True) As Boolean
        Dim KeyRoot, Key As RegistryKey
        Try
            KeyRoot = RegistryKey.OpenBaseKey(RegRoot, RegistryView.Default)
            Key = KeyRoot.OpenSubKey(Path, True)
            If Key Is Nothing Then
                ' With creation off, a missing key returns False and writes nothing.
                If Not CreateKeyIfNotExist Then Return False
                Key = KeyRoot.CreateSubKey(Path)
            End If
            Key.SetValue(Name, Value)
            Return True

        Catch ex As Exception
            Return False
        Finally
            If Key IsNot Nothing Then Key.Close()
            If KeyRoot IsNot Nothing Then KeyRoot.Close()
        End Try

    End Function

    Public Shared Function GetValue(ByVal RegRoot As RegistryHive, ByVal Path As String, ByVal Name As String, Optional ByVal defaultValue As Object = Nothing) As Object

        Dim Result As Object = defaultValue
        Dim KeyRoot As RegistryKey = RegistryKey.OpenBaseKey(RegRoot, RegistryView.Default)
        Dim Key As RegistryKey = KeyRoot.OpenSubKey(Path, False)
        If Key IsNot Nothing Then
            ' defaultValue applies only to a missing key; a missing value yields Nothing.
            Result = Key.GetValue(Name, Nothing)
            Key.Close()
        End If
        KeyRoot.Close()
        Return Result

    End Function

    ''' <summary>
    ''' Returns a read-only key, or Nothing; the caller must close it.
    ''' </summary>
    Public Shared Function GetKey(ByVal RegRoot As RegistryHive, ByVal Path As String) As RegistryKey

        Dim KeyRoot As RegistryKey = RegistryKey.OpenBaseKey(RegRoot, RegistryView.Default)
        Dim Key As RegistryKey = KeyRoot.OpenSubKey(Path, False)
        KeyRoot.Close()
        Return Key

    End Function

End Class
End Namespace
