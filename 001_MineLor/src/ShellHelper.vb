Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports MineLor.Interop

#Region " Shell Extension Methods "

''' <summary>
''' Shared wrappers over shell calls for file operations, special folders, Explorer selection and
''' the icon picker.
''' </summary>
Public NotInheritable Class ShellHelper

    ''' <summary>Checks whether a Shell command template can be evaluated.</summary>
    ''' <param name="command">A Shell command whose existence needs to be checked.</param>
    ''' <returns>True if the Shell command exists, else false.</returns>
    Public Shared Function CanEvaluateTemplate(ByVal command As String) As Boolean
        Dim pszApp As IntPtr = IntPtr.Zero
        Dim ppszCmd As IntPtr = IntPtr.Zero
        Dim ppwdCmd As IntPtr = IntPtr.Zero

        ' Only the return code is used; zero means the template resolved.
        Return PathResolver.SHEvaluateSystemCommandTemplate(command, pszApp, ppszCmd, ppwdCmd) = 0
    End Function

    ''' <summary>Evaluates a system command template, under the control of the user.</summary>
    ''' <param name="command">The system command to evaluate.</param>
    ''' <param name="application">Returns the application name associated with the system command.</param>
    ''' <param name="parameter">Returns the command parameters.</param>
    ''' <param name="directory">Returns the current directory for the command.</param>
    ''' <returns>Zero if successful, else an error code.</returns>
    Public Shared Function EvaluateTemplate(ByVal command As String, ByRef application As String, Optional ByRef parameter As String = Nothing, Optional ByRef directory As String = Nothing) As UInteger
        Dim uSuccess As UInteger
        Dim pszApp, ppszCmd, ppwdCmd As IntPtr
        ' Unassigned IntPtr variables start at zero, so any pointer the call does not fill stays
        ' zero.
        uSuccess = PathResolver.SHEvaluateSystemCommandTemplate(command, pszApp, ppszCmd, ppwdCmd)

        ' The strings are copied out before the pointers are passed to the release calls below. A
        ' zero pointer gives Nothing.
        application = Marshal.PtrToStringUni(pszApp)
        parameter = Marshal.PtrToStringUni(ppszCmd)
        directory = Marshal.PtrToStringUni(ppwdCmd)

        Marshal.FreeCoTaskMem(pszApp)
        Marshal.FreeCoTaskMem(ppszCmd)
        Marshal.FreeCoTaskMem(ppwdCmd)

        Return uSuccess
    End Function

    ''' <summary>Deletes a file.</summary>
    ''' <param name="file">Path of the file to be deleted.</param>
    Public Shared Sub DeleteFile(ByVal file As String)
        DeleteFile(file, False)
    End Sub

    ''' <summary>Deletes a file.</summary>
    ''' <param name="file">Path of the file to be deleted.</param>
    ''' <param name="allowUndo">True to move the file to the Recycle Bin.</param>
    Public Shared Sub DeleteFile(ByVal file As String, ByVal allowUndo As Boolean)
        ' No confirmation, progress or error dialogs appear, so every failure has to surface as an
        ' exception from ExecuteFileOperation.
        Dim flags As FileOperationFlags = FileOperationFlags.FOF_SILENT Or _
                                        FileOperationFlags.FOF_NOCONFIRMATION Or _
                                        FileOperationFlags.FOF_NOERRORUI
        If allowUndo Then
            ' With undo allowed the file goes to the Recycle Bin instead of being removed for
            ' good.
            flags = flags Or FileOperationFlags.FOF_ALLOWUNDO
        End If
        ExecuteFileOperation(file, flags)
    End Sub

    ''' <summary>Deletes a file.</summary>
    ''' <param name="file">Path of the file to be deleted.</param>
    ''' <param name="flags">A combination of flags that define how the operation is carried out.</param>
    Public Shared Sub ExecuteFileOperation(ByVal file As String, ByVal flags As FileOperationFlags)
        ' The operation is always a delete; only the flags vary.
        Dim fileop As New FileOperationInfo
        fileop.wFunc = FileOperationKind.FO_DELETE
        ' pFrom is a list ended by an empty entry, so the single path gets one extra terminator
        ' after it.
        fileop.pFrom = file & AppEnvironment.NullChar
        fileop.pTo = Nothing
        fileop.fFlags = flags

        Dim result As Integer = PathResolver.SHFileOperation(fileop)
        ' The abort flag is checked before the result code, so a cancelled operation raises
        ' OperationCanceledException rather than an I/O error.
        If fileop.fAnyOperationsAborted Then
            Throw New OperationCanceledException
        End If
        If result <> 0 Then
            ThrowIOException(result)
        End If
    End Sub

    ''' <summary>Translates Win32 error codes from File Operations into Exceptions.</summary>
    ''' <param name="errorCode">The error code to translate.</param>
    Private Shared Sub ThrowIOException(ByVal errorCode As Integer)
        ' Listed codes map to specific exception types; any other code becomes an IOException
        ' carrying the system message for that code.
        Select Case errorCode
            Case &H2
                Throw New IO.FileNotFoundException
            Case &H3
                Throw New IO.DirectoryNotFoundException
            Case &H5
                Throw New UnauthorizedAccessException
            Case &HCE
                Throw New IO.PathTooLongException
            Case &HF
                Throw New IO.DriveNotFoundException
            ' Both codes are treated as a cancellation, like the abort flag in
            ' ExecuteFileOperation.
            Case &H3E3, &H4BF
                Throw New OperationCanceledException
            Case Else
                Throw New IO.IOException(New Win32Exception(errorCode).Message, Marshal.GetHRForLastWin32Error())
        End Select
    End Sub

    ''' <summary>Deletes multiple files.</summary>
    ''' <param name="files">The paths of the files to be deleted.</param>
    Public Shared Sub DeleteFiles(ByVal files() As String)
        DeleteFiles(files, False)
    End Sub

    ''' <summary>Deletes multiple files.</summary>
    ''' <param name="files">The paths of the files to be deleted.</param>
    ''' <param name="allowUndo">True to move the files to the Recycle Bin.</param>
    Public Shared Sub DeleteFiles(ByVal files() As String, ByVal allowUndo As Boolean)
        ' Unlike the single-file overload, FOF_SILENT is not set, so the shell can show progress
        ' for a long batch.
        Dim flags As FileOperationFlags = FileOperationFlags.FOF_NOCONFIRMATION Or _
                                        FileOperationFlags.FOF_NOERRORUI
        If allowUndo Then
            flags = flags Or FileOperationFlags.FOF_ALLOWUNDO
        End If
        ExecuteFileOperation(files, flags)
    End Sub

    ''' <summary>Deletes multiple files.</summary>
    ''' <param name="files">The paths of the files to be deleted.</param>
    ''' <param name="flags">A combination of flags that define how the operation is carried out.</param>
    Public Shared Sub ExecuteFileOperation(ByVal files() As String, ByVal flags As FileOperationFlags)
        Dim fileop As New FileOperationInfo
        fileop.wFunc = FileOperationKind.FO_DELETE
        ' Paths are separated by null characters and the list ends with one more. A path that
        ' contains a null or is empty ends the list early. Example: {"a","b"} becomes "a\0b\0",
        ' plus the terminator the marshaller adds.
        fileop.pFrom = String.Join(Convert.ToChar(0), files) & Convert.ToChar(0)
        fileop.pTo = Nothing
        fileop.fFlags = flags

        Dim result As Integer = PathResolver.SHFileOperation(fileop)
        ' This overload does not read the abort flag. The result is a Win32 error code, not an
        ' HRESULT, so any nonzero result is raised through ThrowIOException.
        If result <> 0 Then
            ThrowIOException(result)
        End If
    End Sub

    ''' <summary>Moves a file to another location.</summary>
    ''' <param name="file">The path of the file to be moved.</param>
    ''' <param name="destFile">The destination path.</param>
    Public Shared Sub MoveFile(ByVal file As String, ByVal destFile As String)
        ' Defaults create missing folders without asking and suppress error dialogs; other
        ' confirmations can still appear.
        MoveFile(file, destFile, FileOperationFlags.FOF_NOCONFIRMMKDIR Or FileOperationFlags.FOF_NOERRORUI)
    End Sub

    ''' <summary>
    ''' With silent False the flags start at zero, so the shell may show any of its dialogs.
    ''' </summary>
    Public Shared Sub MoveFile(ByVal file As String, ByVal destFile As String, ByVal silent As Boolean, ByVal allowUndo As Boolean)
        Dim flags As FileOperationFlags
        If silent Then
            flags = FileOperationFlags.FOF_SILENT Or FileOperationFlags.FOF_NOCONFIRMATION Or FileOperationFlags.FOF_NOCONFIRMMKDIR Or FileOperationFlags.FOF_NOERRORUI
        End If
        If allowUndo Then
            flags = flags Or FileOperationFlags.FOF_ALLOWUNDO
        End If
        MoveFile(file, destFile, flags)
    End Sub

    ''' <summary>
    ''' The result of SHFileOperation is not checked, so a failed move does not throw.
    ''' </summary>
    Public Shared Sub MoveFile(ByVal file As String, ByVal destFile As String, ByVal flags As FileOperationFlags)
        Dim fileop As New FileOperationInfo
        fileop.wFunc = FileOperationKind.FO_MOVE
        fileop.pFrom = file & AppEnvironment.NullChar
        fileop.pTo = destFile & AppEnvironment.NullChar
        fileop.fFlags = flags

        PathResolver.SHFileOperation(fileop)
    End Sub

    ''' <summary>Moves multiple files to another location in a single operation.</summary>
    ''' <param name="files">The paths of the files to be moved.</param>
    ''' <param name="destFolder">The destination folder.</param>
    Public Shared Sub MoveFiles(ByVal files() As String, ByVal destFolder As String)
        MoveFiles(files, destFolder, FileOperationFlags.FOF_NOCONFIRMMKDIR Or FileOperationFlags.FOF_NOERRORUI)
    End Sub

    ''' <summary>
    ''' Same list rule as the multi-file delete; the result is not checked, so failures do not
    ''' throw.
    ''' </summary>
    Public Shared Sub MoveFiles(ByVal files() As String, ByVal destFolder As String, ByVal flags As FileOperationFlags)
        Dim fileopstruct As New FileOperationInfo
        fileopstruct.wFunc = FileOperationKind.FO_MOVE
        fileopstruct.pFrom = String.Join(Convert.ToChar(0), files) & Convert.ToChar(0)
        fileopstruct.pTo = destFolder & AppEnvironment.NullChar
        fileopstruct.fFlags = flags

        PathResolver.SHFileOperation(fileopstruct)
    End Sub

    Public Shared Function GetSpecialFolderPath(ByVal folder As Enums.CSIDL) As String
        ' The buffer holds 260 characters filled with nulls; the path ends at the first null.
        Dim pPath As New String(ControlChars.NullChar, 260)
        If PathResolver.SHGetSpecialFolderPath(IntPtr.Zero, pPath, CInt(folder), False) Then
            Return pPath.Remove(pPath.IndexOf(Convert.ToChar(0)))
        Else
            ' Failure yields an empty string, not Nothing.
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Retrieves the pointer to the piDL for specified special folder.
    ''' The caller is responsible for freeing this PIDL when done (by calling IMalloc::Free())
    ''' </summary>
    Public Shared Function GetSpecialFolderLocation(ByVal hwndOwner As IntPtr, ByVal folder As Enums.CSIDL) As IntPtr
        Dim pidl As IntPtr
        PathResolver.SHGetSpecialFolderLocation(IntPtr.Zero, folder, pidl)
        Return pidl
    End Function

    ''' <summary>
    ''' The caller owns the returned pidl and must free it.
    ''' </summary>
    Public Shared Function GetSpecialFolderPidl(ByVal specialFolder As Enums.CSIDL) As IntPtr
        Return GetSpecialFolderLocation(IntPtr.Zero, specialFolder)
    End Function

    Public Shared Sub ShowProperties(ByVal pathToFileOrFolder As String)
        ' Paths that are neither a directory nor an existing file are ignored without error.
        If ShellNative.PathIsDirectory(pathToFileOrFolder) OrElse ShellNative.PathFileExists(pathToFileOrFolder) Then
            Dim executeInfo As New ShellExecuteInfo
            executeInfo.lpFile = pathToFileOrFolder
            executeInfo.nShow = ShowCommands.Show
            ' The "properties" verb runs through the item's context menu handlers, which needs
            ' SEE_MASK_INVOKEIDLIST.
            executeInfo.fMask = ShellExecuteMaskFlags.SEE_MASK_INVOKEIDLIST
            executeInfo.lpVerb = "properties"
            PathResolver.ShellExecuteEx(executeInfo)
        End If
    End Sub

    ''' <summary>
    ''' The folder of the first path is opened, so all paths should share that folder. An empty
    ''' array throws at fullPaths(0).
    ''' </summary>
    Public Shared Sub SelectFiles(ByVal ParamArray fullPaths() As String)
        Dim folderPidl As IntPtr = PathResolver.ILCreateFromPath(IO.Path.GetDirectoryName(fullPaths(0)))
        Dim pidl(fullPaths.Length - 1) As IntPtr
        For i As Integer = 0 To fullPaths.Length - 1
            pidl(i) = PathResolver.SHSimpleIDListFromPath(fullPaths(i))
        Next

        SelectItems(folderPidl, pidl)

        ' The pidls are freed only after SelectItems returns, since the shell reads them during
        ' the call.
        PathResolver.ILFree(folderPidl)
        For i As Integer = 0 To fullPaths.Length - 1
            PathResolver.ILFree(pidl(i))
        Next
    End Sub

    Public Shared Sub SelectFiles(ByVal parentFolder As String, ByVal ParamArray filesInFolder() As String)
        Dim folderPidl As IntPtr = PathResolver.ILCreateFromPath(parentFolder)
        Dim pidl(filesInFolder.Length - 1) As IntPtr
        For i As Integer = 0 To filesInFolder.Length - 1
            ' Names are joined to parentFolder with a backslash, so they must be plain names
            ' relative to that folder.
            pidl(i) = PathResolver.SHSimpleIDListFromPath(parentFolder & "\" & filesInFolder(i))
        Next

        SelectItems(folderPidl, pidl)

        PathResolver.ILFree(folderPidl)
        For i As Integer = 0 To filesInFolder.Length - 1
            PathResolver.ILFree(pidl(i))
        Next
    End Sub

    Public Shared Sub SelectItems(ByVal parentFolderPidl As IntPtr, ByVal ParamArray pidls() As IntPtr)
        ' The shell call needs COM initialized on the calling thread.
        OleNative.CoInitialize(IntPtr.Zero)
        PathResolver.SHOpenFolderAndSelectItems(parentFolderPidl, pidls.Length, pidls, 0)
    End Sub

    Public Shared Function PickIcon(ByVal iconLocation As String, ByVal index As Integer) As String
        Return PickIcon(IntPtr.Zero, iconLocation, index)
    End Function

    Public Shared Function PickIcon(ByVal owner As Form, ByVal iconLocation As String, ByVal index As Integer) As String
        Return PickIcon(owner.Handle, iconLocation, index)
    End Function

    Public Shared Function PickIcon(ByVal ownerHandle As IntPtr, ByVal iconLocation As String, ByVal index As Integer) As String
        ' Padding to 260 with nulls gives the dialog room to write a longer path in place.
        iconLocation = iconLocation.PadRight(260, ControlChars.NullChar)
        ' A zero return means the dialog was cancelled, and "" is returned.
        If PathResolver.PickIconDlg(ownerHandle, iconLocation, 260, index) <> 0 Then
            ' The result is the text up to the first null plus the index. Example: icon 3 of
            ' "C:\a.dll" gives "C:\a.dll,3".
            Return iconLocation.Remove(iconLocation.IndexOf(Convert.ToChar(0))) & "," & index
        End If
        Return ""
    End Function

End Class

#End Region
