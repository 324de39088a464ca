Imports System.Reflection
Imports Microsoft.Win32
Imports Obvono.Utils.Reg

''' <summary>
''' Checks RegAccess against the current user's registry, the twin RegAccess inside the embedded
''' client program through reflection, and AppRegistry's settings and window storing.
''' </summary>
Public Class RegistryTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own key.
    ''' </summary>
    Private ReadOnly KeyPath As String = "SOFTWARE\ObvonoTests\" & Guid.NewGuid().ToString("N")

    ''' <summary>001's RegAccess, which only AppUpdaterClient.exe compiles, called by reflection.</summary>
    Private Shared ReadOnly ClientRegAccessType As Type = Assembly.Load(ClientProgram()).GetType("Obvono.Utils.Reg.RegAccess", True)

    Private Shared Function ClientRegAccess(ByVal method As String, ByVal ParamArray arguments As Object()) As Object
        ' GetMethod by name alone expects one method of that name; Invoke with Nothing calls it as
        ' a shared method.
        Return ClientRegAccessType.GetMethod(method).Invoke(Nothing, arguments)
    End Function

    <Fact>
    Public Sub G8_RegAccessWritesAndReadsValuesAndKeys()
        ' With its last argument False a missing key is not created, so the write fails and the
        ' key stays absent.
        Assert.False(RegAccess.SetValue(RegistryHive.CurrentUser, KeyPath, "Name", "value", False))
        Assert.Equal("default", RegAccess.GetValue(RegistryHive.CurrentUser, KeyPath, "Name", "default"))
        Assert.Null(RegAccess.GetKey(RegistryHive.CurrentUser, KeyPath))

        Assert.True(RegAccess.SetValue(RegistryHive.CurrentUser, KeyPath, "Name", "value"))
        Assert.Equal("value", RegAccess.GetValue(RegistryHive.CurrentUser, KeyPath, "Name"))
        ' Once the key exists, a missing value gives Nothing instead of the default, unlike the
        ' missing key above.
        Assert.Null(RegAccess.GetValue(RegistryHive.CurrentUser, KeyPath, "Other", "default"))
        ' GetKey hands out an open key, which Using closes.
        Using key As RegistryKey = RegAccess.GetKey(RegistryHive.CurrentUser, KeyPath)
            Assert.Equal("value", key.GetValue("Name"))
        End Using

        ' 001's twin answers the default for a missing value too.
        Assert.Equal(True, ClientRegAccess("SetValue", RegistryHive.CurrentUser, KeyPath, "Count", 3, True))
        Assert.Equal(3, ClientRegAccess("GetValue", RegistryHive.CurrentUser, KeyPath, "Count", Nothing))
        Assert.Equal("default", ClientRegAccess("GetValue", RegistryHive.CurrentUser, KeyPath, "Other", "default"))
        Assert.Equal(False, ClientRegAccess("SetValue", RegistryHive.CurrentUser, KeyPath & "\Missing", "Count", 3, False))
        Assert.NotNull(ClientRegAccess("GetKey", RegistryHive.CurrentUser, KeyPath))
        ' Removes the test key with all its values; it runs only when every check before it
        ' passed.
        Registry.CurrentUser.DeleteSubKeyTree(KeyPath)
    End Sub

    <Fact>
    Public Sub G8_AppRegistryKeepsSettingsUnderItsApplicationKey()
        Dim settings As New AppRegistry("ObvonoTests", Guid.NewGuid().ToString("N"))
        Assert.Null(settings.GetAppRootKey(True, False))
        Assert.Equal("default", settings.ReadString("Options", "Color", "default"))

        ' Backslashes around the category are ignored, so "\Options\" and "Options" reach one key.
        settings.WriteString("\Options\", "Color", "blue")
        Assert.Equal("blue", settings.ReadString("Options", "Color", "default"))
        settings.GetCategoryKey("Options").SetValue("Size", 12)
        ' A value set as Integer is read back as the string "12".
        Assert.Equal("12", settings.ReadString("\Options", "Size", ""))
        ' An empty category writes to the application's root key.
        settings.WriteString("", "Root", "yes")
        Assert.Equal("yes", settings.GetAppRootKey(True, False).GetValue("Root"))

        settings.DeleteKey("", "Options")
        Assert.Null(settings.GetCategoryKey("Options", True, False))
        Assert.ThrowsAny(Of ArgumentException)(Sub() settings.DeleteKey("", "Options"))
    End Sub

    <Fact>
    Public Sub G8_WindowsAreStoredAndLoaded()
        Dim settings As New AppRegistry("ObvonoTests", Guid.NewGuid().ToString("N"))
        Dim fresh As New Form() With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(10, 20, 300, 200)}
        Assert.False(settings.LoadWindow("Main", fresh))
        ' With nothing stored LoadWindow answers False and leaves the bounds alone.
        Assert.Equal(New Rectangle(10, 20, 300, 200), fresh.Bounds)

        settings.StoreWindow("Main", New Form() With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(40, 50, 320, 240)})
        Dim restored As New Form() With {.WindowState = FormWindowState.Maximized}
        Assert.True(settings.LoadWindow("Main", restored))
        ' Loading restores the stored bounds and takes the form out of its maximized state.
        Assert.Equal(FormWindowState.Normal, restored.WindowState)
        Assert.Equal(New Rectangle(40, 50, 320, 240), restored.Bounds)

        settings.StoreWindow("Main", New Form() With {.WindowState = FormWindowState.Maximized})
        Dim maximized As New Form()
        settings.LoadWindow("Main", maximized)
        ' A maximized form is stored as such and comes back maximized.
        Assert.Equal(FormWindowState.Maximized, maximized.WindowState)
    End Sub

End Class
