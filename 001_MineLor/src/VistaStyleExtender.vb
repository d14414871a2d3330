''' <summary>
''' Designer extender that gives list views and tree views a VistaStyle property. Turning it on
''' records the control and hooks HandleCreated, so the Explorer theme is applied again whenever the
''' handle is recreated, and right away if the handle already exists. Turning it off only unhooks
''' the control. On Windows versions below 7, as reported by AppEnvironment, the handler does
''' nothing.
''' </summary>
<ComponentModel.ProvideProperty("VistaStyle", GetType(Control))> _
Public NotInheritable Class VistaStyleExtender
    Inherits ComponentModel.Component
    Implements ComponentModel.IExtenderProvider

#Region "Members"

    Private _controls As List(Of Control)

#End Region

#Region "Construction"

    Public Sub New()
        Me._controls = New List(Of Control)
    End Sub

#End Region

#Region "Methods"

#Region "Extender Provider"

    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements ComponentModel.IExtenderProvider.CanExtend
        If Not (TypeOf extendee Is ListView) AndAlso Not (TypeOf extendee Is TreeView) Then
            Return False
        End If
        Return True
    End Function

    <ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Public Function GetVistaStyle(ByVal target As Control) As Boolean
        Return Me._controls.Contains(target)
    End Function

    Public Sub SetVistaStyle(ByVal target As Control, ByVal value As Boolean)
        If value Then
            ' The Contains check stops the handler from being attached twice, which would style
            ' the control twice per handle.
            If Not (Me._controls.Contains(target)) Then
                Me._controls.Add(target)

                'Add, and Register HandleCreated Handler
                AddHandler target.HandleCreated, AddressOf Me.Control_HandleCreated

                If target.IsHandleCreated Then
                    Me.Control_HandleCreated(target, EventArgs.Empty)
                End If
            End If
        ElseIf (Me._controls.Contains(target)) Then
            ' Turning the option off does not undo a theme already applied to the live window.
            Me._controls.Remove(target)

            'Remove, and Un-register Event Handler
            RemoveHandler target.HandleCreated, AddressOf Me.Control_HandleCreated
        End If
    End Sub

#End Region

    Private Sub Control_HandleCreated(ByVal sender As Object, ByVal e As EventArgs)
        If AppEnvironment.WindowsVersion < OsVersionLevel.Win7 Then
            Return
        End If

        Dim target As Control = CType(sender, Control)
        Dim style As Integer
        If TypeOf target Is ListView Then
            ThemeInterop.SetWindowTheme(target.Handle, "explorer", Nothing)
        ElseIf TypeOf target Is TreeView Then
            ' Tree views first get extra style bits merged into their current extended style,
            ' which is read and written back so existing bits survive, and then the Explorer
            ' theme.
            style = NativeMethods2.SendMessage(target.Handle, CType(4397, WindowMessage), New IntPtr(0), New IntPtr(0)).ToInt32()
            style = style Or 32
            style = style Or 64
            NativeMethods2.SendMessage(target.Handle, CType(4396, WindowMessage), New IntPtr(0), New IntPtr(style))
            ThemeInterop.SetWindowTheme(target.Handle, "explorer", Nothing)
        End If
    End Sub

#End Region

End Class
