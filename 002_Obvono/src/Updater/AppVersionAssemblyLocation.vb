Namespace Updater

''' <summary>
''' Where the version number is read: entry assembly or a named assembly.
''' </summary>
Public Enum AppVersionAssemblyLocation
    EntryPointAssembly = 0 
    SpecifiedAssemblyName = 1
End Enum

End Namespace
