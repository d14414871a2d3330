Imports System.IO
Imports Microsoft.Win32

Friend NotInheritable Partial Class ScreenSaverForm2 : Inherits CommonForm
    Implements ITranslatable

#Region " Members "
    ''' <summary>
    ''' Registry string for ScreenSavers
    ''' </summary>
    Private Const DesktopKeyPath$ = "HKEY_CURRENT_USER\Control Panel\Desktop"
    ''' <summary>
    ''' ScreenSaver key
    ''' </summary>
    Private Const ScreenSaverValueName$ = "SCRNSAVE.EXE"
    ''' <summary>
    ''' Array of hand-added screensavers
    ''' </summary>
    Private AddedScreenSavers$()
    ''' <summary>
    ''' Array of selected screensavers
    ''' </summary>
    Private SelectedScreenSavers$()
    ''' <summary>
    ''' List view item checker
    ''' </summary>
    Private WithEvents Checker As ListViewSorter
#End Region

#Region " Construction & Destruction "
    ''' <summary>
    ''' Initialize the form
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        ' Sorting and checking are attached before any item exists, so the items that Reload adds
        ' are handled by the checker from the start.
        Me.Checker = ListViewSorter.Create(Me.LV)
        Me.LV.Sort()
        Me.CPOptions.MakeExpandable()
        ' The standard captions come first, as on a change of language, so the form's own section
        ' can still override them.
        Me.TTH.ApplyTextsIfRuntime()
        TranslationManager.RegisterComponent(Me)
        TranslationManager.TranslateComponent(Me)

        ' This runs last so the settings and list load into controls that are already localized.
        Me.Reload()
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Read the settings and fill the list
    ''' </summary>
    Private Sub Reload()
        ' A failure while reading is shown to the user and the list is still filled afterwards.
        Try
            Me.ReadSettings()
        Catch Ex As Exception
            MessageBox.Show(Ex.ToString)
        End Try
        ' The image list is cleared along with the items because each icon is keyed by its item's
        ' file path.
        Me.LV.Items.Clear()
        Me.IML.Images.Clear()
        ' Folder items come first and the hand-added paths from AddedScreenSavers come last, so the
        ' numbering follows this order.
        Me.PopulateScreenSaversIn(AppEnvironment.WindowsDirectory)
        Me.PopulateScreenSaversIn(ShellHelper.GetSpecialFolderPath(MineLor.Interop.Enums.CSIDL.System))
        Me.LoadItems(Me.AddedScreenSavers, False)
    End Sub

    ''' <summary>
    ''' Read program settings
    ''' </summary>
    Private Sub ReadSettings()
        ' BEGIN >> Read from registry
        Me.CBInstall.Checked = String.Compare(CStr(RegistryHelper.GetRawValue(
            ScreenSaverForm2.DesktopKeyPath,
            ScreenSaverForm2.ScreenSaverValueName
            )), AppEnvironment.ExecutablePath, True) = 0
        ' END >> Read from registry

        ' BEGIN >> Validate settings
        Me.AddedScreenSavers = {}
        ' Both arrays are reset so that a missing setting leaves an empty list instead of values
        ' from an earlier Reload.
        Me.SelectedScreenSavers = {}

        With ScreenSaverLauncher.GetHost().Settings.GetUserRegistryKey
            ' BEGIN >> Validate existence for screen savers
            If .HasValueOfKind(
                RandomScreenSaver.Setting.ScreenSavers.ToString,
                Microsoft.Win32.RegistryValueKind.MultiString
                ) Then
                Dim s As New List(Of String)
                For Each ss$ In CType(
                    .GetValue(RandomScreenSaver.Setting.ScreenSavers.ToString),
                    String()
                    )
                    ' Paths whose files no longer exist are dropped here, so they are also left
                    ' out the next time OK saves.
                    If File.Exists(ss) Then s.Add(ss)
                Next
                Me.AddedScreenSavers = s.ToArray
            End If
            ' END >> Validate existence for screen savers

            ' BEGIN >> Validate existence for selected screen savers
            If .HasValueOfKind(
                RandomScreenSaver.Setting.SelectedScreenSavers.ToString,
                Microsoft.Win32.RegistryValueKind.MultiString
                ) Then
                Dim s As New List(Of String)
                For Each ss$ In CType(
                    .GetValue(RandomScreenSaver.Setting.SelectedScreenSavers.ToString),
                    String()
                    )
                    ' The same existence filter applies to the selection. A vanished file
                    ' therefore loads unchecked or not at all.
                    If File.Exists(ss) Then s.Add(ss)
                Next
                Me.SelectedScreenSavers = s.ToArray
            End If
            ' END >> Validate existence for selected screen savers

            ' The check comes before the box takes the value: the box refuses one below its minimum.
            Dim Interval As Integer = .GetValue(Of Integer)(
                RandomScreenSaver.Setting.Interval.ToString,
                1
                )

            If Interval < 1 Then Interval = 1
            Me.NUD.Value = Interval

            Me.CBRandom.Checked = .GetValue(Of Boolean)(
                RandomScreenSaver.Setting.Random.ToString,
                False
                )
        End With
        ' END >> Validate settings
    End Sub

    ''' <summary>
    ''' Finds and lists screen savers on drive
    ''' </summary>
    ''' <param name="Path">Path to find screen savers</param>
    Private Sub PopulateScreenSaversIn(ByVal Path$)
        ' Only *.scr files directly in this folder are listed. Subfolders are not searched.
        Me.LoadItems(Directory.GetFiles(Path, "*.scr"), True)
    End Sub

    ''' <summary>
    ''' Loads files
    ''' </summary>
    ''' <param name="Fs">Files</param>
    ''' <param name="Defaults">Check if the file is default download path, or selected via the 'Add' button.</param>
    Private Sub LoadItems(ByVal Fs$(), ByVal Defaults As Boolean)
        ' The comparison ignores case, so the rotator's own file is never listed among the screen
        ' savers it rotates.
        For Each File$ In Fs
            ' BEGIN >> Check if file is valid
            If String.Compare(File, AppEnvironment.ExecutablePath, True) = 0 Then Continue For
            ' END >> Check if file is valid

            ' BEGIN >> Add items
            Dim I = Me.LV.Items.Add("")
            ' The count already includes the new item, so the numbers start at 1. For example, the
            ' third item added shows 3.
            I.SubItems.Add(Me.LV.Items.Count)
            ' When the version resource has no description, the file name is used instead. For
            ' example, C:\x\Bubbles.scr shows as Bubbles.
            Dim FN$ = FileVersionInfo.GetVersionInfo(File).FileDescription
            If FN Is Nothing OrElse FN.Length = 0 Then
                FN = Path.GetFileNameWithoutExtension(File)
            End If
            I.SubItems.Add(FN)
            ' Sub item 3 holds the full path. OK, Preview and Config all read it by that index, so
            ' the column order must stay fixed.
            I.SubItems.Add(File)
            Dim BMP = SystemHelper.ExtractIcon(File, 0, True)
            If BMP IsNot Nothing Then
                ' If the icon cannot be added, the item stays in the list without an image.
                Try
                    Me.IML.Images.Add(File, BMP)
                    I.ImageKey = File
                Catch
                End Try
            End If
            ' The tag marks folder items. Delete uses it to skip them, and OK uses it to keep them
            ' out of the saved list.
            Dim cI As New ItemTag With {.IsDefault = Defaults}
            If Defaults Then
                I.SubItems.Add("X")
            Else
                I.SubItems.Add("")
            End If
            I.Tag = cI
            ' The item is ticked only if its path is in the saved selection.
            I.Checked = StringListUtils.ContainsIgnoreCase(Me.SelectedScreenSavers, File)
            ' END >> Add items
        Next
    End Sub

    Private Structure ItemTag
        ''' <summary>
        ''' Represents whether the item came from a default screen saver folder
        ''' </summary>
        Dim IsDefault As Boolean
    End Structure

#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' Occurs when a file(s) need(s) to be added
    ''' </summary>
    Private Sub ButAdd_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButAdd.Click
        If Me.OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.LoadItems(Me.OFD.FileNames, False)
        End If
    End Sub

    ''' <summary>
    ''' Occurs when a file(s) need(s) to be removed
    ''' </summary>
    Private Sub ButDel_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButDel.Click
        For Each Item As ListViewItem In Me.LV.SelectedItems
            Dim CI = CType(Item.Tag, ItemTag)
            ' Items found in the scanned folders cannot be removed. They would come back on the
            ' next scan anyway.
            If Not CI.IsDefault Then Item.Remove()
        Next
        Me.UpdateIndex()
    End Sub

    ''' <summary>
    ''' Reset list
    ''' </summary>
    Private Sub ButCancel_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButCancel.Click
        ' This discards unsaved changes by loading the stored settings again. It does not undo the
        ' CBInstall choice.
        Me.Reload()
    End Sub

    ''' <summary>
    ''' Save the settings
    ''' </summary>
    Private Sub ButOK_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButOK.Click
        With ScreenSaverLauncher.GetHost().Settings.GetUserRegistryKey
            .SetValue(
                RandomScreenSaver.Setting.SelectedScreenSavers.ToString,
                ListHelper.CheckedItemsAsStrings(Me.LV, ListHelper.ListFormat.Checked, 3))

            ' Only hand-added paths are stored. Folder items are found again by scanning on every
            ' Reload.
            Dim SSs As New List(Of String)
            For Each Item As ListViewItem In Me.LV.Items
                Dim CI = CType(Item.Tag, ItemTag)
                If Not CI.IsDefault Then SSs.Add(Item.SubItems(3).Text)
            Next
            Me.AddedScreenSavers = SSs.ToArray

            .SetValue(RandomScreenSaver.Setting.ScreenSavers.ToString, Me.AddedScreenSavers)
            .SetValue(RandomScreenSaver.Setting.Interval.ToString, Me.NUD.Value)
            .SetValue(RandomScreenSaver.Setting.Random.ToString, Me.CBRandom.Checked)
        End With
    End Sub

    ''' <summary>
    ''' Run the screen saver
    ''' </summary>
    Private Sub ButPreview_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButPreview.Click
        If Me.LV.SelectedItems.Count > 0 Then
            Try
                Dim File As String = Me.LV.SelectedItems(0).SubItems(3).Text
                ' /S is the screen saver switch to run full screen.
                Process.Start(File, "/S")
            Catch Ex As Exception
                MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Show config dialog
    ''' </summary>
    Private Sub ButConfig_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButConfig.Click
        If Me.LV.SelectedItems.Count > 0 Then
            Try
                Dim File As String = Me.LV.SelectedItems(0).SubItems(3).Text
                ' With no arguments, a screen saver opens its settings dialog.
                Dim SI As New ProcessStartInfo(File)
                SI.UseShellExecute = False
                Process.Start(SI)
            Catch Ex As Exception
                MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub CBInstall_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
    CBInstall.CheckedChanged
        ' This takes effect as soon as the box is toggled, not on OK. ReadSettings also fires it
        ' whenever the loaded state differs from the current one.
        If Me.CBInstall.Checked Then
            Registry.SetValue(ScreenSaverForm2.DesktopKeyPath, ScreenSaverForm2.ScreenSaverValueName, AppEnvironment.ExecutablePath)
        Else
            ' Unticking does not restore an earlier choice. It always writes scrnsave.scr.
            Registry.SetValue(ScreenSaverForm2.DesktopKeyPath, ScreenSaverForm2.ScreenSaverValueName, "scrnsave.scr")
        End If
        ' WM_SETTINGCHANGE is broadcast so that running windows pick up the new screen saver
        ' value.
        NativeMethods.SendMessageTimeout(WindowHandles.HWND_BROADCAST, WindowMessage.WM_SETTINGCHANGE, IntPtr.Zero, IntPtr.Zero, SendFlags.SMTO_NORMAL, 0, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Renumber the items when the list changes
    ''' </summary>
    Private Sub Checker_ItemCheck(ByVal sender As Object, ByVal e As Object) _
    Handles LV.ItemChecked, Checker.ColumnSorted
        ' A header click sorts the rows once. The order is then the user's again (Up, Down and
        ' Reload keep it), because OK saves the ticked rows in list order.
        Me.LV.ListViewItemSorter = Nothing
        Me.UpdateIndex()
    End Sub

    ''' <summary>
    ''' Move listview items
    ''' </summary>
    Private Sub ButDown_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButDown.Click
        ListHelper.Move(Me.LV, CheckAction.Down)
        Me.UpdateIndex()
    End Sub

    ''' <summary>
    ''' Move listview items
    ''' </summary>
    Private Sub ButUp_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ButUp.Click
        ListHelper.Move(Me.LV, CheckAction.Up)
        Me.UpdateIndex()
    End Sub

    ''' <summary>
    ''' Updates the index
    ''' </summary>
    Private Sub UpdateIndex()
        ' Numbers follow display position. For example, an item moved from third to second place
        ' shows 2.
        For I = 0 To Me.LV.Items.Count - 1
            Me.LV.Items(I).SubItems.Item(1).Text = I + 1
        Next
    End Sub
#End Region

#Region " Localization "
    Private Sub ApplyTexts(ByVal context As ConfigNode) Implements ITranslatable.OnTranslated
    End Sub

    Private Sub CollectTexts(ByVal context As ConfigNode) Implements ITranslatable.OnTranslating
    End Sub

    Private Function GetLocalizationKey() As String Implements ITranslatable.TranslationKey
        Return "RandomScreenSaver.MainForm"
    End Function
#End Region

End Class
