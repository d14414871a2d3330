' A user control that edits a hotkey through four modifier check boxes and a key field TB,
' exposing the result both as a HotKey and as an Integer. Reading Value builds a HotKey from the
' controls and returns its integer form. Writing Value constructs a HotKey from the integer and
' pushes its modifiers and key back into the controls. The untyped IValueControl members forward
' to Value, and the control keeps no state of its own besides its child controls.
Partial Public NotInheritable Class HotKeySelector
    Inherits UserControl
    Implements IValueControl, MineLor.IValuable(Of Integer)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "IValueable"

    Private Property IValueControl_Value() As Object Implements IValueControl.Value
        Get
            Return Me.Value
        End Get
        Set(ByVal vValue As Object)
            ' CInt throws when the object cannot convert to Integer, while Nothing becomes 0.
            Me.Value = CInt(vValue)
        End Set
    End Property

    Private ReadOnly Property IValueControl_Type() As System.Type Implements IValueControl.Type
        Get
            Return GetType(Integer)
        End Get
    End Property

    Public Shadows Property Value() As Integer Implements MineLor.IValuable(Of Integer).Value
        Get
            Return HotKeyValue.Value
        End Get
        Set(ByVal value As Integer)
            HotKeyValue = New HotKey(value)
        End Set
    End Property

#End Region

    Public Shadows Property HotKeyValue() As HotKey
        Get
            Dim vValue As HotKeyModifiers
            ' vValue starts at zero, so with no box checked the modifiers are empty, and each
            ' checked box ORs in its own flag.
            If CBAlt.Checked Then vValue = vValue Or HotKeyModifiers.Alt
            If CBCtrl.Checked Then vValue = vValue Or HotKeyModifiers.Control
            If CBShift.Checked Then vValue = vValue Or HotKeyModifiers.Shift
            If CBWin.Checked Then vValue = vValue Or HotKeyModifiers.Windows

            Return New HotKey(vValue, TB.Value)
        End Get
        Set(ByVal value As HotKey)
            With value
                Dim vValue As HotKeyModifiers = .Modifiers

                ' Each flag is tested on its own, so a value such as Alt Or Shift checks both of
                ' those boxes and clears the other two.
                CBAlt.Checked = (vValue And HotKeyModifiers.Alt) <> 0
                CBCtrl.Checked = (vValue And HotKeyModifiers.Control) <> 0
                CBShift.Checked = (vValue And HotKeyModifiers.Shift) <> 0
                CBWin.Checked = (vValue And HotKeyModifiers.Windows) <> 0
                TB.Value = .Key
            End With
        End Set
    End Property
End Class
