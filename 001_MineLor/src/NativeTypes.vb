Imports System.Runtime.InteropServices

#Region " Records "

''' <summary>
''' RECT. Right and bottom are exclusive, as in Rectangle.Right and Rectangle.Bottom.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure NativeRect
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer

    Public Shared Function FromRectangle(ByVal rect As Rectangle) As NativeRect
        Dim result As NativeRect
        result.Left = rect.Left
        result.Top = rect.Top
        result.Right = rect.Right
        result.Bottom = rect.Bottom
        Return result
    End Function

    Public Shared Function ToRectangle(ByVal rect As NativeRect) As Rectangle
        Return Rectangle.FromLTRB(rect.Left, rect.Top, rect.Right, rect.Bottom)
    End Function

    ''' <summary>Width and height.</summary>
    Public Function Size() As Size
        Return New Size(Width(), Height())
    End Function

    ''' <summary>Height.</summary>
    Public Function Height() As Integer
        Return Bottom - Top
    End Function

    ''' <summary>Width.</summary>
    Public Function Width() As Integer
        Return Right - Left
    End Function

    ''' <summary>Moves the rectangle by the given offset.</summary>
    Public Sub Offset(ByVal offset As Point)
        Left += offset.X
        Right += offset.X
        Top += offset.Y
        Bottom += offset.Y
    End Sub

    Public Shared Widening Operator CType(ByVal rect As NativeRect) As Rectangle
        Return ToRectangle(rect)
    End Operator

    Public Shared Widening Operator CType(ByVal rect As Rectangle) As NativeRect
        Return FromRectangle(rect)
    End Operator
End Structure

''' <summary>POINT.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure NativePoint
    Public X As Integer
    Public Y As Integer

    Public Shared Function FromPoint(ByVal point As Point) As NativePoint
        Dim result As NativePoint
        result.X = point.X
        result.Y = point.Y
        Return result
    End Function

    Public Shared Widening Operator CType(ByVal point As Point) As NativePoint
        Return FromPoint(point)
    End Operator
End Structure

''' <summary>MONITORINFO. A class, so that a new instance already carries its cbSize.</summary>
<StructLayout(LayoutKind.Sequential)>
Public NotInheritable Class NativeMonitorInfo
    Public cbSize As Integer = Marshal.SizeOf(GetType(NativeMonitorInfo))
    Public rcMonitor As NativeRect
    Public rcWork As NativeRect
    Public dwFlags As MonitorFlags
End Class

#End Region

#Region " Enums "

''' <summary>Window messages (WM_*).</summary>
Public Enum WindowMessage As Integer
    WM_SETTINGCHANGE = &H1A
    ''' <summary>WM_GETICON.</summary>
    GetIcon = &H7F
    ''' <summary>WM_SETICON.</summary>
    SetIcon = &H80
    ''' <summary>WM_NCHITTEST.</summary>
    NonClientHitTest = &H84
    ''' <summary>WM_USER.</summary>
    User = &H400
End Enum

''' <summary>ShowWindow commands (SW_*).</summary>
Public Enum ShowCommands As Integer
    ''' <summary>SW_HIDE.</summary>
    Hide = 0
    ''' <summary>SW_SHOWMINIMIZED.</summary>
    ShowMinimized = 2
    ''' <summary>SW_SHOWMAXIMIZED.</summary>
    ShowMaximized = 3
    ShowNoActivate = 4
    Show = 5
    ''' <summary>SW_RESTORE.</summary>
    Restore = 9
    ''' <summary>SW_SHOWDEFAULT.</summary>
    [Default] = 10
End Enum

''' <summary>MonitorFrom* fallback.</summary>
Public Enum MonitorDefaultFlags As Integer
    ''' <summary>MONITOR_DEFAULTTONEAREST.</summary>
    DefaultToNearest = 2
End Enum

''' <summary>MONITORINFO.dwFlags.</summary>
<Flags()>
Public Enum MonitorFlags As Integer
    ''' <summary>MONITORINFOF_PRIMARY.</summary>
    Primary = 1
End Enum

''' <summary>SetROP2 mix modes (R2_*).</summary>
Public Enum RasterOperation As Integer
    ''' <summary>R2_NOT: the destination is inverted, whatever the pen.</summary>
    Invert = 6
End Enum

''' <summary>GetDeviceCaps indexes.</summary>
Public Enum DeviceCapability As Integer
    BitsPixel = 12
End Enum

''' <summary>List-view extended styles (LVS_EX_*), sent with LVM_SETEXTENDEDLISTVIEWSTYLE.</summary>
<Flags()>
Public Enum ListViewFlags As Integer
    GridLines = &H1
    SubItemImages = &H2
    CheckBoxes = &H4
    TrackSelect = &H8
    HeaderDragDrop = &H10
    FullRowSelect = &H20
    OneClickActivate = &H40
    InfoTip = &H400
    DoubleBuffer = &H10000
End Enum

''' <summary>RegisterHotKey modifiers (MOD_*), also the high word of HotKey.Value.</summary>
<Flags()>
Public Enum HotKeyModifiers As Integer
    None = 0
    Alt = 1
    Control = 2
    Shift = 4
    Windows = 8
End Enum

''' <summary>MapVirtualKey translations (MAPVK_*).</summary>
Public Enum MapType As Integer
    VirtualKeyToScanCode = 0
    ScanCodeToVirtualKey = 1
    VirtualKeyToChar = 2
End Enum

''' <summary>
''' Virtual-key codes, the numbers of System.Windows.Forms.Keys without modifier bits. Callers
''' convert key codes into it.
''' </summary>
Public Enum VirtualKey As Integer
    None = 0
End Enum

''' <summary>Window styles (WS_*), read and written through GWL_STYLE.</summary>
<Flags()>
Public Enum WindowStyles As Integer
    ''' <summary>WS_THICKFRAME.</summary>
    ThickFrame = &H40000
    ''' <summary>WS_BORDER.</summary>
    Border = &H800000
End Enum

''' <summary>Standard clipboard formats (CF_*).</summary>
Public Enum ClipboardFormat As Integer
    HDROP = 15
End Enum

<Flags()>
Public Enum LoadImageFlags As Integer
    LR_SHARED = &H8000
End Enum

''' <summary>SystemParametersInfo fWinIni (SPIF_*).</summary>
<Flags()>
Public Enum SystemParametersInfoFlags As Integer
    UpdateIniFile = 1
End Enum

''' <summary>
''' ExitWindowsEx flags (EWX_*). Suspend and Hibernate are no EWX flags: SystemHelper.ExitWindows
''' sends them to SetSystemPowerState instead, so they use bits ExitWindowsEx does not define.
''' </summary>
<Flags()>
Public Enum ExitWindowsFlags As Integer
    Force = 4
    Hibernate = &H20000000
    Suspend = &H40000000
End Enum

#End Region
