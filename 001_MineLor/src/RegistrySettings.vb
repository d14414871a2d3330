''' <summary>
''' Stores settings in the Windows registry. Each section is a subkey that is created or opened
''' under RootKey. Reads go through RegistryHelper2.GetValue with the caller's default, and writes
''' go straight to RegistryKey.SetValue.
''' </summary>
Public Class RegistrySettings
    Inherits SettingsBinder
    Private RootKey As Microsoft.Win32.RegistryKey
    Sub New(ByVal RootKey As Microsoft.Win32.RegistryKey)
        Me.RootKey = RootKey
    End Sub
    Public Overrides Function OpenSection(ByVal name As String) As SettingsBinder
        Return New RegistrySettings(RootKey.CreateSubKey(name))
    End Function

    Public Overrides Function GetValue(Of T)(ByVal name As String, ByVal defaultValue As T) As T
        Return RegistryHelper2.GetValue(Of T)(RootKey, name, defaultValue)
    End Function

    Public Overrides Sub SetValue(ByVal name As String, ByVal value As Object)
        RootKey.SetValue(name, value)
    End Sub
End Class
