Imports System.ComponentModel

''' <summary>
''' Lets the user move a form by dragging controls on it with the left mouse button, as if they
''' were its title bar (for borderless forms).
''' </summary>
Public NotInheritable Class FormMover
    Inherits Component

    Private ReadOnly _controls As New List(Of Control)
    ''' <summary>
    ''' Cursor position minus form position when the drag began.
    ''' </summary>
    Private _grabOffset As Point
    Private _dragging As Boolean

    ''' <summary>
    ''' With <paramref name="value"/> True, dragging <paramref name="control"/> moves the form
    ''' that holds it; with False, the control no longer moves it.
    ''' </summary>
    Public Sub SetMovable(ByVal control As Control, ByVal value As Boolean)
        If control Is Nothing Then Throw New ArgumentNullException("control")
        If value = _controls.Contains(control) Then Return
        If value Then
            _controls.Add(control)
            AddHandler control.MouseDown, AddressOf Control_MouseDown
            AddHandler control.MouseMove, AddressOf Control_MouseMove
            AddHandler control.MouseUp, AddressOf Control_MouseUp
        Else
            _controls.Remove(control)
            RemoveHandler control.MouseDown, AddressOf Control_MouseDown
            RemoveHandler control.MouseMove, AddressOf Control_MouseMove
            RemoveHandler control.MouseUp, AddressOf Control_MouseUp
        End If
    End Sub

    Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Return
        Dim form As Form = DirectCast(sender, Control).FindForm()
        If form Is Nothing Then Return
        Dim cursor As Point = Control.MousePosition
        _grabOffset = New Point(cursor.X - form.Left, cursor.Y - form.Top)
        _dragging = True
    End Sub

    Private Sub Control_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Not _dragging Then Return
        If e.Button <> MouseButtons.Left Then
            _dragging = False
            Return
        End If
        Dim form As Form = DirectCast(sender, Control).FindForm()
        If form Is Nothing Then Return
        Dim cursor As Point = Control.MousePosition
        form.Location = New Point(cursor.X - _grabOffset.X, cursor.Y - _grabOffset.Y)
    End Sub

    Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then _dragging = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            For Each control As Control In _controls.ToArray()
                SetMovable(control, False)
            Next
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
