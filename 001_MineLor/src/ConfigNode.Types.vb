' Builds and persists ConfigNode trees from INI text and from the Windows registry, and supplies
' the types that hold a tree's data: a name/value Setting plus collections for a node's children
' and settings. IniFile turns lines into a root node whose children are sections holding Settings,
' and writes a tree back as section headers built from node paths; its public character fields and
' Options flags govern both directions, so set them before parsing or saving. RegistryTree maps
' keys to nodes and values to settings, in both directions. Both collections match names
' case-insensitively under the current culture, and their Add overrides reject a repeated name
' with IOException. The parser catches that exception, so the first occurrence of a key wins.
' GetOrAddChild, GetOrAddSetting and AddNewSetting call the base Add and bypass that check.
Imports Microsoft.Win32
Imports System.IO
Imports System.Text

Partial Public NotInheritable Class ConfigNode

    ''' <summary>
    ''' One entry of a node: either a named value, or, when IsComment is set, comment text held in
    ''' Name. The INI parser stores values as strings, the registry reader stores whatever
    ''' RegistryKey.GetValue returns, and a Nothing Value makes FormatSetting write the name alone.
    ''' </summary>
    Public NotInheritable Class Setting
        Private m_Name As String
        Private m_Value As Object
        Private m_IsComment As Boolean

        Public Sub New()
        End Sub
        Public Sub New(ByVal settingName As String, ByVal settingValue As Object, ByVal comment As Boolean)
            Me.m_Name = settingName
            Me.m_Value = settingValue
            Me.m_IsComment = comment
        End Sub

        Public Property Name As String
            Get
                Return Me.m_Name
            End Get
            Set(ByVal value As String)
                Me.m_Name = value
            End Set
        End Property
        Public Property Value As Object
            Get
                Return Me.m_Value
            End Get
            Set(ByVal value As Object)
                Me.m_Value = value
            End Set
        End Property
        Public Property IsComment As Boolean
            Get
                Return Me.m_IsComment
            End Get
            Set(ByVal value As Boolean)
                Me.m_IsComment = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Reads INI text into a root ConfigNode whose children are the sections, and writes a tree
    ''' back as sections. Nested nodes are written as headers joined with PathSeparator; they read
    ''' back as nested nodes only when EscapeSectionPath is set, and otherwise as one flat section
    ''' per header.
    ''' </summary>
    Public NotInheritable Class IniFile
        Public Const DefaultSectionOpen As Char = "["c
        Public Const DefaultSectionClose As Char = "]"c
        Public Const DefaultSeparator As Char = "="c
        Public Const DefaultPathSeparator As Char = "."c
        Public Const DefaultCommentChar As Char = ";"c
        Public Const DefaultMultiValueSeparator As Char = "&"c

        Public SectionOpen As Char = DefaultSectionOpen
        Public SectionClose As Char = DefaultSectionClose
        Public Separator As Char = DefaultSeparator
        Public PathSeparator As Char = DefaultPathSeparator
        Public MultiValueSeparator As Char = DefaultMultiValueSeparator
        Public CommentChar As Char = DefaultCommentChar
        ''' <summary>
        ''' Defaults to None. Under None, empty lines, comment lines and lines without a key are all
        ''' kept as settings, and spaces next to the separator stay in place: "k = v" gives key "k "
        ''' and value " v".
        ''' </summary>
        Public Options As IniParseOptions
        ''' <summary>
        ''' When this is Nothing, loading and saving use the File overloads that take no encoding
        ''' argument.
        ''' </summary>
        Public Encoding As System.Text.Encoding = Nothing

        ''' <summary>
        ''' Shared instance with the default characters and no options. Its fields are public and
        ''' writable, so changing them affects every caller that uses Default.
        ''' </summary>
        Public Shared ReadOnly [Default] As New IniFile

        ''' <summary>
        ''' The root node is named after the file without its extension: cfg\app.ini gives "app",
        ''' which is the name SaveNodeToDirectory turns back into app.ini.
        ''' </summary>
        Public Function LoadFile(ByVal fileName As String) As ConfigNode
            Return Me.LoadFileNamed(fileName, Path.GetFileNameWithoutExtension(fileName))
        End Function
        Public Function LoadFileNamed(ByVal fileName As String, ByVal name As String) As ConfigNode
            If Me.Encoding Is Nothing Then
                Return Me.ParseLines(File.ReadAllLines(fileName), name)
            End If

            Return Me.ParseLines(File.ReadAllLines(fileName, Me.Encoding), name)
        End Function
        ''' <summary>
        ''' The root is left unnamed, so ToIniString writes only its children even when includeRoot
        ''' is True.
        ''' </summary>
        Public Function ParseText(ByVal text As String) As ConfigNode
            Return Me.ParseLines(UtilityHelper.SplitLines(text), Nothing)
        End Function
        Public Function ParseTextNamed(ByVal text As String, ByVal name As String) As ConfigNode
            Return Me.ParseLines(UtilityHelper.SplitLines(text), name)
        End Function

        ''' <summary>
        ''' Outside a section, only lines that begin with SectionOpen are examined, so anything
        ''' before the first header is dropped. Each header starts an inner loop that moves i
        ''' forward through the following lines until the next header or the end of input. The outer
        ''' For then resumes from where that loop stopped.
        ''' </summary>
        Public Function ParseLines(ByVal lines As String(), ByVal name As String) As ConfigNode
            Dim lastIndex As Integer = lines.Length - 1
            Dim root As New ConfigNode
            root.Name = name

            For i As Integer = 0 To lastIndex
                Dim line As String = lines(i).Trim
                If line.Length <> 0 Then
                    If line(0) <> Me.SectionOpen Then
                        Continue For
                    End If

                    ' A line with SectionOpen but no SectionClose is ignored. For "[main]",
                    ' closeIndex is 5 and the name is the 4 characters between the brackets. Any
                    ' text after the closing bracket is ignored, and the name itself is not
                    ' trimmed.
                    Dim closeIndex As Integer = line.IndexOf(Me.SectionClose)
                    If closeIndex >= 0 Then
                        Dim sectionName As String = line.Substring(1, closeIndex - 1)
                        Dim section As ConfigNode
                        Try
                            ' With EscapeSectionPath, each part that UtilityHelper.SplitByChar
                            ' returns for PathSeparator becomes one nesting level. In both
                            ' branches an existing section with the same name is reused,
                            ' case-insensitively, so repeated headers merge their lines into one
                            ' node.
                            If (Me.Options And IniParseOptions.EscapeSectionPath) <> 0 Then
                                section = root.Nodes.GetOrAddChildPath(UtilityHelper.SplitByChar(sectionName, Me.PathSeparator))
                            Else
                                section = root.Nodes.GetOrAddChild(sectionName)
                            End If
                        Catch ex As IOException
                            Continue For
                        End Try

                        ' When i reaches lastIndex this loop ends, and the outer For ends with it.
                        Do While i < lastIndex
                            i += 1
                            line = lines(i).Trim
                            If line.Length = 0 Then
                                ' The flag names what to skip, so the test runs on the inverted
                                ' options: the line is kept unless SkipEmptyLines is set.
                                ' AddNewSetting bypasses the duplicate check, so any number of
                                ' empty-named entries can build up; FormatSetting writes them back
                                ' as blank lines.
                                If ((Not Me.Options) And IniParseOptions.SkipEmptyLines) <> 0 Then
                                    section.Settings.AddNewSetting(line)
                                End If
                            Else
                                ' A line counts as a header only if it starts with SectionOpen and
                                ' contains SectionClose anywhere. Stepping i back by one lets the
                                ' outer For's increment land on that header again, so it is parsed
                                ' as the next section.
                                If line(0) = Me.SectionOpen AndAlso line.Contains(CStr(Me.SectionClose)) Then
                                    i -= 1
                                    Exit Do
                                End If

                                ' The comment character is dropped and the rest becomes Name;
                                ' FormatSetting puts the character back when writing. Comments are
                                ' kept unless IgnoreComments is set.
                                If line(0) = Me.CommentChar Then
                                    If ((Not Me.Options) And IniParseOptions.IgnoreComments) <> 0 Then
                                        Try
                                            section.Settings.AddNewSetting(line.Substring(1)).IsComment = True
                                        Catch ex As IOException
                                        End Try
                                    End If
                                Else
                                    Dim separatorIndex As Integer = line.IndexOf(Me.Separator)
                                    ' A separator at position 0 yields no key, so that line goes
                                    ' to the unkeyed branch below, just like a line with no
                                    ' separator at all.
                                    If separatorIndex > 0 Then
                                        Dim key As String
                                        If (Me.Options And IniParseOptions.TrimKeys) <> 0 Then
                                            key = line.Substring(0, separatorIndex).Trim
                                        Else
                                            key = line.Substring(0, separatorIndex)
                                        End If

                                        Dim value As String = Nothing
                                        ' Trimming happens before inline comments are stripped, so
                                        ' the strip can leave trailing spaces. With TrimValues and
                                        ' StripInlineComments, "k = 5 ; n" gives the value "5 ; n"
                                        ' and then "5 ".
                                        If (Me.Options And IniParseOptions.TrimValues) <> 0 Then
                                            value = line.Substring(separatorIndex + 1).Trim
                                        Else
                                            value = line.Substring(separatorIndex + 1)
                                        End If

                                        If (Me.Options And IniParseOptions.StripInlineComments) <> 0 Then
                                            Dim commentIndex As Integer = value.IndexOf(Me.CommentChar)
                                            ' An index of 0 is not stripped, so a value that
                                            ' begins with the comment character is kept whole.
                                            If commentIndex > 0 Then
                                                value = value.Remove(commentIndex)
                                            End If
                                        End If

                                        ' Each key part gets its own setting carrying the same
                                        ' value string. If the key splits into a and b, both
                                        ' settings hold that value.
                                        If (Me.Options And IniParseOptions.SplitMultiValueKeys) <> 0 Then
                                            For Each keyPart As String In UtilityHelper.SplitByChar(key, Me.MultiValueSeparator)
                                                Try
                                                    section.Settings.Add(New Setting With {.Name = keyPart, .Value = value})
                                                Catch ex As IOException
                                                End Try
                                            Next keyPart
                                        Else
                                            ' In both branches, SettingCollection.Add throws
                                            ' IOException for a name already in this section.
                                            ' Catching it means the first occurrence of a key is
                                            ' kept and later ones are dropped.
                                            Try
                                                section.Settings.Add(New Setting With {.Name = key, .Value = value})
                                            Catch ex As IOException
                                            End Try
                                        End If
                                    ElseIf ((Not Me.Options) And IniParseOptions.SkipUnkeyedLines) <> 0 Then
                                        ' Unless SkipUnkeyedLines is set, the whole line is kept
                                        ' as a name with a Nothing value, which FormatSetting
                                        ' writes back unchanged.
                                        Try
                                            section.Settings.AddNewSetting(line)
                                        Catch ex As IOException
                                        End Try
                                    End If
                                End If
                            End If
                        Loop
                    End If
                End If
            Next i

            ' Every section, including each nested path part, is a child node. The root itself
            ' never receives settings.
            Return root
        End Function

        Public Function LoadSection(ByVal fileName As String, ByVal name As String) As ConfigNode
            If Me.Encoding Is Nothing Then
                Return Me.ParseSection(File.ReadAllLines(fileName), name)
            End If

            Return Me.ParseSection(File.ReadAllLines(fileName, Me.Encoding), name)
        End Function

        ''' <summary>
        ''' Returns only the first section whose header text equals name, case-insensitively under
        ''' the current culture, as a new node with no parent. Later headers with the same name are
        ''' not read, and Nothing is returned if none matches. The header is compared as written, so
        ''' "[a.b]" matches the name "a.b" regardless of EscapeSectionPath. Lines are handled as in
        ''' ParseLines, except that TrimKeys and TrimValues are not consulted.
        ''' </summary>
        Public Function ParseSection(ByVal lines As String(), ByVal name As String) As ConfigNode
            Dim lastIndex As Integer = lines.Length - 1

            For i As Integer = 0 To lastIndex
                Dim line As String = lines(i).Trim
                If line.Length <> 0 Then
                    If line(0) <> Me.SectionOpen Then
                        Continue For
                    End If

                    Dim closeIndex As Integer = line.IndexOf(Me.SectionClose)
                    If closeIndex >= 0 Then
                        Dim sectionName As String = line.Substring(1, closeIndex - 1)
                        If String.Compare(sectionName, name, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                            Dim section As New ConfigNode
                            section.Name = sectionName

                            Do While i < lastIndex
                                i += 1
                                line = lines(i).Trim
                                If line.Length = 0 Then
                                    If ((Not Me.Options) And IniParseOptions.SkipEmptyLines) <> 0 Then
                                        section.Settings.AddNewSetting(line)
                                    End If
                                Else
                                    If line(0) = Me.SectionOpen AndAlso line.Contains(CStr(Me.SectionClose)) Then
                                        i -= 1
                                        Exit Do
                                    End If

                                    If line(0) = Me.CommentChar Then
                                        If ((Not Me.Options) And IniParseOptions.IgnoreComments) <> 0 Then
                                            Try
                                                section.Settings.AddNewSetting(line.Substring(1)).IsComment = True
                                            Catch ex As IOException
                                            End Try
                                        End If
                                    Else
                                        Dim separatorIndex As Integer = line.IndexOf(Me.Separator)
                                        If separatorIndex > 0 Then
                                            Dim key As String = line.Substring(0, separatorIndex)
                                            Dim value As String = line.Substring(separatorIndex + 1)

                                            If (Me.Options And IniParseOptions.StripInlineComments) <> 0 Then
                                                Dim commentIndex As Integer = value.IndexOf(Me.CommentChar)
                                                If commentIndex > 0 Then
                                                    value = value.Remove(commentIndex)
                                                End If
                                            End If

                                            If (Me.Options And IniParseOptions.SplitMultiValueKeys) <> 0 Then
                                                For Each keyPart As String In UtilityHelper.SplitByChar(key, Me.MultiValueSeparator)
                                                    Try
                                                        section.Settings.Add(New Setting With {.Name = keyPart, .Value = value})
                                                    Catch ex As IOException
                                                    End Try
                                                Next keyPart
                                            Else
                                                Try
                                                    section.Settings.Add(New Setting With {.Name = key, .Value = value})
                                                Catch ex As IOException
                                                End Try
                                            End If
                                        ElseIf ((Not Me.Options) And IniParseOptions.SkipUnkeyedLines) <> 0 Then
                                            Try
                                                section.Settings.AddNewSetting(line)
                                            Catch ex As IOException
                                            End Try
                                        End If
                                    End If
                                End If
                            Loop

                            Return section
                        End If
                    End If
                End If
            Next i

            Return Nothing
        End Function

        ''' <summary>
        ''' With includeRoot and a named node, that node is written as the first section and every
        ''' descendant's header is prefixed with its name. Otherwise each child starts a top-level
        ''' path, and the node's own settings are not written. A node with child a, which holds b,
        ''' gives [a] and then [a.b].
        ''' </summary>
        Public Function ToIniString(ByVal node As ConfigNode, ByVal includeRoot As Boolean) As String
            Dim builder As New StringBuilder
            Dim rootName As String = node.Name
            If includeRoot AndAlso Not String.IsNullOrEmpty(rootName) Then
                Me.AppendNode(builder, node, Nothing)
            Else
                For Each child As ConfigNode In node.Nodes
                    Me.AppendNode(builder, child, Nothing)
                Next child
            End If

            Return builder.ToString
        End Function

        ''' <summary>
        ''' Passes includeRoot as False, so only the node's children become sections, written to
        ''' directory\Name.ini.
        ''' </summary>
        Public Sub SaveNodeToDirectory(ByVal node As ConfigNode, ByVal directory As String)
            Me.SaveFile(node, directory & "\" & node.Name & ".ini", False)
        End Sub

        Public Sub SaveFile(ByVal node As ConfigNode, ByVal fileName As String, ByVal includeRoot As Boolean)
            If Me.Encoding Is Nothing Then
                File.WriteAllText(fileName, Me.ToIniString(node, includeRoot))
            Else
                File.WriteAllText(fileName, Me.ToIniString(node, includeRoot), Me.Encoding)
            End If
        End Sub

        ''' <summary>
        ''' Writes the header, then all of this node's settings, then recurses into the children
        ''' with the header path as their prefix. Each section's settings therefore sit directly
        ''' under its header, before any subsection. Every node gets a header, even one with no
        ''' settings.
        ''' </summary>
        Protected Sub AppendNode(ByVal builder As StringBuilder, ByVal node As ConfigNode, ByVal parentPath As String)
            Dim sectionPath As String
            If String.IsNullOrEmpty(parentPath) Then
                sectionPath = node.Name
            Else
                sectionPath = parentPath & CStr(Me.PathSeparator) & node.Name
            End If
            builder.AppendLine(CStr(Me.SectionOpen) & sectionPath & CStr(Me.SectionClose))

            For Each item As Setting In node.Settings
                builder.AppendLine(Me.FormatSetting(item))
            Next item
            For Each child As ConfigNode In node.Nodes
                Me.AppendNode(builder, child, sectionPath)
            Next child
        End Sub

        ''' <summary>
        ''' Reverses the parser's line kinds. A comment setting gets CommentChar before its Name,
        ''' and its Value is not written. A Nothing value gives the bare name, so an empty-named
        ''' entry becomes a blank line. Every other setting becomes Name, Separator, Value.ToString.
        ''' </summary>
        Public Function FormatSetting(ByVal item As Setting) As String
            If item.IsComment Then
                Return CStr(Me.CommentChar) & item.Name
            End If
            If item.Value Is Nothing Then
                Return item.Name
            End If

            Return item.Name & CStr(Me.Separator) & item.Value.ToString
        End Function

        ''' <summary>
        ''' Flags combine with Or. IgnoreComments, SkipEmptyLines and SkipUnkeyedLines drop lines
        ''' when set; the other flags change how kept lines are read.
        ''' </summary>
        <Flags>
        Public Enum IniParseOptions As Integer
            None = 0
            IgnoreComments = 1
            SkipEmptyLines = 2
            EscapeSectionPath = 4
            SplitMultiValueKeys = 8
            SkipUnkeyedLines = 16
            StripInlineComments = 32
            TrimKeys = 64
            TrimValues = 128
        End Enum
    End Class

    ''' <summary>
    ''' Converts between registry keys and ConfigNode trees: each key becomes a node, each value a
    ''' Setting, and each subkey a child node.
    ''' </summary>
    Public NotInheritable Class RegistryTree
        Public Sub New()
        End Sub

        Public Shared Function FromRegistryPath(ByVal keyPath As String) As ConfigNode
            Return FromRegistryPathRecursive(keyPath, True)
        End Function
        ''' <summary>
        ''' Returns Nothing when RegistryHelper.OpenKey returns Nothing for keyPath.
        ''' </summary>
        Public Shared Function FromRegistryPathRecursive(ByVal keyPath As String, ByVal recursive As Boolean) As ConfigNode
            Dim key As RegistryKey = RegistryHelper.OpenKey(keyPath, False)
            If key IsNot Nothing Then
                Return FromRegistryKeyRecursive(key, recursive)
            End If

            Return Nothing
        End Function
        Public Shared Function FromRegistryKey(ByVal key As RegistryKey) As ConfigNode
            Return FromRegistryKeyRecursive(key, True)
        End Function
        Public Shared Function FromRegistryKeyRecursive(ByVal key As RegistryKey, ByVal recursive As Boolean) As ConfigNode
            Return ReadKey(key, RegistryHelper.GetKeyLeafName(key.Name), recursive)
        End Function

        ''' <summary>
        ''' Any exception while reading a key makes this return Nothing. The caller's check then
        ''' leaves that subkey out, so an unreadable key drops only its own branch, not the whole
        ''' tree. A subkey for which OpenSubKey returns Nothing ends the same way. Values are stored
        ''' as the objects GetValue returns, without conversion.
        ''' </summary>
        Private Shared Function ReadKey(ByVal key As RegistryKey, ByVal nodeName As String, ByVal recursive As Boolean) As ConfigNode
            Try
                Dim node As New ConfigNode With {.Name = nodeName}
                For Each valueName As String In key.GetValueNames
                    node.Settings.Add(New Setting With {.Name = valueName, .Value = key.GetValue(valueName)})
                Next valueName

                If recursive Then
                    For Each subKeyName As String In key.GetSubKeyNames
                        Dim child As ConfigNode = ReadKey(key.OpenSubKey(subKeyName), subKeyName, recursive)
                        If child IsNot Nothing Then
                            node.Nodes.Add(child)
                        End If
                    Next subKeyName
                End If

                Return node
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The node becomes a subkey named node.Name under the key at keyPath; it does not replace
        ''' the key at keyPath itself.
        ''' </summary>
        Public Shared Sub SaveToRegistry(ByVal node As ConfigNode, ByVal keyPath As String)
            WriteToRegistryKey(node, RegistryHelper.OpenOrCreateKey(keyPath, True, True))
        End Sub

        ''' <summary>
        ''' Requires a non-empty Name on this node and, through the recursion, on every descendant.
        ''' Any existing subkey with that name is first deleted along with its whole tree, so old
        ''' values and subkeys that the node lacks do not survive.
        ''' </summary>
        Public Shared Sub WriteToRegistryKey(ByVal node As ConfigNode, ByVal parentKey As RegistryKey)
            If String.IsNullOrEmpty(node.Name) Then
                Throw New ArgumentException("Tree.Name is null or empty")
            End If

            If parentKey.OpenSubKey(node.Name) IsNot Nothing Then
                parentKey.DeleteSubKeyTree(node.Name)
            End If

            Dim key As RegistryKey = parentKey.CreateSubKey(node.Name)
            For Each item As Setting In node.Settings
                ' Comment settings have no registry form and are skipped. A Nothing value is
                ' stored as the number 0. A Long is given QWord explicitly so it is stored as a
                ' 64-bit number; other types are left to SetValue's own choice of kind.
                If Not item.IsComment Then
                    If item.Value Is Nothing Then
                        key.SetValue(item.Name, 0)
                    ElseIf TypeOf item.Value Is Long Then
                        key.SetValue(item.Name, item.Value, RegistryValueKind.QWord)
                    Else
                        key.SetValue(item.Name, item.Value)
                    End If
                End If
            Next item

            For Each child As ConfigNode In node.Nodes
                WriteToRegistryKey(child, key)
            Next child
        End Sub
    End Class

    Partial Public NotInheritable Class ChildNodeCollection
        Inherits MineLor.SimpleCollection.List(Of ConfigNode)

        ''' <summary>
        ''' Owner is the node whose Nodes property this collection is; it becomes the Parent of
        ''' every node added here.
        ''' </summary>
        Friend Sub New(ByVal ownerNode As ConfigNode)
            Me.Owner = ownerNode
        End Sub

        Public ReadOnly Property Owner As ConfigNode

        ''' <summary>
        ''' A repeated name, compared case-insensitively under the current culture, throws
        ''' IOException before anything is added. The node's parent is set only after the base Add
        ''' returns.
        ''' </summary>
        Public Overrides Sub Add(ByVal node As ConfigNode)
            Dim nodeName As String = node.Name
            For Each item As ConfigNode In Me
                If String.Compare(item.Name, nodeName, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Throw New IOException("A node with same name has existed : " & nodeName)
                End If
            Next item

            MyBase.Add(node)
            node.m_Parent = Me.Owner
        End Sub
        ''' <summary>
        ''' Throws IOException through Add if the name already exists; GetOrAddChild does not throw
        ''' in that case.
        ''' </summary>
        Public Function AddNewChild(ByVal nodeName As String) As ConfigNode
            Dim node As New ConfigNode
            node.Name = nodeName

            Me.Add(node)
            Return node
        End Function

        ''' <summary>
        ''' Each element names one level below the previous one: {"a","b"} finds b under a, where a
        ''' is a child of this collection's owner. An empty path or any missing step gives Nothing.
        ''' </summary>
        Public Function FindChildByPath(ByVal ParamArray nodePath As String()) As ConfigNode
            If nodePath.Length = 0 Then Return Nothing

            Dim result As ConfigNode = Me.Find(nodePath(0))

            For i As Integer = 1 To nodePath.Length - 1
                If result Is Nothing Then Return Nothing
                result = result.Nodes.Find(nodePath(i))
            Next i

            Return result
        End Function
        ''' <summary>
        ''' Find has already shown the name is absent, so the base Add is called directly, skipping
        ''' the duplicate scan, and Parent is set here as Add would set it.
        ''' </summary>
        Public Function GetOrAddChild(ByVal nodeName As String) As ConfigNode
            Dim result As ConfigNode = Me.Find(nodeName)
            If result Is Nothing Then
                result = New ConfigNode
                result.Name = nodeName
                MyBase.Add(result)
                result.m_Parent = Me.Owner
            End If

            Return result
        End Function
        ''' <summary>
        ''' Needs at least one element, because an empty array throws IndexOutOfRangeException at
        ''' nodePath(0). {"a","b"} returns b under a and creates whichever of the two is missing.
        ''' The INI parser relies on this to build nested sections.
        ''' </summary>
        Public Function GetOrAddChildPath(ByVal nodePath As String()) As ConfigNode
            Dim result As ConfigNode = Me.GetOrAddChild(nodePath(0))

            For i As Integer = 1 To nodePath.Length - 1
                result = result.Nodes.GetOrAddChild(nodePath(i))
            Next i

            Return result
        End Function

        Public Function RemoveChild(ByVal nodeName As String) As Boolean
            Dim index As Integer = Me.IndexOfChild(nodeName)
            If index >= 0 Then
                MyBase.RemoveAt(index)
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' The child named nodeName, compared as Add compares names, or Nothing.
        ''' </summary>
        Public Function Find(ByVal nodeName As String) As ConfigNode
            Dim index As Integer = Me.IndexOfChild(nodeName)
            If index >= 0 Then Return Me.Item(index)

            Return Nothing
        End Function
        ''' <summary>
        ''' The index of the child named nodeName, compared as Add compares names, or -1.
        ''' </summary>
        Public Function IndexOfChild(ByVal nodeName As String) As Integer
            For i As Integer = 0 To Me.Count - 1
                If String.Compare(Me.Item(i).Name, nodeName, StringComparison.CurrentCultureIgnoreCase) = 0 Then Return i
            Next i

            Return -1
        End Function

    End Class

    Public NotInheritable Class SettingCollection
        Inherits MineLor.SimpleCollection.List(Of Setting)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Names stay unique through this Add, compared case-insensitively under the current
        ''' culture. A repeated name throws IOException before the base Add, so nothing is added.
        ''' </summary>
        Public Overrides Sub Add(ByVal node As Setting)
            For Each item As Setting In Me
                If String.Compare(item.Name, node.Name, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Throw New IOException("A setting with same name has existed : " & node.Name)
                End If
            Next item

            MyBase.Add(node)
        End Sub
        ''' <summary>
        ''' Calls the base Add, so the duplicate check is skipped. The parser uses this to keep many
        ''' empty-named blank-line entries and repeated comment texts. The new setting's Value is
        ''' Nothing.
        ''' </summary>
        Public Function AddNewSetting(ByVal nodeName As String) As Setting
            Dim result As New Setting
            result.Name = nodeName
            MyBase.Add(result)

            Return result
        End Function

        ''' <summary>
        ''' Returns the first match only, which matters when AddNewSetting has allowed several
        ''' entries with the same name.
        ''' </summary>
        Public Function FindSetting(ByVal settingName As String) As Setting
            For Each node As Setting In Me
                If String.Compare(node.Name, settingName, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Return node
                End If
            Next node

            Return Nothing
        End Function
        ''' <summary>
        ''' A setting created here has a Nothing Value until the caller assigns one, as
        ''' ConfigNode.SetValue does.
        ''' </summary>
        Public Function GetOrAddSetting(ByVal name As String) As Setting
            Dim result As Setting = Me.FindSetting(name)
            If result Is Nothing Then
                result = New Setting
                result.Name = name
                MyBase.Add(result)
            End If

            Return result
        End Function
        ''' <summary>
        ''' Removes only the first matching entry; other entries with the same name, added through
        ''' AddNewSetting, remain.
        ''' </summary>
        Public Function RemoveSetting(ByVal name As String) As Boolean
            For i As Integer = 0 To Me.Count - 1
                If String.Compare(Me.Item(i).Name, name, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                    Me.RemoveAt(i)
                    Return True
                End If
            Next i

            Return False
        End Function
    End Class
End Class
