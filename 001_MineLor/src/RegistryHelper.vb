' Wraps the Windows registry for the rest of the program: HiveInfo lists the hive files recorded
' under the HiveList key and can back them up or replace them, while RegistryHelper turns full key
' paths such as HKEY_LOCAL_MACHINE\Software into root keys or native handles and builds key,
' value, copy, rename, load and conversion operations on top. A path is split by SplitHivePath and
' mapped by ParseHive, then goes either to HiveToKey for managed RegistryKey calls or to
' GetHiveHandle and OpenKeyHandle for native calls through NativeRegistry. Native handles come
' back as IntPtr.Zero on failure, and callers test for that. RegistryHelper's shared state is the
' lazily loaded ntdll module and its NtRenameKey delegate, used for renames on XP and later.
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' One row of the HiveList key: the value name, its registry-style path, the raw device path of the
''' hive file, that path mapped to a drive letter, and the file's existence and size at listing
''' time. Instances come only from GetHiveList, because the constructor is private and every field
''' is filled there once.
''' </summary>
Public NotInheritable Class HiveInfo


#Region "Get info"

    ''' <summary>
    ''' Native key-path prefixes that ToRegistryKeyPath recognizes, compared ignoring case, for the
    ''' machine and user roots.
    ''' </summary>
    Private Const cRegistry_MACHINE As String = "\REGISTRY\MACHINE\"
    Private Const cRegistry_USER As String = "\REGISTRY\USER\"

    ''' <summary>
    ''' Reads every value of HiveList with managed RegistryKey calls and builds one HiveInfo per
    ''' value whose data is non-empty. The value name becomes the key path and the value data
    ''' becomes the file path, so the array follows the value order the key reports.
    ''' </summary>
    Public Shared Function GetHiveList() As HiveInfo()
        Dim array As List(Of HiveInfo)
        Dim key As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\HiveList")
        ' ValueCount only sizes the list up front; skipped entries leave it shorter than that.
        array = New List(Of HiveInfo)(key.ValueCount)
        For Each sKey As String In key.GetValueNames
            Dim strValue As String = CStr(key.GetValue(sKey))
            ' An empty value has no backing file, so it gets no entry.
            If String.IsNullOrEmpty(strValue) Then Continue For
            Dim minelorHiveInfo As New HiveInfo
            minelorHiveInfo.m_strKeyName = sKey
            ' The value name, not its data, is the native key path, so it is what gets translated
            ' into an HKEY_ form for SaveKey and ReplaceKey.
            minelorHiveInfo.m_strKeyPath = HiveInfo.ToRegistryKeyPath(sKey)
            minelorHiveInfo.m_strPath = strValue
            ' The data is a device path; the drive-letter form is what FileInfo and the backup
            ' methods can use.
            minelorHiveInfo.m_strVPath = FileUtil.ConvertDevicePathToDrivePath(strValue)
            ' A device path that maps to no drive gives "", which FileInfo rejects, so such an
            ' entry is listed as missing with size 0.
            If minelorHiveInfo.m_strVPath.Length > 0 Then
                Dim file As New FileInfo(minelorHiveInfo.m_strVPath)
                minelorHiveInfo.m_bExists = file.Exists
                If file.Exists Then minelorHiveInfo.m_lSize = file.Length
            End If

            array.Add(minelorHiveInfo)
        Next
        Return array.ToArray()
    End Function

    ''' <summary>
    ''' Replaces a \REGISTRY\MACHINE\ or \REGISTRY\USER\ prefix with HKEY_LOCAL_MACHINE or
    ''' HKEY_USERS and keeps the rest from the returned backslash on. For \REGISTRY\MACHINE\SYSTEM,
    ''' an index at the backslash before SYSTEM gives HKEY_LOCAL_MACHINE\SYSTEM. Any other prefix
    ''' leaves the hive name empty, so the result starts with that backslash.
    ''' </summary>
    Public Shared Function ToRegistryKeyPath(ByVal p_strPath As String) As String
        Dim strHive As String = ""
        Dim strSubKey As String = ""

        If p_strPath.StartsWith(cRegistry_MACHINE, StringComparison.CurrentCultureIgnoreCase) Then
            strHive = "HKEY_LOCAL_MACHINE"
        ElseIf p_strPath.StartsWith(cRegistry_USER, StringComparison.CurrentCultureIgnoreCase) Then
            strHive = "HKEY_USERS"
        End If

        ' The substring starts at the backslash itself, so it joins the hive name directly with no
        ' separator added.
        Dim iSlashLoc As Integer = UtilityHelper.IndexOfNthChar(p_strPath, "\"c, 3)
        If iSlashLoc > -1 Then
            strSubKey = p_strPath.Substring(iSlashLoc)
        End If

        Return strHive & strSubKey
    End Function

    ''' <summary>
    ''' Private so that only GetHiveList creates instances.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Property"

    Private m_strKeyName As String
    Public ReadOnly Property KeyName() As String
        Get
            Return m_strKeyName
        End Get
    End Property


    Private m_strKeyPath As String
    Public ReadOnly Property RegistryPath() As String
        Get
            Return m_strKeyPath
        End Get
    End Property

    Private m_strPath As String
    Public ReadOnly Property RawPath() As String
        Get
            Return m_strPath
        End Get
    End Property

    Private m_strVPath As String
    Public ReadOnly Property FilePath() As String
        Get
            Return m_strVPath
        End Get
    End Property

    ''' <summary>
    ''' Stays 0 when the file is missing or its path could not be mapped to a drive.
    ''' </summary>
    Private m_lSize As Long
    Public ReadOnly Property Size() As Long
        Get
            Return m_lSize
        End Get
    End Property

    Private m_bExists As Boolean
    Public ReadOnly Property Exists() As Boolean
        Get
            Return m_bExists
        End Get
    End Property

#End Region

#Region "Backup/Restore"

    ''' <summary>
    ''' Writes this hive to strVFileName through RegistryHelper.SaveKey and reports the size of the
    ''' written file through p_lSize.
    ''' </summary>
    Public Sub SaveHiveTo(ByVal strVFileName As String, ByRef p_lSize As Long)
        ' RegSaveKey fails when the target file already exists, so any earlier backup is removed
        ' first.
        If System.IO.File.Exists(strVFileName) Then
            System.IO.File.Delete(strVFileName)
        End If
        RegistryHelper.SaveKey(m_strKeyPath, strVFileName)
        ' Read from the file after it is written, so the size is that of this backup, not the Size
        ' captured at listing time.
        p_lSize = New FileInfo(strVFileName).Length
    End Sub

    ''' <summary>
    ''' Passes this hive's HKEY_ path to RegistryHelper.ReplaceKey: strVFileName is the file to load
    ''' in its place, and p_strNewKey receives a copy of the current hive.
    ''' </summary>
    Public Sub ReplaceHive(ByVal strVFileName As String, ByVal p_strNewKey As String)
        RegistryHelper.ReplaceKey(m_strKeyPath, strVFileName, p_strNewKey)
    End Sub

#End Region

End Class


''' <summary>
''' Shared-only helpers; the private constructor blocks instances. Full key names always begin with
''' the hive name, written out in full, because ParseHive and Registry.GetValue compare against
''' HKEY_ names.
''' </summary>
Public NotInheritable Class RegistryHelper

    ''' <summary>
    ''' Set before the NtRenameKey lookup so that the lookup runs at most once per process.
    ''' </summary>
    Private Shared m_bRenameKeyLoaded As Boolean
    ''' <summary>
    ''' ntdll module created on first use by GetNtdll and kept for the life of the process.
    ''' </summary>
    Private Shared m_ntdll As NativeResourceModule
    Private Shared m_renameKey As RenameKeyDelegate

    Private Sub New()
    End Sub

#Region "Parse"

    ''' <summary>
    ''' Returns the managed root key for the hive part of the name and hands back the rest through
    ''' p_strSubKeyName. An unknown hive name gives Nothing, because ParseHive then returns the
    ''' enum's default value 0, which HiveToKey matches to no case.
    ''' </summary>
    Public Shared Function OpenBaseKey(ByVal p_strFullKeyName As String, ByRef p_strSubKeyName As String) As RegistryKey
        Dim strHive As String = SplitHivePath(p_strFullKeyName, p_strSubKeyName)
        Return HiveToKey(ParseHive(strHive))
    End Function

    ''' <summary>
    ''' Splits at the first backslash only: HKEY_CURRENT_USER\Software\A returns HKEY_CURRENT_USER
    ''' with the subkey Software\A, while HKLM alone returns HKLM with the subkey set to Nothing.
    ''' </summary>
    Public Shared Function SplitHivePath(ByVal p_strFullKeyName As String, ByRef p_strSubKeyName As String) As String
        Dim index As Integer = p_strFullKeyName.IndexOf("\")
        If index < 0 Then
            p_strSubKeyName = Nothing
            Return p_strFullKeyName
        Else
            p_strSubKeyName = p_strFullKeyName.Substring(index + 1)
            Return p_strFullKeyName.Remove(index)
        End If
    End Function

    ''' <summary>
    ''' Expands the short hive names in any case, so hklm\Software becomes
    ''' HKEY_LOCAL_MACHINE\Software. Full or unknown hive names pass through as written, and a name
    ''' with no subkey comes back with no trailing backslash.
    ''' </summary>
    Public Shared Function NormalizeHivePath(ByVal p_strKeyName As String) As String
        Dim subkeyed As String = String.Empty
        Dim hived As String = SplitHivePath(p_strKeyName, subkeyed)
        Select Case hived.ToUpper
            Case "HKCU"
                hived = "HKEY_CURRENT_USER"
            Case "HKLM"
                hived = "HKEY_LOCAL_MACHINE"
            Case "HKCR"
                hived = "HKEY_CLASSES_ROOT"
            Case "HKU"
                hived = "HKEY_USERS"
            Case "HKCC"
                hived = "HKEY_CURRENT_CONFIG"
        End Select
        If String.IsNullOrEmpty(subkeyed) Then
            Return hived
        Else
            Return hived & "\" & subkeyed
        End If
    End Function

    ''' <summary>
    ''' The RegistryHive members carry the predefined root-handle values, so converting the enum
    ''' through Integer to IntPtr gives a handle that native registry calls accept as a root.
    ''' </summary>
    Public Shared Function GetHiveHandle(ByVal p_strFullKeyName As String, ByRef p_strSubKeyName As String) As IntPtr
        Return CType(CInt(ParseHive(SplitHivePath(p_strFullKeyName, p_strSubKeyName))), IntPtr)
    End Function

    ''' <summary>
    ''' Matches full hive names ignoring case. Any other name, including short forms such as HKLM,
    ''' falls out of the Select and returns 0, which is no named RegistryHive member.
    ''' </summary>
    Public Shared Function ParseHive(ByVal p_strHiveName As String) As RegistryHive
        Select Case p_strHiveName.ToUpper
            Case "HKEY_CLASSES_ROOT"
                Return RegistryHive.ClassesRoot
            Case "HKEY_CURRENT_USER"
                Return RegistryHive.CurrentUser
            Case "HKEY_LOCAL_MACHINE"
                Return RegistryHive.LocalMachine
            Case "HKEY_USERS"
                Return RegistryHive.Users
            Case "HKEY_CURRENT_CONFIG"
                Return RegistryHive.CurrentConfig
        End Select
    End Function

#End Region

#Region "GetRootKey"
    Public Shared Function OpenHive(ByVal p_strHiveName As String) As RegistryKey
        Return HiveToKey(ParseHive(p_strHiveName))
    End Function

    ''' <summary>
    ''' Maps each enum member to the shared managed root key; any other value, such as the 0 from
    ''' ParseHive, gives Nothing.
    ''' </summary>
    Public Shared Function HiveToKey(ByVal regHive As RegistryHive) As RegistryKey
        Select Case regHive
            Case RegistryHive.ClassesRoot
                Return Microsoft.Win32.Registry.ClassesRoot
            Case RegistryHive.CurrentUser
                Return Microsoft.Win32.Registry.CurrentUser
            Case RegistryHive.LocalMachine
                Return Microsoft.Win32.Registry.LocalMachine
            Case RegistryHive.Users
                Return Microsoft.Win32.Registry.Users
            Case RegistryHive.PerformanceData
                Return Microsoft.Win32.Registry.PerformanceData
            Case RegistryHive.CurrentConfig
                Return Microsoft.Win32.Registry.CurrentConfig
            Case RegistryHive.DynData
                Return Microsoft.Win32.Registry.DynData
        End Select
        Return Nothing
    End Function
#End Region

#Region "Open/Create key"

    Public Shared Function OpenKeyHandle(ByVal p_strKeyName As String) As IntPtr
        Return OpenKeyHandle(p_strKeyName, RegistryAccess.AllAccess)
    End Function

    ''' <summary>
    ''' Opens an existing key natively with the requested rights. The status code is not returned,
    ''' so callers treat IntPtr.Zero as failure, and the caller owns the handle and must close it.
    ''' </summary>
    Public Shared Function OpenKeyHandle(ByVal p_strKeyName As String, ByVal p_eAccessRight As RegistryAccess) As IntPtr
        Dim hKey As IntPtr
        Dim hHive As IntPtr
        Dim strSubKey As String = Nothing
        hHive = GetHiveHandle(p_strKeyName, strSubKey)
        ' hKey starts as IntPtr.Zero and is filled only through this ByRef argument.
        NativeRegistry.RegOpenKeyEx(hHive, strSubKey, 0, CInt(p_eAccessRight), hKey)
        Return hKey
    End Function

    Public Shared Function CreateKeyHandle(ByVal p_strKeyName As String) As IntPtr
        Return CreateKeyHandle(p_strKeyName, RegistryAccess.AllAccess)
    End Function

    ''' <summary>
    ''' Like OpenKeyHandle, but RegCreateKeyEx also creates the key, and any missing parents, when
    ''' it is absent; IntPtr.Zero again means failure.
    ''' </summary>
    Public Shared Function CreateKeyHandle(ByVal p_strKeyName As String, ByVal p_eAccessRight As RegistryAccess) As IntPtr
        Dim hKey As IntPtr
        Dim hHive As IntPtr
        Dim strSubKey As String = Nothing
        hHive = GetHiveHandle(p_strKeyName, strSubKey)
        NativeRegistry.RegCreateKeyEx(hHive, strSubKey, 0, CStr(0), 0, CInt(p_eAccessRight), IntPtr.Zero, hKey, 0)
        Return hKey
    End Function

#End Region

#Region "Key exists/create key"

    Public Shared Function OpenKey(ByVal p_strKeyName As String) As RegistryKey
        Return OpenKey(p_strKeyName, False)
    End Function

    ''' <summary>
    ''' Opens the subkey under the managed root, read-only unless bWriteable is set. It gives
    ''' Nothing when the hive name is unknown or the key is missing.
    ''' </summary>
    Public Shared Function OpenKey(ByVal p_strKeyName As String, ByVal bWriteable As Boolean) As RegistryKey
        Dim strSubKeyName As String = Nothing
        Dim regRoot As RegistryKey = OpenBaseKey(p_strKeyName, strSubKeyName)
        If regRoot Is Nothing Then Return Nothing
        Return regRoot.OpenSubKey(strSubKeyName, bWriteable)
    End Function

    ''' <summary>
    ''' A key counts as present when it can be opened read-only, so a key that exists but denies
    ''' read access reports False.
    ''' </summary>
    Public Shared Function KeyExists(ByVal p_strKeyName As String) As Boolean
        Return Not (OpenKey(p_strKeyName, False) Is Nothing)
    End Function

    ''' <summary>
    ''' CreateSubKey opens the key when it exists and otherwise creates it with its missing parents,
    ''' so repeated calls are harmless.
    ''' </summary>
    Public Shared Function CreateKey(ByVal p_strKeyName As String) As RegistryKey
        Dim strSubKeyName As String = Nothing
        Dim regRoot As RegistryKey = OpenBaseKey(p_strKeyName, strSubKeyName)
        If regRoot Is Nothing Then Return Nothing
        Return regRoot.CreateSubKey(strSubKeyName)
    End Function

    Public Shared Function TryOpenKey(ByVal p_strKeyName As String, ByRef p_bOK As Boolean) As RegistryKey
        Return OpenOrCreateKey(p_strKeyName, p_bOK, False)
    End Function
    ''' <summary>
    ''' Opens for writing, or creates when p_bCreateIfNotExists is set. If that throws, it retries
    ''' read-only and sets p_bOK False, so a non-Nothing key with p_bOK False is a read-only key. A
    ''' missing key opened without create gives Nothing with p_bOK still True, because OpenSubKey
    ''' returns Nothing instead of throwing.
    ''' </summary>
    Public Shared Function OpenOrCreateKey(ByVal p_strKeyName As String, ByRef p_bOK As Boolean, ByVal p_bCreateIfNotExists As Boolean) As RegistryKey
        Dim subkey, regRoot As RegistryKey
        Dim strSubKeyName As String = Nothing

        regRoot = OpenBaseKey(p_strKeyName, strSubKeyName)
        If regRoot Is Nothing Then
            p_bOK = False
            Return Nothing
        End If
        Try
            p_bOK = True
            If p_bCreateIfNotExists Then
                subkey = regRoot.CreateSubKey(strSubKeyName)
            Else
                subkey = regRoot.OpenSubKey(strSubKeyName, True)
            End If
        Catch
            ' Marks write access as failed before trying the read-only fallback, so the flag is
            ' False whether or not the fallback succeeds.
            p_bOK = False
            Try
                subkey = regRoot.OpenSubKey(strSubKeyName)
            Catch
                subkey = Nothing
            End Try
        End Try

        Return subkey
    End Function

#End Region

#Region "Copy/Rename key"

    ''' <summary>
    ''' Copies every value and subkey of p_strFromKey into p_strToKey with SHCopyKey, merging with
    ''' whatever the target already holds. Win32 errors surface as Win32Exception.
    ''' </summary>
    Public Shared Sub CopyKey(ByVal p_strFromKey As String, ByVal p_strToKey As String)
        ' OpenKeyHandle only opens, so the target must exist before a write handle can be taken.
        If Not KeyExists(p_strToKey) Then
            CreateKey(p_strToKey)
        End If

        Dim errResult As Integer
        Dim strSubKey As String = Nothing
        ' The source is passed to SHCopyKey as its root-hive handle plus the subkey path, so no
        ' source key handle needs to be opened.
        Dim srcHKEY As IntPtr = GetHiveHandle(p_strFromKey, strSubKey)
        Dim destHKEY As IntPtr = OpenKeyHandle(p_strToKey, RegistryAccess.Write)
        ' Both handles are wrapped so they are disposed by the nested Finally blocks, which also
        ' run on the early Return and on the exception path.
        Dim kFrom As New RegistryKeyHandle(srcHKEY)
        Try
            Dim kTo As New RegistryKeyHandle(destHKEY)
            Try
                errResult = ShellNative.SHCopyKey(srcHKEY, strSubKey, destHKEY, 0)
                If errResult <> 0 Then
                    Throw New Win32Exception(errResult)
                End If
                Return

            Finally
                If kTo IsNot Nothing Then
                    kTo.Dispose()
                End If
            End Try

        Finally
            If kFrom IsNot Nothing Then
                kFrom.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves a key by copying and then deleting the original. If the delete throws, the copy is
    ''' removed and the exception is rethrown, so the new name does not remain beside an original
    ''' that was not deleted.
    ''' </summary>
    Public Shared Sub MoveKey(ByVal p_strOldName As String, ByVal p_strNewName As String)
        CopyKey(p_strOldName, p_strNewName)
        Try
            DeleteKey(p_strOldName)
        Catch ex As Exception
            DeleteKey(p_strNewName)
            Throw ex
        End Try
    End Sub

#End Region

#Region "Restore/Replace"
    ''' <summary>
    ''' Saves the key and its subtree to a hive file through a handle opened with full access. Only
    ''' a positive status becomes a Win32Exception.
    ''' </summary>
    Public Shared Sub SaveKey(ByVal p_strKeyName As String, ByVal p_strVFileName As String)
        Dim errResult As Integer = NativeRegistry.RegSaveKey(OpenKeyHandle(p_strKeyName), p_strVFileName, IntPtr.Zero)
        If errResult > 0 Then
            Throw New Win32Exception(errResult)
        End If
    End Sub

    ''' <summary>
    ''' strSubKey stays Nothing, so the replacement applies to the opened key itself. By
    ''' RegReplaceKey's rules, the second path is loaded in place of the hive at the next restart
    ''' and the third receives a copy of the current hive.
    ''' </summary>
    Public Shared Sub ReplaceKey(ByVal p_strKeyName As String, ByVal p_strVFileName As String, ByVal p_strVFileNameReplace As String)
        Dim hKey As IntPtr = OpenKeyHandle(p_strKeyName)
        Dim errResult As Integer
        Dim strSubKey As String = Nothing
        errResult = NativeRegistry.RegReplaceKey(hKey, strSubKey, p_strVFileName, p_strVFileNameReplace)
        If errResult <> 0 Then
            Throw New Win32Exception(errResult)
        End If
    End Sub

    ''' <summary>
    ''' RegLoadKey only accepts HKEY_USERS or HKEY_LOCAL_MACHINE as the parent. A nonzero result
    ''' becomes a Win32Exception.
    ''' </summary>
    Public Shared Sub LoadHive(ByVal p_hiveKey As RegistryHive, ByVal p_strSubKey As String, ByVal p_strHivePath As String)
        ' Both privileges are enabled on every call, so callers need no setup before LoadHive.
        UtilityHelper.EnablePrivilege("SeRestorePrivilege")
        UtilityHelper.EnablePrivilege("SeBackupPrivilege")
        ' The hive enum value doubles as the root handle, as in GetHiveHandle; p_strSubKey names
        ' the key under which the file is mounted.
        Dim errResult As Integer = NativeRegistry.RegLoadKey(CType(CInt(p_hiveKey), IntPtr), p_strSubKey, p_strHivePath)
        If errResult <> 0 Then
            Throw New Win32Exception(errResult)
        End If
    End Sub

    ''' <summary>
    ''' Unmounts a hive loaded by LoadHive from the same root and subkey name, after enabling the
    ''' same two privileges.
    ''' </summary>
    Public Shared Sub UnloadHive(ByVal p_hiveKey As RegistryHive, ByVal p_strSubKey As String)
        UtilityHelper.EnablePrivilege("SeRestorePrivilege")
        UtilityHelper.EnablePrivilege("SeBackupPrivilege")
        Dim errResult As Integer = NativeRegistry.RegUnLoadKey(CType(CInt(p_hiveKey), IntPtr), p_strSubKey)
        If errResult <> 0 Then
            Throw New Win32Exception(errResult)
        End If
    End Sub
#End Region

#Region "Delete key/value"

    ''' <summary>
    ''' Removes a key with its whole subtree. It returns quietly when the key cannot be opened for
    ''' writing, and that includes a key that does not exist.
    ''' </summary>
    Public Shared Sub DeleteKey(ByVal p_strKeyName As String)
        Dim subkey As RegistryKey = OpenKey(p_strKeyName, True)
        If subkey Is Nothing Then Exit Sub
        DeleteKeyTree(subkey)
    End Sub

    Public Shared Sub DeleteKeyTree(ByVal p_subKey As RegistryKey)
        p_subKey.DeleteSubKeyTree(String.Empty)
    End Sub

    ''' <summary>
    ''' Empties a key of all its subkeys but keeps the key itself and its values.
    ''' </summary>
    Public Shared Sub DeleteSubKeys(ByVal p_subKey As RegistryKey)
        For Each strSubKeyName As String In p_subKey.GetSubKeyNames()
            p_subKey.DeleteSubKeyTree(strSubKeyName)
        Next
    End Sub

    Public Shared Sub RenameKey(ByVal p_strKeyName As String, ByVal p_strNewName As String)
        RenameKey(p_strKeyName, p_strNewName, False)
    End Sub

    ''' <summary>
    ''' Splits at the last backslash into parent and leaf, so HKEY_CURRENT_USER\Software\Old renames
    ''' Old inside HKEY_CURRENT_USER\Software.
    ''' </summary>
    Public Shared Sub RenameKey(ByVal p_strKeyName As String, ByVal p_strNewName As String, ByVal p_bOverrideExists As Boolean)
        Dim index As Integer = p_strKeyName.LastIndexOf("\")
        ' An index of 0 or -1 means there is no parent key to rename within, as with HKEY_USERS or
        ' \Old, so such a name is rejected.
        If index > 0 Then
            RenameKeyInParent(p_strKeyName.Substring(0, index), p_strKeyName.Substring(index + 1), p_strNewName, p_bOverrideExists)
        Else
            Throw New ArgumentException("KeyName must be not root key", p_strKeyName)
        End If
    End Sub

    Public Shared Sub RenameKeyInParent(ByVal p_strParentKey As String, ByVal p_strOldName As String, ByVal p_strNewName As String)
        RenameKeyInParent(p_strParentKey, p_strOldName, p_strNewName, False)
    End Sub

    ''' <summary>
    ''' Renames p_strOldName under p_strParentKey. An existing target is an error unless
    ''' p_bOverrideExists is set, in which case the target tree is deleted first. Before XP it
    ''' copies and deletes; from XP on it calls NtRenameKey on a handle to the old key.
    ''' </summary>
    Public Shared Sub RenameKeyInParent(ByVal p_strParentKey As String, ByVal p_strOldName As String, ByVal p_strNewName As String, ByVal p_bOverrideExists As Boolean)
        Dim strNewKey As String = p_strParentKey & "\" & p_strNewName
        If KeyExists(strNewKey) Then
            If p_bOverrideExists Then
                ' Key names ignore case: a new name that differs only in case is the old key.
                If Not String.Equals(p_strOldName, p_strNewName, StringComparison.OrdinalIgnoreCase) Then DeleteKey(strNewKey)
            Else
                Throw New System.IO.IOException("A key with same name has existed")
            End If
        End If

        Dim hKey As IntPtr
        Dim errResult As Integer
        Dim osVersion As OsVersionLevel = AppEnvironment.WindowsVersion
        If osVersion < OsVersionLevel.WinXP Then
            CopyKey(p_strParentKey & "\" & p_strOldName, p_strParentKey & "\" & p_strNewName)
            DeleteKey(p_strParentKey & "\" & p_strOldName)
        Else
            ' The access mask is passed as a raw number, cast to RegistryAccess.
            hKey = OpenKeyHandle(p_strParentKey & "\" & p_strOldName, CType(&H2001F, RegistryAccess))
            If hKey = IntPtr.Zero Then
                Throw New System.IO.IOException("Key has existed")
            End If
            ' The new name is passed as a native counted Unicode string, as NtRenameKey takes it;
            ' any nonzero status counts as failure.
            errResult = CInt(GetNtRenameKey().Invoke(hKey, New UnicodeString(p_strNewName)))
            ' The handle is closed before the status is checked, so a failed rename does not leave
            ' it open.
            NativeRegistry.RegCloseKey(hKey)
            If errResult <> 0 Then
                Throw New Win32Exception()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads ntdll once and caches it in m_ntdll for all later lookups.
    ''' </summary>
    Private Shared Function GetNtdll() As NativeResourceModule
        If m_ntdll Is Nothing Then
            m_ntdll = New NativeResourceModule("ntdll.dll")
        End If
        Return m_ntdll
    End Function

    ''' <summary>
    ''' Resolves NtRenameKey from ntdll on first use; later calls return whatever that first lookup
    ''' stored.
    ''' </summary>
    Private Shared Function GetNtRenameKey() As RenameKeyDelegate
        If Not m_bRenameKeyLoaded Then
            m_bRenameKeyLoaded = True
            m_renameKey = GetNtdll().GetDelegate(Of RenameKeyDelegate)("NtRenameKey")
        End If
        Return m_renameKey
    End Function

    Public Shared Function GetParentPath(ByVal p_subKey As RegistryKey) As String
        Return GetParentPath(p_subKey.Name)
    End Function

    ''' <summary>
    ''' For an existing key, it returns the longest prefix ending before a backslash that also opens
    ''' as a key, scanning from the right. For a key that does not exist, it simply cuts at the last
    ''' backslash, so HKEY_CURRENT_USER\Missing\X gives HKEY_CURRENT_USER\Missing. A name with no
    ''' usable backslash gives Nothing.
    ''' </summary>
    Public Shared Function GetParentPath(ByVal p_strKeyName As String) As String
        If KeyExists(p_strKeyName) Then
            For index As Integer = p_strKeyName.Length - 1 To 0 Step -1
                If p_strKeyName(index) = "\"c Then
                    Dim strParent As String = p_strKeyName.Substring(0, index)
                    If KeyExists(strParent) Then
                        Return strParent
                    End If
                End If
            Next
        Else
            Dim iSlashLoc As Integer = p_strKeyName.LastIndexOf("\"c)
            If iSlashLoc > 0 Then
                Return p_strKeyName.Substring(0, iSlashLoc)
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function GetKeyLeafName(ByVal p_subKey As RegistryKey) As String
        Return GetKeyLeafName(p_subKey.Name)
    End Function

    ''' <summary>
    ''' Returns the text after the rightmost backslash whose prefix opens as a key. For
    ''' HKEY_CURRENT_USER\Software\A with Software present, that is A, whether or not A itself
    ''' exists. It gives Nothing when no prefix opens.
    ''' </summary>
    Public Shared Function GetKeyLeafName(ByVal p_strKeyName As String) As String
        For index As Integer = p_strKeyName.Length - 1 To 0 Step -1
            If p_strKeyName(index) = "\"c AndAlso KeyExists(p_strKeyName.Substring(0, index)) Then
                Return p_strKeyName.Substring(index + 1)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes the named values from the key when it can be opened for writing; a missing key makes
    ''' this a no-op.
    ''' </summary>
    Public Shared Sub DeleteValues(ByVal p_strKeyName As String, ByVal ParamArray p_strValueName As String())
        Dim subkey As RegistryKey = OpenKey(p_strKeyName, True)
        If subkey Is Nothing Then Exit Sub
        DeleteValues(subkey, p_strValueName)
    End Sub

    Public Shared Sub DeleteValues(ByVal p_subKey As RegistryKey, ByVal ParamArray p_strValueName As String())
        Dim strvalName As String
        For Each strvalName In p_strValueName
            ' The False argument makes a value that is already absent count as success, not as an
            ' error.
            p_subKey.DeleteValue(strvalName, False)
        Next
    End Sub

    Public Shared Sub RenameValue(ByVal p_strKey As String, ByVal p_strOldName As String, ByVal p_strNewName As String)
        RenameValue(p_strKey, p_strOldName, p_strNewName, False)
    End Sub

    ''' <summary>
    ''' Copies the old value's raw bytes and kind to the new name and removes the old value, so
    ''' every value kind survives unchanged. Without p_bOverrideExists an existing new name is an
    ''' error; with it, RegSetValueEx overwrites that value.
    ''' </summary>
    Public Shared Sub RenameValue(ByVal p_strKey As String, ByVal p_strOldName As String, ByVal p_strNewName As String, ByVal p_bOverrideExists As Boolean)
        Dim lpSubKey As IntPtr = OpenKeyHandle(p_strKey)

        If lpSubKey = IntPtr.Zero Then
            Throw New System.IO.IOException("KeyName doesn't exist")
        End If
        If Not ValueExists(p_strKey, p_strOldName) Then
            Throw New System.IO.IOException("ValueName doesn't exist")
        End If
        If p_bOverrideExists = False Then
            If ValueExists(p_strKey, p_strNewName) Then
                Throw New System.IO.IOException("NewName has existed")
            End If
        End If

        Dim regKind As RegistryValueKind
        Dim reg As New RegistryKeyHandle(lpSubKey)
        Try
            ' The data is read through a separate handle before anything is deleted; reversing
            ' these steps would lose the value.
            Dim value() As Byte = ReadBinaryValue(p_strKey, p_strOldName, regKind)
            NativeRegistry.RegDeleteValue(lpSubKey, p_strOldName)
            ' Writes through the same handle that was used for the delete, and that handle is
            ' disposed in Finally.
            WriteBinaryValueByHandle(lpSubKey, p_strNewName, value, regKind)
        Finally
            If reg IsNot Nothing Then
                reg.Dispose()
            End If
        End Try

    End Sub

    Public Shared Sub CopyValue(ByVal p_strKeySrc As String, ByVal p_strKeyDest As String, ByVal p_strValueName As String)
        CopyValue(p_strKeySrc, p_strKeyDest, p_strValueName, False)
    End Sub

    ''' <summary>
    ''' Copies one value between keys as raw bytes with its original kind. WriteBinaryValue creates
    ''' the destination key when it is missing, so only an existing value of the same name blocks
    ''' the copy, and then only without p_bOverrideExists.
    ''' </summary>
    Public Shared Sub CopyValue(ByVal p_strKeySrc As String, ByVal p_strKeyDest As String, ByVal p_strValueName As String, ByVal p_bOverrideExists As Boolean)
        If ValueExists(p_strKeySrc, p_strValueName) = False Then
            Throw New System.IO.IOException("SourceKeyName doesn't exist")
        End If

        If p_bOverrideExists = False Then
            If ValueExists(p_strKeyDest, p_strValueName) Then
                Throw New System.IO.IOException("ValueName has existed in DestinationKeyName")
            End If
        End If

        Dim regKind As RegistryValueKind
        Dim value() As Byte = ReadBinaryValue(p_strKeySrc, p_strValueName, regKind)

        WriteBinaryValue(p_strKeyDest, p_strValueName, value, regKind)
    End Sub

#End Region

#Region "Get value"

    Public Shared Function GetValueOrDefault(Of T)(ByVal p_strKeyName As String, ByVal p_strValue As String) As T
        Return GetValueOrDefault(Of T)(p_strKeyName, p_strValue, Nothing)
    End Function

    ''' <summary>
    ''' Registry.GetValue returns Nothing when the key or the value is missing. A result is used
    ''' only when its runtime type is exactly T, so a DWORD read as Long, or a string read as
    ''' Integer, falls back to p_valueDefault.
    ''' </summary>
    Public Shared Function GetValueOrDefault(Of T)(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_valueDefault As T) As T
        Dim result As Object = Microsoft.Win32.Registry.GetValue(p_strKeyName, p_strValue, Nothing)
        If result Is Nothing Then
            Return p_valueDefault
        End If
        If TypeOf result Is T Then
            Return CType(result, T)
        End If

        Return p_valueDefault
    End Function

    ''' <summary>
    ''' Returns the value as Registry.GetValue converts it, or Nothing when the key or value is
    ''' missing.
    ''' </summary>
    Public Shared Function GetRawValue(ByVal p_strKeyName As String, ByVal p_strValue As String) As Object
        Return Microsoft.Win32.Registry.GetValue(p_strKeyName, p_strValue, Nothing)
    End Function

    ''' <summary>
    ''' Returns the value only when its stored kind equals p_regValueKind, so a number stored as a
    ''' string does not pass as a DWord.
    ''' </summary>
    Public Shared Function GetValueIfKind(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_valueDefault As Object, ByVal p_regValueKind As RegistryValueKind) As Object
        Dim reg As RegistryKey = OpenKey(p_strKeyName, False)
        If reg Is Nothing Then Return p_valueDefault
        If IsValueKind(reg, p_strValue, p_regValueKind) Then
            Return reg.GetValue(p_strValue, p_valueDefault)
        End If
        Return p_valueDefault
    End Function

    Public Shared Function GetIntValueInRange(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_valueDefault As Integer, ByVal rangeMin As Integer, ByVal rangeMax As Integer) As Integer
        Return GetIntValueInRange(p_strKeyName, p_strValue, p_valueDefault, rangeMin, rangeMax, p_valueDefault)
    End Function

    ''' <summary>
    ''' Reads an Integer (DWORD) value and substitutes rangeDefault when it falls outside the
    ''' inclusive range. With the range 1 to 10, 20 gives rangeDefault and 10 gives 10. An
    ''' out-of-range p_valueDefault is also replaced when the value is missing.
    ''' </summary>
    Public Shared Function GetIntValueInRange(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_valueDefault As Integer, ByVal rangeMin As Integer, ByVal rangeMax As Integer, ByVal rangeDefault As Integer) As Integer
        Dim nValue As Integer = GetValueOrDefault(Of Integer)(p_strKeyName, p_strValue, p_valueDefault)
        If nValue < rangeMin OrElse nValue > rangeMax Then
            Return rangeDefault
        End If
        Return nValue
    End Function

    ''' <summary>
    ''' Accepts a DWORD directly or a string that parses as an integer: "42" gives 42, while "abc"
    ''' or a QWORD gives p_valueDefault.
    ''' </summary>
    Public Shared Function GetIntValue(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_valueDefault As Integer) As Integer
        Dim result As Object = Microsoft.Win32.Registry.GetValue(p_strKeyName, p_strValue, Nothing)
        If result Is Nothing Then Return p_valueDefault
        If TypeOf result Is Integer Then
            Return CInt(result)
        Else
            If TypeOf result Is String Then
                Dim nResult As Integer
                If Integer.TryParse(CStr(result), nResult) Then
                    Return nResult
                End If
            End If

            Return p_valueDefault
        End If
    End Function

#Region "String Array"

    ''' <summary>
    ''' Lists the value names, or an empty array when the key cannot be opened.
    ''' </summary>
    Public Shared Function GetValueNames(ByVal p_strKeyName As String) As String()
        Dim regKey As RegistryKey = OpenKey(p_strKeyName, False)
        If regKey Is Nothing Then Return New String() {}
        Return regKey.GetValueNames()
    End Function

    Public Shared Function GetMultiStringValue(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_strDefaults As String()) As String()
        Dim regKey As RegistryKey = OpenKey(p_strKeyName, False)
        If regKey Is Nothing Then Return p_strDefaults
        Return GetMultiStringValue(regKey, p_strValue, p_strDefaults)
    End Function

    Public Shared Function GetMultiStringValue(ByVal p_subKey As RegistryKey, ByVal p_strValue As String, ByVal p_strDefaults As String()) As String()
        ' Checked first because GetValueKind throws IOException for a missing value.
        If p_subKey.GetValue(p_strValue, Nothing) Is Nothing Then
            Return p_strDefaults
        End If
        If p_subKey.GetValueKind(p_strValue) = RegistryValueKind.MultiString Then
            Return CType(p_subKey.GetValue(p_strValue), String())
        Else
            Return p_strDefaults
        End If
    End Function

    ''' <summary>
    ''' Reads a value from a path relative to the given key, falling back to p_valueDefault when
    ''' that subkey is missing.
    ''' </summary>
    Public Shared Function GetSubKeyValue(ByVal p_subKey As RegistryKey, ByVal p_strPath As String, ByVal p_strValue As String, ByVal p_valueDefault As Object) As Object
        Dim reg As RegistryKey = p_subKey.OpenSubKey(p_strPath)
        If reg Is Nothing Then
            Return p_valueDefault
        End If

        Return reg.GetValue(p_strValue, p_valueDefault)
    End Function


#End Region

#Region "Byte Array"
    ''' <summary>
    ''' Reads any value as raw bytes with its stored kind returned through p_eValueType. The first
    ''' query only learns the size, then a buffer of exactly that many bytes is filled by the
    ''' second. It returns Nothing when the key cannot be opened or either query fails, and closes
    ''' its handle on each path.
    ''' </summary>
    Public Shared Function ReadBinaryValue(ByVal p_strKeyName As String, ByVal p_strValueName As String, Optional ByRef p_eValueType As RegistryValueKind = RegistryValueKind.Unknown) As Byte()
        Dim KeyHandle As IntPtr = OpenKeyHandle(p_strKeyName, RegistryAccess.Read)
        If KeyHandle = IntPtr.Zero Then Return Nothing
        Dim cbData As Integer = 0
        Dim errResult As Integer = NativeRegistry.RegQueryValueEx(KeyHandle, p_strValueName, IntPtr.Zero, p_eValueType, Nothing, cbData)


        Select Case errResult
            Case 0, 234
                ' A size of 0 makes an empty array, so an empty value reads as zero bytes, not
                ' Nothing.
                Dim buffer(cbData - 1) As Byte
                errResult = NativeRegistry.RegQueryValueEx(KeyHandle, p_strValueName, IntPtr.Zero, p_eValueType, buffer, cbData)

                NativeRegistry.RegCloseKey(KeyHandle)
                If errResult <> 0 Then
                    Return Nothing
                End If

                Return buffer

            Case Else
                NativeRegistry.RegCloseKey(KeyHandle)
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Writes raw bytes with the given kind, creating the key when it cannot be opened. It throws
    ''' ArgumentException when neither works, and disposes the handle after the write.
    ''' </summary>
    Public Shared Sub WriteBinaryValue(ByVal p_strKeyName As String, ByVal p_strValueName As String, ByVal p_value() As Byte, ByVal p_valueKind As RegistryValueKind)
        Dim lKeyHandle As IntPtr = OpenKeyHandle(p_strKeyName)
        If lKeyHandle = IntPtr.Zero Then
            lKeyHandle = CreateKeyHandle(p_strKeyName)
        End If
        If lKeyHandle = IntPtr.Zero Then
            Throw New ArgumentException("KeyName doesn't exist and can not be created", p_strKeyName)
        End If

        Using reg As New RegistryKeyHandle(lKeyHandle)
            WriteBinaryValueByHandle(lKeyHandle, p_strValueName, p_value, p_valueKind)
        End Using
    End Sub

    ''' <summary>
    ''' Writes p_value as stored bytes of p_valueKind; the caller keeps ownership of the handle.
    ''' </summary>
    Public Shared Sub WriteBinaryValueByHandle(ByVal p_hKey As IntPtr, ByVal p_strValueName As String, ByVal p_value() As Byte, ByVal p_valueKind As RegistryValueKind)
        If p_hKey = IntPtr.Zero Then
            Throw New ArgumentException("KeyHandle must be not zero", "KeyHandle")
        End If

        ' The full array length is the data size, so string kinds must already include their
        ' terminating characters in the bytes.
        Dim errResultSet As Integer = NativeRegistry.RegSetValueEx(p_hKey, p_strValueName, 0, p_valueKind, p_value, p_value.Length)

        If errResultSet <> 0 Then
            Throw New Win32Exception(errResultSet)
        End If
    End Sub

#End Region
#End Region

#Region "Just SetValue"

    ''' <summary>
    ''' Creates the relative path under the key when it is missing, then sets the value with a kind
    ''' inferred from the object.
    ''' </summary>
    Public Shared Sub SetSubKeyValue(ByVal subkey As RegistryKey, ByVal p_strPath As String, ByVal p_strValue As String, ByVal p_value As Object)
        subkey.CreateSubKey(p_strPath).SetValue(p_strValue, p_value)
    End Sub

    ''' <summary>
    ''' Writes p_valueHave when p_bNeed is True and p_valueNot otherwise, creating the key first
    ''' when needed.
    ''' </summary>
    Public Shared Sub SetValueConditional(ByVal p_bNeed As Boolean, ByVal p_strPath As String, ByVal p_strValue As String, ByVal p_valueHave As Object, ByVal p_valueNot As Object)
        CreateKey(p_strPath).SetValue(p_strValue, If(p_bNeed, p_valueHave, p_valueNot))
    End Sub

#End Region

#Region "Is Value exists"

    Public Shared Function ValueExists(ByVal p_strKeyName As String, ByVal p_strValue As String) As Boolean
        Return ValueExistsOrThrow(p_strKeyName, p_strValue, False)
    End Function

    ''' <summary>
    ''' Separates a missing key, which is an IOException or False, from a missing value, which is
    ''' always False.
    ''' </summary>
    Public Shared Function ValueExistsOrThrow(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_bThrowOnMissingKey As Boolean) As Boolean
        Dim subkey As RegistryKey = OpenKey(p_strKeyName)
        If subkey Is Nothing Then
            If p_bThrowOnMissingKey Then
                Throw New System.IO.IOException("KeyName doesn't exist")
            Else
                Return False
            End If
        End If
        Return ValueExists(subkey, p_strValue, False)
    End Function

    Public Shared Function ValueExists(ByVal p_subKey As RegistryKey, ByVal p_strValueName As String) As Boolean
        Return ValueExists(p_subKey, p_strValueName, False)
    End Function

    Public Shared Function ValueExists(ByVal p_subKey As RegistryKey, ByVal p_strValueName As String, ByVal p_bThrowException As Boolean) As Boolean
        Try
            ' GetValueKind throws IOException for a missing value, and the Catch turns that into
            ' False unless the caller asked for the exception.
            Dim regValueKind As RegistryValueKind = p_subKey.GetValueKind(p_strValueName)
            ' Mono answers Unknown for a missing value where Windows throws IOException.
            If regValueKind = RegistryValueKind.Unknown AndAlso p_subKey.GetValue(p_strValueName) Is Nothing Then Throw New IOException("ValueName doesn't exist")
            Return True

        Catch ioExcept As IOException
            If p_bThrowException Then
                Throw ioExcept
            Else
                Return False
            End If
        End Try
    End Function

    Public Shared Function IsValueKind(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_aValueKind As RegistryValueKind) As Boolean
        Return IsValueKind(p_strKeyName, p_strValue, p_aValueKind, False)
    End Function

    Public Shared Function IsValueKind(ByVal p_strKeyName As String, ByVal p_strValue As String, ByVal p_aValueKind As RegistryValueKind, ByVal p_bThrowOnMissingKey As Boolean) As Boolean
        Dim subkey As RegistryKey = OpenKey(p_strKeyName)
        If subkey Is Nothing Then
            If p_bThrowOnMissingKey Then
                Throw New System.IO.IOException("KeyName doesn't exist")
            Else
                Return False
            End If
        End If
        Return IsValueKind(subkey, p_strValue, p_aValueKind, False)
    End Function

    Public Shared Function IsValueKind(ByVal p_subKey As RegistryKey, ByVal p_strValueName As String, ByVal p_aValueKind As RegistryValueKind) As Boolean
        Return IsValueKind(p_subKey, p_strValueName, p_aValueKind, False)
    End Function

    ''' <summary>
    ''' A missing value makes GetValueKind throw IOException, which reads as False unless
    ''' p_bThrowException is set.
    ''' </summary>
    Public Shared Function IsValueKind(ByVal p_subKey As RegistryKey, ByVal p_strValueName As String, ByVal p_aValueKind As RegistryValueKind, ByVal p_bThrowException As Boolean) As Boolean
        Try
            Return p_subKey.GetValueKind(p_strValueName) = p_aValueKind

        Catch ioExcept As IOException
            If p_bThrowException Then
                Throw ioExcept
            Else
                Return False
            End If
        End Try
    End Function

#End Region

#Region "Get value - return true/false/integer"

    ''' <summary>
    ''' Turns a DWORD, QWORD or string value into a Boolean and uses p_bDefault only when the key or
    ''' value is missing. A present value of any other kind is False, and a DWORD of 0xFFFFFFFF
    ''' reads as -1 and so is False.
    ''' </summary>
    Public Shared Function GetBoolValue(ByVal p_strKeyName As String, ByVal p_strValue As String, Optional ByVal p_bDefault As Boolean = False) As Boolean

        Dim subkey As RegistryKey = OpenKey(p_strKeyName, False)
        If subkey Is Nothing Then Return p_bDefault

        Dim value As Object = subkey.GetValue(p_strValue)
        If value Is Nothing Then Return p_bDefault

        Select Case subkey.GetValueKind(p_strValue)

            Case RegistryValueKind.DWord
                Return DirectCast(value, Integer) > 0

            Case RegistryValueKind.String, RegistryValueKind.ExpandString
                ' A string is true when it reads "True" in any case or a number above zero, so
                ' "true" and "1" are True, "0" and "False" are False.
                Dim strValue As String = DirectCast(value, String)
                Return String.Equals(strValue, Boolean.TrueString, StringComparison.OrdinalIgnoreCase) OrElse Val(strValue) > 0

            Case RegistryValueKind.QWord
                Return DirectCast(value, Long) > 0

            Case Else
                'RegistryValueKind.Unknown, RegistryValueKind.None
                'RegistryValueKind.Binary, RegistryValueKind.MultiString

                Return False
        End Select

    End Function

    ''' <summary>
    ''' Unlike GetBoolValue, any non-empty string is True here, so "0" and "False" both count as
    ''' set, and a missing key or value is False.
    ''' </summary>
    Public Shared Function IsTruthyValue(ByVal p_strKeyName As String, ByVal p_strValue As String) As Boolean

        Dim subkey As RegistryKey = OpenKey(p_strKeyName, False)
        If subkey Is Nothing Then Return False

        Dim value As Object = subkey.GetValue(p_strValue, Nothing)
        If value Is Nothing Then Return False

        Select Case subkey.GetValueKind(p_strValue)

            Case RegistryValueKind.DWord
                Return DirectCast(value, Integer) > 0

            Case RegistryValueKind.String, RegistryValueKind.ExpandString
                Return DirectCast(value, String).Length > 0

            Case RegistryValueKind.QWord
                Return DirectCast(value, Long) > 0

            Case Else
                'RegistryValueKind.Unknown, RegistryValueKind.None
                'RegistryValueKind.Binary, RegistryValueKind.MultiString
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Like GetBoolValue for numbers. With bStrictString only the exact string "1" is True;
    ''' otherwise the string goes through CInt, so "2" is True, "0" is False and "abc" is caught as
    ''' an InvalidCastException and gives False.
    ''' </summary>
    Public Shared Function GetFlagValue(ByVal p_strKeyName As String, ByVal p_strValue As String, Optional ByVal bStrictString As Boolean = False) As Boolean

        Dim kValue As RegistryKey = OpenKey(p_strKeyName, False)
        If kValue Is Nothing Then Return False

        Dim objValue As Object = kValue.GetValue(p_strValue, Nothing)
        If objValue Is Nothing Then Return False

        Select Case kValue.GetValueKind(p_strValue)

            Case RegistryValueKind.DWord
                Return DirectCast(objValue, Integer) > 0

            Case RegistryValueKind.String, RegistryValueKind.ExpandString
                If bStrictString Then
                    Return DirectCast(objValue, String) = "1"

                Else
                    Dim sValue As String = DirectCast(objValue, String)
                    If sValue.Length = 0 Then Return False

                    Dim iValue As Integer
                    Try
                        iValue = CInt(sValue)
                    Catch es As InvalidCastException
                        iValue = 0
                    End Try
                    Return iValue > 0
                End If

            Case RegistryValueKind.QWord
                Return DirectCast(objValue, Long) > 0

            Case Else
                'RegistryValueKind.Unknown, RegistryValueKind.None
                'RegistryValueKind.Binary, RegistryValueKind.MultiString
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Reads the value only as a String, so a DWORD value fails the type check in GetValueOrDefault
    ''' and becomes "0", which gives False. "3" gives True, and text that CInt rejects with
    ''' InvalidCastException gives False.
    ''' </summary>
    Public Shared Function GetStringFlag(ByVal p_strKeyName As String, ByVal p_strValue As String) As Boolean
        Try
            Return CInt(GetValueOrDefault(Of String)(p_strKeyName, p_strValue, "0")) > 0
        Catch es As InvalidCastException
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Throws IOException when the key is missing; a missing value then fails inside
    ''' RegistryKey.GetValueKind.
    ''' </summary>
    Public Shared Function GetValueKind(ByVal p_strKeyName As String, ByVal p_strValue As String) As RegistryValueKind
        Dim subkey As RegistryKey = OpenKey(p_strKeyName, False)
        If subkey Is Nothing Then
            Throw New System.IO.IOException("KeyName doesn't exist")
        End If
        Return subkey.GetValueKind(p_strValue)
    End Function

    ''' <summary>
    ''' Picks the registry kind for a .NET value by exact runtime type, with signed and unsigned
    ''' integers sharing a kind and any unlisted type giving Unknown.
    ''' </summary>
    Public Shared Function GetKindForValue(ByVal obj As Object) As RegistryValueKind
        Dim objType As Type = obj.GetType
        If objType Is GetType(Integer) OrElse objType Is GetType(UInteger) Then
            Return RegistryValueKind.DWord
        End If
        If objType Is GetType(Long) OrElse objType Is GetType(ULong) Then
            Return RegistryValueKind.QWord
        End If
        If objType Is GetType(Byte()) Then
            Return RegistryValueKind.Binary
        End If
        ' A Boolean is stored as text, so SetValue writes it as "True" or "False".
        If objType Is GetType(Boolean) Then
            Return RegistryValueKind.String
        End If
        If objType Is GetType(String) Then
            Return RegistryValueKind.String
        End If
        If objType Is GetType(String()) Then
            Return RegistryValueKind.MultiString
        End If
        Return RegistryValueKind.Unknown
    End Function

#End Region

End Class
