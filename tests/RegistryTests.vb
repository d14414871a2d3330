Imports Microsoft.Win32

' Registry helpers by path (RegistryHelper in RegistryHelper.vb) and by key (RegistryHelper2).
Public Class RegistryTests

    <Fact>
    Public Sub HelpersOpenReadAndDeleteByPathAndByKey()
        Dim basePath As String = TestRegistry.NewKeyPath()
        Try
            ' Rebuilds the same path with the short root "hkcu", which NormalizeHivePath is
            ' expected to expand back to the full upper-case hive name.
            Dim fullPath As String = RegistryHelper.NormalizeHivePath("hkcu" & basePath.Substring("HKEY_CURRENT_USER".Length))
            Assert.Equal(basePath, fullPath)
            Dim ok As Boolean
            ' Probe does not exist beforehand, so ok being True here means the key was created
            ' under the fresh base key.
            Dim key As RegistryKey = RegistryHelper.OpenOrCreateKey(fullPath & "\Probe", ok, True)
            Assert.True(ok)
            key.SetValue("n", "5")
            ' RegistryKey.SetValue stores an Integer as DWORD, which the later GetValueKind
            ' assertion relies on.
            key.SetValue("d", 7)
            key.SetValue("m", {"a", "b"}, RegistryValueKind.MultiString)

            ' The text "5" converts to Integer 5 through RegistryHelper2.GetValue, while the kind
            ' check shows it is still stored as String.
            Assert.Equal(5, RegistryHelper2.GetValue(Of Integer)(key, "n", 0))
            Assert.True(RegistryHelper2.HasValueOfKind(key, "n", RegistryValueKind.String))
            ' The value is missing, so the default 50 applies. It lies outside 1..10, so the last
            ' argument 5 is expected.
            Assert.Equal(5, RegistryHelper2.GetIntValueInRange(key, "missing", 50, 1, 10, 5))
            Assert.Equal(7, RegistryHelper.GetValueOrDefault(Of Integer)(fullPath & "\Probe", "d", 0))
            ' The DWORD 7 lies within 1..10 and is returned as stored.
            Assert.Equal(7, RegistryHelper.GetIntValueInRange(fullPath & "\Probe", "d", 0, 1, 10))
            Assert.Equal({"a", "b"}, RegistryHelper.GetMultiStringValue(fullPath & "\Probe", "m", Nothing))
            Assert.Equal(RegistryValueKind.DWord, RegistryHelper.GetValueKind(fullPath & "\Probe", "d"))
            Assert.Equal(fullPath, RegistryHelper.GetParentPath(fullPath & "\Probe"))
            ' Compared in lower case, so only the leaf name and not its casing is checked.
            Assert.Equal("probe", RegistryHelper.GetKeyLeafName(key).ToLowerInvariant())

            ' The same name is given twice; deleting a value that is already gone is expected not
            ' to throw.
            RegistryHelper.DeleteValues(fullPath & "\Probe", "n", "n")
            Assert.False(RegistryHelper.ValueExists(fullPath & "\Probe", "n"))
            Assert.True(RegistryHelper.ValueExists(fullPath & "\Probe", "d"))
            ' Deleting the base key removes Probe beneath it as well.
            RegistryHelper.DeleteKey(fullPath)
            Assert.False(RegistryHelper.KeyExists(fullPath))
        Finally
            ' DeleteTree tolerates a missing key, so cleanup also works after the test has already
            ' deleted it.
            TestRegistry.DeleteTree(basePath)
        End Try
    End Sub

    <Fact>
    Public Sub PathsNormaliseSplitAndFailOnUnknownRoots()
        ' Short roots match in any case. HKU with a trailing backslash comes back as the bare hive
        ' name. An unknown root passes through unchanged.
        Assert.Equal("HKEY_LOCAL_MACHINE\Software", RegistryHelper.NormalizeHivePath("hklm\Software"))
        Assert.Equal("HKEY_CLASSES_ROOT\.txt", RegistryHelper.NormalizeHivePath("HKCR\.txt"))
        Assert.Equal("HKEY_USERS", RegistryHelper.NormalizeHivePath("hku\"))
        Assert.Equal("HKEY_CURRENT_CONFIG\x", RegistryHelper.NormalizeHivePath("hkcc\x"))
        Assert.Equal("Other\x", RegistryHelper.NormalizeHivePath("Other\x"))
        Dim subKey As String = "unset"
        ' A path with no subkey returns the hive and sets subKey to Nothing, overwriting "unset".
        Assert.Equal("HKEY_CURRENT_USER", RegistryHelper.SplitHivePath("HKEY_CURRENT_USER", subKey))
        Assert.Null(subKey)
        ' OpenHive accepts the long name in any case and gives the shared Registry.CurrentUser
        ' instance, but it returns Nothing for the short "HKCU".
        Assert.Same(Registry.CurrentUser, RegistryHelper.OpenHive("hkey_current_user"))
        Assert.Null(RegistryHelper.OpenHive("HKCU"))

        ' ok starts True so that the assertion shows OpenOrCreateKey sets it False for an unknown
        ' root.
        Dim ok As Boolean = True
        Assert.Null(RegistryHelper.OpenOrCreateKey("NOSUCHROOT\Software", ok, True))
        Assert.False(ok)
        Assert.Null(RegistryHelper.OpenKey("NOSUCHROOT\Software"))
        Dim missing As String = TestRegistry.NewKeyPath()
        ' A missing key under a known hive is no failure: TryOpenKey returns Nothing and sets ok
        ' back to True.
        Assert.Null(RegistryHelper.TryOpenKey(missing, ok))
        Assert.True(ok)
        Assert.False(RegistryHelper.KeyExists(missing))
        ' A missing key's parent is cut from the text; its leaf is found below the longest existing prefix.
        Assert.Equal("HKEY_CURRENT_USER\Software", RegistryHelper.GetParentPath(missing))
        ' Worked case: missing is HKCU\Software\Lib6Tests-<guid>, and the longest existing prefix
        ' is HKCU\Software, so the leaf of missing\x is "Lib6Tests-<guid>\x".
        Assert.Equal(missing.Substring("HKEY_CURRENT_USER\Software\".Length) & "\x", RegistryHelper.GetKeyLeafName(missing & "\x"))
        ' For a missing key, ValueExistsOrThrow with True and GetValueKind throw IOException,
        ' while IsValueKind just answers False.
        Assert.Throws(Of IOException)(Function() RegistryHelper.ValueExistsOrThrow(missing, "v", True))
        Assert.False(RegistryHelper.IsValueKind(missing, "v", RegistryValueKind.String))
        Assert.Throws(Of IOException)(Function() RegistryHelper.GetValueKind(missing, "v"))
    End Sub

    <Fact>
    Public Sub TypedReadsByPathKeepToTheirKindsAndRanges()
        Dim basePath As String = TestRegistry.NewKeyPath()
        Try
            ' Registry.SetValue creates basePath on the first write. Strings stay String and
            ' Integers become DWORD; the QWORD and binary kinds are given explicitly.
            Registry.SetValue(basePath, "text5", "5")
            Registry.SetValue(basePath, "text42", "42")
            Registry.SetValue(basePath, "hex", "0x10")
            Registry.SetValue(basePath, "dword0", 0)
            Registry.SetValue(basePath, "dword3", 3)
            Registry.SetValue(basePath, "qword", 9L, RegistryValueKind.QWord)
            Registry.SetValue(basePath, "one", "1")
            Registry.SetValue(basePath, "zero", "0")
            Registry.SetValue(basePath, "yes", "True")
            Registry.SetValue(basePath, "word", "abc")
            Registry.SetValue(basePath, "empty", "")
            Registry.SetValue(basePath, "bytes", New Byte() {1}, RegistryValueKind.Binary)

            ' Exact type or the default.
            Assert.Equal(-1, RegistryHelper.GetValueOrDefault(Of Integer)(basePath, "text5", -1))
            ' No conversion in GetValueOrDefault: text read as Integer and a DWORD read as Long
            ' both give the default.
            Assert.Equal(-1L, RegistryHelper.GetValueOrDefault(Of Long)(basePath, "dword3", -1L))
            Assert.Equal("5", RegistryHelper.GetValueOrDefault(Of String)(basePath, "text5"))
            ' Decimal text or DWORD.
            Assert.Equal(42, RegistryHelper.GetIntValue(basePath, "text42", -1))
            ' "0x10" is not decimal text and a QWORD is neither text nor DWORD, so both give -1.
            Assert.Equal(-1, RegistryHelper.GetIntValue(basePath, "hex", -1))
            Assert.Equal(-1, RegistryHelper.GetIntValue(basePath, "qword", -1))
            Assert.Equal(3, RegistryHelper.GetIntValue(basePath, "dword3", -1))
            ' Inclusive bounds; the fallback is checked too.
            Assert.Equal(3, RegistryHelper.GetIntValueInRange(basePath, "dword3", 0, 3, 3))
            ' The DWORD 0 is below 1, so the last argument 5 applies; for the missing value the
            ' default 0 is also out of range, giving 5 again.
            Assert.Equal(5, RegistryHelper.GetIntValueInRange(basePath, "dword0", 0, 1, 10, 5))
            Assert.Equal(5, RegistryHelper.GetIntValueInRange(basePath, "missing", 0, 1, 10, 5))
            ' Kind checks.
            Assert.Equal("none", RegistryHelper.GetValueIfKind(basePath, "dword3", "none", RegistryValueKind.String))
            ' GetValueIfKind returns the data only when the stored kind matches the requested one;
            ' otherwise it returns the given default.
            Assert.Equal(3, RegistryHelper.GetValueIfKind(basePath, "dword3", "none", RegistryValueKind.DWord))
            ' A String value is not accepted as multi-string, so the default {"d"} comes back.
            Assert.Equal({"d"}, RegistryHelper.GetMultiStringValue(basePath, "text5", {"d"}))
            Assert.True(RegistryHelper.IsValueKind(basePath, "bytes", RegistryValueKind.Binary))
            ' Flags: a DWORD or QWORD above 0; text by the number it holds, or only "1" when strict.
            Assert.True(RegistryHelper.GetFlagValue(basePath, "dword3"))
            Assert.False(RegistryHelper.GetFlagValue(basePath, "dword0"))
            Assert.True(RegistryHelper.GetFlagValue(basePath, "qword"))
            Assert.True(RegistryHelper.GetFlagValue(basePath, "text42"))
            ' Strict mode accepts only "1", so "42" is False here although it counts as true in
            ' the default mode.
            Assert.False(RegistryHelper.GetFlagValue(basePath, "text42", True))
            Assert.True(RegistryHelper.GetFlagValue(basePath, "one", True))
            ' Non-numeric text, binary data and a missing value all give False.
            Assert.False(RegistryHelper.GetFlagValue(basePath, "word"))
            Assert.False(RegistryHelper.GetFlagValue(basePath, "bytes"))
            Assert.False(RegistryHelper.GetFlagValue(basePath, "missing"))
            ' GetStringFlag considers String values only: the DWORD 3 gives False although
            ' GetFlagValue calls it true.
            Assert.True(RegistryHelper.GetStringFlag(basePath, "one"))
            Assert.False(RegistryHelper.GetStringFlag(basePath, "dword3"))
            Assert.False(RegistryHelper.GetStringFlag(basePath, "empty"))
            ' IsTruthyValue differs from the flags: the text "0" is expected truthy, while empty
            ' text and the DWORD 0 are not.
            Assert.True(RegistryHelper.IsTruthyValue(basePath, "zero"))
            Assert.False(RegistryHelper.IsTruthyValue(basePath, "empty"))
            Assert.False(RegistryHelper.IsTruthyValue(basePath, "dword0"))
            ' The last argument applies only when the value is missing; a stored DWORD 0 overrides
            ' True.
            Assert.False(RegistryHelper.GetBoolValue(basePath, "dword0", True))
            Assert.True(RegistryHelper.GetBoolValue(basePath, "missing", True))
            ' A string flag by its word or number, not by its length.
            Assert.False(RegistryHelper.GetBoolValue(basePath, "zero", True))
            Assert.True(RegistryHelper.GetBoolValue(basePath, "yes"))
            ' "42" reads as true by its number.
            Assert.True(RegistryHelper.GetBoolValue(basePath, "text42"))
        Finally
            TestRegistry.DeleteTree(basePath)
        End Try
    End Sub

    <Fact>
    Public Sub KeyExtensionsConvertCheckKindsAndClear()
        Dim basePath As String = TestRegistry.NewKeyPath()
        Try
            ' CreateKey returns the open key that the RegistryHelper2 calls below work on.
            Dim key As RegistryKey = RegistryHelper.CreateKey(basePath)
            key.SetValue("n", "5")
            key.SetValue("word", "abc")
            key.SetValue("big", 50)
            ' Both levels Sub and Deep are created by this write, as SubKeyExists later confirms
            ' for Sub.
            RegistryHelper2.SetValueInSubKey(key, "Sub\Deep", "v", 4)

            ' Text that is not a number gives the default; with no default passed, a missing value
            ' reads as 0.
            Assert.Equal(-1, RegistryHelper2.GetValue(Of Integer)(key, "word", -1))
            Assert.Equal(0, RegistryHelper2.GetValue(Of Integer)(key, "missing"))
            Assert.Equal(4, RegistryHelper2.GetValueFromSubKey(Of Integer)(key, "Sub\Deep", "v", 0))
            Assert.Equal(-1, RegistryHelper2.GetValueFromSubKey(Of Integer)(key, "NoSub", "v", -1))
            ' "5" is stored as String, not DWORD, so the default -1 comes back, while "big" is a
            ' real DWORD and passes.
            Assert.Equal(-1, RegistryHelper2.GetValueIfKind(Of Integer)(key, "n", RegistryValueKind.DWord, -1))
            Assert.Equal(50, RegistryHelper2.GetValueIfKind(Of Integer)(key, "big", RegistryValueKind.DWord, -1))
            ' The DWORD 50 lies outside 1..10, so the default 7 comes back; the text "5" parses
            ' and lies in range.
            Assert.Equal(7, RegistryHelper2.GetIntValue(key, "big", 7, 1, 10))
            Assert.Equal(5, RegistryHelper2.GetIntValue(key, "n", 7, 1, 10))
            ' The value 50 is out of range, so the last argument 9 is returned rather than the
            ' default 1.
            Assert.Equal(9, RegistryHelper2.GetIntValueInRange(key, "big", 1, 1, 10, 9))
            Assert.True(RegistryHelper2.ValueExists(key, "word"))
            Assert.False(RegistryHelper2.HasValueOfKind(key, "missing", RegistryValueKind.String))
            Assert.False(RegistryHelper2.ValueExists(key, "missing"))
            ' The RegistryHelper overload with True throws IOException for a missing value, where
            ' RegistryHelper2.ValueExists just returns False.
            Assert.Throws(Of IOException)(Function() RegistryHelper.ValueExists(key, "missing", True))
            Assert.True(RegistryHelper2.SubKeyExists(key, "Sub"))

            ' Clears subkeys and values but keeps the key itself, as the KeyExists check shows.
            RegistryHelper2.DeleteSubKeys(key)
            RegistryHelper2.DeleteValues(key)
            Assert.Empty(key.GetSubKeyNames())
            Assert.Empty(key.GetValueNames())
            Assert.True(RegistryHelper.KeyExists(basePath))
        Finally
            TestRegistry.DeleteTree(basePath)
        End Try
    End Sub

    <Fact>
    Public Sub WritesCreateMissingKeysAndPickKindsForValues()
        Dim basePath As String = TestRegistry.NewKeyPath()
        Try
            ' The condition is False, so the last argument "not" is written rather than "have".
            ' The write also creates the missing key.
            RegistryHelper.SetValueConditional(False, basePath, "c", "have", "not")
            Assert.Equal("not", Registry.GetValue(basePath, "c", Nothing))
            ' Opened writable because SetSubKeyValue writes below it.
            Dim key As RegistryKey = RegistryHelper.OpenKey(basePath, True)
            RegistryHelper.SetSubKeyValue(key, "A\B", "v", 1)
            Assert.Equal(1, Registry.GetValue(basePath & "\A\B", "v", Nothing))
            Assert.Equal(1, RegistryHelper.GetSubKeyValue(key, "A\B", "v", -1))
            Assert.Equal(-1, RegistryHelper.GetSubKeyValue(key, "A\C", "v", -1))
            Assert.Equal({"v"}, RegistryHelper.GetValueNames(basePath & "\A\B"))
            ' A missing key gives an empty list of names, not Nothing and not an exception.
            Assert.Empty(RegistryHelper.GetValueNames(basePath & "\None"))
            ' Removes A together with B beneath it.
            RegistryHelper.DeleteSubKeys(key)
            Assert.False(RegistryHelper.KeyExists(basePath & "\A"))

            ' Kinds by CLR type: UInteger maps to DWORD, Long to QWORD, byte arrays to Binary and
            ' string arrays to MultiString; Boolean is written as String, and Double has no kind.
            Assert.Equal(RegistryValueKind.DWord, RegistryHelper.GetKindForValue(1UI))
            Assert.Equal(RegistryValueKind.QWord, RegistryHelper.GetKindForValue(1L))
            Assert.Equal(RegistryValueKind.Binary, RegistryHelper.GetKindForValue(New Byte() {}))
            Assert.Equal(RegistryValueKind.String, RegistryHelper.GetKindForValue(True))
            Assert.Equal(RegistryValueKind.MultiString, RegistryHelper.GetKindForValue(New String() {}))
            Assert.Equal(RegistryValueKind.Unknown, RegistryHelper.GetKindForValue(1.5))
        Finally
            TestRegistry.DeleteTree(basePath)
        End Try
    End Sub

End Class

' Test helpers shared by the library tests.

''' <summary>
''' Registry state for tests, through Microsoft.Win32 alone so that a fault in the helpers under
''' test cannot hide itself. Keys opened here are never closed: under Mono, closing one key object
''' ends every other open object of the same key, such as those AppRegistry keeps.
''' </summary>
Friend Module TestRegistry
    ''' <summary>
    ''' A fresh, not yet existing key path under HKCU\Software.
    ''' </summary>
    Public Function NewKeyPath() As String
        ' The GUID in "N" format gives 32 hex digits without hyphens, so each call names a key not
        ' used before.
        Return "HKEY_CURRENT_USER\Software\Lib6Tests-" & Guid.NewGuid().ToString("N")
    End Function

    Public Function OpenRaw(ByVal keyPath As String, ByVal writable As Boolean) As RegistryKey
        ' The hive is chosen by prefix alone: HKLM paths go to LocalMachine and every other path
        ' to CurrentUser. The subkey is the text after the first backslash.
        Dim index As Integer = keyPath.IndexOf("\"c)
        Dim root As RegistryKey = If(keyPath.StartsWith("HKEY_LOCAL_MACHINE", StringComparison.OrdinalIgnoreCase), Registry.LocalMachine, Registry.CurrentUser)
        ' Returns Nothing for a missing key; callers check for it.
        Return root.OpenSubKey(keyPath.Substring(index + 1), writable)
    End Function

    Public Sub DeleteTree(ByVal keyPath As String)
        Dim index As Integer = keyPath.IndexOf("\"c)
        Dim root As RegistryKey = If(keyPath.StartsWith("HKEY_LOCAL_MACHINE", StringComparison.OrdinalIgnoreCase), Registry.LocalMachine, Registry.CurrentUser)
        ' False makes a missing tree no error, so cleanup runs even if the key was never created.
        root.DeleteSubKeyTree(keyPath.Substring(index + 1), False)
    End Sub
End Module

''' <summary>
''' Records registry values before a test writes them and puts them back on Dispose: a value's kind
''' and data or its absence. Keys stay: the library keeps its shared keys open.
''' </summary>
Friend NotInheritable Class RegistryState
    Implements IDisposable

    ''' <summary>
    ''' One undo action per KeepValue call, closing over the key path, the name and any captured
    ''' kind and data.
    ''' </summary>
    Private ReadOnly _restores As New List(Of Action)

    Public Sub KeepValue(ByVal keyPath As String, ByVal name As String)
        Dim key As RegistryKey = TestRegistry.OpenRaw(keyPath, False)
        ' The name is matched ignoring case; a missing key takes the delete branch below.
        If key IsNot Nothing AndAlso key.GetValueNames().Contains(name, StringComparer.OrdinalIgnoreCase) Then
            Dim kind As RegistryValueKind = key.GetValueKind(name)
            ' DoNotExpandEnvironmentNames keeps ExpandString data unexpanded, so the restore
            ' writes back the stored text rather than its expansion.
            Dim data As Object = key.GetValue(name, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
            _restores.Add(Sub() Registry.SetValue(keyPath, name, data, kind))
        Else
            ' The value was absent, so restoring deletes whatever the test wrote. If the key is
            ' gone by then, nothing is done.
            _restores.Add(Sub()
                              Dim k As RegistryKey = TestRegistry.OpenRaw(keyPath, True)
                              If k IsNot Nothing Then k.DeleteValue(name, False)
                          End Sub)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Reverse order: if a value was kept twice, the state recorded first is applied last and
        ' wins.
        For i As Integer = _restores.Count - 1 To 0 Step -1
            _restores(i)()
        Next
    End Sub
End Class

''' <summary>
''' A fresh temporary folder for one test.
''' </summary>
Friend Module TestFolder
    Public Function Create() As String
        ' The GUID makes each folder name unique, so parallel tests never share one.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "lib6-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
