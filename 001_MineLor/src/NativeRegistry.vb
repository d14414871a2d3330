Imports System.Runtime.InteropServices

''' <summary>
''' advapi32 declarations for registry keys, hives and services. The Reg* functions return a
''' Win32 error code, zero on success. Strings are UTF-16 (the W entry points).
''' </summary>
Public NotInheritable Class NativeRegistry

    ''' <summary>
    ''' The private constructor keeps the class from being created, so its shared declarations are
    ''' used directly, such as NativeRegistry.RegOpenKeyEx.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " Keys "

    ''' <summary>
    ''' This opens an existing subkey without creating it. samDesired takes RegistryAccess values
    ''' such as Read or Write. On success, phkResult receives a key handle that belongs to the
    ''' caller and must be passed to RegCloseKey once. On failure, phkResult should not be used.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="RegOpenKeyExW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegOpenKeyEx(ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal ulOptions As Integer,
                                        ByVal samDesired As Integer, ByRef phkResult As IntPtr) As Integer
    End Function

    ''' <summary>lpdwDisposition receives 1 for a new key, 2 for an existing one.</summary>
    <DllImport("advapi32.dll", EntryPoint:="RegCreateKeyExW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegCreateKeyEx(ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String,
                                          ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As IntPtr,
                                          ByRef phkResult As IntPtr, ByRef lpdwDisposition As Integer) As Integer
    End Function

    ''' <summary>
    ''' No EntryPoint is given because this function has no A and W forms, and ExactSpelling binds
    ''' the method name as written. It should be called once for each handle from RegOpenKeyEx or
    ''' RegCreateKeyEx, after the last query, set or delete on that handle.
    ''' </summary>
    <DllImport("advapi32.dll", ExactSpelling:=True)>
    Public Shared Function RegCloseKey(ByVal hKey As IntPtr) As Integer
    End Function

#End Region

#Region " Values "

    ''' <summary>
    ''' With lpData Nothing only lpType and the size in lpcbData are returned; a buffer too small
    ''' gives ERROR_MORE_DATA (234).
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="RegQueryValueExW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegQueryValueEx(ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal lpReserved As IntPtr,
                                           ByRef lpType As Microsoft.Win32.RegistryValueKind, <Out()> ByVal lpData As Byte(),
                                           ByRef lpcbData As Integer) As Integer
    End Function

    ''' <summary>
    ''' cbData counts bytes, not characters. A REG_SZ string in UTF-16 includes its terminating
    ''' null, so "abc" is (3 + 1) * 2 = 8 bytes. For a DWORD value it is 4. The key must be open
    ''' with a right in Write, because Read alone does not allow setting values.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="RegSetValueExW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegSetValueEx(ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal Reserved As Integer,
                                         ByVal dwType As Microsoft.Win32.RegistryValueKind, ByVal lpData As Byte(),
                                         ByVal cbData As Integer) As Integer
    End Function

    ''' <summary>
    ''' This removes a single named value and leaves the key and its subkeys in place. Like
    ''' RegSetValueEx, it needs a handle opened with Write. A name that does not exist gives
    ''' ERROR_FILE_NOT_FOUND (2) rather than success.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="RegDeleteValueW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegDeleteValue(ByVal hKey As IntPtr, ByVal lpValueName As String) As Integer
    End Function

#End Region

#Region " Hives "

    ''' <summary>Needs SeBackupPrivilege.</summary>
    <DllImport("advapi32.dll", EntryPoint:="RegSaveKeyW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegSaveKey(ByVal hKey As IntPtr, ByVal lpFile As String, ByVal lpSecurityAttributes As IntPtr) As Integer
    End Function

    ''' <summary>Needs SeRestorePrivilege.</summary>
    <DllImport("advapi32.dll", EntryPoint:="RegReplaceKeyW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegReplaceKey(ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal lpNewFile As String, ByVal lpOldFile As String) As Integer
    End Function

    ''' <summary>hKey is HKEY_USERS or HKEY_LOCAL_MACHINE.</summary>
    <DllImport("advapi32.dll", EntryPoint:="RegLoadKeyW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegLoadKey(ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal lpFile As String) As Integer
    End Function

    ''' <summary>
    ''' This reverses RegLoadKey, so hKey and lpSubKey should match the pair that loaded the hive.
    ''' The unload fails while any handle into the loaded hive is still open, so every key opened
    ''' under it must be closed with RegCloseKey first.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="RegUnLoadKeyW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function RegUnLoadKey(ByVal hKey As IntPtr, ByVal lpSubKey As String) As Integer
    End Function

#End Region

#Region " Services "

    ''' <summary>
    ''' Unlike the Reg* functions, this returns a handle and reports failure as IntPtr.Zero.
    ''' SetLastError lets Marshal.GetLastWin32Error give the reason right after the call. A machine
    ''' name of Nothing means the local computer.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="OpenSCManagerW", CharSet:=CharSet.Unicode, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function OpenSCManager(ByVal lpMachineName As String, ByVal lpDatabaseName As String, ByVal dwDesiredAccess As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' hSCManager comes from OpenSCManager. As with that call, failure returns IntPtr.Zero with the
    ''' reason in the last Win32 error. To pass the handle to DeleteService, dwDesiredAccess must
    ''' include the standard DELETE right. Both service handles are closed with CloseServiceHandle,
    ''' not RegCloseKey.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="OpenServiceW", CharSet:=CharSet.Unicode, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function OpenService(ByVal hSCManager As IntPtr, ByVal lpServiceName As String, ByVal dwDesiredAccess As Integer) As IntPtr
    End Function

    ''' <summary>Returns a Win32 BOOL: nonzero on success.</summary>
    <DllImport("advapi32.dll", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function DeleteService(ByVal hService As IntPtr) As Integer
    End Function

#End Region

End Class

''' <summary>
''' ntdll NtRenameKey, reached through GetProcAddress. Returns an NTSTATUS, zero on success.
''' </summary>
<UnmanagedFunctionPointer(CallingConvention.StdCall)>
Public Delegate Function RenameKeyDelegate(ByVal keyHandle As IntPtr, ByRef newName As UnicodeString) As Integer

''' <summary>Registry key access rights (REGSAM).</summary>
<Flags()>
Public Enum RegistryAccess As Integer
    ''' <summary>KEY_READ.</summary>
    Read = &H20019
    ''' <summary>KEY_WRITE.</summary>
    Write = &H20006
    ''' <summary>KEY_ALL_ACCESS.</summary>
    AllAccess = &HF003F
End Enum
