' Wraps Windows APIs and registry settings for power control, shell refresh, icon lookup, locale
' date and time formats, INI files, wallpaper, processes, services and the clipboard. The methods
' are shared and mostly independent. The icon methods chain from an extension or class ID to a
' registry icon location, and then through ParseIconLocation and ExtractIcon. The date and time
' format methods reset a shared list that their enumeration callbacks fill, so one call must
' finish before the next starts. Each clipboard method opens the clipboard, reads it and closes it
' again within the same call.
Imports System.ComponentModel
Imports System.Security.Principal
Imports Microsoft.Win32

Public NotInheritable Class SystemHelper

    ''' <summary>
    ''' These lists are filled by the enumeration callbacks. Each Get call replaces its list before
    ''' enumerating, so calls made at the same time on different threads would share and overwrite
    ''' it.
    ''' </summary>
    Private Shared dateFormats As List(Of String)
    Private Shared timeFormats As List(Of String)

#Region " Power "

    ''' <summary>
    ''' Suspend and hibernate go through SetSystemPowerState. Every other request goes to
    ''' ExitWindowsEx with the flags unchanged, so Force reaches that call as well.
    ''' </summary>
    Public Shared Sub ExitWindows(ByVal flags As ExitWindowsFlags)
        ' Shutdown and power-state calls need this privilege enabled in the process token before
        ' they are made.
        UtilityHelper.EnablePrivilege("SeShutdownPrivilege")
        Dim force As Boolean = (flags And ExitWindowsFlags.Force) <> 0
        ' Suspend is tested before Hibernate, so flags with both bits set cause a suspend.
        If (flags And ExitWindowsFlags.Suspend) <> 0 Then
            NativeMethods.SetSystemPowerState(True, force)
        ElseIf (flags And ExitWindowsFlags.Hibernate) <> 0 Then
            NativeMethods.SetSystemPowerState(False, force)
        Else
            NativeMethods2.ExitWindowsEx(flags, 0)
        End If
    End Sub

    ''' <summary>
    ''' Kills every Explorer process, waits three seconds, and starts a new one only if none is
    ''' running by then, so a shell that restarted by itself is not started a second time.
    ''' </summary>
    Public Shared Sub RestartExplorer()
        Dim explorers As Process() = Process.GetProcessesByName("Explorer")
        If explorers.Length = 0 Then Return

        For Each explorer As Process In explorers
            explorer.Kill()
        Next
        Threading.Thread.Sleep(3000)
        If Process.GetProcessesByName("explorer").Length <= 0 Then
            Process.Start("explorer.exe")
        End If
    End Sub

    ''' <summary>
    ''' Tells the shell that file associations changed, so it refreshes its cached icons and types.
    ''' Both item arguments are empty because the event concerns no single item.
    ''' </summary>
    Public Shared Sub NotifyShellChanged()
        PathResolver.SHChangeNotify(ChangeNotifyEvents.SHCNE_ASSOCCHANGED, ChangeNotifyFlags.IdList, IntPtr.Zero, IntPtr.Zero)
    End Sub

#End Region

#Region " Process Icon "

    ''' <summary>Retrieves the icon of the application that creates this process.</summary>
    Public Shared Function GetWindowIcon(ByVal targetProcess As Process) As Icon
        Dim window As New Window2(targetProcess.MainWindowHandle)
        Return window.GetIcon(False)
    End Function

    ''' <summary>Retrieves the icon of the application that creates this process.</summary>
    ''' <param name="large">True to get the large icon. False otherwise.</param>
    Public Shared Function GetWindowIcon(ByVal targetProcess As Process, ByVal large As Boolean) As Icon
        ' A process without a main window has no window icon, so the icon is taken from its
        ' executable file instead.
        If targetProcess.MainWindowHandle = IntPtr.Zero Then
            Dim fileName As String = targetProcess.MainModule.FileName
            ' Strips the NT object prefix so file APIs accept the path; for example,
            ' \??\C:\App\a.exe becomes C:\App\a.exe.
            If fileName.StartsWith("\??\") Then
                fileName = fileName.Substring(4)
            End If
            Return GetFileIcon(fileName, large)
        End If

        Dim window As New Window2(targetProcess.MainWindowHandle)
        Return window.GetIcon(Not large)
    End Function

#End Region

#Region " MUI String "

    ''' <summary>Retrieves the value associated with the name.</summary>
    ''' <param name="regSZ">The data in REG_SZ format.</param>
    Public Shared Function ResolveMuiString(ByVal regSZ As String, _
                                            Optional ByVal useMUICache As Boolean = True, Optional ByVal updateMUICache As Boolean = True) As String
        ' Only strings starting with @ are indirect resource references. Anything else, including
        ' null or empty, is returned unchanged.
        If String.IsNullOrEmpty(regSZ) OrElse regSZ(0) <> "@"c Then Return regSZ

        ' Lookup order is the program's own cache key first, then the system MUI cache for the
        ' running Windows version, and finally the resource module itself.
        If useMUICache Then
            Dim text As String = RegistryHelper.GetValueOrDefault(Of String)("HKEY_CURRENT_USER\Software\KN\RegToy\MUICache", regSZ)
            If Not String.IsNullOrEmpty(text) Then Return text

            ' Only these versions have a system cache path here. On any other version, text stays
            ' empty and the lookup falls through to loading the resource.
            Select Case AppEnvironment.WindowsVersion
                Case OsVersionLevel.Win2000, OsVersionLevel.WinXP, OsVersionLevel.Win2003
                    text = RegistryHelper.GetValueOrDefault(Of String)("HKEY_CURRENT_USER\Software\Microsoft\Windows\ShellNoRoam\MUICache", regSZ)
                Case OsVersionLevel.Win7
                    text = RegistryHelper.GetValueOrDefault(Of String)("HKEY_CURRENT_USER\Software\Classes\Local Settings\Software\Microsoft\Windows\Shell\MuiCache", regSZ)
            End Select
            If Not String.IsNullOrEmpty(text) Then Return text
        End If

        ' Parses the form @file,-id. For @%SystemRoot%\system32\shell32.dll,-123, Substring(1,
        ' comma - 1) gives the file path, which is then expanded for environment variables.
        ' Substring(comma + 2) skips the comma and the minus sign, giving 123.
        Dim indexLastComma As Integer = regSZ.LastIndexOf(",")
        ' Without a comma there is no resource ID, so the string is returned as it is.
        If indexLastComma < 0 Then Return regSZ
        Try
            Using resourceModule As New NativeResourceModule(Environment.ExpandEnvironmentVariables(regSZ.Substring(1, indexLastComma - 1)))
                Dim resValue As String = resourceModule.LoadString(CInt(regSZ.Substring(indexLastComma + 2)))
                ' An empty resource string is not cached; the raw reference is returned instead.
                If resValue.Length > 0 Then
                    If updateMUICache Then
                        ' Stores the loaded text under the reference in the program's own cache
                        ' key, so the next call with useMUICache finds it without loading the
                        ' module.
                        Registry.SetValue("HKEY_CURRENT_USER\Software\KN\RegToy\MUICache", regSZ, resValue)
                    End If
                    Return resValue
                End If
            End Using
        Catch ex As Win32Exception
        End Try

        ' Reached when loading failed with a Win32Exception or when the loaded string was empty.
        Return regSZ
    End Function

#End Region

#Region " Icon Extraction "

    ''' <summary>Loads the icon at the specified location with the given size.</summary>
    ''' <param name="iconLocation">The icon location in "file,index" format.</param>
    Public Shared Function GetIconFromLocation(ByVal iconLocation As String, ByVal width As Integer, ByVal height As Integer) As Icon
        ' Returns Nothing for null or empty input, and also when opening the module throws a
        ' Win32Exception.
        If String.IsNullOrEmpty(iconLocation) Then Return Nothing

        ' ParseIconLocation takes iconLocation ByRef and cuts it down to the file part. For
        ' example, shell32.dll,4 leaves shell32.dll and returns 4.
        Dim index As Integer = ParseIconLocation(iconLocation)
        Dim result As Icon
        Try
            ' Quotes and spaces around the path are trimmed before it is opened as a resource
            ' module.
            Using resourceModule As New NativeResourceModule(iconLocation.Trim(New Char() {""""c, " "c}))
                result = resourceModule.LoadIconById(index, width, height)
            End Using
        Catch ex As Win32Exception
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>Splits the icon index from the icon location.</summary>
    ''' <param name="iconLocation">The icon location; returns the file part.</param>
    ''' <returns>The icon index.</returns>
    Public Shared Function ParseIconLocation(ByRef iconLocation As String) As Integer
        Dim nullIndex As Integer
        ' PathParseIconLocation writes the file part back into the string and ends it with a null
        ' character. The text is cut at that null so callers see only the path.
        Dim index As Integer = ShellNative.PathParseIconLocation(iconLocation)
        nullIndex = iconLocation.IndexOf(AppEnvironment.NullChar)
        If nullIndex > 0 Then
            iconLocation = iconLocation.Remove(nullIndex)
        End If
        Return index
    End Function

    ''' <summary>Get the icon at the specified icon location.</summary>
    ''' <param name="file">The icon location of the file.</param>
    Public Shared Function GetFileIcon(ByVal file As String) As Icon
        Return GetFileIcon(file, False)
    End Function

    Public Shared Function GetFileIcon(ByVal file As String, ByVal large As Boolean) As Icon
        ' For example, C:\App\a.exe,2 gives index 2 and leaves C:\App\a.exe, which is then trimmed
        ' of quotes and spaces.
        Dim index As Integer = ParseIconLocation(file)
        file = file.Trim(New Char() {""""c, " "c})
        ' An index of -1 is treated as the first icon. Other negative values pass through to
        ' ExtractIcon unchanged.
        If index = -1 Then
            index = 0
        End If
        ' ExtractIcon takes a small flag, so large is inverted here.
        Return ExtractIcon(file, index, Not large)
    End Function

    ''' <summary>Get the icon's part in the specified file.</summary>
    ''' <param name="file">The location of the file.</param>
    ''' <param name="index">The icon's part in the specified file.</param>
    Public Shared Function ExtractIcon(ByVal file As String, ByVal index As Integer) As Icon
        Return ExtractIcon(file, index, False)
    End Function

    ''' <param name="small">True to retrieve the small icon, false for the large one.</param>
    Public Shared Function ExtractIcon(ByVal file As String, ByVal index As Integer, ByVal small As Boolean) As Icon
        Dim handle, other As IntPtr
        ' ExtractIconEx fills both sizes it is given a place for, so the unwanted one is destroyed.
        If small Then
            other = IntPtr.Zero
            ' ExtractIconEx takes the large-icon slot before the small one, so when small is True
            ' the wanted handle goes in the second slot.
            PathResolver.ExtractIconEx(file, index, other, handle, 1)
        Else
            other = IntPtr.Zero
            PathResolver.ExtractIconEx(file, index, handle, other, 1)
        End If
        If other <> IntPtr.Zero Then NativeMethods2.DestroyIcon(other)
        ' A zero handle means no icon was extracted, for example when the index is out of range;
        ' the caller receives Nothing.
        If handle = IntPtr.Zero Then Return Nothing

        Return Icon.FromHandle(handle)
    End Function

    ''' <summary>Get the icon of the specified file based on its extension.</summary>
    ''' <param name="file">The location of the file.</param>
    Public Shared Function GetExtensionIcon(ByVal file As String) As Icon
        Return GetExtensionIcon(file, False)
    End Function

    Public Shared Function GetExtensionIcon(ByVal file As String, ByVal large As Boolean) As Icon
        Dim extension As String = IO.Path.GetExtension(file)
        ' Executables carry their own icon, so it is read from the file itself. Every other file
        ' is looked up by its extension's association. The comparison ignores case, so .EXE also
        ' matches.
        If String.Compare(extension, ".exe", StringComparison.CurrentCultureIgnoreCase) = 0 Then
            Return GetFileIcon(file, large)
        End If
        Return GetAssociatedIcon(IO.Path.GetExtension(file), large)
    End Function

    Public Shared Function GetAssociatedIcon(ByVal extension As String) As Icon
        Return GetAssociatedIcon(extension, False)
    End Function

    Public Shared Function GetAssociatedIcon(ByVal extension As String, ByVal large As Boolean) As Icon
        Dim defaultIcon As String = GetDefaultIconPath(extension)
        ' An extension without a DefaultIcon entry gives Nothing.
        If String.IsNullOrEmpty(defaultIcon) Then Return Nothing
        Return GetFileIcon(defaultIcon, large)
    End Function

    Public Shared Function GetAssociatedIconPath(ByVal file As String) As String
        Dim extension As String = IO.Path.GetExtension(file)
        ' Returns the file itself for executables. Otherwise it returns the extension's
        ' DefaultIcon value, which may be Nothing.
        If String.Compare(extension, ".exe", StringComparison.CurrentCultureIgnoreCase) = 0 Then Return file
        Return GetDefaultIconPath(extension)
    End Function

    ''' <summary>
    ''' The default value of HKCR\extension names the ProgID. For example, .txt may point to
    ''' txtfile, and the default value of its DefaultIcon subkey is returned. With no ProgID,
    ''' DefaultIcon is looked for under the extension key itself. Returns Nothing when either key is
    ''' missing.
    ''' </summary>
    Public Shared Function GetDefaultIconPath(ByVal extension As String) As String
        Dim progIdKey As RegistryKey
        Dim progId As String = RegistryHelper.GetValueOrDefault(Of String)("HKEY_CLASSES_ROOT\" & extension, "", "")

        If String.IsNullOrEmpty(progId) Then
            progIdKey = Registry.ClassesRoot.OpenSubKey(extension)
        Else
            progIdKey = Registry.ClassesRoot.OpenSubKey(progId)
        End If

        If progIdKey IsNot Nothing Then
            Dim defaultIconKey As RegistryKey = progIdKey.OpenSubKey("DefaultIcon")
            If defaultIconKey IsNot Nothing Then
                Return RegistryHelper2.GetValue(Of String)(defaultIconKey, String.Empty, String.Empty)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>Get the icon specified by the clsid.</summary>
    ''' <param name="clsid">The clsid of the icon in string representation</param>
    Public Shared Function GetClassIcon(ByVal clsid As String) As Icon
        Return GetClassIcon(clsid, False)
    End Function

    ''' <param name="large">True to retrieve the large icon format, false otherwise.</param>
    Public Shared Function GetClassIcon(ByVal clsid As String, ByVal large As Boolean) As Icon
        Dim classIcon As Icon
        ' The class's DefaultIcon value is preferred. Without one, the InProcServer32 value, which
        ' is the server module path, is tried as an icon location.
        Dim iconLocation As String = CStr(RegistryHelper.GetRawValue("HKEY_CLASSES_ROOT\CLSID\" & clsid & "\DefaultIcon", ""))
        If String.IsNullOrEmpty(iconLocation) Then iconLocation = CStr(RegistryHelper.GetRawValue("HKEY_CLASSES_ROOT\CLSID\" & clsid & "\InProcServer32", ""))
        classIcon = Nothing
        If Not String.IsNullOrEmpty(iconLocation) Then
            classIcon = GetFileIcon(iconLocation, large)
            ' If no icon could be extracted from that location but it names an existing file, the
            ' shell's associated icon for the file is used. Any exception thrown there leaves the
            ' result as Nothing.
            If classIcon Is Nothing AndAlso IO.File.Exists(iconLocation) Then
                Try
                    classIcon = Drawing.Icon.ExtractAssociatedIcon(iconLocation)
                Catch
                End Try
            End If
        End If
        Return classIcon
    End Function

#End Region

#Region " Date and Time Formats "

    Public Shared Function GetDateFormats() As String()
        ' The list must exist before enumeration starts because AddDateFormat appends to it from
        ' the callback. Only long date formats for the current thread culture's locale are
        ' requested.
        dateFormats = New List(Of String)
        NativeMethods.EnumDateFormatsEx(AddressOf AddDateFormat, Threading.Thread.CurrentThread.CurrentCulture.LCID, DateFormatFlags.LongDate)
        Return dateFormats.ToArray()
    End Function

    ''' <summary>
    ''' Returning True tells the enumeration to continue, so every format is collected. calendarId
    ''' is not used.
    ''' </summary>
    Private Shared Function AddDateFormat(ByVal format As String, ByVal calendarId As Integer) As Boolean
        dateFormats.Add(format)
        Return True
    End Function

    Public Shared Function GetTimeFormats() As String()
        timeFormats = New List(Of String)
        NativeMethods.EnumTimeFormats(AddressOf AddTimeFormat, Threading.Thread.CurrentThread.CurrentCulture.LCID, 0)
        Return timeFormats.ToArray()
    End Function

    ''' <summary>
    ''' Returns True so the enumeration moves on to the next format.
    ''' </summary>
    Private Shared Function AddTimeFormat(ByVal format As String) As Boolean
        timeFormats.Add(format)
        Return True
    End Function

#End Region

#Region " INI Files "

    Public Shared Function ReadIniValue(ByVal file As String, ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        ' Values longer than the 1024-character buffer are cut off. The result ends at the first
        ' null the API leaves, so a value abc comes back as abc.
        Dim buffer As New String(ControlChars.NullChar, 1024)
        NativeMethods.GetPrivateProfileString(section, key, defaultValue, buffer, buffer.Length, file)
        Return buffer.Remove(buffer.IndexOf(Convert.ToChar(0)))
    End Function

    Public Shared Function ReadIniInt(ByVal file As String, ByVal section As String, ByVal key As String, ByVal defaultValue As Integer) As Integer
        ' The API returns defaultValue when the key is missing.
        Return NativeMethods.GetPrivateProfileInt(section, key, defaultValue, file)
    End Function

    ''' <summary>Reads a value, resolving %name% references from the Strings section.</summary>
    Public Shared Function ReadIniString(ByVal file As String, ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim value As String = ReadIniValue(file, section, key, defaultValue)
        If value IsNot Nothing Then
            value = value.Trim()
            ' A value such as %AppName% is a reference. The key AppName is read from the Strings
            ' section and its surrounding quotes are removed, so AppName="My Tool" yields My Tool.
            If value.StartsWith("%") AndAlso value.EndsWith("%") Then
                Dim text As String = ReadIniValue(file, "Strings", value.Substring(1, value.Length - 2), Nothing)
                If text IsNot Nothing Then
                    Return text.Trim(New Char() {""""c})
                End If
            End If
        End If
        Return value
    End Function

    Public Shared Sub WriteIniValue(ByVal file As String, ByVal section As String, ByVal key As String, ByVal value As String)
        ' The attributes are saved and reset to Normal so that a read-only file can be written,
        ' then restored afterwards.
        Dim attributes As IO.FileAttributes = IO.File.GetAttributes(file)
        IO.File.SetAttributes(file, IO.FileAttributes.Normal)
        NativeMethods.WritePrivateProfileString(section, key, value, file)
        IO.File.SetAttributes(file, attributes)
    End Sub

    Public Shared Sub WriteIniEntries(ByVal file As String, ByVal entries() As IniEntry)
        Dim attributes As IO.FileAttributes = IO.File.GetAttributes(file)
        IO.File.SetAttributes(file, IO.FileAttributes.Normal)
        ' Every entry is written between the same attribute reset and restore.
        For Each entry As IniEntry In entries
            NativeMethods.WritePrivateProfileString(entry.Section, entry.Key, entry.Value, file)
        Next
        IO.File.SetAttributes(file, attributes)
    End Sub

#End Region

    Public Shared Function IsRunningAsAdministrator() As Boolean
        Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim principal As New WindowsPrincipal(identity)
        Return principal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

#Region " Wallpaper "

    Public Shared Function GetWallpaper() As String
        ' The path is read into a 260-character buffer and cut at its first null.
        Dim file As New String(ControlChars.NullChar, 260)
        NativeMethods2.SystemParametersInfo(115, 260, file, 0)
        Return file.Remove(file.IndexOf(AppEnvironment.NullChar))
    End Function

    Public Shared Sub SetWallpaper(ByVal wallPaper As String)
        ' A missing source file is ignored without an error.
        If Not IO.File.Exists(wallPaper) Then Return

        ' The wallpaper is always applied from Wallpaper.bmp in the program's local data folder,
        ' which is created here if absent.
        IO.Directory.CreateDirectory(AppRegistry.LocalDataPath)
        Dim desktopBMP As String = AppRegistry.LocalDataPath & "\Wallpaper.bmp"

        ' If the source already is that bitmap, the copy is skipped; otherwise deleting it first
        ' would destroy the source.
        If String.Compare(desktopBMP, wallPaper, StringComparison.CurrentCultureIgnoreCase) <> 0 Then
            If IO.File.Exists(desktopBMP) Then IO.File.Delete(desktopBMP)
            ' BMP files are copied unchanged. Other image formats are loaded and saved as BMP.
            If String.Compare(IO.Path.GetExtension(wallPaper), ".bmp", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                IO.File.Copy(wallPaper, desktopBMP)
            Else
                Using img As Image = Image.FromFile(wallPaper)
                    img.Save(desktopBMP, Imaging.ImageFormat.Bmp)
                End Using
            End If
        End If
        ' UpdateIniFile writes the choice to the user profile so that it persists.
        NativeMethods2.SystemParametersInfo(20, 0, desktopBMP, SystemParametersInfoFlags.UpdateIniFile)
    End Sub

    Public Shared Function GetWallpaperStyle() As WallpaperStyle
        ' TileWallpaper takes priority over WallpaperStyle. A style of 2 means Stretch, and any
        ' other value, including a missing one, means Center.
        If RegistryHelper.GetFlagValue("HKEY_CURRENT_USER\Control Panel\Desktop", "TileWallpaper", False) Then
            Return WallpaperStyle.Tile
        ElseIf RegistryHelper.GetValueOrDefault(Of String)("HKEY_CURRENT_USER\Control Panel\Desktop", "WallpaperStyle", "0") = "2" Then
            Return WallpaperStyle.Stretch
        Else
            Return WallpaperStyle.Center
        End If
    End Function

    Public Shared Sub SetWallpaperStyle(ByVal style As WallpaperStyle)
        ' Writes the same value pairs that GetWallpaperStyle reads, so a style set here reads back
        ' unchanged. Other enum values write nothing.
        Select Case style
            Case WallpaperStyle.Center
                Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "TileWallpaper", "0")
                Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "WallpaperStyle", "0")
            Case WallpaperStyle.Tile
                Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "TileWallpaper", "1")
                Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "WallpaperStyle", "0")
            Case WallpaperStyle.Stretch
                Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "TileWallpaper", "0")
                Registry.SetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "WallpaperStyle", "2")
        End Select
    End Sub

#End Region

    Public Shared Function Is64BitOperatingSystem() As Boolean
        Return (IntPtr.Size = 8)
    End Function

#Region " Processes "

    Public Shared Function StartProcess(ByVal commandLine As String) As ProcessInformation
        Return StartProcess(commandLine, Nothing, ShowCommands.Default, ProcessPriorityClass.Normal)
    End Function

    Public Shared Function StartProcess(ByVal appName As String, ByVal parameters As String) As ProcessInformation
        Return StartProcess(appName, parameters, Nothing, ShowCommands.Default, ProcessPriorityClass.Normal)
    End Function

    Public Shared Function StartProcess(ByVal commandLine As String, ByVal startupPath As String, _
                                        ByVal showCommand As ShowCommands, ByVal priority As ProcessPriorityClass) As ProcessInformation
        Dim pi As ProcessInformation
        Dim psi As New StartupInfo
        ' Default leaves the startup flags unset so the child chooses its own show state. Any
        ' other value is passed through as the window show command.
        If showCommand <> ShowCommands.Default Then
            psi.dwFlags = StartupFlags.UseShowWindow
            psi.wShowWindow = CShort(showCommand)
        End If

        ' With no application name, CreateProcess takes the program from the first token of the
        ' command line. ProcessPriorityClass values match the Win32 priority-class creation flags,
        ' so priority goes straight into the creation flags.
        NativeMethods.CreateProcess(Nothing, commandLine, IntPtr.Zero, IntPtr.Zero, False, priority, IntPtr.Zero, startupPath, psi, pi)

        Return pi
    End Function

    Public Shared Function StartProcess(ByVal appName As String, ByVal parameters As String, _
                                        ByVal startupPath As String, ByVal showCommand As ShowCommands, ByVal priority As ProcessPriorityClass) As ProcessInformation
        Dim pi As ProcessInformation
        Dim psi As New StartupInfo
        If showCommand <> ShowCommands.Default Then
            psi.dwFlags = StartupFlags.UseShowWindow
            psi.wShowWindow = CShort(showCommand)
        End If

        ' A leading space keeps the parameters apart from the start of the command line; for
        ' example, /s becomes " /s". Nothing is added when either string is empty or when a space
        ' is already there.
        If Not String.IsNullOrEmpty(appName) AndAlso Not String.IsNullOrEmpty(parameters) AndAlso (parameters(0) <> " "c) Then parameters = " " & parameters

        NativeMethods.CreateProcess(appName, parameters, IntPtr.Zero, IntPtr.Zero, False, priority, IntPtr.Zero, startupPath, psi, pi)

        Return pi
    End Function

    Public Shared Function DeleteService(ByVal serviceName As String) As Boolean
        ' The service is deleted through the service control manager, and then its key under
        ' Services is removed as well. True is returned only when both handles open and
        ' DeleteService reports success. Every other path ends without a Return and yields False.
        Dim hSCM As IntPtr = NativeRegistry.OpenSCManager(Nothing, Nothing, &HF003F)
        If hSCM <> IntPtr.Zero Then
            Dim hService As IntPtr = NativeRegistry.OpenService(hSCM, serviceName, &HF01FF)
            If hService <> IntPtr.Zero AndAlso NativeRegistry.DeleteService(hService) > 0 Then
                Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services", True).DeleteSubKeyTree(serviceName)
                Return True
            End If
        End If
    End Function

    Public Shared Function GetFileLinkCount(ByVal file As String) As Integer
        ' An access value of 0 opens the file only to query its metadata, so no read or write
        ' rights are needed.
        Dim hFile As IntPtr = NativeMethods.CreateFile(file, 0, FileShareMode.ReadWrite, IntPtr.Zero, _
                                                       Priority.OpenExisting, FileFlags.None, IntPtr.Zero)
        Dim fi As FileMetadata
        If hFile <> IntPtr.Zero Then
            NativeMethods.GetFileInformationByHandle(hFile, fi)
            NativeMethods.CloseHandle(hFile)
            ' NumberOfLinks counts the hard links to the file; for example, it is 2 for a file
            ' with one extra hard link.
            Return fi.NumberOfLinks
        End If
    End Function

#End Region

#Region " Clipboard "

    ''' <summary>Retrieves the current clipboard formats.</summary>
    Public Shared Function GetClipboardFormats() As ClipboardFormat()
        ' With no owner window, the clipboard is opened for the current task. It must be closed
        ' again so other programs can open it.
        NativeMethods2.OpenClipboard(IntPtr.Zero)

        Dim data As ClipboardFormat
        Dim t_result As New MineLor.SimpleCollection.List(Of ClipboardFormat)(5)
        ' EnumClipboardFormats is given the previous format, starting from 0, and returns the next
        ' one. A result of 0 ends the list.
        Do
            data = NativeMethods2.EnumClipboardFormats(data)
            If data <= 0 Then Exit Do
            t_result.Add(data)
        Loop

        NativeMethods2.CloseClipboard()
        Return t_result.ToArray()
    End Function

    ''' <summary>Checks whether the clipboard contains the data format.</summary>
    ''' <param name="clipboardFormats">The Data Format queries.</param>
    Public Shared Function ClipboardHasFormat(ByVal clipboardFormats As ClipboardFormat) As Boolean
        Dim result As Boolean

        NativeMethods2.OpenClipboard(IntPtr.Zero)

        Dim format As ClipboardFormat
        Do
            format = NativeMethods2.EnumClipboardFormats(format)
            If format <= 0 Then Exit Do
            ' Stops at the first match; the clipboard is still closed below.
            If format = clipboardFormats Then
                result = True
                Exit Do
            End If
        Loop

        NativeMethods2.CloseClipboard()
        Return result
    End Function

    ''' <summary>Retrieves the files of a drop handle.</summary>
    Public Shared Function GetDroppedFiles(ByVal hDrop As IntPtr) As String()
        Dim fileNames() As String
        Dim numFiles As Integer
        Dim file As String
        Dim query As String = Nothing

        ' Index -1 asks DragQueryFile for the file count rather than a name. With a count of 0,
        ' the array is created empty.
        numFiles = PathResolver.DragQueryFile(hDrop, -1, query, 0)
        fileNames = New String(numFiles - 1) {}
        For i As Integer = 0 To numFiles - 1
            ' Each name is read into a fresh 260-character buffer, so longer paths are cut off.
            file = New String(ControlChars.NullChar, 260)
            PathResolver.DragQueryFile(hDrop, i, file, file.Length)
            fileNames(i) = StringCutter.StripAfterSeparator(file)
        Next

        Return fileNames
    End Function

    ''' <summary>Retrieves the files from the clipboard.</summary>
    Public Shared Function GetClipboardFiles() As String()
        ' The clipboard stays open while the files are read, because the drop handle belongs to
        ' the clipboard.
        NativeMethods2.OpenClipboard(IntPtr.Zero)

        Dim pHDrop As IntPtr = NativeMethods2.GetClipboardData(ClipboardFormat.HDROP)
        Dim files() As String
        If pHDrop = IntPtr.Zero Then
            ' When the clipboard holds no file list, an empty array is returned, not Nothing.
            files = New String(-1) {}
        Else
            files = GetDroppedFiles(pHDrop)
        End If

        NativeMethods2.CloseClipboard()

        Return files
    End Function

#End Region

    ''' <summary>
    ''' Holds one section, key and value to write; WriteIniEntries writes the entries in array
    ''' order.
    ''' </summary>
    Public Structure IniEntry
        Public Section As String
        Public Key As String
        Public Value As String
    End Structure

End Class
