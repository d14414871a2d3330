Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports MineLor.RegToy

''' <summary>
''' Shared-only holder: it opens on first use, and then reuses, the per-user and per-machine
''' registry roots and their Global subkeys, the ConfigNode tree and the two NodeSettings over it,
''' and keeps the policy data under one policies key: an optional password hash in the key's unnamed
''' value, plus one flag value for each protected application.
''' </summary>
Public NotInheritable Class AppRegistry
    Public Const AppName As String = "RegToy"
    Public Const UserRegistryRoot As String = "HKEY_CURRENT_USER\Software\VELDEDEX\RegToy"
    Public Const MachineRegistryRoot As String = "HKEY_LOCAL_MACHINE\Software\VELDEDEX\RegToy"
    Public Const VietnameseLanguage As String = "Việt Nam"
    Public Const EnglishLanguage As String = "English"

    Private Const PoliciesKeyGlobal As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Policies\VELDEDEX\RegToy"
    ''' <summary>
    ''' Read only by SetAppProtected, which throws instead of writing while this is False; it is
    ''' passed to OpenOrCreateKey when the policies key is opened.
    ''' </summary>
    Private Shared _policiesWritable As Boolean

    Private Const GlobalKeyName As String = "Global"
    Private Shared _storage As ConfigNode
    Private Shared _globalNode As ConfigNode
    Private Shared _userKey As RegistryKey
    Private Shared _machineKey As RegistryKey
    Private Shared _userGlobalKey As RegistryKey
    Private Shared _machineGlobalKey As RegistryKey
    Private Shared _storageHelper As NodeSettings
    Private Shared _subStorageHelper As NodeSettings

    Public Shared ReadOnly LocalDataPath As String = IO.Path.Combine(AppInfo.UserDataFolder, "RegToy")
    Public Shared ReadOnly RoamingDataPath As String = IO.Path.Combine(AppInfo.CommonDataFolder, "RegToy")
    ''' <summary>
    ''' Runs once, on the class's first use. If it yields Nothing, HasPolicyPassword and
    ''' IsAppProtected return False, GetPolicyPasswordHash returns Nothing and SetAppProtected
    ''' throws for every name except Options.
    ''' </summary>
    Private Shared PoliciesKeyRegToy As RegistryKey = RegistryHelper.OpenOrCreateKey(PoliciesKeyGlobal, _policiesWritable, True)

    ''' <summary>
    ''' Private so that no instance is made; every member is Shared.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Đọc các cấu hình của chương trình này từ hệ thống.
    ''' </summary>
    Public Shared ReadOnly Property GetUserKey() As RegistryKey
        Get
            ' The first call opens or creates the key and stores it; each later call returns that
            ' same object, which is never reopened.
            If _userKey Is Nothing Then
                Dim writable As Boolean = True
                _userKey = RegistryHelper.OpenOrCreateKey(UserRegistryRoot, writable, True)
            End If
            Return _userKey
        End Get
    End Property

    Public Shared ReadOnly Property GetMachineKey() As RegistryKey
        Get
            If _machineKey Is Nothing Then
                Dim writable As Boolean = True
                _machineKey = RegistryHelper.OpenOrCreateKey(MachineRegistryRoot, writable, True)
            End If
            Return _machineKey
        End Get
    End Property

    ''' <summary>
    ''' Đọc các cấu hình của chương trình này từ hệ thống.
    ''' </summary>
    Public Shared ReadOnly Property GetUserGlobalKey() As RegistryKey
        Get
            ' CreateSubKey opens Global if it exists, or creates it, under the key from
            ' GetUserKey.
            If _userGlobalKey Is Nothing Then _userGlobalKey = GetUserKey.CreateSubKey(GlobalKeyName)
            Return _userGlobalKey
        End Get
    End Property

    Public Shared ReadOnly Property GetMachineGlobalKey() As RegistryKey
        Get
            ' Same pattern as the user side, under the machine root from GetMachineKey.
            If _machineGlobalKey Is Nothing Then _machineGlobalKey = GetMachineKey.CreateSubKey(GlobalKeyName)
            Return _machineGlobalKey
        End Get
    End Property

    Public Shared ReadOnly Property Language As String
        Get
            ' Yields EnglishLanguage when no Language value is stored under the user root.
            Return RegistryHelper2.GetValue(Of String)(GetUserKey, "Language", EnglishLanguage)
        End Get
    End Property

    Public Shared Sub SetLanguage(Value As String)
        ' Writes by path rather than through the cached key; Registry.SetValue creates the key if
        ' it is missing.
        Registry.SetValue(UserRegistryRoot, "Language", Value)
    End Sub

    Public Shared ReadOnly Property Storage() As ConfigNode
        Get
            If _storage Is Nothing Then
                ' If the registry gives back no tree, an empty in-memory node is used instead, so
                ' Storage never returns Nothing.
                _storage = ConfigNode.RegistryTree.FromRegistryPath(UserRegistryRoot)
                If _storage Is Nothing Then
                    Dim newStorage As New ConfigNode
                    newStorage.GetTypedValue(Of String)("RegToy")
                    _storage = newStorage
                End If
            End If
            Return _storage
        End Get
    End Property

    Public Shared ReadOnly Property StorageHelper() As NodeSettings
        Get
            ' Wraps the root node; GetGlobalSettingsNode and AppSettings.Config hang their child
            ' nodes off this same Storage object.
            If _storageHelper Is Nothing Then _storageHelper = New NodeSettings(Storage)
            Return _storageHelper
        End Get
    End Property

    Public Shared ReadOnly Property GetGlobalSettingsNode() As ConfigNode
        Get
            ' Cached after the first call, so every caller works on one Global node under Storage.
            If _globalNode Is Nothing Then _globalNode = Storage.Nodes.GetOrAddChild(GlobalKeyName)
            Return _globalNode
        End Get
    End Property

    Public Shared ReadOnly Property SubStorageHelper() As NodeSettings
        Get
            If _subStorageHelper Is Nothing Then _subStorageHelper = New NodeSettings(GetGlobalSettingsNode)
            Return _subStorageHelper
        End Get
    End Property

    ''' <summary>
    ''' A Nothing or empty password clears the unnamed value. Any other password is stored as the
    ''' MD5 of its UTF-16 bytes, always 16 bytes: "ab" gives 4 input bytes and a 16-byte Binary
    ''' value.
    ''' </summary>
    Public Shared Sub SetPolicyPassword(password As String)
        If String.IsNullOrEmpty(password) Then
            ' Deletes only after checking that the value exists, because DeleteValue without a
            ' flag throws when the value is missing.
            If PoliciesKeyRegToy IsNot Nothing AndAlso PoliciesKeyRegToy.GetValue(String.Empty) IsNot Nothing Then PoliciesKeyRegToy.DeleteValue(String.Empty)
        Else
            ' Written by path, so it does not depend on PoliciesKeyRegToy and creates the key if
            ' needed; without write rights under HKEY_LOCAL_MACHINE, Registry.SetValue throws.
            Registry.SetValue(PoliciesKeyGlobal, String.Empty, MD5.Create().ComputeHash(Text.Encoding.Unicode.GetBytes(password)), RegistryValueKind.Binary)
        End If
    End Sub

    Public Shared Function GetPolicyPasswordHash() As Byte()
        ' The value must exist and be of kind Binary; any other kind gives Nothing, the same test
        ' that HasPolicyPassword uses.
        If PoliciesKeyRegToy IsNot Nothing AndAlso PoliciesKeyRegToy.GetValue(String.Empty) IsNot Nothing AndAlso PoliciesKeyRegToy.GetValueKind(String.Empty) = RegistryValueKind.Binary Then
            Return CType(PoliciesKeyRegToy.GetValue(String.Empty), Byte())
        End If
        Return Nothing
    End Function

    Public Shared Function HasPolicyPassword() As Boolean
        If PoliciesKeyRegToy Is Nothing Then Return False
        ' This is the existence-and-kind test of GetPolicyPasswordHash, so True here means that
        ' function returns an array.
        If PoliciesKeyRegToy.GetValue(String.Empty) Is Nothing OrElse PoliciesKeyRegToy.GetValueKind(String.Empty) <> RegistryValueKind.Binary Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function IsAppProtected(name As ApplicationName) As Boolean
        If PoliciesKeyRegToy Is Nothing Then Return False
        ' Options counts as protected whenever the policies key is open. Any other application is
        ' protected when a value named after its enum member exists, whatever that value's data.
        Return name = ApplicationName.Options OrElse PoliciesKeyRegToy.GetValue(name.ToString) IsNot Nothing
    End Function

    Public Shared Sub SetAppProtected(name As ApplicationName, value As Boolean)
        ' Options is skipped because IsAppProtected fixes its state: nothing is written and
        ' nothing is thrown for it.
        If name <> ApplicationName.Options Then
            If PoliciesKeyRegToy IsNot Nothing AndAlso _policiesWritable Then
                If value Then
                    ' Only the value's presence matters; its empty data is never read.
                    PoliciesKeyRegToy.SetValue(name.ToString, String.Empty)
                Else
                    ' The False argument makes the call quiet when the value is already gone.
                    PoliciesKeyRegToy.DeleteValue(name.ToString, False)
                End If
            Else
                Throw New Security.SecurityException
            End If
        End If
    End Sub
End Class
