' Replacement for the mail server's administration library: see StoredObject.vb.
Imports Microsoft.Win32

Public Class RegistryAccess

    ''' <summary>Reads a value under HKEY_LOCAL_MACHINE, or gives DefaultValue when it is not there.</summary>
    Public Shared Function GetRegistryLong(ByVal Key As String, ByVal ValueName As String, ByVal DefaultValue As Long) As Long
        Using SubKey As RegistryKey = Registry.LocalMachine.OpenSubKey(Key)
            If SubKey Is Nothing Then Return DefaultValue
            Return CLng(SubKey.GetValue(ValueName, DefaultValue))
        End Using
    End Function

End Class
