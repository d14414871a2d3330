' Attaches a CommonText value and two on/off switches to objects on a design surface, then pushes
' the matching image and text onto those objects. The designer's Set calls fill a dictionary keyed
' by the object. ApplyImages and ApplyTexts walk that dictionary: SetImage picks the image slot by
' the object's type, and SetText hands the value to TranslationManager. The constructor subscribes
' to TranslationManager.LanguageChanging, so registered objects are retranslated when the language
' changes, unless the default language is in use. SetCommonText must run for an object before its
' enable switches are set, or those switches do not stick.
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports ComponentFactory.Krypton.Toolkit
Imports MineLor

<ProvideProperty("CommonText", GetType(Object))> _
<ProvideProperty("EnableText", GetType(Object))> _
<ProvideProperty("EnableImage", GetType(Object))> _
<ToolboxItem(True)> _
Public NotInheritable Class CommonTextProvider
    Inherits Component
    Implements IExtenderProvider

    ''' <summary>
    ''' Per-object settings. Both switches start True, so an object registered only through
    ''' SetCommonText gets both its image and its text applied.
    ''' </summary>
    Private Class ExtenderEntry
        ' Fields
        Public CommonText As CommonText
        Public EnableImage As Boolean = True
        Public EnableText As Boolean = True
    End Class

    ''' <summary>
    ''' Keyed by the extended object itself. An entry exists only after SetCommonText has been
    ''' called for that object, and nothing in this class removes one.
    ''' </summary>
    Private entries As Dictionary(Of Object, ExtenderEntry)

    Public Sub New()
        entries = New Dictionary(Of Object, ExtenderEntry)
        ' Every later LanguageChanging raise reruns the text pass in OnInvalidate for all
        ' registered objects.
        AddHandler TranslationManager.LanguageChanging, AddressOf OnInvalidate
    End Sub

    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
        ' True for every non-null object, since TypeOf ... Is Object fails only for Nothing, so
        ' the properties are offered on any component. Objects whose type SetImage does not
        ' recognise simply get no image.
        Return TypeOf extendee Is Object
    End Function

    <DefaultValue(GetType(CommonText), "None")> _
    Public Function GetCommonText(ByVal control As Object) As CommonText
        ' An unregistered object gives Nothing, which is the CommonText type's default value.
        If entries.ContainsKey(control) Then
            Return entries.Item(control).CommonText
        End If
        Return Nothing
    End Function

    <DefaultValue(True)> _
    Public Function GetEnableText(ByVal control As Object) As Boolean
        ' An object with no entry reports True, the same as a fresh entry, so the getter agrees
        ' with DefaultValue(True) whether or not the object is registered.
        Return ((Not entries.ContainsKey(control) OrElse entries.Item(control).EnableText))
    End Function

    <DefaultValue(True)> _
    Public Function GetEnableImage(ByVal control As Object) As Boolean
        Return ((Not entries.ContainsKey(control) OrElse entries.Item(control).EnableImage))
    End Function

    Public Sub SetCommonText(ByVal control As Object, ByVal value As CommonText)
        ' The first call for an object creates its entry with both switches at True; later calls
        ' only replace the value and leave the switches as they were.
        If entries.ContainsKey(control) Then
            entries.Item(control).CommonText = value
        Else
            entries.Add(control, New ExtenderEntry With {.CommonText = value})
        End If
    End Sub

    Public Sub SetEnableText(ByVal control As Object, ByVal value As Boolean)
        ' An object without an entry is ignored rather than registered, so a False set here before
        ' SetCommonText is lost.
        If entries.ContainsKey(control) Then
            entries.Item(control).EnableText = value
        End If
    End Sub

    Public Sub SetEnableImage(ByVal control As Object, ByVal value As Boolean)
        ' Same rule as SetEnableText: this takes effect only on an object that SetCommonText has
        ' already registered.
        If entries.ContainsKey(control) Then
            entries.Item(control).EnableImage = value
        End If
    End Sub

    ''' <summary>
    ''' Returns a fixed caption for eighteen of the CommonText values. Every other value falls to
    ''' Case Else and gets Nothing, including values that do have an icon in GetCommonIcon, such as
    ''' Back or Save.
    ''' </summary>
    Public Shared Function GetLocalizedText(ByVal flag As CommonText) As String
        Select Case flag
            Case CommonText.Add
                Return "Thêm"

            Case CommonText.Apply
                Return "Chấp nhận"

            Case CommonText.Cancel
                Return "Hủy bỏ"

            Case CommonText.Change
                Return "Thay đổi"

            Case CommonText.Delete
                Return "Xóa"

            Case CommonText.Down
                Return "Xuống"

            Case CommonText.Exit
                Return "Nghỉ"

            Case CommonText.Explore
                Return "Duyệt"

            Case CommonText.Left
                Return "Trái"

            Case CommonText.OK
                Return "Đồng ý"

            Case CommonText.Open
                Return "Mở"

            Case CommonText.Options
                Return "Lựa chọn"

            Case CommonText.Play
                Return "Chạy"

            Case CommonText.Preview
                Return "Xem thử"

            Case CommonText.Up
                Return "Lên"

            Case CommonText.Remove
                Return "Bỏ"

            Case CommonText.Right
                Return "Phải"

            Case CommonText.Search
                Return "Tìm"

            Case Else

        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a CommonText value to a Resources2 bitmap. Several values share one image; for example,
    ''' Apply, Change and OK all give OkImage. Any value not listed returns Nothing, and SetImage
    ''' assigns that as is, which clears the image.
    ''' </summary>
    Public Shared Function GetCommonIcon(ByVal flag As CommonText) As Bitmap
        Select Case flag
            Case CommonText.Add
                Return Resources2.AddImage

            Case CommonText.Apply
                Return Resources2.OkImage

            Case CommonText.Back
                Return Resources2.BackImage

            Case CommonText.Browse
                Return Resources2.OpenImage

            Case CommonText.Cancel
                Return Resources2.ExitImage

            Case CommonText.Change
                Return Resources2.OkImage

            Case CommonText.Check
                Return Resources2.SearchImage

            Case CommonText.Default
                Return Resources2.ResetImage

            Case CommonText.Delete
                Return Resources2.DeleteImage

            Case CommonText.DeselectAll
                Return Resources2.DeselectAllImage

            Case CommonText.Down
                Return Resources2.DownArrowImage

            Case CommonText.Exit
                Return Resources2.ExitImage

            Case CommonText.Explore
                Return Resources2.ExplorerImage

            Case CommonText.File
                Return Resources2.FileImage

            Case CommonText.Folder
                Return Resources2.FolderImage

            Case CommonText.GoToFile
                Return Resources2.ExplorerImage

            Case CommonText.GoToKey
                Return Resources2.RegJumpImage

            Case CommonText.Help
                Return Resources2.HelpImage

            Case CommonText.Information
                Return Resources2.InformationImage

            Case CommonText.Left
                Return Resources2.LeftArrowImage

            Case CommonText.Load
                Return Resources2.RunImage

            Case CommonText.Next
                Return Resources2.NextImage

            Case CommonText.OK
                Return Resources2.OkImage

            Case CommonText.Options
                Return Resources2.OptionsImage

            Case CommonText.Open
                Return Resources2.OpenImage

            Case CommonText.OpenFolder
                Return Resources2.ExplorerImage

            Case CommonText.Others
                Return Resources2.RunImage

            Case CommonText.Play
                Return Resources2.PlayImage

            Case CommonText.Preview
                Return Resources2.PlayImage

            Case CommonText.Properties
                Return Resources2.PropertiesImage

            Case CommonText.Recommended
                Return Resources2.WizardImage

            Case CommonText.Redo
                Return Resources2.RedoImage

            Case CommonText.Refresh
                Return Resources2.RefreshImage

            Case CommonText.Remove
                Return Resources2.DeleteImage

            Case CommonText.Rename
                Return Resources2.RenameImage

            Case CommonText.Reset
                Return Resources2.ResetImage

            Case CommonText.Restore
                Return Resources2.RestoreImage

            Case CommonText.Right
                Return Resources2.RightArrowImage

            Case CommonText.Run
                Return Resources2.RunImage

            Case CommonText.Save
                Return Resources2.SaveImage

            Case CommonText.Search
                Return Resources2.SearchImage

            Case CommonText.SelectAll
                Return Resources2.SelectAllImage

            Case CommonText.Start
                Return Resources2.PlayImage

            Case CommonText.Stop
                Return Resources2.StopImage

            Case CommonText.Undo
                Return Resources2.UndoImage

            Case CommonText.Up
                Return Resources2.UpArrowImage

            Case CommonText.Wizard
                Return Resources2.WizardImage

            Case CommonText.Warning
                Return Resources2.WarningImage

            Case Else

        End Select
        Return Nothing
    End Function

    Private Sub SetImage(ByVal control As Object)
        ' Chooses the image property by the object's runtime type, testing in the order written,
        ' so the first match wins. Krypton controls take the image through Values (ValuesPrimary
        ' for a header group), and HoverLabel takes it through LeadingImage. Objects of any other
        ' type are left untouched. entries.Item needs the key to exist; that holds because both
        ' callers pass keys read from the dictionary.
        If TypeOf control Is Button Then
            CType(control, Button).Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is PictureBox Then
            CType(control, PictureBox).Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is CheckBox Then
            CType(control, CheckBox).Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is ToolStripItem Then
            CType(control, ToolStripItem).Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is KryptonButton Then
            CType(control, KryptonButton).Values.Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is KryptonCheckBox Then
            CType(control, KryptonCheckBox).Values.Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is KryptonLinkLabel Then
            CType(control, KryptonLinkLabel).Values.Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is KryptonLabel Then
            CType(control, KryptonLabel).Values.Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is KryptonHeaderGroup Then
            CType(control, KryptonHeaderGroup).ValuesPrimary.Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is KryptonRadioButton Then
            CType(control, KryptonRadioButton).Values.Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is ButtonSpec Then
            CType(control, ButtonSpec).Image = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is HoverLabel Then
            CType(control, HoverLabel).LeadingImage = GetCommonIcon(entries.Item(control).CommonText)

        ElseIf TypeOf control Is Form Then
            ' A form needs an Icon rather than a Bitmap, so the image is first turned into an icon
            ' handle. A missing image leaves the form's icon as it was.
            Dim iconImage As Bitmap = GetCommonIcon(entries.Item(control).CommonText)
            If Not iconImage Is Nothing Then
                Try
                    Dim hIcon As IntPtr = iconImage.GetHicon
                    ' The form is given a clone of the handle-based icon, and only then is the
                    ' handle from GetHicon released with DestroyIcon. Any exception in this step
                    ' is caught and ignored.
                    CType(control, Form).Icon = CType(Icon.FromHandle(hIcon).Clone(), Icon)
                    NativeMethods2.DestroyIcon(hIcon)
                Catch
                End Try
            End If

        End If

    End Sub

    Private Sub SetText(ByVal control As Object)
        ' TranslationManager does the actual text assignment from the stored value. The EnableText
        ' check is left to the callers.
        TranslationManager.SetObjectText(control, entries.Item(control).CommonText)
    End Sub

    ''' <summary>
    ''' Must run after the Set calls for the images to reflect them. Entries whose EnableImage is
    ''' False are skipped.
    ''' </summary>
    Public Sub ApplyImages()
        For Each info As KeyValuePair(Of Object, ExtenderEntry) In entries
            If info.Value.EnableImage Then
                SetImage(info.Key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike ApplyTextsIfRuntime and OnInvalidate, this applies texts even when the default
    ''' language is in use.
    ''' </summary>
    Public Sub ApplyTexts()
        For Each info As KeyValuePair(Of Object, ExtenderEntry) In entries
            If info.Value.EnableText Then
                SetText(info.Key)
            End If
        Next
    End Sub

    Private Sub OnInvalidate()
        ' Same pass as ApplyTexts, but it returns without touching any control when
        ' TranslationManager.UseDefaultLanguage is True.
        If TranslationManager.UseDefaultLanguage Then Return
        For Each info As KeyValuePair(Of Object, ExtenderEntry) In entries
            If info.Value.EnableText Then
                SetText(info.Key)
            End If
        Next
    End Sub

    Public Sub ApplyTextsIfRuntime()
        ' With the default language in use this does nothing, leaving whatever text the objects
        ' already carry.
        If TranslationManager.UseDefaultLanguage Then Return
        ApplyTexts()
    End Sub

End Class
