Public Class Registry
    ''' <summary>
    ''' 2147483650 is &amp;H80000002, matching Form1's HKEY_LOCAL_MACHINE constant.
    ''' </summary>
    Public Shared ReadOnly LocalMachine As RegistryKey = New RegistryKey(Convert.ToUInt32(2147483650L), "\HKEY_LOCAL_MACHINE", True, True)
    Public Shared ReadOnly CurrentUser As RegistryKey = New RegistryKey(Convert.ToUInt32(2147483649L), "\HKEY_CURRENT_USER", True, True)
End Class
