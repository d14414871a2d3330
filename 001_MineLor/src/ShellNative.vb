Imports System.Runtime.InteropServices

''' <summary>
''' shell32 declarations: special folders, file operations, item id lists, icons, dropped files
''' and change notices. Strings are UTF-16 (the W entry points).
''' </summary>
''' <remarks>
''' A String passed ByVal as a UTF-16 buffer (SHGetSpecialFolderPath, DragQueryFile)
''' is handed to the call in place, so the text the call writes lands in the caller's string:
''' callers pass a new string of nulls of the given length and cut it at the first null.
''' </remarks>
Public NotInheritable Class PathResolver

    Private Sub New()
    End Sub

#Region " Special folders "

    ''' <summary>pszPath is the caller's buffer of at least 260 characters.</summary>
    <DllImport("shell32.dll", EntryPoint:="SHGetSpecialFolderPathW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function SHGetSpecialFolderPath(ByVal hwndOwner As IntPtr, ByVal pszPath As String, ByVal csidl As Integer, ByVal fCreate As Boolean) As Boolean
    End Function

    ''' <summary>Returns an HRESULT. The caller frees ppidl with ILFree.</summary>
    <DllImport("shell32.dll", ExactSpelling:=True)>
    Public Shared Function SHGetSpecialFolderLocation(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByRef ppidl As IntPtr) As Integer
    End Function

#End Region

#Region " Commands and file operations "

    ''' <summary>
    ''' Returns an HRESULT, read as unsigned so a failure code fits a UInteger. The three strings
    ''' are allocated by the shell and are freed with Marshal.FreeCoTaskMem.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function SHEvaluateSystemCommandTemplate(ByVal pszCmdTemplate As String, ByRef ppszApplication As IntPtr,
                                                           ByRef ppszCommandLine As IntPtr, ByRef ppszParameters As IntPtr) As UInteger
    End Function

    ''' <summary>
    ''' lpFileOp is the SHFILEOPSTRUCTW record. The pFrom and pTo lists end with an extra null.
    ''' Returns zero on success.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHFileOperationW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function SHFileOperation(ByRef lpFileOp As FileOperationInfo) As Integer
    End Function

    <DllImport("shell32.dll", EntryPoint:="ShellExecuteExW", CharSet:=CharSet.Unicode, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function ShellExecuteEx(<[In](), Out()> ByVal lpExecInfo As ShellExecuteInfo) As Boolean
    End Function

#End Region

#Region " Item id lists "

    <DllImport("shell32.dll", EntryPoint:="ILCreateFromPathW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function ILCreateFromPath(ByVal pszPath As String) As IntPtr
    End Function

    ''' <summary>Builds an id list from the path text, without asking whether the item exists.</summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function SHSimpleIDListFromPath(ByVal pszPath As String) As IntPtr
    End Function

    <DllImport("shell32.dll", ExactSpelling:=True)>
    Public Shared Sub ILFree(ByVal pidl As IntPtr)
    End Sub

    ''' <summary>Returns an HRESULT. Needs COM initialized on the calling thread.</summary>
    <DllImport("shell32.dll", ExactSpelling:=True)>
    Public Shared Function SHOpenFolderAndSelectItems(ByVal pidlFolder As IntPtr, ByVal cidl As Integer,
                                                      <MarshalAs(UnmanagedType.LPArray)> ByVal apidl As IntPtr(), ByVal dwFlags As Integer) As Integer
    End Function

#End Region

#Region " Icons "

    ''' <summary>
    ''' Extracts nIcons icons from nIconIndex on into the large and small handles. The caller
    ''' destroys the icons it receives.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="ExtractIconExW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function ExtractIconEx(ByVal lpszFile As String, ByVal nIconIndex As Integer, ByRef phiconLarge As IntPtr,
                                         ByRef phiconSmall As IntPtr, ByVal nIcons As Integer) As Integer
    End Function

    ''' <summary>
    ''' pszIconPath is a buffer of cchIconPath characters, in and out: it is copied to the call and
    ''' the text chosen is copied back into the caller's variable. piIconIndex is in and out.
    ''' Returns zero when the dialog is cancelled.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function PickIconDlg(ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszIconPath As String,
                                       ByVal cchIconPath As Integer, ByRef piIconIndex As Integer) As Integer
    End Function

#End Region

#Region " Drag and drop, notices "

    ''' <summary>
    ''' iFile -1 (0xFFFFFFFF) returns the number of files; otherwise lpszFile is the caller's buffer
    ''' of cch characters and the length copied is returned.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="DragQueryFileW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function DragQueryFile(ByVal hDrop As IntPtr, ByVal iFile As Integer, ByVal lpszFile As String, ByVal cch As Integer) As Integer
    End Function

    ''' <summary>wEventId is an SHCNE_* value, for example SHCNE_ASSOCCHANGED (&amp;H8000000).</summary>
    <DllImport("shell32.dll", ExactSpelling:=True)>
    Public Shared Sub SHChangeNotify(ByVal wEventId As Integer, ByVal uFlags As ChangeNotifyFlags, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)
    End Sub

#End Region

End Class

''' <summary>shlwapi declarations: path tests, icon locations and key copies.</summary>
Public NotInheritable Class ShellNative

    Private Sub New()
    End Sub

    <DllImport("shlwapi.dll", EntryPoint:="PathFileExistsW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function PathFileExists(ByVal pszPath As String) As Boolean
    End Function

    <DllImport("shlwapi.dll", EntryPoint:="PathIsDirectoryW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function PathIsDirectory(ByVal pszPath As String) As Boolean
    End Function

    ''' <summary>
    ''' Cuts the ",index" part off pszIconFile and returns the index. The text is copied to the call
    ''' and the result copied back into the caller's variable, so a shared string is left alone.
    ''' </summary>
    <DllImport("shlwapi.dll", EntryPoint:="PathParseIconLocationW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function PathParseIconLocation(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszIconFile As String) As Integer
    End Function

    ''' <summary>Copies the subkey's values and subkeys into hkeyDest. Returns a Win32 error code.</summary>
    <DllImport("shlwapi.dll", EntryPoint:="SHCopyKeyW", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function SHCopyKey(ByVal hkeySrc As IntPtr, ByVal pszSrcSubKey As String, ByVal hkeyDest As IntPtr, ByVal fReserved As Integer) As Integer
    End Function

End Class

''' <summary>ole32 declarations.</summary>
Public NotInheritable Class OleNative

    Private Sub New()
    End Sub

    ''' <summary>Returns S_OK, or S_FALSE when COM is already initialized on the thread.</summary>
    <DllImport("ole32.dll", ExactSpelling:=True)>
    Public Shared Function CoInitialize(ByVal pvReserved As IntPtr) As Integer
    End Function

End Class
