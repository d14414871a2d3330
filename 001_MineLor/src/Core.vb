' Manages the interface language and wraps Win32 modules for reading native resources.
' TranslationManager reads the chosen language name from AppRegistry and loads that INI file from
' the Language folder. It then walks a shared dictionary of registered controls, string arrays and
' ITranslatable objects, replacing each text found under the matching section key. SetLanguage
' must persist the name before LoadCurrentLanguage reads it back, and ApplyLanguage raises
' LanguageChanging and LanguageChanged around the walk. NativeResourceModule opens or reuses a
' module handle, then loads icons, cursors, bitmaps, strings and raw resource data from it.
#Region " Imports "

Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports ComponentFactory.Krypton.Toolkit
Imports MineLor

#End Region

#Region " Translation Manager "

''' <summary>
''' Holds only shared state. The shared constructor at the end builds the INI parser and the
''' registry, then loads the stored language, before any member is first used.
''' </summary>
Public NotInheritable Class TranslationManager

    ''' <summary>
    ''' Translation files live in a Language folder beside the executable, one INI file per
    ''' language.
    ''' </summary>
    Public Shared ReadOnly LanguageFolder As String = Path.Combine(AppEnvironment.ExecutableDirectory, "Language")

    ''' <summary>
    ''' Returns each .ini file name without its extension, or an empty array when the folder is
    ''' missing. The built-in language is not included.
    ''' </summary>
    Public Shared Function GetLanguageNames() As String()
        Dim list As New List(Of String)
        If Directory.Exists(LanguageFolder) Then
            For Each fileName As String In Directory.GetFiles(LanguageFolder, "*" & IniExtension)
                list.Add(Path.GetFileNameWithoutExtension(fileName))
            Next fileName
        End If
        Return list.ToArray
    End Function

    ''' <summary>
    ''' The built-in language always comes first, then one entry per .ini file. Each LanguageInfo
    ''' parses its file's info section, so every call re-reads all translation files.
    ''' </summary>
    Public Shared Function GetLanguages() As LanguageInfo()
        Dim list As New List(Of LanguageInfo)
        list.Add(New LanguageInfo("Việt Nam"))
        If Directory.Exists(LanguageFolder) Then
            For Each fileName As String In Directory.GetFiles(LanguageFolder, "*" & IniExtension)
                list.Add(New LanguageInfo(Path.GetFileNameWithoutExtension(fileName)))
            Next fileName
        End If
        Return list.ToArray
    End Function

    ''' <summary>
    ''' Display metadata for one language. The built-in language gets fixed values, and every other
    ''' language gets values read from its own file.
    ''' </summary>
    Public NotInheritable Class LanguageInfo

        Private Const InfoSection As String = "!TranslationInformation"

        Private _name As String
        Private _author As String
        Private _comment As String
        Private _web As String
        Private _email As String
        Private _select As String

        ''' <summary>
        ''' When a file has no info section, the author, comment, web, email and select fields stay
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByVal name As String)
            _name = name
            If Me.IsVietnamese Then
                _author = "My mother language"
                _comment = "Thông cảm nếu bạn thấy tui nói khó nghe"
                _web = "http://www.site.example/"
                _email = "author@mail.example"
                _select = "Chọn tiếng Việt Nam"
            Else
                Dim info As ConfigNode = TranslationManager._iniFile.LoadSection(Me.Path, InfoSection)
                If info IsNot Nothing Then
                    _author = CStr(info.GetRawValue("Author"))
                    _comment = CStr(info.GetRawValue("Comment"))
                    _web = CStr(info.GetRawValue("WebPage"))
                    _email = CStr(info.GetRawValue("Email"))
                    _select = CStr(info.GetRawValue("Select"))
                End If
            End If
        End Sub

        Public ReadOnly Property GetName() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property GetAuthor() As String
            Get
                Return _author
            End Get
        End Property

        Public ReadOnly Property GetComment() As String
            Get
                Return Me._comment
            End Get
        End Property

        Public ReadOnly Property GetWebPage() As String
            Get
                Return Me._web
            End Get
        End Property

        Public ReadOnly Property GetEmail() As String
            Get
                Return Me._email
            End Get
        End Property

        Public ReadOnly Property [Select]() As String
            Get
                Return Me._select
            End Get
        End Property

        ''' <summary>
        ''' Built by concatenation with a backslash. For the name "English" it gives
        ''' LanguageFolder\English.ini.
        ''' </summary>
        Public ReadOnly Property Path() As String
            Get
                Return String.Concat(TranslationManager.LanguageFolder, "\", _name, IniExtension)
            End Get
        End Property

        ''' <summary>
        ''' Uses a case-insensitive comparison under the current culture, unlike UseDefaultLanguage,
        ''' which is case-sensitive.
        ''' </summary>
        Public ReadOnly Property IsVietnamese() As Boolean
            Get
                Return String.Compare(Me.GetName, "Việt Nam", StringComparison.CurrentCultureIgnoreCase) = 0
            End Get
        End Property

        Public ReadOnly Property IsCurrentLanguage() As Boolean
            Get
                Return String.Compare(Me.GetName, TranslationManager.CurrentLanguage, StringComparison.CurrentCultureIgnoreCase) = 0
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The extension is shared by file discovery, LanguageInfo.Path and CurrentLanguageFile.
    ''' </summary>
    Public Const IniExtension As String = ".ini"
    Private Const CommonWordSection As String = "#CommonWord"
    ''' <summary>
    ''' Translators write {ET} inside a value to mean a line break; GetEntryText turns it into
    ''' AppEnvironment.NewLine.
    ''' </summary>
    Public Const LineBreakMarker As String = "{ET}"
    ''' <summary>
    ''' Holds the active language name. LoadCurrentLanguage can overwrite it with the built-in name
    ''' when the stored language's file is missing.
    ''' </summary>
    Private Shared _CurrentLanguage As String
    Public Delegate Sub LanguageChangedHandler()
    Public Delegate Sub LanguageChangingHandler()
    ''' <summary>
    ''' ApplyLanguage raises this before any registered item is translated, and LanguageChanged
    ''' after. Both fire even when the built-in language is active.
    ''' </summary>
    Public Shared Event LanguageChanging As LanguageChangingHandler
    Public Shared Event LanguageChanged As LanguageChangedHandler
    Private Shared ReadOnly _iniFile As ConfigNode.IniFile
    ''' <summary>
    ''' Keys are the registered objects. The value is the section key for controls and string
    ''' arrays, and Nothing for ITranslatable objects, which supply their own TranslationKey.
    ''' </summary>
    Public Shared ReadOnly _registeredTexts As Dictionary(Of Object, String)
    Private Shared _translation As ConfigNode ' File setting chứa nội dung phiên dịch
    Private Shared _commonWords As ConfigNode ' Các chữ dùng chung lặp đi lặp lại

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The built-in name is compared case-sensitively here. It returns early with no translation
    ''' and an empty common-word node, so later lookups never meet Nothing.
    ''' </summary>
    Public Shared Sub LoadCurrentLanguage()
        _CurrentLanguage = AppRegistry.Language
        If String.Compare(_CurrentLanguage, "Việt Nam") = 0 Then
            _translation = Nothing
            _commonWords = New ConfigNode
            Exit Sub
        End If
        If Not TranslationManager.UseDefaultLanguage Then
            ' If the file for the stored language is missing, the code falls back to the built-in
            ' language, drops the translation and keeps no common words, so calls that check
            ' UseDefaultLanguage do nothing.
            If File.Exists(CurrentLanguageFile) Then
                ' The #CommonWord section, when present, feeds the CommonText lookups. Otherwise
                ' an empty node keeps those lookups from failing.
                _translation = _iniFile.LoadFile(CurrentLanguageFile)
                _commonWords = If(_translation.GetChild(CommonWordSection), New ConfigNode)
            Else
                _CurrentLanguage = "Việt Nam"
                _translation = Nothing
                _commonWords = New ConfigNode
            End If
        End If
    End Sub

    ''' <summary>
    ''' Registering again only resets the stored key. The Disposed handler is attached on the first
    ''' registration only, so it never runs twice for one object.
    ''' </summary>
    Public Shared Sub RegisterComponent(ByVal translatable As ITranslatable)
        If _registeredTexts.ContainsKey(translatable) Then
            _registeredTexts(translatable) = Nothing
        Else
            _registeredTexts.Add(translatable, Nothing)
            If TypeOf translatable Is Component Then
                AddHandler CType(translatable, Component).Disposed, AddressOf Registered_Disposed
            End If
        End If
    End Sub

    ''' <summary>
    ''' Arrays are keyed by reference, so two arrays with equal contents are separate entries.
    ''' Nothing removes an array automatically; it stays until UnregisterStringArray is called.
    ''' </summary>
    Public Shared Sub RegisterStringArray(ByVal strArr() As String, ByVal key As String)
        If _registeredTexts.ContainsKey(strArr) Then
            _registeredTexts(strArr) = key
        Else
            _registeredTexts.Add(strArr, key)
        End If
    End Sub

    ' Mỗi khi tạo Control mới đặt thêm code này
    ' TranslationManager.RegisterControl(<Control, sẽ thay đổi ngôn ngữ>, <Key trong file bản dịch tương ứng>)
    Public Shared Sub RegisterControl(ByVal ctrl As Control, ByVal key As String)
        ' Re-registering a control replaces its key without adding a second Disposed handler.
        If _registeredTexts.ContainsKey(ctrl) Then
            _registeredTexts(ctrl) = key
        Else
            _registeredTexts.Add(ctrl, key)
            AddHandler ctrl.Disposed, AddressOf Registered_Disposed
        End If
    End Sub

    ' Chính Control đó sẽ Handle sự kiện Disposed
    Private Shared Sub Registered_Disposed(ByVal sender As Object, ByVal e As EventArgs)
        Remove_Internal(sender)
    End Sub

    ''' <summary>
    ''' Removing an object that was never registered does nothing.
    ''' </summary>
    Public Shared Sub UnregisterComponent(ByVal translatable As ITranslatable)
        If _registeredTexts.ContainsKey(translatable) Then
            _registeredTexts.Remove(translatable)
        End If
    End Sub

    Public Shared Sub UnregisterStringArray(ByVal strArr() As String)
        If _registeredTexts.ContainsKey(strArr) Then
            _registeredTexts.Remove(strArr)
        End If
    End Sub

    Public Shared Sub UnregisterControl(ByVal ctrl As Control)
        If _registeredTexts.ContainsKey(ctrl) Then
            _registeredTexts.Remove(ctrl)
        End If
    End Sub

    Private Shared Sub Remove_Internal(ByVal obj As Object)
        If _registeredTexts.ContainsKey(obj) Then
            _registeredTexts.Remove(obj)
        End If
    End Sub

#Region " Translate "

    ''' <summary>
    ''' Case-sensitive, culture-sensitive comparison with the built-in language name.
    ''' </summary>
    Public Shared ReadOnly Property UseDefaultLanguage() As Boolean
        Get
            Return String.Compare(_CurrentLanguage, "Việt Nam") = 0
        End Get
    End Property

    ''' <summary>
    ''' For the language "English" this gives Language\English.ini.
    ''' </summary>
    Public Shared ReadOnly Property CurrentLanguageFile() As String
        Get
            Return Path.Combine(TranslationManager.LanguageFolder, _CurrentLanguage & IniExtension)
        End Get
    End Property

    Public Shared ReadOnly Property CurrentLanguage() As String
        Get
            Return _CurrentLanguage
        End Get
    End Property

    ''' <summary>
    ''' Returns early only when both the current and the requested language are the built-in one.
    ''' Any other call saves the name, reloads the language and reapplies it, even when it is
    ''' unchanged.
    ''' </summary>
    Public Shared Sub SetLanguage(ByVal language As String)
        If (String.Compare(_CurrentLanguage, "Việt Nam", StringComparison.CurrentCultureIgnoreCase) = 0) AndAlso _
                (String.Compare(language, "Việt Nam", StringComparison.CurrentCultureIgnoreCase) = 0) Then
            Exit Sub
        End If
        ' Must run before LoadCurrentLanguage, which reads the language back from AppRegistry.
        AppRegistry.SetLanguage(language)
        LoadCurrentLanguage()
        ' After switching to the built-in language, ApplyLanguage translates nothing, so
        ' registered items keep their current text and only the two events run.
        ApplyLanguage()
    End Sub

    Public Shared Sub ApplyLanguage()
        Dim registered As Object
        RaiseEvent LanguageChanging()

        If Not TranslationManager.UseDefaultLanguage Then
            ' Enumerates the dictionary's keys directly. Code run during translation must not
            ' register or unregister anything, or the enumeration throws an
            ' InvalidOperationException.
            For Each registered In _registeredTexts.Keys
                TranslateRegistered(registered)
            Next registered
        End If

        RaiseEvent LanguageChanged()
    End Sub

    ' Kích hoạt đa ngôn ngữ tức thì cho một Control được thêm sau khi thay đổi ngôn ngữ
    Public Shared Sub TranslateNow(ByVal obj As Object)
        If TranslationManager.UseDefaultLanguage Then Exit Sub

        If _registeredTexts.ContainsKey(obj) Then
            TranslateRegistered(obj)
        ElseIf TypeOf obj Is Control Then
            For Each c As Control In DirectCast(obj, Control).Controls
                If TypeOf c Is ITranslatable Then
                    TranslateComponent(DirectCast(c, ITranslatable))
                End If
            Next c
        End If
    End Sub

    Public Shared Function GetEntryText(ByVal value As ConfigNode.Setting) As String
        ' For example, the value "Open{ET}Close" becomes two lines.
        Return value.Value.ToString().Replace(TranslationManager.LineBreakMarker, AppEnvironment.NewLine)
    End Function

#Region " Change "

    Private Shared Sub TranslateRegistered(ByVal obj As Object)
        ' ITranslatable is tested first, so a control that also implements it is translated by its
        ' own TranslationKey, not by the key it was registered with.
        If TypeOf obj Is ITranslatable Then
            TranslateComponent(CType(obj, ITranslatable))
        ElseIf TypeOf obj Is Control Then
            ' If the registered key has no section in the file, the object is skipped and keeps
            ' its text.
            Dim section As ConfigNode = _translation.GetChild(_registeredTexts(obj))
            If section IsNot Nothing Then TranslateControl(CType(obj, Control), section)
        ElseIf TypeOf obj Is String() Then
            Dim section As ConfigNode = _translation.GetChild(_registeredTexts(obj))
            If section IsNot Nothing Then TranslateStringArray(DirectCast(obj, String()), section)
        End If
    End Sub

    Public Shared Sub TranslateComponent(ByVal translatable As ITranslatable)
        ' _translation is Nothing under the built-in language and after a missing-file fallback,
        ' so this returns without raising OnTranslating or OnTranslated.
        If _translation Is Nothing Then Exit Sub

        Dim section As ConfigNode = Nothing
        If Not String.IsNullOrEmpty(translatable.TranslationKey) Then
            section = _translation.GetChild(translatable.TranslationKey)
        End If
        ' OnTranslating runs before any child is changed and OnTranslated after all of them, and
        ' only when the object's section exists.
        If section IsNot Nothing Then translatable.OnTranslating(section)

        If TypeOf translatable Is Control Then
            ' With no section of its own, only nested ITranslatable children are translated, each
            ' under its own key. With a section, every child is looked up in that section by name.
            If section Is Nothing Then
                For Each child As Control In DirectCast(translatable, Control).Controls
                    If TypeOf child Is ITranslatable Then
                        TranslateComponent(DirectCast(child, ITranslatable))
                    End If
                Next child
            Else
                For Each child As Control In DirectCast(translatable, Control).Controls
                    TranslateControl(child, section)
                Next child
            End If
        End If

        If section IsNot Nothing Then translatable.OnTranslated(section)
    End Sub

    ''' <summary>
    ''' Translates one control or string array with an explicit key, without registering it.
    ''' </summary>
    Public Shared Sub TranslateObject(ByVal obj As Object, ByVal key As String)
        If TranslationManager.UseDefaultLanguage Then Exit Sub

        If TypeOf obj Is Control Then
            Dim section As ConfigNode = _translation.GetChild(key)
            If section IsNot Nothing Then TranslateControl(CType(obj, Control), section)
        ElseIf TypeOf obj Is String() Then
            Dim section As ConfigNode = _translation.GetChild(key)
            If section IsNot Nothing Then TranslateStringArray(DirectCast(obj, String()), section)
        End If
    End Sub

    ' Tìm (Chỉ áp dụng được trong File Manage Or IniSection)
    Public Shared Sub TryTranslate(ByVal section As ConfigNode, ByRef output As String, ByVal key As String)
        Dim value As ConfigNode.Setting = section.Settings.FindSetting(key)
        If value IsNot Nothing Then output = GetEntryText(value)
    End Sub

    Public Shared Sub TranslateControl(ByVal ctrl As Control, ByVal section As ConfigNode)
        ' The order of the type checks decides the result. Collection-style controls are matched
        ' before ITranslatable, and only the final generic branch recurses into child controls.
        If TypeOf ctrl Is ComboBox Then
            TranslateComboBox(DirectCast(ctrl, ComboBox), section)
        ElseIf TypeOf ctrl Is KryptonComboBox Then
            TranslateKryptonComboBox(DirectCast(ctrl, KryptonComboBox), section)
        ElseIf TypeOf ctrl Is TreeView Then
            TranslateTreeView(DirectCast(ctrl, TreeView), section)
        ElseIf TypeOf ctrl Is ListView Then
            TranslateListView(DirectCast(ctrl, ListView), section)
        ElseIf TypeOf ctrl Is DataGridView Then
            TranslateDataGridView(DirectCast(ctrl, DataGridView), section)
        ElseIf TypeOf ctrl Is ToolStrip Then
            TranslateToolStrip(DirectCast(ctrl, ToolStrip), section)
        ElseIf TypeOf ctrl Is ITranslatable Then
            TranslateComponent(DirectCast(ctrl, ITranslatable))
        Else
            ' The generic case looks up a setting named after the control's Name, then applies the
            ' same section to every child.
            Dim value As ConfigNode.Setting = section.Settings.FindSetting(ctrl.Name)
            If value IsNot Nothing Then ctrl.Text = GetEntryText(value)
            For Each child As Control In ctrl.Controls
                TranslateControl(child, section)
            Next child
        End If
    End Sub

    ''' <summary>
    ''' Mirrors TranslateControl for several controls at once. KryptonComboBox is not tested here,
    ''' so such a box reaches the later branches.
    ''' </summary>
    Public Shared Sub TranslateControls(ByVal section As ConfigNode, ByVal ParamArray controls() As Control)
        For Each ctrl As Control In controls
            If TypeOf ctrl Is ComboBox Then
                TranslateComboBox(DirectCast(ctrl, ComboBox), section)
            ElseIf TypeOf ctrl Is TreeView Then
                TranslateTreeView(DirectCast(ctrl, TreeView), section)
            ElseIf TypeOf ctrl Is ListView Then
                TranslateListView(DirectCast(ctrl, ListView), section)
            ElseIf TypeOf ctrl Is DataGridView Then
                TranslateDataGridView(DirectCast(ctrl, DataGridView), section)
            ElseIf TypeOf ctrl Is ToolStrip Then
                TranslateToolStrip(DirectCast(ctrl, ToolStrip), section)
            ElseIf TypeOf ctrl Is ITranslatable Then
                TranslateComponent(DirectCast(ctrl, ITranslatable))
            Else
                Dim value As ConfigNode.Setting = section.Settings.FindSetting(ctrl.Name)
                If value IsNot Nothing Then ctrl.Text = GetEntryText(value)
                For Each child As Control In ctrl.Controls
                    TranslateControl(child, section)
                Next child
            End If
        Next ctrl
    End Sub

    ''' <summary>
    ''' The setting holds one item per line. Items are replaced by position up to the shorter count.
    ''' With 3 items and 2 lines, count is 1, so items 0 and 1 change and item 2 keeps its text.
    ''' </summary>
    Public Shared Sub TranslateComboBox(ByVal box As ComboBox, ByVal section As ConfigNode)
        Dim oldIndex As Integer = box.SelectedIndex
        Dim value As ConfigNode.Setting = section.Settings.FindSetting(box.Name)
        If value IsNot Nothing Then
            Dim items() As String = UtilityHelper.SplitByString(GetEntryText(value), AppEnvironment.NewLine)
            Dim count As Integer = Math.Min(box.Items.Count, items.Length) - 1
            For i As Integer = 0 To count
                box.Items(i) = items(i)
            Next i
        End If
        ' Replacing items can disturb the selection, so the earlier index is restored. A box with
        ' no selection (-1) is left alone.
        If oldIndex >= 0 Then box.SelectedIndex = oldIndex
    End Sub

    Public Shared Sub TranslateToolStripComboBox(ByVal box As ToolStripComboBox, ByVal section As ConfigNode)
        Dim oldIndex As Integer = box.SelectedIndex
        Dim value As ConfigNode.Setting = section.Settings.FindSetting(box.Name)
        If value IsNot Nothing Then
            Dim items() As String = UtilityHelper.SplitByString(GetEntryText(value), AppEnvironment.NewLine)
            Dim count As Integer = Math.Min(box.Items.Count, items.Length) - 1
            For i As Integer = 0 To count
                box.Items(i) = items(i)
            Next i
        End If
        If oldIndex >= 0 Then box.SelectedIndex = oldIndex
    End Sub

    ''' <summary>
    ''' Writes through the inner ComboBox's Items collection, while the selection is read and
    ''' restored on the Krypton wrapper.
    ''' </summary>
    Public Shared Sub TranslateKryptonComboBox(ByVal box As KryptonComboBox, ByVal section As ConfigNode)
        Dim oldIndex As Integer = box.SelectedIndex
        Dim value As ConfigNode.Setting = section.Settings.FindSetting(box.Name)
        If value IsNot Nothing Then
            Dim items() As String = UtilityHelper.SplitByString(GetEntryText(value), AppEnvironment.NewLine)
            Dim count As Integer = Math.Min(box.ComboBox.Items.Count, items.Length) - 1
            For i As Integer = 0 To count
                box.ComboBox.Items(i) = items(i)
            Next i
        End If
        If oldIndex >= 0 Then box.SelectedIndex = oldIndex
    End Sub

    Public Shared Sub TranslateTreeView(ByVal tree As TreeView, ByVal section As ConfigNode)
        Dim value As ConfigNode.Setting
        ' Every node in the tree is matched by its Name against the same section.
        For Each node As TreeNode In UtilityHelper.GetAllNodes(tree)
            value = section.Settings.FindSetting(node.Name)
            If value IsNot Nothing Then node.Text = GetEntryText(value)
        Next node
    End Sub

    Public Shared Sub TranslateListView(ByVal list As ListView, ByVal section As ConfigNode)

        ' Các Column
        Dim value As ConfigNode.Setting
        For Each Column As ColumnHeader In list.Columns
            ' Column keys take the form listName.CH<index>, so column 0 of a list named lvFiles
            ' reads lvFiles.CH0.
            value = section.Settings.FindSetting(list.Name & ".CH" & Column.Index)
            If value IsNot Nothing Then Column.Text = GetEntryText(value)
        Next Column

        ' Các Item
        If list.VirtualMode Then Exit Sub
        For Each item As ListViewItem In list.Items
            ' Item keys take the form listName.I<index>. Only each item's main text changes, not
            ' its subitems.
            value = section.Settings.FindSetting(list.Name & ".I" & item.Index)
            If value IsNot Nothing Then item.Text = GetEntryText(value)
        Next item
    End Sub

    ''' <summary>
    ''' Only the column header texts change, using the same listName.CH&lt;index&gt; key form as
    ''' TranslateListView.
    ''' </summary>
    Public Shared Sub TranslateDataGridView(ByVal grid As DataGridView, ByVal section As ConfigNode)
        Dim value As ConfigNode.Setting
        ' Các Column
        For Each column As DataGridViewColumn In grid.Columns
            value = section.Settings.FindSetting(grid.Name & ".CH" & column.Index)
            If value IsNot Nothing Then column.HeaderText = GetEntryText(value)
        Next column
    End Sub

    ' Giao diện
    Public Shared Sub TranslateToolStrip(ByVal strip As ToolStrip, ByVal section As ConfigNode)
        TranslateToolStripItems(strip.Items, section)
    End Sub

    ''' <summary>
    ''' Drop-down items are searched in the same section, so item names must be unique across the
    ''' whole menu tree.
    ''' </summary>
    Public Shared Sub TranslateToolStripItems(ByVal items As ToolStripItemCollection, ByVal section As ConfigNode)
        Dim value As ConfigNode.Setting
        For Each Item As ToolStripItem In items
            value = section.Settings.FindSetting(Item.Name)
            ' A ToolStripComboBox gets its Text set from its own key and then has the same
            ' multi-line value split into its items.
            If value IsNot Nothing Then Item.Text = GetEntryText(value)

            If TypeOf Item Is ToolStripDropDownItem Then
                TranslateToolStripItems(CType(Item, ToolStripDropDownItem).DropDownItems, section)
            ElseIf TypeOf Item Is ToolStripComboBox Then
                TranslateToolStripComboBox(DirectCast(Item, ToolStripComboBox), section)
            End If

        Next Item
    End Sub

    ''' <summary>
    ''' Keys are the array indexes as strings: "0", "1", and so on. The array is changed in place,
    ''' so every holder of this reference sees the new text.
    ''' </summary>
    Public Shared Sub TranslateStringArray(ByVal strArr() As String, ByVal section As ConfigNode)
        Dim value As ConfigNode.Setting
        For i As Integer = 0 To strArr.Length - 1
            value = section.Settings.FindSetting(i.ToString)
            If value IsNot Nothing Then strArr(i) = GetEntryText(value)
        Next i
    End Sub

#End Region

#Region " Lookup "

#Region " Common "

    ''' <summary>
    ''' The key is the CommonText member's name from ToString. If the word is missing, the control's
    ''' text is left as it is.
    ''' </summary>
    Public Shared Sub SetControlText(ByVal ctrl As Control, ByVal textId As CommonText)
        ' _commonWords is empty under the built-in language and when the file has no #CommonWord
        ' section, so these lookups then find no word. Common words are used as stored, without
        ' turning {ET} into a line break.
        Dim value As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If value IsNot Nothing Then
            ctrl.Text = CStr(value.Value)
        End If
    End Sub

    ' Tìm key, chuỗi thay thế và dùng chả' đó thay thế
    Public Shared Sub SetJoinedText(ByVal ctrl As Control, ByVal separator As String, ByVal ParamArray texts() As CommonText)
        Dim sb As New StringBuilder
        Dim value As ConfigNode.Setting
        For Each Item As CommonText In texts
            value = _commonWords.Settings.FindSetting(Item.ToString)
            If value Is Nothing Then
                sb.Append(Item.ToString)
            Else
                sb.Append(value.Value)
            End If
            sb.Append(separator)
        Next Item
        ctrl.Text = sb.ToString.TrimEnd(CChar(separator))
    End Sub

    ' Tìm (Chỉ áp dụng cho phiên dịch thông thường)
    Public Shared Sub SetItemText(ByVal item As ToolStripItem, ByVal textId As CommonText)
        Dim value As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If value IsNot Nothing Then
            item.Text = CStr(value.Value)
        End If
    End Sub

    ' Tìm (Chỉ áp dụng cho phiên dịch thông thường)
    Public Shared Sub SetListItemText(ByVal item As ListViewItem, ByVal textId As CommonText)
        Dim value As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If value IsNot Nothing Then
            item.Text = CStr(value.Value)
        End If
    End Sub

    ' Tìm (Chỉ áp dụng cho phiên dịch thông thường)
    Public Shared Sub SetColumnText(ByVal header As ColumnHeader, ByVal textId As CommonText)
        Dim value As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If value IsNot Nothing Then
            header.Text = CStr(value.Value)
        End If
    End Sub

    ''' <summary>
    ''' Leaves output untouched when the word is missing.
    ''' </summary>
    Public Shared Sub TryGetText(ByRef output As String, ByVal textId As CommonText)
        Dim value As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If value IsNot Nothing Then
            output = CStr(value.Value)
        End If
    End Sub

    ''' <summary>
    ''' Other object types are set through a late-bound Text assignment. Any failure, including an
    ''' object with no Text member, is swallowed and the text stays unchanged.
    ''' </summary>
    Public Shared Sub SetObjectText(ByVal obj As Object, ByVal textId As CommonText)
        Dim v As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If v Is Nothing Then Exit Sub

        If TypeOf obj Is Control Then
            CType(obj, Control).Text = CStr(v.Value)
        ElseIf TypeOf obj Is ToolStripItem Then
            CType(obj, ToolStripItem).Text = CStr(v.Value)
        ElseIf TypeOf obj Is ColumnHeader Then
            CType(obj, ColumnHeader).Text = CStr(v.Value)
        Else
            Try
                obj.Text = v.Value
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the enum member's name when the word is missing.
    ''' </summary>
    Public Shared Function GetText(ByVal textId As CommonText) As String
        Dim value As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If value Is Nothing Then
            Return textId.ToString
        Else
            Return CStr(value.Value)
        End If
    End Function

    Public Shared Function GetTextOrDefault(ByVal textId As CommonText, ByVal default_value As String) As String
        Dim value As ConfigNode.Setting = _commonWords.Settings.FindSetting(textId.ToString)
        If value Is Nothing Then
            Return default_value
        Else
            Return CStr(value.Value)
        End If
    End Function

#End Region

    ' Lấy IniManager sau bản dịch
    Public Shared Function LoadTranslationFile(ByVal language As String) As ConfigNode
        Return _iniFile.LoadFile(Path.Combine(LanguageFolder, language & IniExtension))
    End Function

    ' Lấy IniValue có sẳn từ bản dịch
    Public Shared Function LoadTranslationSection(ByVal language As String, ByVal sectionName As String) As ConfigNode
        Dim translation As ConfigNode = LoadTranslationFile(language)
        If translation IsNot Nothing Then
            Return translation.GetChild(sectionName)
        End If
        Return Nothing
    End Function

    ' Lấy IniManager hiện tại
    Public Shared Function LoadCurrentTranslationFile() As ConfigNode
        ' Returns Nothing under the built-in language. Otherwise the current file is re-read from
        ' disk rather than reusing _translation.
        If TranslationManager.UseDefaultLanguage Then Return Nothing
        Return _iniFile.LoadFile(Path.Combine(LanguageFolder, CurrentLanguage & IniExtension))
    End Function

    ' Lấy IniValue từ IniManager hiện tại
    Public Shared Function GetCurrentTranslationSection(ByVal sectionName As String) As ConfigNode
        Dim translation As ConfigNode = LoadCurrentTranslationFile()
        If translation IsNot Nothing Then
            Return translation.GetChild(sectionName)
        End If
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Parse options drop comments, empty lines and lines without a key, and split keys with
    ''' several values. The registry must exist before LoadCurrentLanguage runs.
    ''' </summary>
    Shared Sub New()
        Dim parser As New ConfigNode.IniFile
        parser.Options = ConfigNode.IniFile.IniParseOptions.IgnoreComments Or _
            ConfigNode.IniFile.IniParseOptions.SkipEmptyLines Or _
            ConfigNode.IniFile.IniParseOptions.SplitMultiValueKeys Or _
            ConfigNode.IniFile.IniParseOptions.SkipUnkeyedLines
        _iniFile = parser
        _registeredTexts = New Dictionary(Of Object, String)
        TranslationManager.LoadCurrentLanguage()
    End Sub

#End Region

End Class

#End Region

#Region " Native Resource Module "

''' <summary>
''' Holds one module handle for the lifetime of the object. All resource and export lookups go
''' through that handle.
''' </summary>
Public NotInheritable Class NativeResourceModule : Implements IDisposable

    Private ReadOnly _Module As IntPtr
    Private ReadOnly ownsModule As Boolean
    Private disposed As Boolean = False
    Private _Resources As NativeResourceType()

    Public Sub New(ByVal Filename As String)
        ' A module that is already loaded is reused and is not freed on Dispose. Only a module
        ' opened here by LoadLibrary sets ownsModule.
        Me._Module = NativeMethods.GetModuleHandle(Filename)

        If Me._Module = IntPtr.Zero Then
            Me._Module = NativeMethods.LoadLibrary(Filename)

            If Me._Module = IntPtr.Zero Then
                Throw New Win32Exception()
            Else
                'Only free if we've opened it
                Me.ownsModule = True
            End If
        End If
    End Sub

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return Me._Module
        End Get
    End Property

    ''' <summary>
    ''' T must be a delegate type matching the export's signature. The double cast through Object is
    ''' needed because T has no delegate constraint. A missing export throws a Win32Exception built
    ''' from the last error code.
    ''' </summary>
    Public Function GetDelegate(Of T)(ByVal Name As String) As T
        Dim funcAddress As IntPtr = NativeMethods.GetProcAddress(Me._Module, Name)

        If funcAddress = IntPtr.Zero Then
            Throw New Win32Exception()
        End If

        Return CType(CObj(Marshal.GetDelegateForFunctionPointer(funcAddress, GetType(T))), T)
    End Function

    ''' <summary>
    ''' Unlike GetDelegate, this returns IntPtr.Zero for a missing export instead of throwing.
    ''' </summary>
    Public Function GetFunctionAddress(ByVal Name As String) As IntPtr
        Return NativeMethods.GetProcAddress(Me._Module, Name)
    End Function

    ''' <summary>
    ''' The list is enumerated on first access and cached, so later changes to the module are not
    ''' seen.
    ''' </summary>
    Public ReadOnly Property Resources() As NativeResourceType()
        Get
            If Me._Resources Is Nothing Then
                Me._Resources = Me.GetResourceList()
            End If

            Return Me._Resources
        End Get
    End Property

    Private Function GetResourceList() As NativeResourceType()
        Dim reslst As List(Of NativeResourceType)
        Dim hndl As GCHandle

        reslst = New List(Of NativeResourceType)()
        ' The GCHandle carries the list through the native callback's lParam. Enumeration is
        ' synchronous, so the list is complete when EnumResourceTypes returns.
        hndl = GCHandle.Alloc(reslst)

        NativeMethods.EnumResourceTypes(Me._Module, AddressOf Me.EnumResourceProc, hndl)

        Return reslst.ToArray
    End Function

    ''' <summary>
    ''' Called once per resource type. Returning True asks the system to continue the enumeration.
    ''' </summary>
    Private Function EnumResourceProc(ByVal hModule As IntPtr, ByVal lpszType As IntPtr, ByVal lParam As GCHandle) As Boolean
        Dim lst As List(Of NativeResourceType)
        Dim res As NativeResourceType

        lst = CType(lParam.Target, List(Of NativeResourceType))

        res = New NativeResourceType(Me, lpszType)
        lst.Add(res)

        Return True
    End Function

    ''' <summary>
    ''' Only numerically identified types are compared, and the first match wins. Returns Nothing
    ''' when no type matches.
    ''' </summary>
    Public Function FindResource(ByVal kind As ResourceKind) As NativeResourceType
        For Each res As NativeResourceType In Me.Resources
            If res.IsNumericId AndAlso res.ResourcesType = kind Then
                Return res
            End If
        Next

        Return Nothing
    End Function

    Public Function LoadIconByName(ByVal name As String) As Icon
        Return Me.LoadIcon(name, 0, 0)
    End Function

    Public Function LoadIconById(ByVal id As Integer) As Icon
        Return Me.LoadIconById(id, 0, 0)
    End Function

    Public Function LoadIconById(ByVal id As Integer, ByVal width As Integer, ByVal height As Integer) As Icon
        ' A numeric id is passed as the string "#<id>", the Win32 form of an integer resource
        ' name, so id 5 becomes "#5".
        Return Me.LoadIcon("#" & CStr(id), width, height)
    End Function

    Public Function LoadIcon(ByVal name As String, ByVal width As Integer, ByVal height As Integer) As Icon
        ' With LR_SHARED the system owns the returned handle. Passing 0 for width and height
        ' without LR_DEFAULTSIZE loads the image at the resource's own size.
        Dim imageHandle As IntPtr = NativeMethods2.LoadImage(Me._Module, name, ViewMode.Icon, width, height, LoadImageFlags.LR_SHARED)

        If imageHandle = IntPtr.Zero Then
            Return Nothing
        Else
            Return Icon.FromHandle(imageHandle)
        End If
    End Function

    Public Function LoadCursorByName(ByVal Name As String) As Cursor
        Return Me.LoadCursor(Name, 0, 0)
    End Function

    Public Function LoadCursor(ByVal Name As String, ByVal width As Integer, ByVal height As Integer) As Cursor
        Dim imageHandle As IntPtr = NativeMethods2.LoadImage(Me._Module, Name, ViewMode.Cursor, width, height, LoadImageFlags.LR_SHARED)

        If imageHandle <> IntPtr.Zero Then
            Return New Cursor(imageHandle)
        Else
            Return Nothing
        End If
    End Function

    Public Function LoadBitmap(ByVal name As String) As Bitmap
        Dim imageHandle As IntPtr = NativeMethods2.LoadImage(Me._Module, name, ViewMode.Bitmap, 0, 0, LoadImageFlags.LR_SHARED)
        If imageHandle <> IntPtr.Zero Then
            ' FromHbitmap copies the pixels into a new GDI+ bitmap, so the result does not depend
            ' on the shared handle.
            Return Bitmap.FromHbitmap(imageHandle)
        Else
            Return Nothing
        End If
    End Function

#Region " Resource String "

    Public Function LoadString(ByVal ID As Integer) As String
        Dim s As String = New String(ControlChars.NullChar, 1024)
        ' Uses a 1024-character buffer of null characters. A zero return, meaning the string was
        ' not found, gives "". Otherwise the text is cut at the first null.
        Return If(NativeMethods2.LoadString(Me._Module, ID, s, s.Length) = 0, "", s.Remove(s.IndexOf(Convert.ToChar(0))))
    End Function

#End Region

#Region " Using Resource "

    Public Function GetResourcePointer(ByVal name As String, ByVal kind As ResourceKind) As IntPtr
        ' The kind's numeric value becomes a "#<number>" type name, so a kind whose value is 3 is
        ' searched as "#3".
        Return Me.GetResourcePointerByName(name, "#" & CStr(CInt(kind)))
    End Function

    Public Function GetResourcePointerByName(ByVal name As String, ByVal typeName As String) As IntPtr
        ' The returned pointer addresses data inside the loaded module and remains usable only
        ' while the module stays loaded.
        Return NativeMethods.LockResource(NativeMethods.LoadResource(Me._Module, NativeMethods.FindResource(Me._Module, name, typeName)))
    End Function

    Public Function GetResourcePointerWithSize(ByVal name As String, ByVal kind As ResourceKind, ByRef length As Integer) As IntPtr
        Return Me.GetResourcePointerWithSizeByName(name, "#" & CStr(CInt(kind)), length)
    End Function

    Public Function GetResourcePointerWithSizeByName(ByVal name As String, ByVal typeName As String, ByRef length As Integer) As IntPtr
        Dim resourceHandle As IntPtr = NativeMethods.FindResource(Me._Module, name, typeName)
        ' Receives the resource size in bytes, or 0 when the resource was not found.
        length = NativeMethods.SizeofResource(Me._Module, resourceHandle)
        Return NativeMethods.LockResource(NativeMethods.LoadResource(Me._Module, resourceHandle))
    End Function

#End Region

    ''' <summary>
    ''' The module is freed only on an explicit dispose of a handle this object opened itself. The
    ''' disposed flag makes repeated calls do nothing.
    ''' </summary>
    Protected Sub Release(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing AndAlso Me.ownsModule Then
                NativeMethods.FreeLibrary(Me._Module)
            End If
        End If

        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Release(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

#End Region
