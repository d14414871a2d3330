Imports MineLor

' Localisation: TranslationManager with language files in <exe dir>/Language, the stored choice
' (AppRegistry.Language) and the standard captions extender (CommonTextProvider).
Public Class LocalizationTests

    <Fact>
    Public Sub ChosenLanguageTranslatesRegisteredControlsColumnsAndArrays()
        ' The file keeps an author entry in [!TranslationInformation], shared captions in
        ' [#CommonWord], control texts by Name in [MainForm] (LV.CH0 is column 0, LV.I0 is item
        ' 0), and array entries by index in [Words]; the array assertion expects {ET} to come out
        ' as a CRLF.
        Using language As New TestLanguage("[!TranslationInformation]", "Author=me", "[#CommonWord]", "Add=Add",
                                           "[MainForm]", "ButOK=OK", "LV.CH0=Name", "LV.CH1=Path", "LV.I0=First",
                                           "[Words]", "0=zero", "1=one{ET}two")
            Using form As New Form, provider As New CommonTextProvider
                Dim ok As New Button With {.Name = "ButOK", .Text = "Đồng ý"}
                Dim add As New Button With {.Name = "ButAdd"}
                Dim list As New ListView With {.Name = "LV"}
                list.Columns.Add("Tên")
                list.Columns.Add("Đường dẫn")
                ' Only item 0 has a key in the section, so item 1 is expected to keep its text.
                list.Items.Add("một")
                list.Items.Add("hai")
                form.Controls.AddRange({ok, add, list})
                ' The section has keys 0 and 1 only, so entry 2 is expected to stay unchanged.
                Dim words As String() = {"không", "một", "hai"}
                ' Registering ties the form to section MainForm, so the next SetLanguage
                ' translates it.
                TranslationManager.RegisterControl(form, "MainForm")
                ' The array is expected to be translated in place, so the same array is read back.
                TranslationManager.RegisterStringArray(words, "Words")
                provider.SetCommonText(add, CommonText.Add)
                ' The Finally unregisters the array even when an assertion fails, so later
                ' language changes no longer write into it.
                Try
                    ' SetLanguage is expected both to store the choice in AppRegistry.Language and
                    ' to apply the file to everything registered.
                    TranslationManager.SetLanguage(language.Name)

                    Assert.Equal(language.Name, AppRegistry.Language)
                    Assert.False(TranslationManager.UseDefaultLanguage)
                    Assert.Equal("OK", ok.Text)
                    Assert.Equal({"Name", "Path"}, list.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text).ToArray())
                    Assert.Equal({"First", "hai"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                    Assert.Equal({"zero", "one" & vbCrLf & "two", "hai"}, words)
                    Assert.Equal("Add", add.Text)
                    ' Assert.Same checks that ApplyImages gives the button the shared icon object
                    ' itself.
                    provider.ApplyImages()
                    Assert.Same(CommonTextProvider.GetCommonIcon(CommonText.Add), add.Image)
                    Assert.Equal("Add", TranslationManager.GetText(CommonText.Add))
                    ' Delete has no key in the file, so GetText is expected to fall back to the
                    ' word's name.
                    Assert.Equal("Delete", TranslationManager.GetText(CommonText.Delete))
                    ' The author shown by GetLanguages comes from the Author key of
                    ' [!TranslationInformation].
                    Assert.Equal("me", TranslationManager.GetLanguages().Single(Function(l) l.GetName = language.Name).GetAuthor)
                Finally
                    TranslationManager.UnregisterStringArray(words)
                End Try
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BuiltInLanguageAndAMissingFileLeaveTextsAsTheyAre()
        Using language As New TestLanguage("[#CommonWord]", "Add=Add", "[MainForm]", "ButOK=OK")
            Using form As New Form
                Dim ok As New Button With {.Name = "ButOK"}
                form.Controls.Add(ok)
                TranslationManager.RegisterControl(form, "MainForm")
                ' Each real language change raises LanguageChanged once; this counter records how
                ' many there were.
                Dim changed As Integer = 0
                Dim onChanged As TranslationManager.LanguageChangedHandler = Sub() changed += 1
                AddHandler TranslationManager.LanguageChanged, onChanged
                Try
                    TranslationManager.SetLanguage(language.Name)
                    Assert.Equal("OK", ok.Text)

                    ' A hand-set text is expected to survive the switch to the built-in language,
                    ' which does not rewrite controls.
                    ok.Text = "Đồng ý"
                    TranslationManager.SetLanguage(AppRegistry.VietnameseLanguage)
                    Assert.True(TranslationManager.UseDefaultLanguage)
                    Assert.Equal("Đồng ý", ok.Text)
                    ' Two raises: one for the test language and one for the built-in language.
                    Assert.Equal(2, changed)
                    ' From the built-in language to itself nothing happens at all.
                    TranslationManager.SetLanguage("việt nam")
                    Assert.Equal(2, changed)

                    ' A language without a file is stored but runs as the built-in one.
                    Dim missing As String = "Missing-" & Guid.NewGuid().ToString("N")
                    ' A name without a language file in the folder.
                    TranslationManager.SetLanguage(missing)
                    Assert.Equal(missing, AppRegistry.Language)
                    Assert.Equal(AppRegistry.VietnameseLanguage, TranslationManager.CurrentLanguage)
                    Assert.Equal("Đồng ý", ok.Text)
                    ' Even a switch to a language without a file is expected to raise
                    ' LanguageChanged.
                    Assert.Equal(3, changed)

                    Assert.Contains(language.Name, TranslationManager.GetLanguageNames())
                    ' The built-in language is expected first in the list.
                    Dim builtIn As TranslationManager.LanguageInfo = TranslationManager.GetLanguages()(0)
                    Assert.True(builtIn.IsVietnamese)
                    Assert.True(builtIn.IsCurrentLanguage)
                    Assert.Equal("Thêm", CommonTextProvider.GetLocalizedText(CommonText.Add))
                    ' Save has no built-in caption, so GetLocalizedText is expected to return
                    ' Nothing.
                    Assert.Null(CommonTextProvider.GetLocalizedText(CommonText.Save))
                Finally
                    ' LanguageChanged is shared, so a handler left attached would keep counting in
                    ' every later test.
                    RemoveHandler TranslationManager.LanguageChanged, onChanged
                End Try
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CommonWordsFallBackToTheirNamesWithoutASectionAndAfterTheBuiltInLanguageReturns()
        ' bare has no [#CommonWord] section.
        Using language As New TestLanguage("[#CommonWord]", "Add=Plus", "[Custom]", "Inner=Inside"),
              bare As New TestLanguage("[Custom]", "Inner=Inside"), form As New TranslatableForm
            TranslationManager.SetLanguage(bare.Name)
            ' Without that section, GetText is expected to return the word's name.
            Assert.Equal("Delete", TranslationManager.GetText(CommonText.Delete))
            TranslationManager.SetLanguage(language.Name)
            Assert.Equal("Plus", TranslationManager.GetText(CommonText.Add))

            TranslationManager.SetLanguage(AppRegistry.VietnameseLanguage)
            ' After the switch back, Add is expected to give its name again, not the earlier
            ' file's Plus.
            Assert.Equal("Add", TranslationManager.GetText(CommonText.Add))
            TranslationManager.TranslateComponent(form)
            ' Under the built-in language, TranslateComponent is expected to call neither hook of
            ' ITranslatable.
            Assert.Empty(form.Calls)
        End Using
    End Sub

    <Fact>
    Public Sub ComponentsAndControlsAddedLaterTranslateThroughTheirOwnSections()
        Using language As New TestLanguage("[#CommonWord]", "Add=Add", "[Custom]", "Inner=Inside", "[Later]", "Late=Translated")
            ' The language is set before the form exists, so the form is translated only by the
            ' calls below.
            TranslationManager.SetLanguage(language.Name)
            Using form As New TranslatableForm, later As New Panel
                Dim inner As New Label With {.Name = "Inner"}
                form.Controls.Add(inner)
                ' For an ITranslatable, the section name is expected to come from TranslationKey,
                ' here Custom.
                TranslationManager.RegisterComponent(form)
                TranslationManager.TranslateComponent(form)
                Assert.Equal("Inside", inner.Text)
                ' The hooks are expected to run around the translation in order: Translating
                ' before, Translated after.
                Assert.Equal({"Translating Custom", "Translated Custom"}, form.Calls.ToArray())

                Dim late As New Label With {.Name = "Late"}
                later.Controls.Add(late)
                TranslationManager.RegisterControl(later, "Later")
                ' TranslateNow applies the current language at once to a control registered after
                ' the language was set.
                TranslationManager.TranslateNow(later)
                Assert.Equal("Translated", late.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EachControlKindTakesItsTextsFromTheSection()
        ' ParseLines builds a ConfigNode tree, and GetChild picks section S, so no language file
        ' or registration is involved.
        Dim section As ConfigNode = New ConfigNode.IniFile().ParseLines(
            {"[S]", "Combo=Yes{ET}No", "Node1=Leaf", "Item1=Menu", "Sub1=Entry", "Grid.CH0=Column", "Inner=Label"}, "r").GetChild("S")
        Using parent As New Panel
            Dim combo As New ComboBox With {.Name = "Combo"}
            combo.Items.AddRange({"Có", "Không", "Khác"})
            ' The selection is set on the item that has no translation, to check that replacing
            ' items keeps it.
            combo.SelectedIndex = 2
            Dim tree As New TreeView
            ' Tree nodes are matched by their key; Root has no entry, so its text is expected to
            ' stay.
            tree.Nodes.Add("Root", "Gốc").Nodes.Add("Node1", "Lá")
            Dim strip As New ToolStrip
            Dim item As New ToolStripMenuItem("Thực đơn") With {.Name = "Item1"}
            ' A drop-down item nested in a menu item is expected to be found by Name as well.
            item.DropDownItems.Add(New ToolStripMenuItem("Mục") With {.Name = "Sub1"})
            strip.Items.Add(item)
            Dim grid As New DataGridView With {.Name = "Grid"}
            ' Grid columns use the same .CH index keys as ListView columns and set HeaderText.
            grid.Columns.Add("c0", "Cột")
            Dim box As New Panel
            Dim inner As New Label With {.Name = "Inner"}
            ' The label sits in an unnamed panel, so it is reached only by walking child controls.
            box.Controls.Add(inner)
            parent.Controls.AddRange({combo, tree, strip, grid, box})

            ' TranslateControl is given the section directly instead of taking it from a
            ' registration.
            TranslationManager.TranslateControl(parent, section)

            ' Yes{ET}No gives two values, which replace items 0 and 1; item 2 has no value and is
            ' expected to stay.
            Assert.Equal({"Yes", "No", "Khác"}, combo.Items.Cast(Of String).ToArray())
            Assert.Equal(2, combo.SelectedIndex)
            Assert.Equal("Leaf", tree.Nodes(0).Nodes(0).Text)
            Assert.Equal("Gốc", tree.Nodes(0).Text)
            Assert.Equal("Menu", item.Text)
            Assert.Equal("Entry", item.DropDownItems(0).Text)
            Assert.Equal("Column", grid.Columns(0).HeaderText)
            Assert.Equal("Label", inner.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CommonTextProviderChangesOnlyEnabledRegisteredObjects()
        Using provider As New CommonTextProvider, withImage As New Button, withoutImage As New Button, other As New Button
            ' Turning text off for an object without a common text is expected to leave it
            ' unregistered, with text still enabled by default.
            provider.SetEnableText(other, False)
            provider.SetCommonText(withImage, CommonText.Delete)
            provider.SetCommonText(withoutImage, CommonText.Add)
            provider.SetEnableImage(withoutImage, False)
            ' withoutImage has both image and text turned off, so the provider is expected to
            ' touch neither.
            provider.SetEnableText(withoutImage, False)
            Assert.Equal(CommonText.None, provider.GetCommonText(other))
            Assert.True(provider.GetEnableText(other))

            provider.ApplyImages()
            Assert.Same(CommonTextProvider.GetCommonIcon(CommonText.Delete), withImage.Image)
            Assert.Null(withoutImage.Image)
            Assert.Null(other.Image)

            Using language As New TestLanguage("[#CommonWord]", "Add=Plus", "Delete=Remove")
                TranslationManager.SetLanguage(language.Name)
                Assert.Equal("Remove", withImage.Text)
                ' Its text is off and it started empty, so it is expected to stay empty.
                Assert.Equal("", withoutImage.Text)
                TranslationManager.SetLanguage(AppRegistry.VietnameseLanguage)
                withImage.Text = "Xóa"
                ' Under the built-in language, ApplyTextsIfRuntime is expected to leave a hand-set
                ' text alone.
                provider.ApplyTextsIfRuntime()
                Assert.Equal("Xóa", withImage.Text)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Records each hook call with its section name, so tests can check whether the hooks ran and
    ''' in what order.
    ''' </summary>
    Private NotInheritable Class TranslatableForm
        Inherits Form
        Implements ITranslatable

        Public ReadOnly Calls As New List(Of String)

        Public Function TranslationKey() As String Implements ITranslatable.TranslationKey
            Return "Custom"
        End Function

        Public Sub OnTranslating(ByVal section As ConfigNode) Implements ITranslatable.OnTranslating
            Calls.Add("Translating " & section.Name)
        End Sub

        Public Sub OnTranslated(ByVal section As ConfigNode) Implements ITranslatable.OnTranslated
            Calls.Add("Translated " & section.Name)
        End Sub
    End Class

    ''' <summary>
    ''' A language file of the test's own in TranslationManager.LanguageFolder, with the stored
    ''' language choice kept; on Dispose the file (and the folder, when the test made it) goes and
    ''' the stored choice is put back and loaded again.
    ''' </summary>
    Friend NotInheritable Class TestLanguage
        Implements IDisposable

        ''' <summary>
        ''' A random suffix keeps this file apart from other runs' files and from real languages.
        ''' </summary>
        Public ReadOnly Name As String = "Lib6-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ''' <summary>
        ''' Keeps the stored Language value, so Dispose can put it back.
        ''' </summary>
        Private ReadOnly _state As New RegistryState
        Private ReadOnly _madeFolder As Boolean

        Public Sub New(ByVal ParamArray lines As String())
            _state.KeepValue(AppRegistry.UserRegistryRoot, "Language")
            ' Checked before CreateDirectory, so Dispose removes only a folder this object made.
            _madeFolder = Not Directory.Exists(TranslationManager.LanguageFolder)
            Directory.CreateDirectory(TranslationManager.LanguageFolder)
            File.WriteAllLines(FilePath, lines)
        End Sub

        Private ReadOnly Property FilePath As String
            Get
                Return Path.Combine(TranslationManager.LanguageFolder, Name & TranslationManager.IniExtension)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            File.Delete(FilePath)
            If _madeFolder Then Directory.Delete(TranslationManager.LanguageFolder)
            ' The stored choice is restored first, so LoadCurrentLanguage reads the restored value
            ' rather than the test's language.
            _state.Dispose()
            TranslationManager.LoadCurrentLanguage()
        End Sub
    End Class

End Class
