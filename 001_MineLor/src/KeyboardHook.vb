''' <summary>
''' Global hotkeys seen through a low-level keyboard hook. Modifier state is tracked from key-down
''' and key-up messages.
''' </summary>
Public Class KeyboardHook : Inherits HookBase

    Private _handlers As List(Of HotKeyEventHandler)
    Private _modifiers As HotKeyModifiers
    Private _hotKeys As Dictionary(Of HotKey, [Delegate])

    Public Sub New()
        Me._handlers = New List(Of HotKeyEventHandler)
        Me._hotKeys = New Dictionary(Of HotKey, [Delegate])
    End Sub


    Public Custom Event HotKeyPressed As HotKeyEventHandler
        AddHandler(ByVal value As HotKeyEventHandler)
            Me._handlers.Add(value)
        End AddHandler
        RemoveHandler(ByVal value As HotKeyEventHandler)
            Me._handlers.Remove(value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal hotKey As HotKey)
            ' Each handler is started asynchronously, so handlers may run at the same time and in
            ' any order.
            For Each _Delegate As HotKeyEventHandler In Me._handlers
                If _Delegate IsNot Nothing Then
                    _Delegate.BeginInvoke(sender, hotKey, Nothing, Nothing)
                End If
            Next
        End RaiseEvent
    End Event

    Protected Overrides ReadOnly Property GetHookType() As HookKind
        Get
            Return HookKind.KeyboardLowLevel
        End Get
    End Property

    Public Sub Register(ByVal hotKey As HotKey, ByVal callback As KeyCallback)
        ' Dictionary.Add throws if the same hotkey is already registered.
        Me._hotKeys.Add(hotKey, callback)
    End Sub
    Public Sub RegisterInvoker(ByVal hotKey As HotKey, ByVal invoker As MethodInvoker)
        Me._hotKeys.Add(hotKey, invoker)
    End Sub
    Public Sub RegisterPlaceholder(ByVal hotKey As HotKey)
        Me._hotKeys.Add(hotKey, Nothing)
    End Sub
    Public Sub Unregister(ByVal hotKey As HotKey)
        Me._hotKeys.Remove(hotKey)
    End Sub


    Public Overrides Sub Install()
        MyBase.Install()
        ' Clears modifiers left over from an earlier install so keys held back then do not stick.
        Me._modifiers = HotKeyModifiers.None
    End Sub

    Protected Overrides Function ProcessHookMessage(ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        Dim _StructHookData As KeyboardHookData
        Dim _KeysResult As Keys
        Dim _intScanCode As Integer
        Dim _ThreadActionHotKey As Action(Of HotKey)
        Dim _DelegateHandler As [Delegate]

        _StructHookData = CType(Runtime.InteropServices.Marshal.PtrToStructure(lParam, GetType(KeyboardHookData)), KeyboardHookData)
        _KeysResult = _StructHookData.KeyCode
        ' 256 and 260 are WM_KEYDOWN and WM_SYSKEYDOWN, and 257 and 261 are the matching key-up
        ' messages. Keys pressed while Alt is held arrive as the SYS variants, so both must be
        ' handled.
        Select Case wParam.ToInt32()
            Case 256, 260  'tuong ung vs ham KeyDown
                'kiem tra xem co phai la 1 phim xac nhan hay khong
                'nếu bấm phím xác nhận thì bit xác nhan = 1.
                If _KeysResult = Keys.LMenu OrElse _KeysResult = Keys.RMenu Then
                    Me._modifiers = Me._modifiers Or HotKeyModifiers.Alt
                ElseIf _KeysResult = Keys.LControlKey OrElse _KeysResult = Keys.RControlKey Then
                    Me._modifiers = Me._modifiers Or HotKeyModifiers.Control
                ElseIf _KeysResult = Keys.LShiftKey OrElse _KeysResult = Keys.RShiftKey Then
                    Me._modifiers = Me._modifiers Or HotKeyModifiers.Shift
                ElseIf _KeysResult = Keys.LWin OrElse _KeysResult = Keys.RWin Then
                    Me._modifiers = Me._modifiers Or HotKeyModifiers.Windows
                Else
                    'detect Shift Key
                    'dam bao truong hop bam 1 phim Shift khac bit xac nhan van duoc bat
                    If KeyStateReader.GetKeyState(Keys.ShiftKey) = KeyStateReader.KeyState.Down Then
                        Me._modifiers = Me._modifiers Or HotKeyModifiers.Shift
                    End If

                    _intScanCode = _StructHookData.ScanCode
                    For Each _StructHotKey As HotKey In Me._hotKeys.Keys
                        ' The match is on scan code, not virtual key, and the modifiers must be
                        ' equal exactly. A hotkey for Ctrl+X does not fire on Ctrl+Shift+X.
                        If _StructHotKey.Modifiers = Me._modifiers AndAlso _StructHotKey.ScanCode = _intScanCode Then
                            _DelegateHandler = Me._hotKeys(_StructHotKey)
                            If _DelegateHandler IsNot Nothing Then
                                If TypeOf _DelegateHandler Is KeyCallback Then
                                    ' Callbacks run on the thread pool, so the hook procedure
                                    ' returns at once. A low-level hook that takes too long holds
                                    ' up keyboard input for the whole desktop. Callbacks therefore
                                    ' never run on the UI thread.
                                    DirectCast(_DelegateHandler, KeyCallback).BeginInvoke(_StructHotKey, Nothing, Nothing)
                                ElseIf TypeOf _DelegateHandler Is MethodInvoker Then
                                    DirectCast(_DelegateHandler, MethodInvoker).BeginInvoke(Nothing, Nothing)
                                End If
                            End If
                            ' The event is raised for every match, including keys registered with
                            ' no callback.
                            _ThreadActionHotKey = New Action(Of HotKey)(AddressOf Me.OnHotKeyDetected)
                            _ThreadActionHotKey.BeginInvoke(_StructHotKey, Nothing, Nothing)
                        End If
                    Next
                End If
            Case 257, 261 'tuong ung vs ham KeyUp
                'gia tri bit xac nhan sẽ giam neu phim xac nhan duops nhac len
                If _KeysResult = Keys.LMenu OrElse _KeysResult = Keys.RMenu Then
                    Me._modifiers = Me._modifiers And (Not HotKeyModifiers.Alt)
                ElseIf _KeysResult = Keys.LControlKey OrElse _KeysResult = Keys.RControlKey Then
                    Me._modifiers = Me._modifiers And (Not HotKeyModifiers.Control)
                ElseIf _KeysResult = Keys.LShiftKey OrElse _KeysResult = Keys.RShiftKey Then
                    Me._modifiers = Me._modifiers And (Not HotKeyModifiers.Shift)
                ElseIf _KeysResult = Keys.LWin OrElse _KeysResult = Keys.RWin Then
                    Me._modifiers = Me._modifiers And (Not HotKeyModifiers.Windows)
                End If
        End Select
        ' Returning False passes the key on, so a matched hotkey still reaches the focused
        ' program.
        Return False 'cho phép chương trình nhận message
    End Function
    Private Sub OnHotKeyDetected(ByVal hotKey As HotKey)
        RaiseEvent HotKeyPressed(Me, hotKey)
    End Sub
End Class
