Imports Microsoft.Win32

Namespace Utils.Reg

    ''' <summary>
    ''' Reads, writes and opens registry keys under a chosen hive in the default registry view,
    ''' through stateless shared helpers. Each call opens its own base key and closes it before
    ''' returning. Only GetKey hands back an open subkey. SetValue catches exceptions and reports
    ''' success as a Boolean, while GetValue and GetKey let them escape.
    ''' </summary>
    Friend Class RegAccess

        Public Sub New()
        End Sub

        Public Shared Function SetValue(ByVal RegRoot As RegistryHive, ByVal Path As String, ByVal Name As String, ByVal Value As Object, Optional ByVal CreateKeyIfNotExist As Boolean = True) As Boolean
            ' Declared outside Try so Finally can close whichever keys were actually opened; an
            ' unopened key stays Nothing and is skipped.
            Dim rootKey, subKey As RegistryKey
            Try
                rootKey = RegistryKey.OpenBaseKey(RegRoot, RegistryView.Default)
                ' Opened writable, since writing through a read-only handle throws.
                subKey = rootKey.OpenSubKey(Path, True)
                If subKey Is Nothing Then
                    ' With creation disabled, a missing key fails without writing.
                    If Not CreateKeyIfNotExist Then
                        Return False
                    End If
                    ' Missing intermediate keys along Path are created as well.
                    subKey = rootKey.CreateSubKey(Path)
                End If
                ' The registry kind follows the runtime type of Value, e.g. an Integer is stored
                ' as a DWORD and a String as a string value.
                subKey.SetValue(Name, Value)
                Return True
            Catch ex As Exception
                Return False
            Finally
                ' Finally also runs after each Return, so keys close on success, on the early
                ' False and on exceptions.
                If subKey IsNot Nothing Then subKey.Close()
                If rootKey IsNot Nothing Then rootKey.Close()
            End Try
        End Function

        Public Shared Function GetValue(ByVal RegRoot As RegistryHive, ByVal Path As String, ByVal Name As String, Optional ByVal defaultValue As Object = Nothing) As Object
            ' The default stands when key or value is missing; unlike SetValue, exceptions
            ' propagate.
            Dim result As Object = defaultValue
            Dim rootKey As RegistryKey = RegistryKey.OpenBaseKey(RegRoot, RegistryView.Default)
            Dim subKey As RegistryKey = rootKey.OpenSubKey(Path, False)
            If subKey IsNot Nothing Then
                ' Passing result as the fallback keeps defaultValue when Name is absent from an
                ' existing key.
                result = subKey.GetValue(Name, result)
                subKey.Close()
            End If
            rootKey.Close()
            Return result
        End Function

        Public Shared Function GetKey(ByVal RegRoot As RegistryHive, ByVal Path As String) As RegistryKey
            Dim rootKey As RegistryKey = RegistryKey.OpenBaseKey(RegRoot, RegistryView.Default)
            Dim subKey As RegistryKey = rootKey.OpenSubKey(Path, False)
            rootKey.Close()
            ' Nothing when the path is missing; otherwise the caller owns and must close the key.
            Return subKey
        End Function

    End Class

End Namespace
