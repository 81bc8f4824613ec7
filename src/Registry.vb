''' <summary>
''' Holds two shared read-only root keys, each built once from a fixed handle and name.
''' </summary>
Public Class Registry
    Public Shared ReadOnly LocalMachine As RegistryKey = New RegistryKey(&H80000002UI, "\HKEY_LOCAL_MACHINE", True, True)
    Public Shared ReadOnly CurrentUser As RegistryKey = New RegistryKey(&H80000001UI, "\HKEY_CURRENT_USER", True, True)
End Class
