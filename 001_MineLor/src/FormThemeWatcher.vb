Imports ComponentFactory.Krypton.Toolkit
Imports Microsoft.Win32

''' <summary>
''' The theme menu of a CommonForm: one item per palette mode, the one in use checked. Choosing
''' another mode stores it as the user's global palette (the value CommonForm.LoadSettings reads)
''' and raises ThemeChanged on the watcher of every attached form, so each form applies it.
''' </summary>
Public NotInheritable Class FormThemeWatcher
    Inherits ContextMenuStrip

    ''' <summary>
    ''' The registry value under the user's global key that holds the palette mode (the name of
    ''' CommonForm.CommonFormSetting.Pallete).
    ''' </summary>
    Private Const PaletteValueName As String = "Pallete"

    Private Shared ReadOnly _attached As New List(Of FormThemeWatcher)

    Private _form As Form

    ''' <summary>
    ''' Raised when the user has chosen another palette mode in the menu of any attached form.
    ''' </summary>
    Public Event ThemeChanged As EventHandler

    Public Sub New()
        For Each mode As PaletteModeManager In [Enum].GetValues(GetType(PaletteModeManager))
            ' Custom means "the palette object set in code", which a menu cannot supply.
            If mode.ToString() = "Custom" Then Continue For
            Dim item As New ToolStripMenuItem(mode.ToString())
            item.Tag = mode
            AddHandler item.Click, AddressOf Item_Click
            Me.Items.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Makes this watcher serve <paramref name="form"/>: it hears of theme changes made from any
    ''' attached form and is disposed together with the form.
    ''' </summary>
    Public Sub Attach(ByVal form As Form)
        If form Is Nothing Then Throw New ArgumentNullException("form")
        Detach()
        _form = form
        AddHandler _form.Disposed, AddressOf Form_Disposed
        SyncLock _attached
            _attached.Add(Me)
        End SyncLock
    End Sub

    Private Sub Detach()
        If _form Is Nothing Then Return
        RemoveHandler _form.Disposed, AddressOf Form_Disposed
        SyncLock _attached
            _attached.Remove(Me)
        End SyncLock
        _form = Nothing
    End Sub

    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As EventArgs)
        Me.Dispose()
    End Sub

    Private Shared Function GetCurrentMode() As PaletteModeManager
        Return RegistryHelper2.GetValue(Of PaletteModeManager)(AppRegistry.GetUserGlobalKey(), PaletteValueName, PaletteModeManager.Office2007Blue)
    End Function

    Protected Overrides Sub OnOpening(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim current As PaletteModeManager = GetCurrentMode()
        For Each item As ToolStripItem In Me.Items
            Dim menuItem As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If menuItem IsNot Nothing Then menuItem.Checked = current.Equals(menuItem.Tag)
        Next
        MyBase.OnOpening(e)
    End Sub

    Private Sub Item_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim mode As PaletteModeManager = DirectCast(DirectCast(sender, ToolStripItem).Tag, PaletteModeManager)
        If mode = GetCurrentMode() Then Return
        AppRegistry.GetUserGlobalKey().SetValue(PaletteValueName, CInt(mode), RegistryValueKind.DWord)

        Dim watchers As FormThemeWatcher()
        SyncLock _attached
            watchers = _attached.ToArray()
        End SyncLock
        If _form Is Nothing Then RaiseThemeChanged()
        For Each watcher As FormThemeWatcher In watchers
            watcher.Notify()
        Next
    End Sub

    Private Sub Notify()
        Dim form As Form = _form
        If form Is Nothing Then Return
        If form.IsHandleCreated AndAlso form.InvokeRequired Then
            form.BeginInvoke(New Action(AddressOf RaiseThemeChanged))
        Else
            RaiseThemeChanged()
        End If
    End Sub

    Private Sub RaiseThemeChanged()
        RaiseEvent ThemeChanged(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Detach()
        MyBase.Dispose(disposing)
    End Sub
End Class
