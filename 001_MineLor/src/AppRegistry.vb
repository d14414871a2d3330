Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports MineLor.RegToy

Public NotInheritable Class AppRegistry
    Public Const AppName As String = "RegToy"
    Public Const UserRegistryRoot As String = "HKEY_CURRENT_USER\Software\VELDEDEX\RegToy"
    Public Const MachineRegistryRoot As String = "HKEY_LOCAL_MACHINE\Software\VELDEDEX\RegToy"
    Public Const VietnameseLanguage As String = "Việt Nam"
    Public Const EnglishLanguage As String = "English"

    Private Const PoliciesKeyGlobal As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Policies\VELDEDEX\RegToy"
    Private Shared _policiesWritable As Boolean

    Private Const GlobalKeyName As String = "Global"
    Private Shared A_Storage As ConfigNode
    Private Shared A_GlobalNode As ConfigNode
    Private Shared A_UserKey As RegistryKey
    Private Shared A_MachineKey As RegistryKey
    Private Shared A_UserGlobalKey As RegistryKey
    Private Shared A_MachineGlobalKey As RegistryKey
    Private Shared A_StorageHelper As NodeSettings
    Private Shared A_SubStorageHelper As NodeSettings

    Public Shared ReadOnly LocalDataPath As String = IO.Path.Combine(AppInfo.UserDataFolder, "RegToy")
    Public Shared ReadOnly RoamingDataPath As String = IO.Path.Combine(AppInfo.CommonDataFolder, "RegToy")
    Private Shared PoliciesKeyRegToy As RegistryKey = RegistryHelper.OpenOrCreateKey(PoliciesKeyGlobal, _policiesWritable, True)

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Đọc các cấu hình của chương trình này từ hệ thống.
    ''' </summary>
    Public Shared ReadOnly Property GetUserKey() As RegistryKey
        Get
            If A_UserKey Is Nothing Then
                Dim writable As Boolean = True
                A_UserKey = RegistryHelper.OpenOrCreateKey(UserRegistryRoot, writable, True)
            End If
            Return A_UserKey
        End Get
    End Property

    Public Shared ReadOnly Property GetMachineKey() As RegistryKey
        Get
            If A_MachineKey Is Nothing Then
                Dim writable As Boolean = True
                A_MachineKey = RegistryHelper.OpenOrCreateKey(MachineRegistryRoot, writable, True)
            End If
            Return A_MachineKey
        End Get
    End Property

    ''' <summary>
    ''' Đọc các cấu hình của chương trình này từ hệ thống.
    ''' </summary>
    Public Shared ReadOnly Property GetUserGlobalKey() As RegistryKey
        Get
            If A_UserGlobalKey Is Nothing Then A_UserGlobalKey = GetUserKey.CreateSubKey(GlobalKeyName)
            Return A_UserGlobalKey
        End Get
    End Property

    Public Shared ReadOnly Property SubKeyGlobal() As RegistryKey
        Get
            If A_MachineGlobalKey Is Nothing Then A_MachineGlobalKey = GetMachineKey.CreateSubKey(GlobalKeyName)
            Return A_MachineGlobalKey
        End Get
    End Property

    Public Shared ReadOnly Property Language As String
        Get
            Return RegistryHelper2.GetValue(Of String)(GetUserKey, "Language", EnglishLanguage)
        End Get
    End Property

    Public Shared Sub SetLanguage(Value As String)
        Registry.SetValue(UserRegistryRoot, "Language", Value)
    End Sub

    Public Shared ReadOnly Property Storage() As ConfigNode
        Get
            If A_Storage Is Nothing Then
                A_Storage = ConfigNode.RegistryTree.FromRegistryPath(UserRegistryRoot)
                If A_Storage Is Nothing Then
                    Dim a As New ConfigNode
                    a.GetTypedValue(Of String)("RegToy")
                    A_Storage = a
                End If
            End If
            Return A_Storage
        End Get
    End Property

    Public Shared ReadOnly Property StorageHelper() As NodeSettings
        Get
            If A_StorageHelper Is Nothing Then A_StorageHelper = New NodeSettings(Storage)
            Return A_StorageHelper
        End Get
    End Property

    Public Shared ReadOnly Property GetGlobalSettingsNode() As ConfigNode
        Get
            If A_GlobalNode Is Nothing Then A_GlobalNode = Storage.Nodes.GetOrAddChild(GlobalKeyName)
            Return A_GlobalNode
        End Get
    End Property

    Public Shared ReadOnly Property SubStorageHelper() As NodeSettings
        Get
            If A_SubStorageHelper Is Nothing Then A_SubStorageHelper = New NodeSettings(GetGlobalSettingsNode)
            Return A_SubStorageHelper
        End Get
    End Property

    Public Shared Sub SetPolicyPassword(a1 As String)
        If String.IsNullOrEmpty(a1) Then
            If PoliciesKeyRegToy IsNot Nothing AndAlso PoliciesKeyRegToy.GetValue(String.Empty) IsNot Nothing Then PoliciesKeyRegToy.DeleteValue(String.Empty)
        Else
            Registry.SetValue(PoliciesKeyGlobal, String.Empty, MD5.Create().ComputeHash(Text.Encoding.Unicode.GetBytes(a1)), RegistryValueKind.Binary)
        End If
    End Sub

    Public Shared Function GetPolicyPasswordHash() As Byte()
        If PoliciesKeyRegToy IsNot Nothing AndAlso PoliciesKeyRegToy.GetValue(String.Empty) IsNot Nothing AndAlso PoliciesKeyRegToy.GetValueKind(String.Empty) = RegistryValueKind.Binary Then
            Return CType(PoliciesKeyRegToy.GetValue(String.Empty), Byte())
        End If
        Return Nothing
    End Function

    Public Shared Function HasPolicyPassword() As Boolean
        If PoliciesKeyRegToy Is Nothing Then Return False
        If PoliciesKeyRegToy.GetValue(String.Empty) Is Nothing OrElse PoliciesKeyRegToy.GetValueKind(String.Empty) <> RegistryValueKind.Binary Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function IsAppPermitted(name As ApplicationName) As Boolean
        If PoliciesKeyRegToy Is Nothing Then Return False
        Return name = ApplicationName.Options OrElse PoliciesKeyRegToy.GetValue(name.ToString) IsNot Nothing
    End Function

    Public Shared Sub SetAppPermitted(name As ApplicationName, value As Boolean)
        If name <> ApplicationName.Options Then
            If PoliciesKeyRegToy IsNot Nothing AndAlso _policiesWritable Then
                If value Then
                    PoliciesKeyRegToy.SetValue(name.ToString, String.Empty)
                Else
                    PoliciesKeyRegToy.DeleteValue(name.ToString, False)
                End If
            Else
                Throw New Security.SecurityException
            End If
        End If
    End Sub
End Class
