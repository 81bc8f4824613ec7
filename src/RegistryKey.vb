''' <summary>
''' A registry key of the unit, kept in the framework's registry under the root that the handle
''' names (&amp;H80000001 is HKEY_CURRENT_USER, &amp;H80000002 HKEY_LOCAL_MACHINE).
''' </summary>
Public Class RegistryKey
    Private ReadOnly f_key As Microsoft.Win32.RegistryKey

    Public Sub New(ByVal hKey As UInt32, ByVal name As String, ByVal writable As Boolean, ByVal isRoot As Boolean)
        Dim hive As Microsoft.Win32.RegistryHive = CType(BitConverter.ToInt32(BitConverter.GetBytes(hKey), 0), Microsoft.Win32.RegistryHive)
        f_key = Microsoft.Win32.RegistryKey.OpenBaseKey(hive, Microsoft.Win32.RegistryView.Default)
    End Sub

    Private Sub New(ByVal key As Microsoft.Win32.RegistryKey)
        f_key = key
    End Sub

    Public Function CreateSubKey(ByVal subkey As String) As RegistryKey
        Return New RegistryKey(f_key.CreateSubKey(subkey))
    End Function

    Public Sub SetValue(ByVal name As String, ByVal value As Object)
        f_key.SetValue(name, value)
    End Sub

    Public Sub Close()
        f_key.Close()
    End Sub
End Class
