Imports Microsoft.Win32

''' <summary>
''' Reads and writes REG_DWORD and REG_SZ values. A getter gives its default when the key or the
''' value is missing; a setter creates the key when it is missing.
''' </summary>
Friend Module RegistryValues
    Public Function REG_DWORD_GetValue(RootKey As RegistryKey, SubKey As String, ValueName As String, DefaultValue As Integer) As Integer
        Return GetValue(RootKey, SubKey, ValueName, DefaultValue)
    End Function

    Public Function REG_SZ_GetValue(RootKey As RegistryKey, SubKey As String, ValueName As String, DefaultValue As String) As String
        Return GetValue(RootKey, SubKey, ValueName, DefaultValue)
    End Function

    Public Sub REG_DWORD_SetValue(RootKey As RegistryKey, SubKey As String, ValueName As String, Value As Integer, View As TriState)
        SetValue(RootKey, SubKey, ValueName, Value, RegistryValueKind.DWord, View)
    End Sub

    Public Sub REG_SZ_SetValue(RootKey As RegistryKey, SubKey As String, ValueName As String, Value As String, View As TriState)
        SetValue(RootKey, SubKey, ValueName, Value, RegistryValueKind.String, View)
    End Sub

    Private Function GetValue(RootKey As RegistryKey, SubKey As String, ValueName As String, DefaultValue As Object) As Object
        Using Key As RegistryKey = RootKey.OpenSubKey(SubKey)
            If Key Is Nothing Then Return DefaultValue
            Return Key.GetValue(ValueName, DefaultValue)
        End Using
    End Function

    ''' <summary>
    ''' View True opens the root key's hive in the 64-bit view, False in the 32-bit view;
    ''' UseDefault keeps the root key as passed.
    ''' </summary>
    Private Sub SetValue(RootKey As RegistryKey, SubKey As String, ValueName As String, Value As Object, Kind As RegistryValueKind, View As TriState)
        If View <> TriState.UseDefault Then
            ' HKEY_CURRENT_USER names the hive CurrentUser, HKEY_LOCAL_MACHINE LocalMachine, and so on.
            Dim Hive As RegistryHive = [Enum].Parse(GetType(RegistryHive), RootKey.Name.Replace("HKEY_", "").Replace("_", ""), True)
            RootKey = RegistryKey.OpenBaseKey(Hive, If(View = TriState.True, RegistryView.Registry64, RegistryView.Registry32))
        End If

        Using Key As RegistryKey = RootKey.CreateSubKey(SubKey)
            Key.SetValue(ValueName, Value, Kind)
        End Using
    End Sub
End Module
