Imports ComponentFactory.Krypton.Toolkit
Imports Microsoft.Win32
Imports MineLor.RegToy

' Per-tool settings and storage (AppSettings, AppRegistry, AppInfo), run at logon, and binding
' controls to settings (SettingsBinder, NodeSettings, RegistrySettings).
Public Class SettingsTests

    ''' <summary>
    ''' Logon start entries are per-user values under this key.
    ''' </summary>
    Private Const RunKey As String = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run"

    <Fact>
    Public Sub ToolSettingsLiveUnderTheToolsKeyAndFolders()
        Dim settings As New AppSettings(ApplicationName.RandomScreenSaver)
        Dim keyPath As String = "HKEY_CURRENT_USER\Software\VELDEDEX\RegToy\RandomScreenSaver"
        Using state As New RegistryState
            state.KeepValue(keyPath, "Lib6Probe")
            Assert.Equal(keyPath, settings.UserRegistryPath)

            Dim key As RegistryKey = settings.GetUserRegistryKey
            key.SetValue("Lib6Probe", "written")
            Assert.Equal("written", Registry.GetValue(keyPath, "Lib6Probe", Nothing))

            ' Local and roaming data share the same trailing folders and differ only in the
            ' special folder they sit under. Common data sits beside the executable.
            Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TX", "RegToy", "RandomScreenSaver"), settings.GetLocalDataPath)
            Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TX", "RegToy", "RandomScreenSaver"), settings.GetRoamingDataPath)
            Assert.Equal(Path.Combine(AppEnvironment.ExecutableDirectory, "Data", "RandomScreenSaver"), settings.GetCommonDataPath)

            ' The config node is the tool's section of the whole RegToy tree, read from the registry
            ' once per process: a fresh application domain reads it anew.
            key.Flush()
            ' The new domain reuses the current setup so that it can load the test's assemblies.
            Dim domain As AppDomain = AppDomain.CreateDomain("Lib6Settings", Nothing, AppDomain.CurrentDomain.SetupInformation)
            Try
                ' ReadConfig runs inside the new domain and hands its results back as domain data.
                domain.DoCallBack(AddressOf ReadConfig)
                Assert.Equal("written", domain.GetData("Lib6Probe"))
                ' The storage name is compared in lower case, so its casing does not matter.
                Assert.Equal("regtoy", CStr(domain.GetData("StorageName")).ToLowerInvariant())
            Finally
                ' The domain is unloaded in Finally even when an assertion fails.
                AppDomain.Unload(domain)
            End Try
            ' Settings and Config reach the same node, so a value set through one is read back
            ' through the other.
            settings.Settings.SetValue("Lib6Node", CObj(3))
            Assert.Equal(3, settings.Config.GetRawValue("Lib6Node"))
            ' The node value is removed so that it does not stay in the tool's settings.
            settings.Config.Settings.RemoveSetting("Lib6Node")
        End Using
    End Sub

    Public Shared Sub ReadConfig()
        Dim settings As New AppSettings(ApplicationName.RandomScreenSaver)
        AppDomain.CurrentDomain.SetData("Lib6Probe", settings.Config.GetRawValue("Lib6Probe"))
        AppDomain.CurrentDomain.SetData("StorageName", AppRegistry.Storage.Name)
    End Sub

    <Fact>
    Public Sub RunAtLogonWritesAndRemovesTheRunValue()
        Dim settings As New AppSettings(ApplicationName.RandomScreenSaver)
        Using state As New RegistryState
            state.KeepValue(RunKey, "RegToy-RandomScreenSaver")

            settings.SetStartupEnabled(True)
            ' The entry is the quoted executable path followed by /Startup.
            Assert.Equal("""" & AppEnvironment.ExecutablePath & """ /Startup", Registry.GetValue(RunKey, "RegToy-RandomScreenSaver", Nothing))
            Assert.True(settings.IsStartupEnabled)

            ' A value that starts another file does not count.
            Registry.SetValue(RunKey, "RegToy-RandomScreenSaver", """/other/file"" /Startup")
            Assert.False(settings.IsStartupEnabled)

            settings.SetStartupEnabled(False)
            ' Disabling removes the value instead of blanking it.
            Assert.Null(Registry.GetValue(RunKey, "RegToy-RandomScreenSaver", Nothing))
            Assert.False(settings.IsStartupEnabled)
        End Using
    End Sub

    <Fact>
    Public Sub BinderLoadsChangesSavesAndResetsControls()
        ' In memory: a change of the check box is written at once and raised once.
        Dim node As New ConfigNode
        Dim nodeSettings As New NodeSettings(node)
        Dim check As New CheckBox
        ' The node has no "Flag", so the box starts from the default True.
        nodeSettings.BindCheckBox(check, "Flag", True, True)
        Dim changed As New List(Of SettingsBinder.BindingEntry)
        AddHandler nodeSettings.BindingChanged, Sub(entry) changed.Add(entry)
        ' Loading from the default does not raise BindingChanged.
        nodeSettings.LoadAll()
        Assert.True(check.Checked)
        Assert.Empty(changed)
        ' Unticking writes False to the node and raises the event once, for "Flag".
        check.Checked = False
        Assert.Equal(False, node.GetRawValue("Flag"))
        Assert.Equal("Flag", Assert.Single(changed).Key)

        ' In the registry: values are stored on SaveAll and put back to their defaults by ResetAll.
        Dim basePath As String = TestRegistry.NewKeyPath()
        Try
            Dim key As RegistryKey = RegistryHelper.CreateKey(basePath)
            Dim registrySettings As New RegistrySettings(key)
            Dim number As New NumericUpDown With {.Maximum = 100}
            Dim text As New TextBox
            Dim combo As New ComboBox
            combo.Items.AddRange({"a", "b", "c"})
            ' The defaults are 3, "default" and index 1. For these controls nothing is written
            ' until SaveAll.
            registrySettings.BindNumericUpDown(number, "N", 3, False)
            registrySettings.BindTextBox(text, "T", "default")
            registrySettings.BindComboBox(combo, "C", 1, False)
            registrySettings.LoadAll()
            Assert.Equal(3D, number.Value)
            Assert.Equal("default", text.Text)
            Assert.Equal(1, combo.SelectedIndex)

            number.Value = 7
            text.Text = "typed"
            combo.SelectedIndex = 2
            registrySettings.SaveAll()
            ' The number is stored as the string "7", while the combo stores its index as the
            ' integer 2.
            Assert.Equal(RegistryValueKind.String, key.GetValueKind("N"))
            Assert.Equal("7", key.GetValue("N"))
            Assert.Equal("typed", key.GetValue("T"))
            Assert.Equal(2, key.GetValue("C"))

            ' A second binder on the same key loads the saved 7.
            Dim again As New RegistrySettings(key)
            Dim number2 As New NumericUpDown With {.Maximum = 100}
            again.BindNumericUpDown(number2, "N", 3, False)
            again.LoadAll()
            Assert.Equal(7D, number2.Value)

            ' Reset puts each control back to its default and writes N back as the integer 3, not
            ' as a string.
            registrySettings.ResetAll()
            Assert.Equal(3D, number.Value)
            Assert.Equal("default", text.Text)
            Assert.Equal(1, combo.SelectedIndex)
            Assert.Equal(3, key.GetValue("N"))
        Finally
            TestRegistry.DeleteTree(basePath)
        End Try
    End Sub

    <Fact>
    Public Sub BinderSkipsFailingEntriesAndKeepsReadOnlyValues()
        Dim node As New ConfigNode
        ' 50 is above small's Maximum of 10.
        node.SetValue("Big", 50)
        node.SetValue("Items", New String() {"x", "y"})
        node.SetValue("Computed", "stored")
        Dim settings As New NodeSettings(node)
        ' Value 4 is what stays in the box when loading "Big" fails.
        Dim small As New NumericUpDown With {.Maximum = 10, .Value = 4}
        Dim list As New ListView
        Dim computed As New ValueHolder
        Dim check As New KryptonCheckBox
        settings.BindNumericUpDown(small, "Big", 1, False)
        settings.BindListView(list, "Items", New String() {})
        ' "Computed" keeps "stored" through SaveAll and ResetAll, whatever value the holder has.
        settings.AddComputedValueWithOptions(computed, "Computed", "default", True)
        settings.BindKryptonCheckBox(check, "K", False, True)
        Dim raised As Integer = 0
        AddHandler settings.BindingChanged, Sub(entry) raised += 1
        ' 5 is not a bindable control, so BindObject throws.
        Assert.Throws(Of ArgumentException)(Sub() settings.BindObject(5, "V", 0))

        settings.LoadAll()
        ' 50 is above Maximum: that entry is left as it was and the others still load.
        Assert.Equal(4D, small.Value)
        Assert.Equal({"x", "y"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        Assert.Equal("stored", computed.Value)

        list.Items.Add("z")
        computed.Value = "changed"
        settings.SaveAll()
        Assert.Equal({"x", "y", "z"}, CType(node.GetRawValue("Items"), String()))
        Assert.Equal("stored", node.GetRawValue("Computed"))
        ' SaveAll writes the unticked Krypton box's False, even though it was never changed.
        Assert.Equal(False, node.GetRawValue("K"))

        ' Ticking writes True to the node at once.
        check.Checked = True
        Assert.Equal(True, node.GetRawValue("K"))
        settings.ResetAll()
        Assert.Equal("stored", node.GetRawValue("Computed"))
        ' ResetAll writes Big's default 1, which now fits, and the box shows 1.
        Assert.Equal(1, node.GetRawValue("Big"))
        Assert.Equal(1D, small.Value)
        Assert.False(check.Checked)
        ' Only the tick counts. LoadAll, SaveAll and ResetAll raised nothing, even though ResetAll
        ' unticked the box.
        Assert.Equal(1, raised)

        ' A section is a child node of its own.
        settings.OpenSection("Sub").SetValue("s", CObj("v"))
        Assert.Equal("v", node.GetChild("Sub").GetRawValue("s"))
    End Sub

    ''' <summary>
    ''' A bare value holder lets a computed value be bound without any control.
    ''' </summary>
    Private Class ValueHolder
        Implements IValueControl
        Public Property Value As Object Implements IValueControl.Value
    End Class

End Class
