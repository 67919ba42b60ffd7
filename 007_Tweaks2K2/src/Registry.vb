''' <summary>
''' The device registry, read and written over Microsoft.Win32's registry (Mono keeps one on disk).
''' A missing key or value reads as 0 / "", writing creates the key, deleting what is absent does nothing.
''' </summary>
Public Class Registry

    ''' <summary>
    ''' Root maps LocalMachine to HKLM and every other value to HKCU.
    ''' </summary>
    Public Enum RootKey
        LocalMachine
        CurrentUser
    End Enum

    Private Shared Function Root(ByVal r As RootKey) As Microsoft.Win32.RegistryKey
        If r = RootKey.LocalMachine Then Return Microsoft.Win32.Registry.LocalMachine
        Return Microsoft.Win32.Registry.CurrentUser
    End Function

    ''' <summary>
    ''' Opens the key read-only and returns the raw value, or Nothing when the key or the value is
    ''' absent, closing the key before it returns.
    ''' </summary>
    Private Shared Function Read(ByVal r As RootKey, ByVal key As String, ByVal name As String) As Object
        Dim k As Microsoft.Win32.RegistryKey = Root(r).OpenSubKey(key)
        If k Is Nothing Then Return Nothing
        Read = k.GetValue(name)
        k.Close()
    End Function

    ''' <summary>
    ''' CInt converts whatever type is stored. A missing value reads as 0, the same as a stored 0,
    ''' so callers that must tell the two apart use ExisteValor.
    ''' </summary>
    Public Shared Function GetInt(ByVal r As RootKey, ByVal key As String, ByVal name As String) As Integer
        Dim v As Object = Read(r, key, name)
        If v Is Nothing Then Return 0
        Return CInt(v)
    End Function

    Public Shared Function GetString(ByVal r As RootKey, ByVal key As String, ByVal name As String) As String
        Dim v As Object = Read(r, key, name)
        If v Is Nothing Then Return ""
        Return CStr(v)
    End Function

    ''' <summary>
    ''' True whenever the value exists, even if it holds 0 or "".
    ''' </summary>
    Public Shared Function ExisteValor(ByVal r As RootKey, ByVal key As String, ByVal name As String) As Boolean
        Return Not Read(r, key, name) Is Nothing
    End Function

    ''' <summary>
    ''' CreateSubKey opens the key or creates it with any missing parents, so no existence check is
    ''' needed before writing a DWORD.
    ''' </summary>
    Public Shared Sub SetInt(ByVal r As RootKey, ByVal key As String, ByVal name As String, ByVal value As Integer)
        Dim k As Microsoft.Win32.RegistryKey = Root(r).CreateSubKey(key)
        k.SetValue(name, value, Microsoft.Win32.RegistryValueKind.DWord)
        k.Close()
    End Sub

    Public Shared Sub SetString(ByVal r As RootKey, ByVal key As String, ByVal name As String, ByVal value As String)
        Dim k As Microsoft.Win32.RegistryKey = Root(r).CreateSubKey(key)
        ' A Nothing value is stored as an empty string.
        k.SetValue(name, If(value, ""), Microsoft.Win32.RegistryValueKind.String)
        k.Close()
    End Sub

    Public Shared Sub DeleteValue(ByVal r As RootKey, ByVal key As String, ByVal name As String)
        ' The key is opened writable, which deleting requires; False as the second argument makes
        ' a missing value no error.
        Dim k As Microsoft.Win32.RegistryKey = Root(r).OpenSubKey(key, True)
        If k Is Nothing Then Exit Sub
        k.DeleteValue(name, False)
        k.Close()
    End Sub

    Public Shared Sub DeleteKey(ByVal r As RootKey, ByVal key As String)
        ' False suppresses the error for a missing key, but DeleteSubKey still throws when the key
        ' has subkeys.
        Root(r).DeleteSubKey(key, False)
    End Sub

End Class
