' Keeps a list of bindings between named settings and WinForms or Krypton controls, raw values, or
' IValueControl objects, and leaves the storage itself to the three abstract members. Each Bind or
' AddComputed call only appends a BindingEntry. LoadAll pushes stored values, or each entry's
' default, into the targets. SaveAll reads the targets back into storage, and ResetAll writes the
' defaults and then reloads. Optional change handlers store a control's value as soon as it
' changes and raise BindingChanged. LockEvent mutes those handlers while LoadAll is assigning
' values.
Imports ComponentFactory.Krypton.Toolkit

Public MustInherit Class SettingsBinder
    ''' <summary>
    ''' Chooses how LoadAll and SaveAll treat an entry's Target. Control entries are dispatched on
    ''' Kind to a control, Raw entries hold the stored value itself in Target, and Computed entries
    ''' go through IValueControl.Value.
    ''' </summary>
    Public Enum BindingMode
        Raw = 0
        Control = 1
        Computed = 2
    End Enum

    ''' <summary>
    ''' Only consulted for Control entries. NumericValue covers both NumericUpDown (Value) and
    ''' ComboBox (SelectedIndex), which are told apart by the target's runtime type.
    ''' </summary>
    Public Enum ControlKind
        ObjectValue = 0
        TextValue = 1
        CheckState = 2
        NumericValue = 3
        ListItems = 4
    End Enum

    ''' <summary>
    ''' Raised by the change handlers after the new value has been written, with the entry whose
    ''' Target fired the control event. LoadAll, SaveAll and ResetAll do not raise it.
    ''' </summary>
    Public Delegate Sub BindingChangedHandler(ByVal Setting As SettingsBinder.BindingEntry)
    Public Event BindingChanged As BindingChangedHandler

    Public MustOverride Function OpenSection(ByVal name As String) As SettingsBinder
    Public MustOverride Function GetValue(Of T)(ByVal name As String, ByVal defaultValue As T) As T
    ''' <summary>
    ''' Writes value under name. SaveAll, ResetAll and the change handlers all store through it.
    ''' </summary>
    Public MustOverride Sub SetValue(ByVal name As String, ByVal value As Object)

    ''' <summary>
    ''' When BindToCheckEvent is True, each CheckedChanged stores the new state at once and raises
    ''' BindingChanged; otherwise the box is only synchronised by LoadAll and SaveAll. Binding the
    ''' same box twice adds a second entry, but the handler only writes the first one it finds.
    ''' </summary>
    Public Sub BindCheckBox(ByVal Obj As CheckBox, ByVal Setting As String, ByVal DefaultValue As Boolean, ByVal BindToCheckEvent As Boolean)
        Dim ES = New BindingEntry
        ES.Mode = BindingMode.Control
        ES.Kind = ControlKind.CheckState
        ES.Target = Obj
        ES.Key = Setting
        ES.Value = DefaultValue
        EventSettings.Add(ES)
        If BindToCheckEvent Then
            AddHandler Obj.CheckedChanged, AddressOf EventActionCheck
        End If
    End Sub

    ''' <summary>
    ''' Binds without a change handler, so the state reaches storage only through SaveAll or
    ''' ResetAll.
    ''' </summary>
    Public Sub BindKryptonCheckBoxDefault(ByVal Obj As KryptonCheckBox, ByVal Setting As String, ByVal DefaultValue As Boolean)
        BindKryptonCheckBox(Obj, Setting, DefaultValue, False)
    End Sub

    Public Sub BindKryptonCheckBox(ByVal Obj As KryptonCheckBox, ByVal Setting As String, ByVal DefaultValue As Boolean, ByVal BindToCheckEvent As Boolean)
        Dim ES = New BindingEntry
        ES.Mode = BindingMode.Control
        ES.Kind = ControlKind.CheckState
        ES.Target = Obj
        ES.Key = Setting
        ES.Value = DefaultValue
        EventSettings.Add(ES)
        If BindToCheckEvent Then
            AddHandler Obj.CheckedChanged, AddressOf EventActionCheckKrypton
        End If
    End Sub

    ''' <summary>
    ''' The default is an Integer, while the change handler and SaveAll store the control's Decimal
    ''' Value. LoadAll accepts either because it converts with CDec.
    ''' </summary>
    Public Sub BindNumericUpDown(ByVal Obj As NumericUpDown, ByVal Setting As String, ByVal DefaultValue As Integer, ByVal BindToCheckEvent As Boolean)
        Dim ES = New BindingEntry
        ES.Mode = BindingMode.Control
        ES.Kind = ControlKind.NumericValue
        ES.Target = Obj
        ES.Key = Setting
        ES.Value = DefaultValue
        EventSettings.Add(ES)
        If BindToCheckEvent Then
            AddHandler Obj.ValueChanged, AddressOf EventActionNumericUpDown
        End If
    End Sub

    ''' <summary>
    ''' The setting holds SelectedIndex, not the item text, so a stored 2 selects whatever item is
    ''' third. A stored index beyond the item count makes the assignment throw, and LoadAll then
    ''' leaves the box as it was.
    ''' </summary>
    Public Sub BindComboBox(ByVal Obj As ComboBox, ByVal Setting As String, ByVal DefaultValue As Integer, ByVal BindToCheckEvent As Boolean)
        Dim ES = New BindingEntry
        ES.Mode = BindingMode.Control
        ES.Kind = ControlKind.NumericValue
        ES.Target = Obj
        ES.Key = Setting
        ES.Value = DefaultValue
        EventSettings.Add(ES)
        If BindToCheckEvent Then
            AddHandler Obj.SelectedIndexChanged, AddressOf EventActionComboBox
        End If
    End Sub
    ''' <summary>
    ''' Text and list bindings get no change handler, so edits reach storage only through SaveAll.
    ''' </summary>
    Public Sub BindTextBox(ByVal Obj As TextBox, ByVal Setting As String, ByVal DefaultValue As String)
        Dim ES = New BindingEntry
        ES.Mode = BindingMode.Control
        ES.Kind = ControlKind.TextValue
        ES.Target = Obj
        ES.Key = Setting
        ES.Value = DefaultValue
        EventSettings.Add(ES)
    End Sub
    ''' <summary>
    ''' LoadAll clears the list and adds one item per string of the stored sequence, in order. When
    ''' the key is absent, DefaultValue supplies the items.
    ''' </summary>
    Public Sub BindListView(ByVal Obj As ListView, ByVal Setting As String, ByVal DefaultValue() As String)
        Dim ES = New BindingEntry
        ES.Mode = BindingMode.Control
        ES.Kind = ControlKind.ListItems
        ES.Target = Obj
        ES.Key = Setting
        ES.Value = DefaultValue
        EventSettings.Add(ES)
    End Sub
    ''' <summary>
    ''' Target holds the value itself rather than a control. LoadAll replaces Target with the loaded
    ''' value and SaveAll writes Target back. Value types are rejected before any entry is added.
    ''' </summary>
    Public Sub BindObject(ByVal Obj As Object, ByVal Setting As String, ByVal DefaultValue As Object)
        If TypeOf Obj Is ValueType Then
            Throw New ArgumentException("Object must be a reference type")
        End If
        Dim ES = New BindingEntry
        ES.Mode = BindingMode.Raw
        ES.Kind = ControlKind.ObjectValue
        ES.Key = Setting
        ES.Value = DefaultValue
        ES.Target = Obj
        EventSettings.Add(ES)
    End Sub
    Public Function AddComputedValue(ByVal Obj As IValueControl, ByVal Setting As String, ByVal DefaultValue As Object) As BindingEntry
        Return AddComputedValueWithOptions(Obj, Setting, DefaultValue, False)
    End Function
    ''' <summary>
    ''' With OnlyGetValue True, the entry is still loaded by LoadAll but skipped by SaveAll and
    ''' ResetAll, so its stored value is not overwritten from here. The entry is returned so the
    ''' caller can keep a handle to it.
    ''' </summary>
    Public Function AddComputedValueWithOptions(ByVal Obj As IValueControl, ByVal Setting As String, ByVal DefaultValue As Object, ByVal OnlyGetValue As Boolean) As BindingEntry
        Dim NewEventSetting As New BindingEntry
        NewEventSetting.Mode = BindingMode.Computed
        NewEventSetting.Kind = ControlKind.ObjectValue
        NewEventSetting.Target = Obj
        NewEventSetting.Key = Setting
        NewEventSetting.Value = DefaultValue
        NewEventSetting.IsReadOnly = OnlyGetValue
        EventSettings.Add(NewEventSetting)
        Return NewEventSetting
    End Function

    ''' <summary>
    ''' Each read passes the entry's Value as the default, so a missing key loads the bound default.
    ''' LockEvent stays True for the whole loop so the Checked, Value and SelectedIndex assignments
    ''' do not trigger the change handlers and write back mid-load.
    ''' </summary>
    Public Sub LoadAll()
        LockEvent = True
        Dim chkbox As CheckBox
        Dim kr_chkbox As KryptonCheckBox
        Dim txtbox As TextBox
        Dim num As NumericUpDown
        Dim cob As ComboBox
        Dim list As ListView
        For Each Item In EventSettings
            ' A failure on one entry, such as a failed cast or a NumericUpDown value outside
            ' Minimum and Maximum, ends up here, and the loop moves on to the next entry.
            Try
                Select Case Item.Mode
                    Case BindingMode.Control
                        Select Case Item.Kind
                            Case ControlKind.CheckState
                                If TypeOf Item.Target Is CheckBox Then
                                    chkbox = CType(Item.Target, CheckBox)
                                    chkbox.Checked = CBool(GetValue(Of Object)(Item.Key, Item.Value))
                                ElseIf TypeOf Item.Target Is KryptonCheckBox Then
                                    kr_chkbox = CType(Item.Target, KryptonCheckBox)
                                    kr_chkbox.Checked = CBool(GetValue(Of Object)(Item.Key, Item.Value))
                                End If
                            Case ControlKind.TextValue
                                txtbox = CType(Item.Target, TextBox)
                                txtbox.Text = CStr(GetValue(Of Object)(Item.Key, Item.Value))

                            Case ControlKind.NumericValue
                                If TypeOf Item.Target Is NumericUpDown Then
                                    num = CType(Item.Target, NumericUpDown)
                                    num.Value = CDec(GetValue(Of Object)(Item.Key, Item.Value))
                                ElseIf TypeOf Item.Target Is ComboBox Then
                                    cob = CType(Item.Target, ComboBox)
                                    cob.SelectedIndex = CInt(GetValue(Of Object)(Item.Key, Item.Value))
                                End If
                            Case ControlKind.ListItems
                                list = CType(Item.Target, ListView)
                                list.Items.Clear()
                                ' Each element of the stored sequence is converted to String as it
                                ' is enumerated.
                                For Each i As String In CType(GetValue(Of Object)(Item.Key, Item.Value), System.Collections.IEnumerable)
                                    list.Items.Add(i)
                                Next
                        End Select
                    Case BindingMode.Raw
                        ' Only the entry's own field is replaced; the object originally passed to
                        ' BindObject is not touched.
                        Item.Target = GetValue(Of Object)(Item.Key, Item.Value)
                    Case BindingMode.Computed
                        CType(Item.Target, IValueControl).Value = GetValue(Of Object)(Item.Key, Item.Value)
                End Select
            Catch ex As Exception

            End Try
        Next
        LockEvent = False
    End Sub

    ''' <summary>
    ''' Reads every writable entry back from its target and stores it through SetValue. There is no
    ''' per-entry Try here, so the first failing cast or store ends the loop and later entries are
    ''' not saved.
    ''' </summary>
    Public Sub SaveAll()
        Dim chkbox As CheckBox
        Dim kr_chkbox As KryptonCheckBox
        Dim txtbox As TextBox
        Dim num As NumericUpDown
        Dim cob As ComboBox
        Dim list As ListView
        For Each Item In EventSettings
            If Item.IsReadOnly = False Then
                Select Case Item.Mode
                    Case BindingMode.Control
                        Select Case Item.Kind
                            Case ControlKind.CheckState
                                If TypeOf Item.Target Is CheckBox Then
                                    chkbox = CType(Item.Target, CheckBox)
                                    SetValue(Item.Key, chkbox.Checked)
                                ElseIf TypeOf Item.Target Is KryptonCheckBox Then
                                    kr_chkbox = CType(Item.Target, KryptonCheckBox)
                                    SetValue(Item.Key, kr_chkbox.Checked)
                                End If
                            Case ControlKind.TextValue
                                txtbox = CType(Item.Target, TextBox)
                                SetValue(Item.Key, txtbox.Text)
                            Case ControlKind.NumericValue
                                If TypeOf Item.Target Is NumericUpDown Then
                                    num = CType(Item.Target, NumericUpDown)
                                    SetValue(Item.Key, num.Value)
                                ElseIf TypeOf Item.Target Is ComboBox Then
                                    cob = CType(Item.Target, ComboBox)
                                    SetValue(Item.Key, cob.SelectedIndex)
                                End If
                            Case ControlKind.ListItems
                                list = CType(Item.Target, ListView)
                                ' The stored form is whatever UtilityHelper.GetItemTexts returns
                                ' for the list, and LoadAll enumerates it as strings.
                                SetValue(Item.Key, UtilityHelper.GetItemTexts(list))
                        End Select
                    Case BindingMode.Raw
                        SetValue(Item.Key, Item.Target)
                    Case BindingMode.Computed
                        SetValue(Item.Key, CType(Item.Target, IValueControl).Value)
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Overwrites each writable setting with its default and then calls LoadAll so the targets show
    ''' the defaults. For example, a check box bound with default True but saved as False is stored
    ''' as True again and re-checked. Read-only computed entries keep their stored value, yet are
    ''' still reloaded.
    ''' </summary>
    Public Sub ResetAll()
        For Each Item In EventSettings
            If Item.IsReadOnly = False Then
                SetValue(Item.Key, Item.Value)
            End If
        Next
        LoadAll()
    End Sub
    ''' <summary>
    ''' One binding. Target is the control, IValueControl or raw value, Key is the setting name, and
    ''' Value is the default, which is never updated to the current value.
    ''' </summary>
    Public NotInheritable Class BindingEntry
        Public Target As Object
        Public Key As String
        Public Value As Object
        Public Mode As BindingMode
        Public Kind As ControlKind
        Public IsReadOnly As Boolean
    End Class
    ''' <summary>
    ''' Kept in binding order. LoadAll and SaveAll walk it in that order, and the handlers stop at
    ''' the first entry whose Target is the sender.
    ''' </summary>
    Private EventSettings As New List(Of BindingEntry)
    ''' <summary>
    ''' True only while LoadAll runs; every change handler returns at once while it is set.
    ''' </summary>
    Private LockEvent As Boolean
    ''' <summary>
    ''' Finds the entry by reference to the sender, stores its Checked state under that key and
    ''' raises BindingChanged once. A sender with no entry is ignored.
    ''' </summary>
    Private Sub EventActionCheck(ByVal sender As Object, ByVal e As EventArgs)
        If LockEvent Then Exit Sub
        Dim Obj As CheckBox = CType(sender, CheckBox)
        For Each Item In EventSettings
            If Item.Target Is Obj Then
                SetValue(Item.Key, Obj.Checked)
                RaiseEvent BindingChanged(Item)
                Exit Sub
            Else
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same as EventActionCheck but for KryptonCheckBox senders, which need their own cast.
    ''' </summary>
    Private Sub EventActionCheckKrypton(ByVal sender As Object, ByVal e As EventArgs)
        If LockEvent Then Exit Sub
        Dim Obj As KryptonCheckBox = CType(sender, KryptonCheckBox)
        For Each Item In EventSettings
            If Item.Target Is Obj Then
                SetValue(Item.Key, Obj.Checked)
                RaiseEvent BindingChanged(Item)
                Exit Sub
            Else
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Stores the Decimal Value of the NumericUpDown that raised ValueChanged.
    ''' </summary>
    Private Sub EventActionNumericUpDown(ByVal sender As Object, ByVal e As EventArgs)
        If LockEvent Then Exit Sub
        Dim Obj As NumericUpDown = CType(sender, NumericUpDown)
        For Each Item In EventSettings
            If Item.Target Is Obj Then
                SetValue(Item.Key, Obj.Value)
                RaiseEvent BindingChanged(Item)
                Exit Sub
            Else
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Stores SelectedIndex, so a cleared selection is written as -1 and later loaded back as no
    ''' selection.
    ''' </summary>
    Private Sub EventActionComboBox(ByVal sender As Object, ByVal e As EventArgs)
        If LockEvent Then Exit Sub
        Dim Obj As ComboBox = CType(sender, ComboBox)
        For Each Item In EventSettings
            If Item.Target Is Obj Then
                SetValue(Item.Key, Obj.SelectedIndex)
                RaiseEvent BindingChanged(Item)
                Exit Sub
            Else
                Continue For
            End If
        Next
    End Sub
End Class
