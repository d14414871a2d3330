''' <summary>
''' Wraps a native monitor handle and reads its primary flag, full bounds and work area once, when
''' constructed. The Shared factories find the monitor for the mouse, a point, a rectangle or a
''' window, defaulting to the nearest one, and return Nothing when the native lookup gives a zero
''' handle. GetRelativeBounds and ToVirtualPoint convert between coordinates by the origin of
''' ScreenSnapshot.Monitors.Bounds, and equality compares handles only.
''' </summary>
Public NotInheritable Class MonitorInfo
    Private _monitor As IntPtr
    Private _index As Integer
    Private _mnfo As NativeMonitorInfo
    Private _isPrimary As Boolean
    Private _bounds As Rectangle
    Private _wrkArea As Rectangle

    Shared Function GetMonitorFromMouse() As MonitorInfo
        ' Control.MousePosition is in screen coordinates, the same space the native lookup uses.
        Return FromHandle(NativeMethods2.MonitorFromPoint(NativePoint.FromPoint(Control.MousePosition), MonitorDefaultFlags.DefaultToNearest))
    End Function

    Shared Function GetMonitorFromPoint(point As Point, Optional opt As MonitorDefaultFlags = MonitorDefaultFlags.DefaultToNearest) As MonitorInfo
        Return FromHandle(NativeMethods2.MonitorFromPoint(NativePoint.FromPoint(point), opt))
    End Function

    Shared Function GetMonitorFromRect(value As Rectangle, Optional opt As MonitorDefaultFlags = MonitorDefaultFlags.DefaultToNearest) As MonitorInfo
        Dim rect As NativeRect = NativeRect.FromRectangle(value)
        Return FromHandle(NativeMethods2.MonitorFromRect(rect, opt))
    End Function

    Shared Function GetMonitorFromWindow(hwnd As IntPtr, Optional opt As MonitorDefaultFlags = MonitorDefaultFlags.DefaultToNearest) As MonitorInfo
        Return FromHandle(NativeMethods2.MonitorFromWindow(hwnd, opt))
    End Function

    Private Shared Function FromHandle(h As IntPtr) As MonitorInfo
        ' With DefaultToNearest the lookup always finds a monitor, so Nothing comes back only
        ' under other flags.
        If h = IntPtr.Zero Then Return Nothing
        Return New MonitorInfo(h)
    End Function

    ''' <summary>
    ''' Adds the virtual-screen origin, undoing the shift in GetRelativeBounds: with an origin of
    ''' (-1920,0), the point (100,50) becomes (-1820,50).
    ''' </summary>
    Shared Function ToVirtualPoint(point As Point) As Point
        Return New Point(point.X + ScreenSnapshot.Monitors.Bounds.Location.X,
                         point.Y + ScreenSnapshot.Monitors.Bounds.Location.Y)
    End Function

    Sub New(monitorHandle As IntPtr)
        _monitor = monitorHandle
        _mnfo = New NativeMonitorInfo

        ' The values are a snapshot; a later display change is seen only after LoadMonitorInfo is
        ' called again.
        LoadMonitorInfo()
    End Sub

    Sub New(monitorHandle As IntPtr, index As Integer)
        _monitor = monitorHandle
        ' Only stored for the Index property; the other constructor leaves it at 0.
        _index = index
        _mnfo = New NativeMonitorInfo

        LoadMonitorInfo()
    End Sub

    Sub LoadMonitorInfo()
        NativeMethods2.GetMonitorInfo(GetHandle, _mnfo)
        ' True only when dwFlags equals Primary exactly.
        _isPrimary = _mnfo.dwFlags = MonitorFlags.Primary

        _bounds = NativeRect.ToRectangle(_mnfo.rcMonitor)
        _wrkArea = NativeRect.ToRectangle(_mnfo.rcWork)
    End Sub

    ReadOnly Property GetHandle As IntPtr
        Get
            Return _monitor
        End Get
    End Property

    ReadOnly Property Index As Integer
        Get
            Return _index
        End Get
    End Property

    ReadOnly Property IsPrimary As Boolean
        Get
            Return _isPrimary
        End Get
    End Property

    ReadOnly Property GetMonitorBounds As Rectangle
        Get
            Return _bounds
        End Get
    End Property

    ReadOnly Property WorkingArea As Rectangle
        Get
            Return _wrkArea
        End Get
    End Property

    ReadOnly Property GetRelativeBounds As Rectangle
        Get
            Dim rect = _bounds
            ' With bounds at (0,0) and a virtual origin of (-1280,0), X becomes 1280, placing the
            ' monitor relative to the top-left of all monitors.
            rect.X -= ScreenSnapshot.Monitors.Bounds.Location.X
            rect.Y -= ScreenSnapshot.Monitors.Bounds.Location.Y
            Return rect
        End Get
    End Property


    Shared Operator =(x As MonitorInfo, y As MonitorInfo) As Boolean
        ' Compares handles alone, so two separately built objects for one monitor are equal; a
        ' Nothing operand throws.
        Return x._monitor = y._monitor
    End Operator

    Shared Operator <>(x As MonitorInfo, y As MonitorInfo) As Boolean
        Return x._monitor <> y._monitor
    End Operator
End Class
