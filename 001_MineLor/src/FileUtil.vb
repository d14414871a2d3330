' Shared helpers for file and folder housekeeping, for translating NT device paths to drive
' letters, for a topmost borderless form sized to the monitor under the mouse, and for
' process-wide environment values. Deletion and move helpers clear the read-only attribute before
' acting and put it back if the operation throws. WipeFile chains truncation, RenameFile to a
' random name, and DeleteFile in that order. Device translation rests on QueryDosDevice through
' GetDosDeviceTarget, which FindDriveByDevice and ConvertDevicePathToDrivePath call once per
' drive. AppEnvironment fills its read-only fields in its shared constructor, and the
' QueryDosDevice buffers here are built from its NullChar.
Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Imports MineLor.Interop.Enums

Public NotInheritable Class FileUtil

    ''' <summary>
    ''' Leaves the folder existing and empty: an existing one is cleared recursively, a missing one
    ''' is created.
    ''' </summary>
    Public Shared Sub ResetDirectory(ByVal folder As String)
        If Directory.Exists(folder) Then
            ClearDirectory(folder, True)
        Else
            Directory.CreateDirectory(folder)
        End If
    End Sub

    Public Shared Sub DeleteFile(ByVal fileName As String)
        ' File.Delete fails on read-only files, so the flag is stripped first; if setting or
        ' deleting throws, the original attributes are restored and the exception is rethrown.
        Dim attributes As FileAttributes = File.GetAttributes(fileName)
        If (attributes And FileAttributes.ReadOnly) <> 0 Then
            Dim newAttributes As FileAttributes = attributes And Not FileAttributes.ReadOnly
            Try
                File.SetAttributes(fileName, newAttributes)
                File.Delete(fileName)
            Catch ex As Exception
                File.SetAttributes(fileName, attributes)
                Throw ex
            End Try
        Else
            File.Delete(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Errors from subfolders and files are swallowed so that as much as possible is removed, but
    ''' anything left behind makes the final Directory.Delete throw, which the parent level of the
    ''' recursion then swallows in turn.
    ''' </summary>
    Public Shared Sub DeleteDirectory(ByVal folder As String, ByVal recursive As Boolean)
        If recursive Then
            For Each subFolder As String In Directory.GetDirectories(folder)
                Try
                    DeleteDirectory(subFolder, True)
                Catch ex As Exception
                End Try
            Next
        End If
        For Each fileName As String In Directory.GetFiles(folder)
            Try
                ' Plain File.Delete is used, so read-only files are not unlocked here and their
                ' failure is ignored.
                File.Delete(fileName)
            Catch ex As Exception
            End Try
        Next
        Directory.Delete(folder)
    End Sub

    Public Shared Sub WipeFile(ByVal fileName As String)
        WipeFile(fileName, True)
    End Sub

    Public Shared Sub WipeFile(ByVal fileName As String, ByVal rename As Boolean)
        ' Truncating to zero length discards the content before removal; FileMode.Truncate throws
        ' if the file does not exist.
        File.Open(fileName, FileMode.Truncate).Close()
        If rename Then
            ' The file is deleted under a random name, and fileName is rebuilt to that new path
            ' because RenameFile has already moved it.
            Dim newName As String = Path.GetRandomFileName()
            RenameFile(fileName, newName)
            fileName = Path.Combine(Path.GetDirectoryName(fileName), newName)
        End If
        DeleteFile(fileName)
    End Sub

    ''' <summary>
    ''' Unlike DeleteDirectory, exceptions from deleting a subfolder are not caught here, so one
    ''' stuck subfolder aborts the clear and also ResetDirectory; errors on individual files are
    ''' ignored.
    ''' </summary>
    Public Shared Sub ClearDirectory(ByVal folder As String, ByVal recursive As Boolean)
        If recursive Then
            For Each subFolder As String In Directory.GetDirectories(folder)
                DeleteDirectory(subFolder, True)
            Next
        End If
        For Each fileName As String In Directory.GetFiles(folder)
            Try
                File.Delete(fileName)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Public Shared Function GetDosDevices() As String()
        ' With a null device name QueryDosDevice writes every device name into the buffer,
        ' separated by nulls; trimming the trailing nulls and splitting on null yields the names,
        ' and an all-null buffer gives an empty array.
        Dim buffer As String = New String(AppEnvironment.NullChar, 10240)
        NativeMethods.QueryDosDevice(Nothing, buffer, buffer.Length)
        buffer = buffer.TrimEnd(New Char() {Convert.ToChar(0)})
        If buffer.Length = 0 Then
            Return New String() {}
        End If
        Return buffer.Split(New Char() {Convert.ToChar(0)})
    End Function

    Public Shared Function GetDosDeviceTarget(ByVal deviceName As String) As String
        Dim buffer As String = New String(AppEnvironment.NullChar, 260)
        NativeMethods.QueryDosDevice(deviceName, buffer, buffer.Length)
        ' The buffer is cut at the first null, so when a device maps to several targets only the
        ' first is returned.
        Return buffer.Remove(buffer.IndexOf(Convert.ToChar(0)))
    End Function

    ''' <summary>
    ''' Returns a drive root such as "C:\" whose device target equals device ignoring case, or an
    ''' empty string when no drive matches.
    ''' </summary>
    Public Shared Function FindDriveByDevice(ByVal device As String) As String
        Dim drives As DriveInfo() = DriveInfo.GetDrives()
        Dim count As Integer = drives.Length - 1
        For i As Integer = 0 To count
            ' The trailing backslash is trimmed because QueryDosDevice takes a device name like
            ' "C:" rather than a root path.
            Dim target As String = GetDosDeviceTarget(drives(i).Name.TrimEnd("\"c))
            If String.Compare(target, device, True) = 0 Then
                Return drives(i).Name
            End If
        Next
        Return ""
    End Function

    Public Shared Function GetFileSize(ByVal fileName As String) As Long
        ' All share modes are requested so the size can be read while other processes hold the
        ' file open; -1 is the invalid-handle value CreateFile returns on failure.
        Dim handle As IntPtr = NativeMethods.CreateFile(fileName, FileAccessFlags.GenericRead, FileShareMode.Read Or FileShareMode.Write Or FileShareMode.Delete, IntPtr.Zero, Priority.OpenExisting, FileFlags.None, IntPtr.Zero)
        If handle = IntPtr.Zero OrElse handle = New IntPtr(-1) Then
            Throw New Win32Exception()
        End If
        Dim ok As Boolean
        Dim size As Long
        ok = NativeMethods.GetFileSizeEx(handle, size)
        ' The handle is closed before the result is checked, so it is released on both the success
        ' and the failure path.
        NativeMethods.CloseHandle(handle)
        If ok Then
            Return size
        End If
        Throw New Win32Exception()
    End Function

    ''' <summary>
    ''' Device targets for every drive are gathered once, then the path is scanned prefix by prefix,
    ''' each pass extending to the next backslash and comparing against all targets.
    ''' </summary>
    Public Shared Function ConvertDevicePathToDrivePath(ByVal devicePath As String) As String
        Dim index As Integer
        Dim lastIndex As Integer
        Dim targets As String()
        Dim drive As String
        Dim drives As DriveInfo() = DriveInfo.GetDrives()
        Dim count As Integer = drives.Length - 1
        targets = New String(count) {}
        For i As Integer = 0 To count
            targets(i) = GetDosDeviceTarget(drives(i).Name.TrimEnd("\"c))
        Next
        lastIndex = devicePath.Length - 1
        Do
            drive = Nothing
            ' Scanning starts one past index, so the leading backslash at position 0 is skipped;
            ' with no further backslash the loop ends at lastIndex + 1 and the prefix becomes the
            ' whole path.
            For index = index + 1 To lastIndex
                If devicePath(index) = "\" Then
                    Exit For
                End If
            Next
            ' For "\Device\HarddiskVolume2\Windows\a.txt" the first pass stops at 7 and tries
            ' "\Device"; the second stops at 23 and tries "\Device\HarddiskVolume2", and if that
            ' is the target of C: the result is "C:\Windows\a.txt".
            Dim prefix As String = devicePath.Substring(0, index)
            For k As Integer = 0 To count
                If String.Compare(targets(k), prefix, True) = 0 Then
                    drive = drives(k).Name.TrimEnd("\"c)
                    Exit Do
                End If
            Next
        Loop While index < lastIndex
        ' drive is reset to Nothing at the start of every pass, so it is set only when Exit Do
        ' left on a match.
        If String.IsNullOrEmpty(drive) Then
            Return ""
        End If
        Return drive & devicePath.Substring(index)
    End Function

    ''' <summary>
    ''' Only characters are checked against Path.GetInvalidFileNameChars; an empty name passes.
    ''' </summary>
    Public Shared Function IsValidFileName(ByVal name As String) As Boolean
        Dim invalidChars As Char() = Path.GetInvalidFileNameChars()
        For Each c As Char In name
            If Array.IndexOf(invalidChars, c) >= 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Shared Sub MoveFile(ByVal source As String, ByVal destination As String)
        MoveFile(source, destination, False)
    End Sub

    Public Shared Sub MoveFile(ByVal source As String, ByVal destination As String, ByVal overwrite As Boolean)
        ' An existing destination is removed through DeleteFile when overwrite is set, so
        ' read-only targets go too; otherwise an IOException stops the move.
        If File.Exists(destination) Then
            If overwrite Then
                DeleteFile(destination)
            Else
                Throw New IOException()
            End If
        End If
        Dim folder As String = Path.GetDirectoryName(destination)
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        Dim attributes As FileAttributes
        Dim info As New FileInfo(source)
        attributes = info.Attributes
        ' A read-only source is unlocked for the move and the read-only flag is reapplied to the
        ' moved file.
        If (attributes And FileAttributes.ReadOnly) <> 0 Then
            Dim newAttributes As FileAttributes = attributes And Not FileAttributes.ReadOnly
            Try
                info.Attributes = newAttributes
                info.MoveTo(destination)
                File.SetAttributes(destination, attributes)
            Catch ex As Exception
                info.Attributes = attributes
                Throw ex
            End Try
        Else
            info.MoveTo(destination)
        End If
    End Sub

    Public Shared Sub RenameFile(ByVal fileName As String, ByVal newName As String)
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("File is null or empty.", "File")
        End If
        If String.IsNullOrEmpty(newName) Then
            Throw New ArgumentException("NewName is null or empty.", "NewName")
        End If
        If Not File.Exists(fileName) Then
            Throw New FileNotFoundException("File not found.", fileName)
        End If
        ' newName is combined with the file's own folder, so the file is renamed in place, and an
        ' existing target is rejected before File.Move runs.
        Dim target As String = Path.Combine(Path.GetDirectoryName(fileName), newName)
        If File.Exists(target) Then
            Throw New IOException(target & " has existed.")
        End If
        File.Move(fileName, target)
    End Sub

    Public Shared Sub RenameDirectory(ByVal folder As String, ByVal newName As String)
        If String.IsNullOrEmpty(folder) Then
            Throw New ArgumentException("Folder is null or empty.", "Folder")
        End If
        If String.IsNullOrEmpty(newName) Then
            Throw New ArgumentException("NewName is null or empty.", "NewName")
        End If
        If Not Directory.Exists(folder) Then
            Throw New FileNotFoundException("Folder not found.", folder)
        End If
        ' The folder keeps its parent; a missing source is reported as FileNotFoundException and
        ' an existing target as IOException.
        Dim target As String = Path.Combine(Path.GetDirectoryName(folder), newName)
        If Directory.Exists(target) Then
            Throw New IOException(target & " has existed.")
        End If
        Directory.Move(folder, target)
    End Sub
End Class

#Region "BorderlessOverlayForm"
Public Class BorderlessOverlayForm : Inherits Form
    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        TopMost = True
        ShowInTaskbar = False
        ' Manual placement keeps the default start position from overriding the bounds set in
        ' SetVisibleCore.
        StartPosition = FormStartPosition.Manual
    End Sub

    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        If value Then
            ' Each time the form becomes visible it is resized to cover the whole monitor
            ' containing the mouse pointer.
            Me.Bounds = MonitorInfo.GetMonitorFromMouse().GetMonitorBounds()
        End If
        MyBase.SetVisibleCore(value)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' TopMost is set again once the window is actually shown.
        TopMost = True
        MyBase.OnShown(e)
    End Sub
End Class
#End Region

Public NotInheritable Class AppEnvironment

    Public Shared ReadOnly ExecutablePath As String

    Public Shared ReadOnly ExecutableDirectory As String

    Public Shared ReadOnly DataDirectory As String

    Public Shared ReadOnly SystemDirectory As String

    Public Shared ReadOnly WindowsDirectory As String

    Public Shared ReadOnly WindowsVersion As OsVersionLevel

    Public Shared ReadOnly NullChar As Char

    Public Shared ReadOnly NewLine As String

    Private Shared _pid As Integer

    Private Shared _commonMessage As String()

    ''' <summary>
    ''' Runs once before any member of the class is first used, so every read-only field is set by
    ''' the time callers read it.
    ''' </summary>
    Shared Sub New()
        SystemDirectory = Environment.SystemDirectory
        WindowsDirectory = ShellHelper.GetSpecialFolderPath(CSIDL.Windows)
        WindowsVersion = CheckOSVersion()
        NullChar = Convert.ToChar(0)

        NewLine = Convert.ToChar(13) & Convert.ToChar(10)

        ' When no entry assembly is available, the executing assembly's location is used instead.
        If Assembly.GetEntryAssembly() Is Nothing Then
            ExecutablePath = Assembly.GetExecutingAssembly().Location
        Else
            ExecutablePath = Assembly.GetEntryAssembly().Location
        End If

        ExecutableDirectory = System.IO.Path.GetDirectoryName(ExecutablePath)

        DataDirectory = System.IO.Path.Combine(ExecutableDirectory, "Data")
    End Sub

    Public Shared ReadOnly Property CommonMessage() As String()
        Get
            ' The seven messages are built on first read, registered with TranslationManager under
            ' one key and translated in place; later reads return the same array, and callers pick
            ' a message by its fixed position.
            If _commonMessage Is Nothing Then
                _commonMessage = New String() {"Bạn cần điền dô chỗ này", "Chỗ này không hợp lệ", "Bạn phải chọn ít nhất 1 cái", "Bạn đã gõ mật mã không giống nhau", "Bạn có chắc 0 ?", "Bạn không có quyền Admin !", "Đang chạy , chờ chút ..."}
                TranslationManager.RegisterStringArray(_commonMessage, "#CommonMessage")
                TranslationManager.TranslateNow(_commonMessage)
            End If
            Return _commonMessage
        End Get
    End Property

    Public Shared ReadOnly Property Pid() As Integer
        Get
            ' Zero marks the id as not yet fetched, so the process id is queried once and cached.
            If _pid = 0 Then
                _pid = Process.GetCurrentProcess().Id
            End If
            Return _pid
        End Get
    End Property

    ''' <summary>
    ''' Major 4 maps to NT4, 5.0, 5.1 and 5.2 to 2000, XP and 2003, and every 6.x to Win7; any other
    ''' version returns ret unassigned, which is the enum's zero value.
    ''' </summary>
    Private Shared Function CheckOSVersion() As OsVersionLevel
        Dim ret As OsVersionLevel
        ' chac chua cac phien ban cua win
        Dim ver As Version = Environment.OSVersion.Version
        Select Case ver.Major
            Case 4
                Return OsVersionLevel.NT4

            Case 5
                Select Case ver.Minor
                    Case 0
                        Return OsVersionLevel.Win2000

                    Case 1
                        Return OsVersionLevel.WinXP

                    Case 2
                        Return OsVersionLevel.Win2003

                End Select
            Case 6
                Return OsVersionLevel.Win7

        End Select
        Return ret
    End Function

End Class
