Imports Microsoft.Win32
Imports MineLor.RegToy

''' <summary>
''' Per-application view: each instance ties one ApplicationName to a child node of
''' AppRegistry.Storage, registry keys under the shared roots, data folders, the policy protection
''' flag and a Windows Run entry.
''' </summary>
Public NotInheritable Class AppSettings
    Private _appName As ApplicationName
    Private _config As ConfigNode
    Private _settings As NodeSettings
    Private _userKey As RegistryKey
    Private _machineKey As RegistryKey

    Public Sub New(appName As ApplicationName)
        _appName = appName
    End Sub

    Public ReadOnly Property GetApplicationName As ApplicationName
        Get
            Return _appName
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            ' This enum member's text names the config child, the registry subkeys, the data
            ' folders and the Run value, so renaming the member moves all of them.
            Return _appName.ToString()
        End Get
    End Property

    Public ReadOnly Property Config As ConfigNode
        Get
            ' Created on first read and cached for this instance; the node lives in the tree that
            ' AppRegistry shares.
            If _config Is Nothing Then _config = AppRegistry.Storage.Nodes.GetOrAddChild(Name)
            Return _config
        End Get
    End Property

    Public ReadOnly Property Settings As NodeSettings
        Get
            If _settings Is Nothing Then _settings = New NodeSettings(Config)
            Return _settings
        End Get
    End Property

    Public ReadOnly Property UserRegistryPath As String
        Get
            ' The root is written out again here and must stay equal to
            ' AppRegistry.UserRegistryRoot; GetMachineRegistryPath likewise repeats
            ' MachineRegistryRoot.
            Return "HKEY_CURRENT_USER\Software\VELDEDEX\RegToy\" & Name
        End Get
    End Property

    Public ReadOnly Property GetMachineRegistryPath As String
        Get
            Return "HKEY_LOCAL_MACHINE\Software\VELDEDEX\RegToy\" & Name
        End Get
    End Property

    Public ReadOnly Property GetUserRegistryKey As RegistryKey
        Get
            If _userKey Is Nothing Then
                Dim writable As Boolean = True
                ' Opened or created once for each instance; later reads return the same key.
                _userKey = RegistryHelper.OpenOrCreateKey(UserRegistryPath, writable, True)
            End If
            Return _userKey
        End Get
    End Property

    Public ReadOnly Property MachineRegistryKey As RegistryKey
        Get
            If _machineKey Is Nothing Then
                Dim writable As Boolean = True
                _machineKey = RegistryHelper.OpenOrCreateKey(GetMachineRegistryPath, writable, True)
            End If
            Return _machineKey
        End Get
    End Property

    Public ReadOnly Property IsPolicyEnabled As Boolean
        Get
            ' True only when a password hash is stored and this application is flagged as
            ' protected; a protection flag with no password enforces nothing.
            If Not AppRegistry.HasPolicyPassword() OrElse Not AppRegistry.IsAppProtected(_appName) Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public Sub SetPolicyEnabled(value As Boolean)
        AppRegistry.SetAppProtected(_appName, value)
    End Sub

    Public Function AskPolicyPassword() As Boolean
        If IsPolicyEnabled Then
            ' The dialog gets the stored hash, and only an OK result counts as passing; when the
            ' policy is off, the method returns True without showing a dialog.
            Dim dialog As New PolicyPasswordForm(AppRegistry.GetPolicyPasswordHash())
            Return dialog.ShowDialog() = DialogResult.OK
        End If
        Return True
    End Function

    Public ReadOnly Property GetCommonDataPath As String
        Get
            Return IO.Path.Combine(AppEnvironment.DataDirectory, Name)
        End Get
    End Property

    Public ReadOnly Property GetLocalDataPath As String
        Get
            Return IO.Path.Combine(AppRegistry.LocalDataPath, Name)
        End Get
    End Property

    Public ReadOnly Property GetRoamingDataPath As String
        Get
            Return IO.Path.Combine(AppRegistry.RoamingDataPath, Name)
        End Get
    End Property

    Public ReadOnly Property IsStartupEnabled As Boolean
        Get
            ' Matches the exact command that SetStartupEnabled writes, ignoring case: for
            ' C:\A\r.exe that is the quoted path followed by /Startup. A missing value defaults to
            ' "" and so counts as disabled.
            Return String.Compare(RegistryHelper.GetValueOrDefault(Of String)("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "RegToy-" & Name, ""), """" & AppEnvironment.ExecutablePath & """ /Startup", StringComparison.CurrentCultureIgnoreCase) = 0
        End Get
    End Property

    Public Sub SetStartupEnabled(value As Boolean)
        If value Then
            Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", "RegToy-" & Name, """" & AppEnvironment.ExecutablePath & """ /Startup")
        Else
            Dim keyPath As String = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run"
            ' A one-element array holding the only Run value this application owns.
            Dim names As String() = New String(0) {}
            names(0) = "RegToy-" & Name
            RegistryHelper.DeleteValues(keyPath, names)
        End If
    End Sub
End Class
