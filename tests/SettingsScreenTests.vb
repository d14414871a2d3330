Imports System.Reflection
Imports Microsoft.Win32
Imports RandomScreenSaver

' The settings screen of the program (002): ScreenSaverForm2 as ScreenSaverLauncher.Main opens it
' with no switch, its list of screen savers and the tool's settings under its own registry key.
Public Class SettingsScreenTests

    <Fact>
    Public Sub ListsTheFolderSaversThenTheSavedPathsWithTheSavedChoices()
        ' Both helpers live until End Using, so everything this test writes through them is
        ' handled when the test ends, even if an assertion fails.
        Using tool As New ToolState, savers As New SaverFolder
            ' A saver placed in the Windows folder is listed first, with the default mark X in the
            ' fourth sub-item.
            Dim windowsSaver As String = savers.Add("a", WindowsFolderFramework.Folder)
            ' A copy of the program's own executable becomes a saver in System32; its row is named
            ' by the file's version description, "RandomScreenSaver", not by "program".
            Dim described As String = Path.Combine(WindowsFolderFramework.Folder, "System32", "program.scr")
            File.Copy(ProgramRun.ExePath, described)
            ' A saver one folder below System32 must not appear: the expected rows have no "deep".
            Dim deeper As String = Path.Combine(WindowsFolderFramework.Folder, "System32", "Deeper")
            Directory.CreateDirectory(deeper)
            savers.Add("deep", deeper)
            ' The copy and the folder below System32 are removed in Finally so that a failed
            ' assertion leaves nothing behind.
            Try
                Dim added As String = savers.Add("c")
                ' Of these three saved paths only the first becomes a row: the missing gone.scr
                ' and the program's own path are both dropped.
                tool.Key.SetValue("ScreenSavers", {added, Path.Combine(savers.Path, "gone.scr"), AppEnvironment.ExecutablePath}, RegistryValueKind.MultiString)
                ' The ticks come from this list: the described copy and c are ticked, while the
                ' folder saver a, which is not in it, stays unticked.
                tool.Key.SetValue("SelectedScreenSavers", {described, added}, RegistryValueKind.MultiString)
                ' A stored interval of 0 is shown as 1 in the numeric box.
                tool.Key.SetValue("Interval", "0")
                tool.Key.SetValue("Random", "True")
                ' The desktop saver is the program itself, so the use box opens ticked.
                Registry.SetValue(ToolState.DesktopPath, "SCRNSAVE.EXE", AppEnvironment.ExecutablePath)
                ' Started with the /c switch, the program shows the same settings form.
                Using run As New ProgramRun("/c")
                    Dim form As Form = OpenSettings(run)
                    Assert.True(form.ShowInTaskbar)
                    Assert.Equal("RegToy - Random ScreenSaver", form.Text)
                    ' Name: the file's version description, else the file name without extension.
                    Assert.Equal({"1|a|X|False", "2|RandomScreenSaver|X|True", "3|c||True"}, Rows(form))
                    ' The paths follow the row order, so the path of row 2 is the System32 copy.
                    Assert.Equal({windowsSaver, described, added}, Paths(form))
                    Dim nud As NumericUpDown = Ctl(Of NumericUpDown)(form, "NUD")
                    Assert.Equal(1D, nud.Value)
                    ' The box's Text is read on the UI thread to show that the displayed number is
                    ' 1 as well, not only Value.
                    Assert.Equal("1", OnUi(form, Function() nud.Text))
                    Assert.True(Ctl(Of CheckBox)(form, "CBRandom").Checked)
                    Assert.True(Ctl(Of CheckBox)(form, "CBInstall").Checked)
                    ' Closing the settings form must end the whole program run.
                    Close(form)
                    Assert.True(run.Ended())
                End Using
            Finally
                File.Delete(described)
                Directory.Delete(deeper, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OkSavesTheTickedRowsInListOrderAndCancelGoesBackToWhatIsSaved()
        Using tool As New ToolState, savers As New SaverFolder
            Dim folderSaver As String = savers.Add("a", WindowsFolderFramework.Folder)
            Dim added As String = savers.Add("c")
            tool.Key.SetValue("ScreenSavers", {added}, RegistryValueKind.MultiString)
            tool.Key.SetValue("SelectedScreenSavers", {folderSaver}, RegistryValueKind.MultiString)
            Using run As New ProgramRun()
                Dim form As Form = OpenSettings(run)
                Dim list As ListView = Ctl(Of ListView)(form, "LV")
                Dim nud As NumericUpDown = Ctl(Of NumericUpDown)(form, "NUD")
                ' All edits go in one UI-thread call. Selecting row 1 tells ButUp which row to
                ' move.
                OnUi(form, Sub()
                               list.Items(1).Checked = True
                               list.Items(1).Selected = True
                               nud.Value = 5
                               Ctl(Of CheckBox)(form, "CBRandom").Checked = True
                           End Sub)
                ' Row c moves above a, so OK must save c first.
                Click(form, "ButUp")
                ' OK writes the ticked rows in the current list order. ScreenSavers keeps only the
                ' added path, because the folder saver is never stored there.
                Click(form, "ButOK")

                Assert.Equal(RegistryValueKind.MultiString, tool.Key.GetValueKind("SelectedScreenSavers"))
                Assert.Equal({added, folderSaver}, CType(tool.Key.GetValue("SelectedScreenSavers"), String()))
                Assert.Equal({added}, CType(tool.Key.GetValue("ScreenSavers"), String()))
                ' The interval is stored as the string "5", not as a number.
                Assert.Equal("5", tool.Key.GetValue("Interval"))
                Assert.Equal("True", tool.Key.GetValue("Random"))
                ' As the rotator reads them.
                Assert.Equal(5, RegistryHelper2.GetValue(Of Integer)(tool.Key, "Interval", 1))
                Assert.True(RegistryHelper2.GetValue(Of Boolean)(tool.Key, "Random", False))

                ' These edits are left unsaved so that Cancel can discard them.
                OnUi(form, Sub()
                               list.Items(0).Checked = False
                               nud.Value = 7
                           End Sub)
                Click(form, "ButCancel")
                ' Cancel reloads from the registry. Folder savers come before saved paths, so a
                ' returns above c even though SelectedScreenSavers now lists c first, and both are
                ' ticked.
                Assert.Equal({"1|a|X|True", "2|c||True"}, Rows(form))
                ' The numeric box goes back to the saved 5, not 7.
                Assert.Equal(5D, nud.Value)
                Assert.Equal("5", OnUi(form, Function() nud.Text))
                Close(form)
                Assert.True(run.Ended())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AddAppendsThePickedFilesAndDeleteRemovesOnlyAddedRows()
        ' FileDialogTraces is created with the others and puts back what Mono's file dialog
        ' records about this use when the test ends.
        Using tool As New ToolState, savers As New SaverFolder, traces As New FileDialogTraces
            Dim folderSaver As String = savers.Add("a", WindowsFolderFramework.Folder)
            Dim c As String = savers.Add("c"), d As String = savers.Add("d")
            Using run As New ProgramRun()
                Dim form As Form = OpenSettings(run)
                ' The user presses Add, types two file names into the open file dialog and presses Open.
                Dim clicked As IAsyncResult = ClickLater(form, "ButAdd")
                ' The open file dialog is found by the type name of Mono's dialog window.
                Dim dialog As Form = run.WaitForForm(Function(f) f.GetType().Name = "DialogForm")
                ' This is the form's own OpenFileDialog. Its private parts are reached through
                ' DialogPart.
                Dim picker As OpenFileDialog = Ctl(Of OpenFileDialog)(form, "OFD")
                OnUi(dialog, Sub()
                                 ' Two quoted names separated by a space pick both files at once.
                                 DialogPart(Of ComboBox)(picker, "fileNameComboBox").Text = """" & c & """ """ & d & """"
                                 DialogPart(Of Button)(picker, "openSaveButton").PerformClick()
                             End Sub)
                ' Once the dialog closes, the Add handler returns. The test allows 15 seconds for
                ' this.
                Assert.True(clicked.AsyncWaitHandle.WaitOne(15000))
                ' The picked files are appended after the folder saver, in the order picked,
                ' unticked and without the default mark.
                Assert.Equal({"1|a|X|False", "2|c||False", "3|d||False"}, Rows(form))
                Assert.Equal({folderSaver, c, d}, Paths(form))

                Dim list As ListView = Ctl(Of ListView)(form, "LV")
                ' The folder saver a and the added c are both selected.
                OnUi(form, Sub()
                               list.Items(0).Selected = True
                               list.Items(1).Selected = True
                           End Sub)
                ' Delete removes c but keeps a, because a folder saver cannot be deleted.
                Click(form, "ButDel")
                Assert.Equal({"1|a|X|False", "2|d||False"}, Rows(form))
                Close(form)
                Assert.True(run.Ended())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UpDownAndAColumnClickReorderTheRowsAndRenumberThem()
        Using tool As New ToolState, savers As New SaverFolder
            ' The saved order c, a, b gives the starting rows.
            tool.Key.SetValue("ScreenSavers", {savers.Add("c"), savers.Add("a"), savers.Add("b")}, RegistryValueKind.MultiString)
            Using run As New ProgramRun()
                Dim form As Form = OpenSettings(run)
                Dim list As ListView = Ctl(Of ListView)(form, "LV")
                ' b, the last row, is selected.
                OnUi(form, Sub() list.Items(2).Selected = True)
                ' Up swaps b with a. The selection stays on b, so the Down that follows moves b
                ' back.
                Click(form, "ButUp")
                Assert.Equal({"1|c||False", "2|b||False", "3|a||False"}, Rows(form))
                Click(form, "ButDown")
                Assert.Equal({"1|c||False", "2|a||False", "3|b||False"}, Rows(form))

                ' A click on the name header sorts by name; a second click turns the order round.
                Dim columnClick As MethodInfo = GetType(ListView).GetMethod("OnColumnClick", BindingFlags.Instance Or BindingFlags.NonPublic)
                ' Column 2 is the name column, the one Rows reads from SubItems(2).
                OnUi(form, Sub() columnClick.Invoke(list, {New ColumnClickEventArgs(2)}))
                Assert.Equal({"1|a||False", "2|b||False", "3|c||False"}, Rows(form))
                OnUi(form, Sub() columnClick.Invoke(list, {New ColumnClickEventArgs(2)}))
                Assert.Equal({"1|c||False", "2|b||False", "3|a||False"}, Rows(form))

                ' The sort is done once: the rows move again, and OK saves and Cancel shows the order the user made.
                OnUi(form, Sub()
                               ' Clearing the selection first leaves only row 0 (c) selected.
                               list.SelectedIndices.Clear()
                               list.Items(0).Selected = True
                           End Sub)
                ' From c, b, a, moving c down gives b, c, a. The sort is not applied again after
                ' the move.
                Click(form, "ButDown")
                Assert.Equal({"1|b||False", "2|c||False", "3|a||False"}, Rows(form))
                ' Every row is ticked so that OK saves all of them.
                OnUi(form, Sub() list.Items.Cast(Of ListViewItem)().ToList().ForEach(Sub(i) i.Checked = True))
                Click(form, "ButOK")
                ' The saved selection is the full list in its current order.
                Assert.Equal(Paths(form), CType(tool.Key.GetValue("SelectedScreenSavers"), String()))
                Click(form, "ButCancel")
                ' Cancel shows b, c, a, so OK also stored ScreenSavers in this order.
                Assert.Equal({"1|b||True", "2|c||True", "3|a||True"}, Rows(form))
                Close(form)
                Assert.True(run.Ended())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PreviewAndConfigureStartTheSelectedSaverAndShowAnErrorWhenItCannotStart()
        Using tool As New ToolState, savers As New SaverFolder
            Dim locked As String = Path.Combine(savers.Path, "locked.scr")
            ' The file is created without execute permission, so starting it fails.
            File.WriteAllText(locked, "#!/bin/sh" & vbLf)
            ' Row 0 is the runnable c and row 1 is the locked file.
            tool.Key.SetValue("ScreenSavers", {savers.Add("c"), locked}, RegistryValueKind.MultiString)
            Using run As New ProgramRun()
                Dim form As Form = OpenSettings(run)
                Dim list As ListView = Ctl(Of ListView)(form, "LV")
                OnUi(form, Sub() list.Items(0).Selected = True)
                Click(form, "ButPreview")
                ' Preview starts the saver once.
                Assert.True(savers.WaitForStarts(1))
                Click(form, "ButConfig")
                Assert.True(savers.WaitForStarts(2))
                ' Preview starts the saver with /S. Configure starts it with an empty argument,
                ' which is the trailing space.
                Assert.Equal({"c.scr /S", "c.scr "}, savers.Starts)

                ' A file that is not executable cannot start.
                OnUi(form, Sub()
                               list.Items(0).Selected = False
                               list.Items(1).Selected = True
                           End Sub)
                ' For each button the handler shows a modal error box, so the click has to go
                ' through ClickLater.
                For Each button As String In {"ButPreview", "ButConfig"}
                    Dim clicked As IAsyncResult = ClickLater(form, button)
                    Dim message As Form = run.WaitForForm(Function(f) f.GetType().Name = "MessageBoxForm")
                    Assert.Equal("Error", message.Text)
                    ' The box is closed on its own thread, which lets the click's handler return.
                    message.Invoke(New Action(AddressOf message.Close))
                    Assert.True(clicked.AsyncWaitHandle.WaitOne(15000))
                Next
                ' No start was recorded for the locked file, so the count is still the two from c.
                Assert.Equal(2, savers.Starts.Length)
                Close(form)
                Assert.True(run.Ended())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TheUseBoxSetsTheDesktopScreenSaverAtOnce()
        Using tool As New ToolState
            ' Another saver is set as the desktop saver, so the use box opens unticked and nothing
            ' is written until the box changes.
            Registry.SetValue(ToolState.DesktopPath, "SCRNSAVE.EXE", "other.scr")
            Using run As New ProgramRun()
                Dim form As Form = OpenSettings(run)
                Dim install As CheckBox = Ctl(Of CheckBox)(form, "CBInstall")
                Assert.False(install.Checked)
                Assert.Equal("other.scr", Registry.GetValue(ToolState.DesktopPath, "SCRNSAVE.EXE", Nothing))

                ' Each change is written and broadcast (WM_SETTINGCHANGE) without OK.
                OnUi(form, Sub() install.Checked = True)
                Assert.Equal(AppEnvironment.ExecutablePath, Registry.GetValue(ToolState.DesktopPath, "SCRNSAVE.EXE", Nothing))
                OnUi(form, Sub() install.Checked = False)
                ' Unticking writes scrnsave.scr. The earlier "other.scr" is not restored.
                Assert.Equal("scrnsave.scr", Registry.GetValue(ToolState.DesktopPath, "SCRNSAVE.EXE", Nothing))
                Close(form)
                Assert.True(run.Ended())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CaptionsFollowTheChosenLanguageWithHelpTopicsAndAFoldingOptionsPanel()
        ' The language file defines only Add and Path among the common words, plus one caption in
        ' the form's own section.
        Using tool As New ToolState, language As New LocalizationTests.TestLanguage(
                "[#CommonWord]", "Add=Add", "Path=Path", "[RandomScreenSaver.MainForm]", "CBRandom=Random order")
            ' The language is chosen before the program starts, so the form is built with it.
            TranslationManager.SetLanguage(language.Name)
            Using run As New ProgramRun()
                Dim form As Form = OpenSettings(run)
                ' Standard captions from [#CommonWord]; a word the file lacks keeps its built-in text.
                Assert.Equal("Add", Ctl(Of Button)(form, "ButAdd").Text)
                ' The path column's header takes the common word "Path".
                Assert.Equal("Path", Ctl(Of ColumnHeader)(form, "ColFromConfig").Text)
                Assert.Equal("Xóa", Ctl(Of Button)(form, "ButDel").Text)
                ' The form's own section.
                Assert.Equal("Random order", Ctl(Of CheckBox)(form, "CBRandom").Text)

                ' The interval controls carry help topic 1 (what F1 opens through the topic navigator).
                Dim help As System.Windows.Forms.HelpProvider = Ctl(Of System.Windows.Forms.HelpProvider)(form, "HP")
                For Each name As String In {"LbInterval", "NUD"}
                    Dim target As Control = Ctl(Of Control)(form, name)
                    ' Each interval control opens help topic 1 through the TopicId navigator.
                    Assert.Equal("1", help.GetHelpKeyword(target))
                    Assert.Equal(HelpNavigator.TopicId, help.GetHelpNavigator(target))
                    Assert.True(help.GetShowHelp(target))
                Next
                ' Controls outside the interval group show no help.
                Assert.False(help.GetShowHelp(Ctl(Of Control)(form, "ButAdd")))

                ' A click on the options panel's top edge folds it, the next one opens it again; a
                ' click lower down does nothing. (The clicks go in one call on the UI thread: Mono's
                ' late size events from the window's first showing could otherwise undo one.)
                Dim panel As Control = Ctl(Of Control)(form, "CPOptions")
                Dim mouseClick As MethodInfo = GetType(Control).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic)
                ' Each click is a single left click at x 5 and the given y. The panel's height is
                ' read after each one.
                Dim heights As Integer() = OnUi(form, Function() {2, 2, 60}.Select(Function(y)
                                                                                       mouseClick.Invoke(panel, {New MouseEventArgs(MouseButtons.Left, 1, 5, y, 0)})
                                                                                       Return panel.Height
                                                                                   End Function).ToArray())
                ' Folded, the panel keeps only its top edge, which is its font height plus its top
                ' padding. It opens to 65, and the click at y 60 leaves it at 65.
                Assert.Equal({panel.Font.Height + panel.Padding.Top, 65, 65}, heights)
                Close(form)
                Assert.True(run.Ended())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The settings form of the run, once it has shown: its window belongs to the UI thread (a call
    ''' before that would run on the test's thread) and its list has its own window (the list takes
    ''' selections and the buttons clicks only then).
    ''' </summary>
    Private Shared Function OpenSettings(ByVal run As ProgramRun) As Form
        Dim form As Form = Nothing
        ' The run's main form counts only when it is the settings form, its window was made on
        ' another thread (InvokeRequired) and it is visible.
        Assert.True(ProgramRun.WaitUntil(Function()
                                             form = run.MainForm
                                             Return form IsNot Nothing AndAlso form.GetType().Name = "ScreenSaverForm2" AndAlso form.InvokeRequired AndAlso form.Visible
                                         End Function))
        ' The list's handle is checked on the UI thread, again and again until it exists.
        Assert.True(ProgramRun.WaitUntil(Function() OnUi(form, Function() Ctl(Of ListView)(form, "LV").IsHandleCreated)))
        Return form
    End Function

    ''' <summary>A control of the form, by its designer name.</summary>
    Private Shared Function Ctl(Of T)(ByVal form As Form, ByVal name As String) As T
        ' The designer fields carry a leading underscore, so "LV" reads the field _LV.
        Return CType(ProgramRun.Field(form, "_" & name), T)
    End Function

    Private Shared Function OnUi(Of T)(ByVal form As Form, ByVal read As Func(Of T)) As T
        ' Invoke runs read on the UI thread and blocks until it returns. Its Object result is cast
        ' back to T.
        Return CType(form.Invoke(read), T)
    End Function

    Private Shared Sub OnUi(ByVal form As Form, ByVal action As Action)
        form.Invoke(action)
    End Sub

    Private Shared Sub Click(ByVal form As Form, ByVal button As String)
        ' Invoke blocks the test until the click's handler returns, so this helper cannot serve
        ' handlers that open a modal window.
        OnUi(form, Sub() Ctl(Of Button)(form, button).PerformClick())
    End Sub

    ''' <summary>A click whose handler waits for a window of its own (a dialog, a message box).</summary>
    Private Shared Function ClickLater(ByVal form As Form, ByVal button As String) As IAsyncResult
        ' BeginInvoke returns at once. The IAsyncResult's wait handle signals when the handler has
        ' returned.
        Return form.BeginInvoke(New Action(Sub() Ctl(Of Button)(form, button).PerformClick()))
    End Function

    Private Shared Sub Close(ByVal form As Form)
        form.Invoke(New Action(AddressOf form.Close))
    End Sub

    ''' <summary>Each row as "#|name|default mark|ticked".</summary>
    Private Shared Function Rows(ByVal form As Form) As String()
        ' Sub-items 1, 2 and 4 give the number, the name and the default mark, and Checked gives
        ' the tick.
        Return OnUi(form, Function() Ctl(Of ListView)(form, "LV").Items.Cast(Of ListViewItem)().Select(
            Function(i) String.Join("|", i.SubItems(1).Text, i.SubItems(2).Text, i.SubItems(4).Text, i.Checked.ToString())).ToArray())
    End Function

    ''' <summary>The path column (sub-item 3) of each row.</summary>
    Private Shared Function Paths(ByVal form As Form) As String()
        Return OnUi(form, Function() Ctl(Of ListView)(form, "LV").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text).ToArray())
    End Function

    ''' <summary>A control of Mono's file dialog window (the file name box, the Open button).</summary>
    Private Shared Function DialogPart(Of T)(ByVal dialog As FileDialog, ByVal name As String) As T
        ' The part is read from a private instance field of FileDialog, by the field's name.
        Return CType(GetType(FileDialog).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog), T)
    End Function

    ''' <summary>
    ''' What Mono's file dialog keeps of a use: its "FileDialog" settings in memory (written to
    ''' ~/.mono/mwf_config when the process ends) and the list ~/.recently-used. Dispose puts both back.
    ''' </summary>
    Private NotInheritable Class FileDialogTraces
        Implements IDisposable

        ''' <summary>
        ''' Mono's internal settings store is looked up by its type name in the forms assembly.
        ''' </summary>
        Private Shared ReadOnly Config As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")
        ''' <summary>
        ''' These are the values the dialog keeps under its class.
        ''' </summary>
        Private Shared ReadOnly Names As String() = {"Width", "Height", "X", "Y", "LastFolder", "FileNames"}
        ''' <summary>
        ''' The values as found at construction, with Nothing where a value was absent.
        ''' </summary>
        Private ReadOnly _values As Object()
        Private ReadOnly _recent As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".recently-used")
        ''' <summary>
        ''' This stays Nothing when the recent file did not exist before the test.
        ''' </summary>
        Private ReadOnly _recentData As Byte()

        Public Sub New()
            _values = Names.Select(Function(n) CallConfig("GetValue", n)).ToArray()
            If File.Exists(_recent) Then _recentData = File.ReadAllBytes(_recent)
        End Sub

        Private Shared Function CallConfig(ByVal method As String, ByVal ParamArray args As Object()) As Object
            ' "FileDialog" is put before the arguments as the class name.
            Dim all As Object() = {CObj("FileDialog")}.Concat(args).ToArray()
            ' The overload is picked by name and argument count. Single throws if no method, or
            ' more than one, matches.
            Return Config.GetMethods(BindingFlags.Static Or BindingFlags.Public).Single(
                Function(m) m.Name = method AndAlso m.GetParameters().Length = all.Length).Invoke(Nothing, all)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' If none of the values existed before, the whole class is removed instead of
            ' restoring each value.
            If _values.All(Function(v) v Is Nothing) Then
                CallConfig("RemoveClass")
            Else
                For i As Integer = 0 To Names.Length - 1
                    ' Values that existed are written back, and ones that did not are removed.
                    If _values(i) Is Nothing Then CallConfig("RemoveClassValue", Names(i)) Else CallConfig("SetValue", Names(i), _values(i))
                Next
            End If
            ' The recent file is restored byte for byte, or deleted if it was not there before.
            If _recentData Is Nothing Then File.Delete(_recent) Else File.WriteAllBytes(_recent, _recentData)
        End Sub
    End Class

End Class
