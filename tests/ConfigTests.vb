Imports Microsoft.Win32
Imports Options = ConfigNode.IniFile.IniParseOptions

' INI text <-> config tree (ConfigNode, ConfigNode.IniFile) and config tree <-> registry
' (ConfigNode.RegistryTree).
Public Class ConfigTests

    ''' <summary>
    ''' Writes an INI file, loads it with comments and blank lines dropped, dotted headers split
    ''' into nested sections and keys and values trimmed, then changes a value, renames the root and
    ''' saves it back.
    ''' </summary>
    <Fact>
    Public Sub IniFileLoadsSectionsAndSavesThemBack()
        Dim folder As String = TestFolder.Create()
        Try
            Dim source As String = Path.Combine(folder, "app.ini")
            ' The first line comes before any header; the saved file asserted below has no line
            ' for it. ' host = example ' has padding on both sides of the '=' to exercise TrimKeys
            ' and TrimValues together.
            File.WriteAllLines(source, {"top=before any section", "[net]", "; proxy settings", " host = example ", "", "port=8080", "[net.proxy]", "user=a"})
            Dim ini As New ConfigNode.IniFile With {.Options = Options.IgnoreComments Or Options.SkipEmptyLines Or Options.EscapeSectionPath Or Options.TrimKeys Or Options.TrimValues}

            ' The root is named after the file without its extension: app.ini gives "app".
            Dim root As ConfigNode = ini.LoadFile(source)
            Assert.Equal("app", root.Name)
            Dim net As ConfigNode = root.GetChild("net")
            ' Only host and port count: the comment and the empty line are not kept under
            ' IgnoreComments and SkipEmptyLines.
            Assert.Equal(2, net.Settings.Count)
            Assert.Equal("example", net.GetRawValue("host"))
            Assert.Equal(8080, net.GetTypedValueOrDefault(Of Integer)("port", 0))
            ' With EscapeSectionPath the header [net.proxy] becomes a child "proxy" under "net",
            ' so its NodePath runs from the root: app, net, proxy.
            Dim proxy As ConfigNode = root.FindPath("net", "proxy")
            Assert.Equal({"app", "net", "proxy"}, proxy.NodePath)

            net.SetValue("port", 9090)
            Dim saved As String = Path.Combine(folder, "out")
            Directory.CreateDirectory(saved)
            ' The root's name becomes the file name, so SaveNodeToDirectory writes copy.ini, the
            ' file the next assertions read.
            root.Name = "copy"
            ini.SaveNodeToDirectory(root, saved)
            ' The comment, the blank line and the padding are gone; the new port is written as
            ' text; and the nested section is written back as the dotted header it came from,
            ' without the root's name.
            Assert.Equal({"[net]", "host=example", "port=9090", "[net.proxy]", "user=a"}, File.ReadAllLines(Path.Combine(saved, "copy.ini")))
            ' Reloading the saved file with the same options finds the nested value again.
            Assert.Equal("a", ini.LoadFile(Path.Combine(saved, "copy.ini")).FindPath("net", "proxy").GetRawValue("user"))
        Finally
            ' The Finally removes the temporary folder even when an assertion fails.
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutOptionsEveryLineIsKeptAndWrittenBackAsRead()
        ' The lines hold a comment, an empty line, a line without '=', a key repeated with other
        ' case, a header with no closing bracket and a header followed by text.
        Dim lines As String() = {"[A]", ";note", "", "bare", "k=1", "K=2", "[B", "x=3", "[C]tail", "y=4"}
        Dim ini As New ConfigNode.IniFile

        ' With no options nothing is dropped; "r" names the root.
        Dim root As ConfigNode = ini.ParseLines(lines, "r")
        ' A repeated key keeps the first value; "[B" has no close, so it is an unkeyed line of A.
        Assert.Equal("1", root.GetChild("A").GetRawValue("k"))
        ' x=3 follows "[B", which is not read as a header, so x lands in section A.
        Assert.Equal("3", root.GetChild("A").GetRawValue("x"))
        Assert.Null(root.GetChild("B"))
        ' Settings(0) is the ";note" line, kept as a setting marked as a comment.
        Assert.True(root.GetChild("A").Settings(0).IsComment)
        ' Joined with "|", the output keeps every line in order except the repeated K=2, writes
        ' "[C]tail" as "[C]", and ends with a line break, which gives the trailing "|".
        Assert.Equal("[A]|;note||bare|k=1|[B|x=3|[C]|y=4|", ini.ToIniString(root, False).Replace(Environment.NewLine, "|"))
        ' Passing True writes the root as a header of its own, [r], and prefixes each section with
        ' its name.
        Assert.Equal("[r]|[r.A]", String.Join("|", ini.ToIniString(root, True).Split({Environment.NewLine}, StringSplitOptions.None).Take(2)))

        ' Each option removes one kind of line: the comment, the empty line and the unkeyed "bare"
        ' and "[B" lines go, leaving k and x.
        ini.Options = Options.IgnoreComments Or Options.SkipEmptyLines Or Options.SkipUnkeyedLines
        Assert.Equal({"k", "x"}, ini.ParseLines(lines, "r").GetChild("A").Settings.Select(Function(s) s.Name).ToArray())
    End Sub

    <Fact>
    Public Sub ParseOptionsSplitKeysStripCommentsAndMergeRepeatedSections()
        Dim ini As New ConfigNode.IniFile With {.Options = Options.SplitMultiValueKeys Or Options.StripInlineComments Or Options.TrimKeys Or Options.TrimValues}
        ' The lines end in CRLF, LF and CR, so all three are taken as line breaks. "x&y" splits
        ' into two keys sharing one value, and ";note" is stripped from after a value.
        Dim root As ConfigNode = ini.ParseText("[a.b]" & vbCrLf & "x&y = 1;note" & vbLf & "w=;kept" & vbCr & "[A.B]" & vbCrLf & "z=2" & vbCrLf & "x=9")

        ' Without EscapeSectionPath "a.b" is one section, and a repeated header merges into it.
        Assert.Equal(1, root.Nodes.Count)
        Dim section As ConfigNode = root.GetChild("a.b")
        ' The later x=9 from the repeated header does not replace the first x.
        Assert.Equal("1", section.GetRawValue("x"))
        Assert.Equal("1", section.GetRawValue("y"))
        ' A value that starts with ';' is kept whole; only a comment that follows a value is
        ' stripped.
        Assert.Equal(";kept", section.GetRawValue("w"))
        Assert.Equal("2", section.GetRawValue("z"))

        ' ParseSection reads only the first header of that name, ignoring case, up to the next one.
        Dim lines As String() = {"[x]", "a=1", "[Info]", "Author=me", "[info]", "Author=other", "[y]", "b=2"}
        ' The name is matched without regard to case: "INFO" finds "[Info]".
        Dim info As ConfigNode = ini.ParseSection(lines, "INFO")
        Assert.Equal("me", info.GetRawValue("Author"))
        ' Only one setting is read, because reading stops at the second header of the same name.
        Assert.Equal(1, info.Settings.Count)
        ' A section that no header names gives Nothing.
        Assert.Null(ini.ParseSection(lines, "missing"))
    End Sub

    <Fact>
    Public Sub TreeLookupsConvertValuesAndRejectDuplicateNames()
        Dim root As New ConfigNode With {.Name = "root"}
        ' GetOrAddChildPath creates "a" and then "b" under it and returns the deepest node.
        Dim child As ConfigNode = root.Nodes.GetOrAddChildPath({"a", "b"})
        ' Path lookups ignore case.
        Assert.Same(child, root.FindPath("A", "B"))
        ' A missing name in the middle of the path gives Nothing; later names are not searched for
        ' elsewhere.
        Assert.Null(root.FindPath("a", "missing", "b"))
        ' The root is level 0, so "b", two steps down, is level 2.
        Assert.Equal(2, child.Level)
        ' Names that differ only in case count as duplicates: adding the child "A" or the setting
        ' "N" throws IOException.
        Assert.Throws(Of IOException)(Sub() root.Nodes.AddNewChild("A"))
        child.Settings.Add(New ConfigNode.Setting("n", 1, False))
        Assert.Throws(Of IOException)(Sub() child.Settings.Add(New ConfigNode.Setting("N", 2, False)))

        child.SetValue("text", "5")
        child.SetValue("word", "abc")
        child.SetValue("none", Nothing)
        ' The string "5" converts to 5 for GetTypedValueOrDefault, yet HasTypedValue is False
        ' because the stored value is a String.
        Assert.Equal(5, child.GetTypedValueOrDefault(Of Integer)("text", -1))
        Assert.False(child.HasTypedValue(Of Integer)("text"))
        ' An unconvertible string and a stored Nothing both fall back to the default.
        Assert.Equal(-1, child.GetTypedValueOrDefault(Of Integer)("word", -1))
        Assert.Equal(-1, child.GetTypedValueOrDefault(Of Integer)("none", -1))
        ' GetValue returns a stored Nothing as it is; the default is used only for a name that is
        ' absent.
        Assert.Null(child.GetValue("none", "default"))
        Assert.Equal("default", child.GetValue("missing", "default"))

        ' ToTreeNode mirrors the tree: each TreeNode's Text is the node name and its Tag is the
        ' ConfigNode itself.
        Dim view As TreeNode = root.ToTreeNode()
        Assert.Equal("b", view.Nodes(0).Nodes(0).Text)
        Assert.Same(child, view.Nodes(0).Nodes(0).Tag)

        ' RemoveSetting matches names without regard to case and reports True when it removes one.
        Assert.True(child.Settings.RemoveSetting("TEXT"))
        Assert.False(child.HasSetting("text"))
        Assert.True(root.Nodes.RemoveChild("a"))
        Assert.Null(root.GetChild("a"))
    End Sub

    <Fact>
    Public Sub RegistryTreeReadsAKeyAndSavesItUnderAnother()
        ' TestRegistry gives a fresh key path, and the Finally deletes it, so runs don't see each
        ' other's keys.
        Dim basePath As String = TestRegistry.NewKeyPath()
        Try
            ' Registry.SetValue stores an Integer as a DWord value and creates the missing keys on
            ' the path.
            Registry.SetValue(basePath & "\Probe\A", "x", 1)
            Registry.SetValue(basePath & "\Probe\A", "s", "text")

            ' The test compares the name in lower case, so the name's case is not under test.
            Dim node As ConfigNode = ConfigNode.RegistryTree.FromRegistryPath(basePath & "\Probe")
            Assert.Equal("probe", node.Name.ToLowerInvariant())
            Dim a As ConfigNode = node.GetChild("A")
            ' A DWord value comes back as the Integer 1.
            Assert.Equal(1, a.GetRawValue("x"))
            Assert.Equal("text", a.GetRawValue("s"))

            ' A Long, a Nothing and a comment setting are added before saving, to check how each
            ' is written.
            a.SetValue("big", 5L)
            a.SetValue("none", Nothing)
            a.Settings.AddNewSetting("comment").IsComment = True
            ' The node is saved as a subkey named after it under the given path, so the copy lands
            ' at Copy\Probe\A.
            ConfigNode.RegistryTree.SaveToRegistry(node, basePath & "\Copy")

            Dim copy As RegistryKey = TestRegistry.OpenRaw(basePath & "\Copy\Probe\A", False)
            ' Integer values are written as DWord and Long values as QWord.
            Assert.Equal(RegistryValueKind.DWord, copy.GetValueKind("x"))
            Assert.Equal(1, copy.GetValue("x"))
            Assert.Equal("text", copy.GetValue("s"))
            Assert.Equal(RegistryValueKind.QWord, copy.GetValueKind("big"))
            Assert.Equal(5L, copy.GetValue("big"))
            ' A setting holding Nothing is written as a zero, and a comment setting is not written
            ' at all.
            Assert.Equal(0, copy.GetValue("none"))
            Assert.Null(copy.GetValue("comment"))
        Finally
            TestRegistry.DeleteTree(basePath)
        End Try
    End Sub

    <Fact>
    Public Sub RegistryTreeWritingReplacesTheSubtree()
        Dim basePath As String = TestRegistry.NewKeyPath()
        Try
            ' Both the old value and the old subkey exist under Node before the save, so the
            ' assertions below show that they were removed.
            Registry.SetValue(basePath & "\Node", "old", "1")
            Registry.SetValue(basePath & "\Node\OldChild", "v", "1")
            Dim node As New ConfigNode With {.Name = "Node"}
            node.SetValue("new", "2")

            ConfigNode.RegistryTree.SaveToRegistry(node, basePath)

            Dim back As ConfigNode = ConfigNode.RegistryTree.FromRegistryPath(basePath & "\Node")
            ' After the save only the node's own settings and children are left under the key.
            Assert.Equal({"new"}, back.Settings.Select(Function(s) s.Name).ToArray())
            Assert.Equal(0, back.Nodes.Count)
            ' A path with no key gives Nothing.
            Assert.Null(ConfigNode.RegistryTree.FromRegistryPath(basePath & "\Missing"))
            ' A node with no Name is refused with ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() ConfigNode.RegistryTree.SaveToRegistry(New ConfigNode, basePath))
        Finally
            TestRegistry.DeleteTree(basePath)
        End Try
    End Sub

End Class
