' Wraps one native window handle and exposes Win32 window operations as properties and methods,
' each forwarding to NativeMethods2, GdiMethods or WinForms helpers on every access. Only the
' owning Process, the child lists and a hidden owner window are cached; everything else is read
' from the system each time. Shared factory functions turn handles from desktop, foreground,
' point, DC or search queries into wrappers, returning Nothing for a zero handle. Opacity,
' TransparencyKey and the Layered extended style are coupled, so each setter checks the other
' before dropping the style. Style reads and writes pick the pointer-sized or 32-bit window-long
' call by SystemHelper.Is64BitOperatingSystem, and device contexts obtained here must go back
' through ReleaseDeviceContext.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public NotInheritable Class Window2
    Implements IWin32Window, IDisposable

    ''' <summary>
    ''' Used by Redraw() and RedrawRegion. It invalidates and erases the window, its frame and all
    ''' children, then repaints at once instead of waiting for the message queue.
    ''' </summary>
    Public Const DefaultRedrawFlags As RedrawFlags = RedrawFlags.Invalidate Or RedrawFlags.EraseBackground Or RedrawFlags.AllChildren Or RedrawFlags.UpdateNow Or RedrawFlags.Frame

    ''' <summary>
    ''' Set once by the constructor and forwarded unchanged by every call. IsValid is the way to
    ''' learn whether the window still exists.
    ''' </summary>
    Private _handle As IntPtr
    ''' <summary>
    ''' Cached on first use of WindowProcess and released by Dispose.
    ''' </summary>
    Private _process As Process
    ''' <summary>
    ''' Created lazily by ChildWindows with no filters, and left empty until Populate runs, for
    ''' instance through RefreshChildWindows.
    ''' </summary>
    Private _childWindows As WindowList
    ''' <summary>
    ''' Hidden tool window created on demand by HiddenOwner and assigned as owner when
    ''' SetShownInTaskbar(False) hides the taskbar button.
    ''' </summary>
    Private _ownerWindow As NativeWindow
    ''' <summary>
    ''' Filtered list cached by EnumerateChildren; its filters are fixed by the first call.
    ''' </summary>
    Private _allChildWindows As WindowList

    ''' <summary>
    ''' Built once when the type is initialised. IsTopLevel compares parent handles against it.
    ''' </summary>
    Public Shared ReadOnly _desktop As Window2 = FromHandle(NativeMethods2.GetDesktopWindow())
    ''' <summary>
    ''' Nothing when no shell window handle exists, because FromHandle maps zero to Nothing.
    ''' </summary>
    Public Shared ReadOnly _shellWindow As Window2 = FromHandle(NativeMethods2.GetShellWindow())

    ''' <summary>
    ''' Returns a new wrapper on each call, unlike the shared _desktop field.
    ''' </summary>
    Public Shared Function GetDesktop() As Window2
        Return FromHandle(NativeMethods2.GetDesktopWindow())
    End Function

    Public Shared Function GetTopWindow() As Window2
        Return FromHandle(NativeMethods2.GetTopWindow(IntPtr.Zero))
    End Function

    Public Shared Function GetActive() As Window2
        Return FromHandle(NativeMethods2.GetActiveWindow())
    End Function

    Public Shared Sub SetActive(window As Window2)
        NativeMethods2.SetActiveWindow(window.Handle)
    End Sub

    Public Shared Function GetForeground() As Window2
        Return FromHandle(NativeMethods2.GetForegroundWindow())
    End Function

    Public Shared Sub SetForeground(window As Window2)
        NativeMethods2.SetForegroundWindow(window.Handle)
    End Sub

    ''' <summary>
    ''' The point is in screen coordinates, as FromCursor supplies from Control.MousePosition.
    ''' </summary>
    Public Shared Function FromPoint(point As Point) As Window2
        Return FromHandle(NativeMethods2.WindowFromPoint(CType(point, NativePoint)))
    End Function

    Public Shared Function FromCursor() As Window2
        Return FromPoint(Control.MousePosition)
    End Function

    Public Shared Function FromDC(hdc As IntPtr) As Window2
        Return FromHandle(NativeMethods2.WindowFromDC(hdc))
    End Function

    ''' <summary>
    ''' Every call creates a new wrapper, and Window2 keeps reference equality. Two wrappers of one
    ''' window therefore match only by comparing Handle, as IsDescendantOf does. Only zero is
    ''' rejected; any other value is wrapped whether or not the window exists.
    ''' </summary>
    Public Shared Function FromHandle(windowHandle As IntPtr) As Window2
        If windowHandle = IntPtr.Zero Then
            Return Nothing
        End If
        Return New Window2(windowHandle)
    End Function

    Public Shared Sub ReleaseMouseCapture()
        NativeMethods2.ReleaseCapture()
    End Sub

    ''' <summary>
    ''' A zero parent makes FindWindowEx search top-level windows. Per that API, a Nothing class
    ''' name or title matches any value.
    ''' </summary>
    Public Shared Function Find(className As String, title As String) As Window2
        Return FromHandle(NativeMethods2.FindWindowEx(IntPtr.Zero, IntPtr.Zero, className, title))
    End Function

    Public Sub New(windowHandle As IntPtr)
        _handle = windowHandle
    End Sub

    Public Sub New(window As IWin32Window)
        Me.New(window.Handle)
    End Sub

    ''' <summary>
    ''' Reports 255 when the window lacks the Layered style, or when the stored attributes lack the
    ''' Alpha flag (for example, only a color key is set). Throws Win32Exception when the attribute query fails.
    ''' </summary>
    Public Property Opacity As Byte
        Get
            Dim alpha As Byte
            Dim flags As LayeredWindowFlags
            ' Without the Layered style no attributes are read at all. The opaque case costs a
            ' single style query.
            If HasExtendedStyle(ExtendedWindowStyles.Layered) Then
                Dim colorKey As Integer = 0
                If Not NativeMethods2.GetLayeredWindowAttributes(_handle, colorKey, alpha, flags) Then
                    Throw New Win32Exception()
                End If
                If (flags And LayeredWindowFlags.Alpha) <> 0 Then
                    Return alpha
                End If
            End If
            Return 255
        End Get
        Set(value As Byte)
            ' Returning to 255 drops the Layered style only while no TransparencyKey is active, so a
            ' color key survives a return to full opacity.
            If value = 255 Then
                If TransparencyKey = Color.Transparent Then
                    SetExtendedStyleFlag(ExtendedWindowStyles.Layered, False)
                End If
            Else
                ' The style is added before the attributes are set. The attributes call passes
                ' zero as the color key and only the Alpha flag.
                SetExtendedStyleFlag(ExtendedWindowStyles.Layered, True)
                NativeMethods2.SetLayeredWindowAttributes(_handle, 0, value, LayeredWindowFlags.Alpha)
            End If
        End Set
    End Property

    Public Property Bounds As NativeRect
        Get
            Dim rect As NativeRect
            NativeMethods2.GetWindowRect(Handle, rect)
            Return rect
        End Get
        Set(value As NativeRect)
            ' Width and height come from NativeRect.Width() and Height(). NoZOrder, NoActivate and
            ' NoOwnerZOrder keep stacking and focus unchanged while the window moves and resizes
            ' in one call.
            NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, value.Left, value.Top, value.Width(), value.Height(), SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.NoOwnerZOrder Or SetWindowPosFlags.NoSendChanging)
        End Set
    End Property

    Public ReadOnly Property BorderSize As Size
        Get
            If (Style And WindowStyles.ThickFrame) <> 0 Then
                Return SystemInformation.FrameBorderSize
            End If
            If (ExtendedStyle And ExtendedWindowStyles.ToolWindow) <> 0 Then
                Return SystemInformation.FixedFrameBorderSize
            End If
            Dim borderHeight As Integer
            ' For other frames the border is measured from WindowInfo. Width is the gap between
            ' the client and window left edges, and height is the gap between the bottom edges,
            ' falling back to the width when there is no bottom gap. Example: window left 100 and
            ' client left 108 give width 8; equal bottoms give height 0, so the result is 8 by 8.
            Dim info As NativeWindowInfo = WindowInfo
            Dim borderWidth As Integer = info.rcClient.Left - info.rcWindow.Left
            borderHeight = info.rcWindow.Bottom - info.rcClient.Bottom
            If borderHeight <= 0 Then
                borderHeight = borderWidth
            End If
            Return New Size(borderWidth, borderHeight)
        End Get
    End Property

    Public Property Title As String
        Get
            Dim length As Integer
            ' A 1024-character buffer caps the title. GetWindowText returns the copied length, and
            ' Remove trims the remaining padding. A call that copies nothing returns 0, which
            ' yields an empty string.
            Dim text As String = New String(ChrW(0), 1024)
            length = NativeMethods2.GetWindowText(_handle, text, 1024)
            Return text.Remove(length)
        End Get
        Set(value As String)
            NativeMethods2.SetWindowText(_handle, value)
        End Set
    End Property

    Public ReadOnly Property ChildWindows As WindowList
        Get
            If _childWindows Is Nothing Then
                _childWindows = New WindowList(_handle)
            End If
            Return _childWindows
        End Get
    End Property

    Public ReadOnly Property ClientBounds As NativeRect
        Get
            Dim rect As NativeRect
            NativeMethods2.GetClientRect(Handle, rect)
            Return rect
        End Get
    End Property

    Public ReadOnly Property ClassName As String
        Get
            ' RealGetWindowClass fills a 1024-character buffer, which
            ' StringCutter.StripAfterSeparator then cuts. IsMenu and ToString depend on this
            ' value.
            Dim name As String = New String(ChrW(0), 1024)
            NativeMethods2.RealGetWindowClass(Handle, name, 1024)
            Return StringCutter.StripAfterSeparator(name)
        End Get
    End Property

    Public Function IsEnabled() As Boolean
        Return NativeMethods2.IsWindowEnabled(_handle)
    End Function

    Public Sub SetEnabled(value As Boolean)
        NativeMethods2.EnableWindow(_handle, value)
    End Sub

    Public Property ScrollInfo As NativeScrollInfo
        Get
            Dim info As New NativeScrollInfo()
            ' fMask All requests every field. The same Quality.Normal value selects the bar for
            ' both read and write, and the setter passes True so the bar is redrawn.
            info.fMask = ScrollInfoMask.All
            NativeMethods2.GetScrollInfo(_handle, Quality.Normal, info)
            Return info
        End Get
        Set(value As NativeScrollInfo)
            NativeMethods2.SetScrollInfo(_handle, Quality.Normal, value, True)
        End Set
    End Property

    Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
        Get
            Return _handle
        End Get
    End Property

    Public Function HasVisibleTitleBar() As Boolean
        ' rgstate(0) holds the state of the title bar itself, and the bar counts as visible when
        ' its Invisible bit is clear. TitleBarInfo throws Win32Exception if the query fails.
        Return (TitleBarInfo.rgstate(0) And AccessibleStates.Invisible) = 0
    End Function

    Public Property Height As Integer
        Get
            Dim rect As NativeRect
            NativeMethods2.GetWindowRect(Handle, rect)
            Return rect.Bottom - rect.Top
        End Get
        Set(value As Integer)
            ' NoMove makes the 0, 0 position ignored, and the current Width is re-read so only the
            ' height changes. The Width setter mirrors this with Height.
            NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, 0, 0, Width, value, SetWindowPosFlags.NoMove Or SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.NoOwnerZOrder Or SetWindowPosFlags.NoSendChanging Or SetWindowPosFlags.DeferErase)
        End Set
    End Property

    ''' <summary>
    ''' Tries three sources in order: the window message, then NativeMethods2.ReadClassLong with a
    ''' small or large index, then the icon of the owning process's executable. The wParam pair 2/1
    ''' matches the one SetIconHandle sends.
    ''' </summary>
    Public Function GetIcon(Optional small As Boolean = False) As Icon
        Dim iconHandle As IntPtr = SendMessage(WindowMessage.GetIcon, New IntPtr(If(small, 2, 1)), IntPtr.Zero)
        If iconHandle = IntPtr.Zero Then
            iconHandle = NativeMethods2.ReadClassLong(_handle, If(small, ClassLongIndex.GCLP_HICONSM, ClassLongIndex.GCLP_HICON))
        End If
        Dim result As Icon
        If iconHandle = IntPtr.Zero Then
            ' The last fallback asks SystemHelper.GetFileIcon for the executable's icon. A leading
            ' \??\ prefix on the module path is removed first, and the large-icon argument is the
            ' inverse of small.
            Dim fileName As String = WindowProcess.MainModule.FileName
            If fileName.StartsWith("\??\") Then
                fileName = fileName.Substring(4)
            End If
            Return SystemHelper.GetFileIcon(fileName, Not small)
        End If
        ' Icon.FromHandle failures are caught, so callers get Nothing instead of an exception for
        ' a handle that cannot be wrapped.
        Try
            result = Icon.FromHandle(iconHandle)
        Catch ex As Exception
            result = Nothing
        End Try
        Return result
    End Function

    Public Sub SetIcon(small As Boolean, value As Icon)
        SetIconHandle(small, value.Handle)
    End Sub

    Public Sub SetIconHandle(small As Boolean, value As IntPtr)
        SendMessage(WindowMessage.SetIcon, New IntPtr(If(small, 2, 1)), value)
    End Sub

    ''' <summary>
    ''' Tests only the Border bit. DrawBorder and InvertFrame use it to choose between the window
    ''' rectangle and the window region.
    ''' </summary>
    Public ReadOnly Property HasFrameStyle As Boolean
        Get
            Return HasStyle(WindowStyles.Border)
        End Get
    End Property

    Public ReadOnly Property IsMinimized As Boolean
        Get
            Return NativeMethods2.IsIconic(_handle)
        End Get
    End Property

    Public ReadOnly Property IsMenu As Boolean
        Get
            ' #32768 is the system class name of popup menus.
            Return ClassName = "#32768"
        End Get
    End Property

    Public ReadOnly Property IsTopLevel As Boolean
        Get
            ' GetAncestor with Parent reports the desktop as the parent of a top-level window.
            ' Comparing against the shared _desktop handle therefore separates top-level windows
            ' from children, and WindowList uses this for its desktopOnly filter.
            Return GetParentHandle() = _desktop.Handle
        End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            Return NativeMethods2.IsWindow(_handle)
        End Get
    End Property

    Public ReadOnly Property IsMaximized As Boolean
        Get
            Return NativeMethods2.IsZoomed(_handle)
        End Get
    End Property

    Public Property Location As Point
        Get
            Dim rect As NativeRect
            NativeMethods2.GetWindowRect(Handle, rect)
            Return New Point(rect.Left, rect.Top)
        End Get
        Set(value As Point)
            NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, value.X, value.Y, 0, 0, SetWindowPosFlags.NoSize Or SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate)
        End Set
    End Property

    Public Property Menu As IntPtr
        Get
            Return NativeMethods2.GetMenu(_handle)
        End Get
        Set(value As IntPtr)
            NativeMethods2.SetMenu(_handle, value)
        End Set
    End Property

    Public ReadOnly Property CurrentMonitor(Optional flags As MonitorDefaultFlags = MonitorDefaultFlags.DefaultToNearest) As MonitorInfo
        Get
            Return MonitorInfo.GetMonitorFromWindow(_handle, flags)
        End Get
    End Property

    Public ReadOnly Property ClientTopOffset As Integer
        Get
            Dim info As NativeWindowInfo = WindowInfo
            Return info.rcClient.Top - info.rcWindow.Top
        End Get
    End Property

    Public Property OpacityPercent As Byte
        Get
            ' Reading scales through 255 and rounds with CByte: Opacity 128 gives 128*100/255 =
            ' 50.2, which becomes 50.
            Return CByte(Opacity * 100 / 255)
        End Get
        Set(value As Byte)
            ' Writing 50 gives 255*50/100 = 127.5, which CByte rounds to the even 128. Values
            ' above 100 exceed Byte, and CByte then throws OverflowException.
            Opacity = CByte(255 * value / 100)
        End Set
    End Property

    Public ReadOnly Property Owner As Window2
        Get
            ' GetWindow with Owner returns the owner. GetParent and GetParentHandle use
            ' GetAncestor with Parent, which for top-level windows is the desktop.
            Return FromHandle(NativeMethods2.GetWindow(_handle, WindowRelation.Owner))
        End Get
    End Property

    Public Function GetParent() As Window2
        Return FromHandle(NativeMethods2.GetAncestor(_handle, AncestorRelation.Parent))
    End Function

    Public Sub SetParent(parent As Window2)
        NativeMethods2.SetParent(_handle, parent.Handle)
    End Sub

    Public Function GetParentHandle() As IntPtr
        Return NativeMethods2.GetAncestor(_handle, AncestorRelation.Parent)
    End Function

    Public Sub SetParentHandle(parentHandle As IntPtr)
        NativeMethods2.SetParent(_handle, parentHandle)
    End Sub

    Public ReadOnly Property WindowProcess As Process
        Get
            If _process Is Nothing Then
                ' Looked up once by ProcessId and then cached. Later calls return the same Process
                ' until Dispose clears it.
                _process = Diagnostics.Process.GetProcessById(ProcessId)
            End If
            Return _process
        End Get
    End Property

    Public ReadOnly Property ProcessId As Integer
        Get
            Dim id As Integer
            ' GetWindowThreadProcessId writes the process id to its out argument. Its return
            ' value, the thread id, is what ThreadId uses.
            NativeMethods2.GetWindowThreadProcessId(_handle, id)
            Return id
        End Get
    End Property

    Public Function GetRegion() As Region
        Dim regionHandle As IntPtr = GetRegionHandle()
        ' GetRegion owns the handle it gets from GetRegionHandle and deletes it once
        ' Region.FromHrgn has built the managed Region.
        Dim result As Region = Region.FromHrgn(regionHandle)
        GdiMethods.DeleteObject(regionHandle)
        Return result
    End Function

    Public Sub SetRegion(value As Region)
        ' GetHrgn needs a Graphics, so one is made over the window DC. The region handle is
        ' released right after SetWindowRgn. The Using block disposes the Graphics before the DC
        ' goes back through ReleaseDeviceContext.
        Dim hdc As IntPtr = GetWindowDeviceContext()
        Using g As Graphics = Graphics.FromHdc(hdc)
            Dim regionHandle As IntPtr = value.GetHrgn(g)
            NativeMethods2.SetWindowRgn(_handle, regionHandle, True)
            value.ReleaseHrgn(regionHandle)
        End Using
        ReleaseDeviceContext(hdc)
    End Sub

    ''' <summary>
    ''' A new region is created on every call and the caller owns it. GetRegion, DrawBorder and
    ''' InvertFrame delete theirs with DeleteObject.
    ''' </summary>
    Public Function GetRegionHandle() As IntPtr
        ' Starts as an empty 0,0,0,0 region, which GetWindowRgn fills with a copy of the window
        ' region. The result of that call is not checked.
        Dim regionHandle As IntPtr = GdiMethods.CreateRectRgn(0, 0, 0, 0)
        NativeMethods2.GetWindowRgn(_handle, regionHandle)
        Return regionHandle
    End Function

    Public Sub SetRegionHandle(value As IntPtr)
        ' The True argument asks the system to redraw the window after the region changes.
        NativeMethods2.SetWindowRgn(_handle, value, True)
    End Sub

    Public ReadOnly Property RootOwner As Window2
        Get
            Return FromHandle(NativeMethods2.GetAncestor(_handle, AncestorRelation.RootOwner))
        End Get
    End Property

    Public ReadOnly Property Root As Window2
        Get
            Return FromHandle(NativeMethods2.GetAncestor(_handle, AncestorRelation.Root))
        End Get
    End Property

    ''' <summary>
    ''' The order of the tests matters: any owner hides the window, then AppWindow shows it, then
    ''' ToolWindow hides it. Everything else is shown.
    ''' </summary>
    Public Function IsShownInTaskbar() As Boolean
        If Owner IsNot Nothing Then
            Return False
        End If
        Dim windowStyle As ExtendedWindowStyles = ExtendedStyle
        If (windowStyle And ExtendedWindowStyles.AppWindow) <> 0 Then
            Return True
        End If
        If (windowStyle And ExtendedWindowStyles.ToolWindow) <> 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Hiding assigns this wrapper's hidden owner through WindowLongIndex.Owner, because an owned
    ''' window reports False above. Showing undoes only that owner. A window owned by some other
    ''' window is left as it is.
    ''' </summary>
    Public Sub SetShownInTaskbar(value As Boolean)
        ' Returns early when IsShownInTaskbar already matches, so the owner changes only on an
        ' actual switch.
        If IsShownInTaskbar() = value Then
            Return
        End If
        Dim currentOwner As Window2 = Owner
        If value Then
            ' An unowned window that reports False must have ToolWindow without AppWindow. Adding
            ' AppWindow makes IsShownInTaskbar return True.
            If currentOwner Is Nothing Then
                SetExtendedStyleFlag(ExtendedWindowStyles.AppWindow, True)
            ElseIf currentOwner.Handle = HiddenOwner.Handle Then
                ' Clears the owner with the pointer-sized or 32-bit setter according to
                ' SystemHelper.Is64BitOperatingSystem, the same split Style uses.
                If SystemHelper.Is64BitOperatingSystem Then
                    NativeMethods2.SetWindowLongPtr(_handle, WindowLongIndex.Owner, IntPtr.Zero)
                Else
                    NativeMethods2.SetWindowLong(_handle, WindowLongIndex.Owner, 0)
                End If
                ' A visible window is hidden and shown again after its owner changes; a hidden
                ' window stays hidden.
                If IsVisible() Then
                    SetVisible(False)
                    SetVisible(True)
                End If
            End If
        ElseIf SystemHelper.Is64BitOperatingSystem Then
            ' On this path the window has no owner, because an owned window already reports False.
            ' The hidden owner is simply assigned, and HiddenOwner creates it on first use.
            NativeMethods2.SetWindowLongPtr(_handle, WindowLongIndex.Owner, HiddenOwner.Handle)
        Else
            NativeMethods2.SetWindowLong(_handle, WindowLongIndex.Owner, HiddenOwner.Handle.ToInt32())
        End If
    End Sub

    Public Property Size As Size
        Get
            Dim rect As NativeRect
            NativeMethods2.GetWindowRect(Handle, rect)
            Return New Size(rect.Right - rect.Left, rect.Bottom - rect.Top)
        End Get
        Set(value As Size)
            ' As in Height, NoMove makes the zero position ignored, and DeferErase and
            ' NoSendChanging are passed as well.
            NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, 0, 0, value.Width, value.Height, SetWindowPosFlags.NoMove Or SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.NoOwnerZOrder Or SetWindowPosFlags.NoSendChanging Or SetWindowPosFlags.DeferErase)
        End Set
    End Property

    Public Property Style As WindowStyles
        Get
            ' Both paths yield the same 32-bit flag value; only the API differs with
            ' SystemHelper.Is64BitOperatingSystem.
            If SystemHelper.Is64BitOperatingSystem Then
                Return CType(CInt(NativeMethods2.GetWindowLongPtr(_handle, WindowLongIndex.Style).ToInt64()), WindowStyles)
            End If
            Return CType(NativeMethods2.GetWindowLong(_handle, WindowLongIndex.Style), WindowStyles)
        End Get
        Set(value As WindowStyles)
            ' Overwrites the whole style word. SetStyleFlag builds on this with a
            ' read-modify-write for single flags.
            If SystemHelper.Is64BitOperatingSystem Then
                NativeMethods2.SetWindowLongPtr(_handle, WindowLongIndex.Style, New IntPtr(CInt(value)))
            Else
                NativeMethods2.SetWindowLong(_handle, WindowLongIndex.Style, CInt(value))
            End If
        End Set
    End Property

    Public Property ExtendedStyle As ExtendedWindowStyles
        Get
            If SystemHelper.Is64BitOperatingSystem Then
                Return CType(CInt(NativeMethods2.GetWindowLongPtr(_handle, WindowLongIndex.ExtendedStyle).ToInt64()), ExtendedWindowStyles)
            End If
            Return CType(NativeMethods2.GetWindowLong(_handle, WindowLongIndex.ExtendedStyle), ExtendedWindowStyles)
        End Get
        Set(value As ExtendedWindowStyles)
            If SystemHelper.Is64BitOperatingSystem Then
                NativeMethods2.SetWindowLongPtr(_handle, WindowLongIndex.ExtendedStyle, New IntPtr(CInt(value)))
            Else
                NativeMethods2.SetWindowLong(_handle, WindowLongIndex.ExtendedStyle, CInt(value))
            End If
        End Set
    End Property

    Public ReadOnly Property SystemMenu As IntPtr
        Get
            Return NativeMethods2.GetSystemMenu(_handle, False)
        End Get
    End Property

    Private ReadOnly Property HiddenOwner As NativeWindow
        Get
            ' Recreated when it was never made or when its handle is zero. The owner window is
            ' created with the ToolWindow extended style.
            If _ownerWindow Is Nothing OrElse _ownerWindow.Handle = IntPtr.Zero Then
                _ownerWindow = New NativeWindow()
                Dim params As New CreateParams()
                params.ExStyle = ExtendedWindowStyles.ToolWindow
                _ownerWindow.CreateHandle(params)
            End If
            Return _ownerWindow
        End Get
    End Property

    Public ReadOnly Property ThreadId As Integer
        Get
            Dim pid As Integer = 0
            Return NativeMethods2.GetWindowThreadProcessId(_handle, pid)
        End Get
    End Property

    Public ReadOnly Property TitleBarInfo As NativeTitleBarInfo
        Get
            Dim info As NativeTitleBarInfo
            info = Nothing
            ' The structure's own size goes into info.cbSize before the call, and the same applies in
            ' WindowInfo. A failed call throws Win32Exception.
            info.cbSize = Marshal.SizeOf(GetType(NativeTitleBarInfo))
            If NativeMethods2.GetTitleBarInfo(_handle, info) Then
                Return info
            End If
            Throw New Win32Exception()
        End Get
    End Property

    Public Function IsTopmost() As Boolean
        Return (ExtendedStyle And ExtendedWindowStyles.Topmost) <> 0
    End Function

    Public Sub SetTopmost(value As Boolean)
        ' Skips the call when the style already matches. The insert-after handle is -1 to enable
        ' and -2 to disable, and NoSize and NoMove keep the geometry.
        If value = IsTopmost() Then
            Return
        End If
        If value Then
            NativeMethods2.SetWindowPos(_handle, New IntPtr(-1), 0, 0, 0, 0, SetWindowPosFlags.NoSize Or SetWindowPosFlags.NoMove)
        Else
            NativeMethods2.SetWindowPos(_handle, New IntPtr(-2), 0, 0, 0, 0, SetWindowPosFlags.NoSize Or SetWindowPosFlags.NoMove)
        End If
    End Sub

    Public Property TransparencyKey As Color
        Get
            ' The style bits are inverted before masking, so a nonzero result means Layered is
            ' absent. In that case the key is Transparent and no attributes are queried. Unlike
            ' Opacity, this getter does not check the result of the attribute query.
            If ((Not NativeMethods2.ReadWindowLong(_handle, WindowLongIndex.ExtendedStyle).ToInt32()) And ExtendedWindowStyles.Layered) <> 0 Then
                Return Color.Transparent
            End If
            Dim flags As LayeredWindowFlags
            Dim colorKey As Integer
            Dim alpha As Byte = 0
            NativeMethods2.GetLayeredWindowAttributes(_handle, colorKey, alpha, flags)
            ' A key is reported only when the stored flags include ColorKey, so an alpha-only
            ' layered window still yields Transparent.
            If (flags And LayeredWindowFlags.ColorKey) <> 0 Then
                Return ColorTranslator.FromWin32(colorKey)
            End If
            Return Color.Transparent
        End Get
        Set(value As Color)
            ' A value with alpha 0 (Color.Transparent, Color.Empty) clears the key. The Layered style
            ' is dropped only when Opacity is already 255, mirroring the Opacity setter.
            If value.A = 0 Then
                If Opacity = 255 Then
                    SetExtendedStyleFlag(ExtendedWindowStyles.Layered, False)
                End If
            Else
                SetExtendedStyleFlag(ExtendedWindowStyles.Layered, True)
                ' Sends alpha 0 together with the ColorKey flag alone.
                NativeMethods2.SetLayeredWindowAttributes(_handle, ColorTranslator.ToWin32(value), 0, LayeredWindowFlags.ColorKey)
            End If
        End Set
    End Property

    Public Function IsVisible() As Boolean
        Return NativeMethods2.IsWindowVisible(_handle)
    End Function

    Public Sub SetVisible(value As Boolean)
        ' Returns early to avoid a redundant ShowWindow. Show keeps a maximized or minimized
        ' state.
        If value = IsVisible() Then
            Return
        End If
        If value Then
            Show()
        Else
            Hide()
        End If
    End Sub

    Public ReadOnly Property WindowInfo As NativeWindowInfo
        Get
            Dim info As NativeWindowInfo
            info = Nothing
            info.cbSize = Marshal.SizeOf(GetType(NativeWindowInfo))
            ' The result of the call is not checked, so a failure returns a zeroed structure with
            ' only info.cbSize set.
            NativeMethods2.GetWindowInfo(_handle, info)
            Return info
        End Get
    End Property

    Public Function EnumerateChildren(Optional desktopOnly As Boolean = True, Optional visibleOnly As Boolean = True, Optional refresh As Boolean = True) As WindowList
        ' The list and its desktopOnly and visibleOnly filters are created on the first call and
        ' reused, so later arguments for those filters are ignored. The constructor fills the
        ' list, and refresh clears and re-enumerates it.
        If _allChildWindows Is Nothing Then
            _allChildWindows = New WindowList(_handle, desktopOnly, visibleOnly, True)
        End If
        If refresh Then
            _allChildWindows.Populate()
        End If
        Return _allChildWindows
    End Function

    Public Property Width As Integer
        Get
            Dim rect As NativeRect
            NativeMethods2.GetWindowRect(Handle, rect)
            Return rect.Right - rect.Left
        End Get
        Set(value As Integer)
            NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, 0, 0, value, Height, SetWindowPosFlags.NoMove Or SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.NoOwnerZOrder Or SetWindowPosFlags.NoSendChanging Or SetWindowPosFlags.DeferErase)
        End Set
    End Property

    Public ReadOnly Property OwnerHandle As IntPtr
        Get
            ' Reads the owner slot directly with ReadWindowLong. Owner returns the same relation
            ' as a wrapper through GetWindow.
            Return NativeMethods2.ReadWindowLong(_handle, WindowLongIndex.Owner)
        End Get
    End Property

    Public Sub BringToTop()
        NativeMethods2.BringWindowToTop(_handle)
    End Sub

    Public Function CreateGraphics() As Graphics
        ' The caller must dispose the returned Graphics.
        Return Graphics.FromHwnd(_handle)
    End Function

    Public Function OffsetRectangle(rect As Rectangle) As Rectangle
        ' Adds Location, turning a rectangle relative to the window's top-left into screen
        ' coordinates: (10, 20) on a window at (200, 100) becomes (210, 120). Rectangle is a
        ' structure passed ByVal, so the caller's value is untouched.
        rect.Offset(Location)
        Return rect
    End Function

    Public Function OffsetBounds(rect As NativeRect) As NativeRect
        ' Same translation for NativeRect through its Offset method.
        rect.Offset(Location)
        Return rect
    End Function

    Public Sub Destroy()
        NativeMethods2.DestroyWindow(_handle)
    End Sub

    Public Function Snapshot() As Bitmap
        ' Snapshot and SnapshotClient request the window's own size, so the final rescale is one
        ' to one.
        Return SnapshotClient(False)
    End Function

    Public Function SnapshotClient(client As Boolean) As Bitmap
        Dim imageSize As Size
        If client Then
            imageSize = ClientBounds.Size()
        Else
            imageSize = Size
        End If
        Return SnapshotScaled(imageSize.Width, imageSize.Height, client)
    End Function

    Public Function SnapshotScaled(targetWidth As Integer, targetHeight As Integer) As Bitmap
        Return SnapshotScaled(targetWidth, targetHeight, False)
    End Function

    Public Function SnapshotScaled(targetWidth As Integer, targetHeight As Integer, client As Boolean) As Bitmap
        Dim image As Bitmap
        Dim g As Graphics
        Dim hdc As IntPtr
        Dim result As Bitmap
        ' The capture always happens at the real window or client size, and only the copy made
        ' afterwards is scaled to targetWidth by targetHeight. A zero width or height makes the
        ' Bitmap constructor throw ArgumentException.
        Dim sourceSize As Size = If(client, ClientBounds.Size(), Size)
        image = New Bitmap(sourceSize.Width, sourceSize.Height, PixelFormat.Format24bppRgb)
        g = Graphics.FromImage(image)
        ' PrintWindow draws into the bitmap through its DC. The DC is released and the Graphics
        ' disposed before the bitmap is copied. The full-size image is disposed once the scaled
        ' copy exists.
        hdc = g.GetHdc()
        NativeMethods2.PrintWindow(_handle, hdc, client)
        g.ReleaseHdcInternal(hdc)
        g.Dispose()
        result = New Bitmap(image, targetWidth, targetHeight)
        image.Dispose()
        Return result
    End Function

    Public Function GetChildFromPoint(point As Point) As Window2
        ' The point is in this window's client coordinates. Per ChildWindowFromPoint, a point
        ' inside the window but over no child returns this window itself, and a point outside it
        ' returns Nothing.
        Return FromHandle(NativeMethods2.ChildWindowFromPoint(_handle, CType(point, NativePoint)))
    End Function

    Public Function FindChild(className As String, title As String) As Window2
        ' Searches direct children only, starting from the first child.
        Return FromHandle(NativeMethods2.FindWindowEx(_handle, IntPtr.Zero, className, title))
    End Function

    Public Sub Flash()
        NativeMethods2.FlashWindow(_handle, True)
    End Sub

    Public Sub FlashCount(count As Integer)
        Dim info As New NativeFlashInfo()
        info.hwnd = _handle
        info.dwFlags = FlashWindowFlags.All
        info.uCount = count
        NativeMethods2.FlashWindowEx(info)
    End Sub

    Public Function RefreshChildWindows() As WindowList
        ' The lazily created list has no filters. After Populate it holds every window
        ' EnumChildWindows reports, which includes nested descendants as well as direct children.
        ChildWindows.Populate()
        Return ChildWindows
    End Function

    Public Function GetProp(name As String, reserved As Integer) As IntPtr
        Return NativeMethods2.GetProp(_handle, name)
    End Function

    Public Function HasStyle(flag As WindowStyles) As Boolean
        Return (Style And flag) <> 0
    End Function

    Public Function HasExtendedStyle(flag As ExtendedWindowStyles) As Boolean
        Return (ExtendedStyle And flag) <> 0
    End Function

    Public Function GetTopChild() As Window2
        Return FromHandle(NativeMethods2.GetTopWindow(_handle))
    End Function

    Public Function GetDeviceContext() As IntPtr
        ' Both DCs must go back through ReleaseDeviceContext on this same window. GetDC covers the
        ' client area and GetWindowDC the whole window including the frame, and DrawBorder,
        ' InvertFrame and SetRegion use the latter.
        Return NativeMethods2.GetDC(_handle)
    End Function

    Public Function GetWindowDeviceContext() As IntPtr
        Return NativeMethods2.GetWindowDC(_handle)
    End Function

    Public Sub Hide()
        SetShowState(ShowCommands.Hide)
    End Sub

    Public Sub Minimize()
        SetShowState(ShowCommands.ShowMinimized)
    End Sub

    Public Sub DrawBorder(borderWidth As Integer)
        Dim hdc As IntPtr = GetWindowDeviceContext()
        Dim rect As Rectangle
        Dim g As Graphics
        Dim regionHandle As IntPtr
        If HasFrameStyle Then
            g = Graphics.FromHdc(hdc)
            ' The window DC has its origin at the window's top-left, so Bounds is shifted by minus
            ' Location to start at 0, 0. Example: a window at (300, 200) sized 400 by 300 gives
            ' the rectangle (0, 0, 400, 300).
            rect = CType(Bounds, Rectangle)
            Dim windowLocation As Point = Location
            rect.Offset(-windowLocation.X, -Location.Y)
            GraphicsUtil.InvertRectangleBorder(g, rect, borderWidth)
            g.Dispose()
        Else
            ' Windows without Border use their window region instead. The drawing mode is set to
            ' Invert, and FrameRgn draws borderWidth-wide strokes with a brush of color 0. The
            ' brush and the region handle are deleted before the DC is released.
            regionHandle = GetRegionHandle()
            GdiMethods.SetROP2(hdc, RasterOperation.Invert)
            Dim brushHandle As IntPtr = GdiMethods.CreateSolidBrush(0)
            GdiMethods.FrameRgn(hdc, regionHandle, brushHandle, borderWidth, borderWidth)
            GdiMethods.DeleteObject(brushHandle)
            GdiMethods.DeleteObject(regionHandle)
        End If
        ReleaseDeviceContext(hdc)
    End Sub

    Public Function HitTest(point As Point) As HitTestResult
        ' The point, in screen coordinates, is packed into lParam by PointConverter.MakeLParam,
        ' and the window's reply is cast to HitTestResult. The call waits for the target window to
        ' answer.
        Return CType(SendMessage(WindowMessage.NonClientHitTest, IntPtr.Zero, PointConverter.MakeLParam(point.X, point.Y)).ToInt32(), HitTestResult)
    End Function

    Public Sub Invalidate()
        NativeMethods2.InvalidateRect(_handle, IntPtr.Zero, True)
    End Sub

    Public Sub InvalidateRect(rect As Rectangle)
        Dim nativeBounds As NativeRect = CType(rect, NativeRect)
        ' The rectangle is in client coordinates, and True also marks the area for erasing.
        NativeMethods2.InvalidateRect(_handle, nativeBounds, True)
    End Sub

    Public Sub InvalidateRegion(regionHandle As IntPtr)
        NativeMethods2.InvalidateRgn(_handle, regionHandle, True)
    End Sub

    ''' <summary>
    ''' Inverting undoes itself: a second call with nothing repainted in between restores the
    ''' original pixels. redrawFirst forces an immediate repaint of the window and frame before
    ''' inverting.
    ''' </summary>
    Public Sub InvertFrame(redrawFirst As Boolean)
        If redrawFirst Then
            Redraw(RedrawFlags.Invalidate Or RedrawFlags.UpdateNow Or RedrawFlags.Frame)
        End If
        Dim hdc As IntPtr = GetWindowDeviceContext()
        Dim rect As Rectangle
        Dim regionHandle As IntPtr
        If HasFrameStyle Then
            rect = CType(Bounds, Rectangle)
            Dim windowLocation As Point = Location
            rect.Offset(-windowLocation.X, -Location.Y)
            Dim nativeBounds As NativeRect = CType(rect, NativeRect)
            ' Inverts the whole window rectangle in window-DC coordinates, computed the same way
            ' as in DrawBorder.
            NativeMethods2.InvertRect(hdc, nativeBounds)
            rect = CType(nativeBounds, Rectangle)
        Else
            ' Without Border, the window region is inverted and its handle deleted.
            regionHandle = GetRegionHandle()
            GdiMethods.SetROP2(hdc, RasterOperation.Invert)
            GdiMethods.InvertRgn(hdc, regionHandle)
            GdiMethods.DeleteObject(regionHandle)
        End If
        ReleaseDeviceContext(hdc)
    End Sub

    Public Function IsDescendantOf(window As Window2) As Boolean
        ' Walks up through GetParent until it reaches the target or a zero handle ends the chain.
        ' Matching is by Handle because each step yields a new wrapper. Example: a button inside a
        ' dialog finds the dialog on the first step. Me itself is never compared, so a window is
        ' not its own descendant.
        Dim ancestor As Window2 = Me
        Do
            ancestor = ancestor.GetParent()
            If ancestor Is Nothing Then
                Return False
            End If
            If ancestor.Handle = window.Handle Then
                Return True
            End If
        Loop
    End Function

    Public Function PostMessage(message As WindowMessage, wParam As IntPtr, lParam As IntPtr) As Boolean
        Return NativeMethods2.PostMessage(_handle, message, wParam, lParam)
    End Function

    Public Sub Redraw()
        NativeMethods2.RedrawWindow(_handle, IntPtr.Zero, IntPtr.Zero, DefaultRedrawFlags)
    End Sub

    Public Sub RedrawRegion(regionHandle As IntPtr)
        Redraw(regionHandle, DefaultRedrawFlags)
    End Sub

    Public Sub Redraw(flags As RedrawFlags)
        Redraw(IntPtr.Zero, flags)
    End Sub

    ''' <summary>
    ''' Every overload ends here or in an identical call with no update rectangle. A zero region
    ''' handle covers the whole window.
    ''' </summary>
    Public Sub Redraw(regionHandle As IntPtr, flags As RedrawFlags)
        NativeMethods2.RedrawWindow(_handle, IntPtr.Zero, regionHandle, flags)
    End Sub

    Public Function ReleaseDeviceContext(hdc As IntPtr) As Integer
        ' Returns ReleaseDC's result. The DC must come from GetDeviceContext or
        ' GetWindowDeviceContext of this window.
        Return NativeMethods2.ReleaseDC(_handle, hdc)
    End Function

    Public Sub RemoveProp(name As String)
        NativeMethods2.RemoveProp(_handle, name)
    End Sub

    Public Sub SendToBottom()
        ' Passes 1 as the insert-after handle, with NoActivate so the window is not activated.
        NativeMethods2.SetWindowPos(_handle, New IntPtr(1), 0, 0, 0, 0, SetWindowPosFlags.NoSize Or SetWindowPosFlags.NoMove Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.NoOwnerZOrder)
    End Sub

    Public Sub AlignTo(monitor As MonitorInfo, Optional mode As ResizeMode = ResizeMode.Absolute)
        Dim target As Rectangle
        Dim windowBounds As Rectangle = CType(Bounds, Rectangle)
        Dim resize As Boolean
        ' source is the monitor nearest the window now, and target is the requested one. The
        ' ratios use widths only, so Y offsets are scaled by the width ratio too.
        Dim source As Rectangle = CurrentMonitor(MonitorDefaultFlags.DefaultToNearest).GetMonitorBounds
        target = monitor.GetMonitorBounds
        ' Absolute pins the window's top-left to the target's top-left. Relative keeps the same
        ' offset from the monitor origin.
        Select Case mode
            Case ResizeMode.Absolute
                windowBounds.X = target.X
                windowBounds.Y = target.Y
            Case ResizeMode.Relative
                windowBounds.X = target.X + (windowBounds.X - source.X)
                windowBounds.Y = target.Y + (windowBounds.Y - source.Y)
            Case ResizeMode.Proportional
                ' Example with a source 1920 wide at (0, 0) and a target 1280 wide at (1920, 0).
                ' The ratio is about 0.667, so a window at (960, 540) moves to (2560, 360), and
                ' ProportionalSize also turns 800 by 600 into 533 by 400.
                Dim ratio As Decimal = CDec(target.Width / source.Width)
                windowBounds.X = CInt(target.X + (windowBounds.X - source.X) * ratio)
                windowBounds.Y = CInt(target.Y + (windowBounds.Y - source.Y) * ratio)
            Case ResizeMode.ProportionalSize
                Dim scale As Decimal = CDec(target.Width / source.Width)
                windowBounds.X = CInt(target.X + (windowBounds.X - source.X) * scale)
                windowBounds.Y = CInt(target.Y + (windowBounds.Y - source.Y) * scale)
                windowBounds.Width = CInt(windowBounds.Width * scale)
                windowBounds.Height = CInt(windowBounds.Height * scale)
                resize = True
        End Select
        ' Without resize, NoSize is added and the zero width and height are passed.
        If resize Then
            NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, windowBounds.X, windowBounds.Y, windowBounds.Width, windowBounds.Height, SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.NoOwnerZOrder)
        Else
            NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, windowBounds.X, windowBounds.Y, 0, 0, SetWindowPosFlags.NoSize Or SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.NoOwnerZOrder)
        End If
    End Sub

    Public Sub SetMouseCapture()
        NativeMethods2.SetCapture(_handle)
    End Sub

    Public Function Activate() As Boolean
        ' Same call as SetForeground, but reports whether the window became the foreground window.
        Return NativeMethods2.SetForegroundWindow(_handle)
    End Function

    Public Sub Focus()
        NativeMethods2.SetFocus(_handle)
    End Sub

    Public Function SetLayeredAttributes(colorKey As Integer, alpha As Byte, flags As LayeredWindowFlags) As Boolean
        Return NativeMethods2.SetLayeredWindowAttributes(_handle, colorKey, alpha, flags)
    End Function

    Public Sub SetProp(name As String, value As IntPtr)
        ' Unlike RemoveProp, a failed SetProp throws Win32Exception.
        If Not NativeMethods2.SetProp(_handle, name, value) Then
            Throw New Win32Exception()
        End If
    End Sub

    Public Sub SetStyleFlag(flag As WindowStyles, enable As Boolean)
        If enable Then
            ' The current style is read, the flag is added or masked out through Int32 arithmetic,
            ' and the whole word is written back. SetExtendedStyleFlag does the same for the
            ' extended style.
            Style = Style Or flag
        Else
            Style = CType(CInt(Style) And Not CInt(flag), WindowStyles)
        End If
    End Sub

    Public Sub SetExtendedStyleFlag(flag As ExtendedWindowStyles, enable As Boolean)
        If enable Then
            ExtendedStyle = ExtendedStyle Or flag
        Else
            ExtendedStyle = CType(CInt(ExtendedStyle) And Not CInt(flag), ExtendedWindowStyles)
        End If
    End Sub

    Public Function SendMessage(message As WindowMessage, wParam As IntPtr, lParam As IntPtr) As IntPtr
        ' Waits until the window procedure returns. PostMessage and SendNotifyMessage return
        ' without waiting for a message handled in another thread.
        Return NativeMethods2.SendMessage(_handle, message, wParam, lParam)
    End Function

    Public Sub SendNotifyMessage(message As WindowMessage, wParam As IntPtr, lParam As IntPtr)
        NativeMethods2.SendNotifyMessage(_handle, message, wParam, lParam)
    End Sub

    Public Sub Show()
        ' Re-issues the current maximized or minimized state so a hidden window comes back as it
        ' was; otherwise it uses a plain Show.
        If IsMaximized Then
            NativeMethods2.ShowWindow(_handle, ShowCommands.ShowMaximized)
        ElseIf IsMinimized Then
            NativeMethods2.ShowWindow(_handle, ShowCommands.ShowMinimized)
        Else
            NativeMethods2.ShowWindow(_handle, ShowCommands.Show)
        End If
    End Sub

    Public Sub SetShowState(command As ShowCommands)
        NativeMethods2.ShowWindow(_handle, command)
    End Sub

    Public Sub ShowInactive()
        ' Shows the window through SetWindowPos's ShowWindow flag together with NoActivate. The
        ' window appears without gaining activation and without changing size, position or
        ' z-order.
        NativeMethods2.SetWindowPos(_handle, IntPtr.Zero, 0, 0, 0, 0, SetWindowPosFlags.NoSize Or SetWindowPosFlags.NoMove Or SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoActivate Or SetWindowPosFlags.ShowWindow Or SetWindowPosFlags.NoOwnerZOrder)
    End Sub

    Public Sub Update()
        NativeMethods2.UpdateWindow(_handle)
    End Sub

    Public Overrides Function ToString() As String
        ' Each call makes two native queries, one for the class name and one for the title.
        Return "Class = " & ClassName & " , Caption = " & Title
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases only the cached Process; the window, the child lists and the hidden owner
        ' window are left as they are. A disposed wrapper stays usable, and WindowProcess looks
        ' the process up again.
        If _process IsNot Nothing Then
            _process.Close()
            _process.Dispose()
            _process = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Selects how AlignTo maps the window onto another monitor.
    ''' </summary>
    Public Enum ResizeMode As Integer
        Absolute = 0
        Relative = 1
        Proportional = 2
        ProportionalSize = 3
    End Enum

End Class
