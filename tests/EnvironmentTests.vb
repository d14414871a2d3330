' Environment and files: AppEnvironment, FileUtil, FileAttributeEditor, StringCutter,
' ValidationErrorProvider's messages and SystemHelper's admin and bitness checks.
Public Class EnvironmentTests

    ''' <summary>
    ''' Runs in a fresh application domain, so AppEnvironment's shared constructor runs again there
    ''' with the WINDIR the test set.
    ''' </summary>
    Public Shared Sub ReadEnvironment()
        ' DoCallBack cannot return a value, so the callback leaves its readings in the domain's
        ' own data slots, where the test reads them back with GetData.
        Dim domain As AppDomain = AppDomain.CurrentDomain
        domain.SetData("WindowsDirectory", AppEnvironment.WindowsDirectory)
        domain.SetData("DataDirectory", AppEnvironment.DataDirectory)
        domain.SetData("ExecutablePath", AppEnvironment.ExecutablePath)
    End Sub

    Private Shared Function ReadEnvironmentWith(ByVal windir As String) As AppDomain
        ' Environment variables belong to the process, so the new domain's shared constructor sees
        ' the value set here.
        Environment.SetEnvironmentVariable("WINDIR", windir)
        ' Copying the current setup information lets the new domain load the same assemblies as
        ' the test.
        Dim domain As AppDomain = AppDomain.CreateDomain("Lib6Environment", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' The callback is a Shared method, so its delegate carries no test instance across the
        ' domain boundary.
        domain.DoCallBack(AddressOf ReadEnvironment)
        Return domain
    End Function

    <Fact>
    Public Sub EnvironmentAnswersFoldersFromTheExecutableAndWindir()
        ' WINDIR is saved here and put back in Finally, so later tests see the real value.
        Dim saved As String = Environment.GetEnvironmentVariable("WINDIR")
        Dim windows As String = TestFolder.Create()
        Dim domain As AppDomain = Nothing
        Try
            domain = ReadEnvironmentWith(windows)
            Assert.Equal(windows, domain.GetData("WindowsDirectory"))
            Dim exe As String = CStr(domain.GetData("ExecutablePath"))
            ' The executable path expected is the location of the assembly that defines
            ' AppEnvironment, and DataDirectory is its "Data" subfolder.
            Assert.Equal(GetType(AppEnvironment).Assembly.Location, exe)
            Assert.Equal(Path.Combine(Path.GetDirectoryName(exe), "Data"), domain.GetData("DataDirectory"))
            ' The first domain is unloaded before the variable is reused, so Finally unloads only
            ' the second one.
            AppDomain.Unload(domain)

            ' With no WINDIR the Windows folder is unknown: an empty string, and no failure.
            domain = ReadEnvironmentWith(Nothing)
            Assert.Equal("", domain.GetData("WindowsDirectory"))
        Finally
            If domain IsNot Nothing Then AppDomain.Unload(domain)
            Environment.SetEnvironmentVariable("WINDIR", saved)
            ' A non-recursive delete; it succeeds only because nothing was written into this
            ' folder.
            Directory.Delete(windows)
        End Try
    End Sub

    <Fact>
    Public Sub FileHelpersDeleteMoveRenameAndWipe()
        Dim folder As String = TestFolder.Create()
        Try
            Dim readOnlyFile As String = Path.Combine(folder, "a.txt")
            File.WriteAllText(readOnlyFile, "a")
            ' Read-only is set on purpose: DeleteFile must remove the file despite it.
            File.SetAttributes(readOnlyFile, FileAttributes.ReadOnly)
            FileUtil.DeleteFile(readOnlyFile)
            Assert.False(File.Exists(readOnlyFile))

            Dim source As String = Path.Combine(folder, "b.txt")
            File.WriteAllText(source, "b")
            File.SetAttributes(source, FileAttributes.ReadOnly)
            Dim moved As String = Path.Combine(folder, "new", "b.txt")
            ' The "new" folder does not exist yet, so MoveFile creates it, and the moved file
            ' keeps its read-only attribute.
            FileUtil.MoveFile(source, moved)
            Assert.False(File.Exists(source))
            Assert.Equal("b", File.ReadAllText(moved))
            Assert.True((File.GetAttributes(moved) And FileAttributes.ReadOnly) <> 0)

            Dim other As String = Path.Combine(folder, "new", "x.txt")
            File.WriteAllText(other, "x")
            ' RenameFile takes a bare name in the same folder; "x.txt" is taken, so it throws an
            ' IOException whose message ends with " has existed.".
            Dim ex As IOException = Assert.Throws(Of IOException)(Sub() FileUtil.RenameFile(moved, "x.txt"))
            Assert.EndsWith(" has existed.", ex.Message)
            FileUtil.RenameFile(moved, "c.txt")
            Assert.True(File.Exists(Path.Combine(folder, "new", "c.txt")))

            FileUtil.WipeFile(other)
            ' After WipeFile only c.txt remains in the folder.
            Assert.Equal({Path.Combine(folder, "new", "c.txt")}, Directory.GetFiles(Path.Combine(folder, "new")))

            ' A slash is rejected in a file name; spaces and a dot are accepted.
            Assert.False(FileUtil.IsValidFileName("a/b"))
            Assert.True(FileUtil.IsValidFileName("a b.txt"))
        Finally
            ' Attributes are reset before the recursive delete so the read-only moved file cannot
            ' stop it.
            For Each f As String In Directory.GetFiles(folder, "*", SearchOption.AllDirectories)
                File.SetAttributes(f, FileAttributes.Normal)
            Next
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub FileHelpersRefuseOrReplaceExistingTargets()
        Dim folder As String = TestFolder.Create()
        Try
            Dim a As String = Path.Combine(folder, "a.txt")
            Dim b As String = Path.Combine(folder, "b.txt")
            File.WriteAllText(a, "a")
            File.WriteAllText(b, "b")
            ' Without the overwrite flag an existing target makes MoveFile throw and leaves the
            ' target's contents untouched; with True it replaces them and removes the source.
            Assert.Throws(Of IOException)(Sub() FileUtil.MoveFile(a, b))
            Assert.Equal("b", File.ReadAllText(b))
            FileUtil.MoveFile(a, b, True)
            Assert.Equal("a", File.ReadAllText(b))
            Assert.False(File.Exists(a))

            ' An empty path or a missing new name is an argument error; a source that is gone is
            ' FileNotFoundException, and a has just been moved onto b.
            Assert.Throws(Of ArgumentException)(Sub() FileUtil.RenameFile("", "x"))
            Assert.Throws(Of ArgumentException)(Sub() FileUtil.RenameFile(b, Nothing))
            Assert.Throws(Of FileNotFoundException)(Sub() FileUtil.RenameFile(a, "x"))
            Assert.Throws(Of FileNotFoundException)(Sub() FileUtil.RenameDirectory(Path.Combine(folder, "none"), "x"))

            Dim sub1 As String = Path.Combine(folder, "d1")
            Directory.CreateDirectory(Path.Combine(sub1, "deep"))
            File.WriteAllText(Path.Combine(sub1, "deep", "f.txt"), "f")
            Directory.CreateDirectory(Path.Combine(folder, "d2"))
            ' Renaming onto an existing sibling folder throws, while a free name moves the whole
            ' tree, nested file included.
            Assert.Throws(Of IOException)(Sub() FileUtil.RenameDirectory(sub1, "d2"))
            FileUtil.RenameDirectory(sub1, "d3")
            Assert.True(File.Exists(Path.Combine(folder, "d3", "deep", "f.txt")))

            ' Reset keeps the folder and empties it; Delete removes it with everything below.
            FileUtil.ResetDirectory(folder)
            Assert.True(Directory.Exists(folder))
            Assert.Empty(Directory.GetFileSystemEntries(folder))
            Dim fresh As String = Path.Combine(folder, "fresh")
            FileUtil.ResetDirectory(fresh)
            Assert.True(Directory.Exists(fresh))
            File.WriteAllText(Path.Combine(fresh, "f.txt"), "f")
            ' With True a folder that still holds a file is removed.
            FileUtil.DeleteDirectory(fresh, True)
            Assert.False(Directory.Exists(fresh))
        Finally
            ' The folder still exists, because ResetDirectory kept it.
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub FileAttributeEditorKeepsEditsUntilApplied()
        Dim f As String = Path.Combine(TestFolder.Create(), "f.txt")
        File.WriteAllText(f, "f")
        Try
            Dim editor As New FileAttributeEditor(f)
            ' Several flags can be set in one call; clearing Archive afterwards leaves ReadOnly,
            ' so the editor's value changes step by step.
            editor.SetAttribute(FileAttributes.ReadOnly Or FileAttributes.Archive, True)
            editor.SetAttribute(FileAttributes.Archive, False)
            Assert.Equal(FileAttributes.ReadOnly, editor.Attributes And (FileAttributes.ReadOnly Or FileAttributes.Archive))
            ' Nothing is applied, so the file on disk is still writable: edits live only in the
            ' editor.
            Assert.Equal(0, File.GetAttributes(f) And FileAttributes.ReadOnly)
            ' A Function lambda because the thing tested is a constructor call; a missing file
            ' fails there already.
            Assert.Throws(Of FileNotFoundException)(Function() New FileAttributeEditor(f & ".missing"))
        Finally
            ' Clears any attribute left on the file before the folder is deleted.
            File.SetAttributes(f, FileAttributes.Normal)
            Directory.Delete(Path.GetDirectoryName(f), True)
        End Try
    End Sub

    <Fact>
    Public Sub MessagesAndStringsComeAsTheLibraryGivesThem()
        Using box As New TextBox, errors As New ValidationErrorProvider
            ' Messages are compared verbatim with the library's text, spacing and punctuation
            ' included.
            errors.SetErrorByIndex(box, 0)
            Assert.Equal("Bạn cần điền dô chỗ này", errors.GetError(box))
            errors.SetErrorByCode(box, ErrorCode.Calculating)
            Assert.Equal("Đang chạy , chờ chút ...", errors.GetError(box))
            errors.SetErrorByCodeWithDetail(box, ErrorCode.Invalid, "x")
            ' A detail is appended on its own line after a CRLF.
            Assert.Equal("Chỗ này không hợp lệ" & vbCrLf & "x", errors.GetError(box))
        End Using
        ' Everything from the first Chr(0) is cut off, and a string without one comes back whole.
        Assert.Equal("abc", StringCutter.StripAfterSeparator("abc" & Chr(0) & "xyz"))
        Assert.Equal("abc", StringCutter.StripAfterSeparator("abc"))
    End Sub

    <Fact>
    Public Sub AdministratorAndBitnessFollowTheProcess()
        ' The "Uid:" line of /proc/self/status is tab-separated; after the split, index 0 is the
        ' label and index 1 the real uid, and uid 0 counts as administrator.
        Dim uid As String = File.ReadAllLines("/proc/self/status").First(Function(l) l.StartsWith("Uid:")).Split({ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)(1)
        Assert.Equal(uid = "0", SystemHelper.IsRunningAsAdministrator())
        ' The operating-system bitness is checked against the process bitness of the test run.
        Assert.Equal(Environment.Is64BitProcess, SystemHelper.Is64BitOperatingSystem())
    End Sub

End Class
