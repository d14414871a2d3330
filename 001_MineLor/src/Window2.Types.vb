Imports System.Runtime.InteropServices

' Records and flag sets that Window2 passes to user32.

''' <summary>SetLayeredWindowAttributes flags (LWA_*).</summary>
<Flags()>
Public Enum LayeredWindowFlags As Integer
    ''' <summary>LWA_COLORKEY.</summary>
    ColorKey = 1
    ''' <summary>LWA_ALPHA.</summary>
    Alpha = 2
End Enum

''' <summary>GetWindowLong / SetWindowLong indexes (GWL_*, GWLP_*).</summary>
Public Enum WindowLongIndex As Integer
    ''' <summary>GWL_EXSTYLE.</summary>
    ExtendedStyle = -20
    ''' <summary>GWLP_HWNDPARENT: the owner of a top-level window.</summary>
    Owner = -8
    ''' <summary>GWL_STYLE.</summary>
    Style = -16
End Enum

''' <summary>GetClassLong indexes (GCLP_*).</summary>
Public Enum ClassLongIndex As Integer
    GCLP_HICON = -14
    GCLP_HICONSM = -34
End Enum

''' <summary>Extended window styles (WS_EX_*), read and written through GWL_EXSTYLE.</summary>
<Flags()>
Public Enum ExtendedWindowStyles As Integer
    ''' <summary>WS_EX_TOPMOST.</summary>
    Topmost = &H8
    ''' <summary>WS_EX_TOOLWINDOW.</summary>
    ToolWindow = &H80
    ''' <summary>WS_EX_APPWINDOW.</summary>
    AppWindow = &H40000
    ''' <summary>WS_EX_LAYERED.</summary>
    Layered = &H80000
End Enum

''' <summary>RedrawWindow flags (RDW_*).</summary>
<Flags()>
Public Enum RedrawFlags As Integer
    ''' <summary>RDW_INVALIDATE.</summary>
    Invalidate = &H1
    ''' <summary>RDW_ERASE.</summary>
    EraseBackground = &H4
    ''' <summary>RDW_ALLCHILDREN.</summary>
    AllChildren = &H80
    ''' <summary>RDW_UPDATENOW.</summary>
    UpdateNow = &H100
    ''' <summary>RDW_FRAME.</summary>
    Frame = &H400
End Enum

''' <summary>WM_NCHITTEST results (HT*).</summary>
Public Enum HitTestResult As Integer
    HTNOWHERE = 0
End Enum

''' <summary>GetWindow relations (GW_*).</summary>
Public Enum WindowRelation As Integer
    ''' <summary>GW_OWNER.</summary>
    Owner = 4
End Enum

''' <summary>SetWindowPos flags (SWP_*).</summary>
<Flags()>
Public Enum SetWindowPosFlags As Integer
    ''' <summary>SWP_NOSIZE.</summary>
    NoSize = &H1
    ''' <summary>SWP_NOMOVE.</summary>
    NoMove = &H2
    ''' <summary>SWP_NOZORDER.</summary>
    NoZOrder = &H4
    ''' <summary>SWP_NOACTIVATE.</summary>
    NoActivate = &H10
    ''' <summary>SWP_SHOWWINDOW.</summary>
    ShowWindow = &H40
    ''' <summary>SWP_NOOWNERZORDER.</summary>
    NoOwnerZOrder = &H200
    ''' <summary>SWP_NOSENDCHANGING.</summary>
    NoSendChanging = &H400
    ''' <summary>SWP_DEFERERASE.</summary>
    DeferErase = &H2000
End Enum

''' <summary>FlashWindowEx flags (FLASHW_*).</summary>
<Flags()>
Public Enum FlashWindowFlags As Integer
    ''' <summary>FLASHW_ALL: caption and taskbar button.</summary>
    All = 3
End Enum

''' <summary>GetAncestor relations (GA_*).</summary>
Public Enum AncestorRelation As Integer
    ''' <summary>GA_PARENT.</summary>
    Parent = 1
    ''' <summary>GA_ROOT.</summary>
    Root = 2
    ''' <summary>GA_ROOTOWNER.</summary>
    RootOwner = 3
End Enum

''' <summary>SCROLLINFO.fMask (SIF_*).</summary>
<Flags()>
Public Enum ScrollInfoMask As Integer
    ''' <summary>SIF_ALL: range, page, position and track position.</summary>
    All = &H17
End Enum

''' <summary>WINDOWINFO.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure NativeWindowInfo
    Public cbSize As Integer
    Public rcWindow As NativeRect
    Public rcClient As NativeRect
    Public dwStyle As Integer
    Public dwExStyle As Integer
    Public dwWindowStatus As Integer
    Public cxWindowBorders As Integer
    Public cyWindowBorders As Integer
    Public atomWindowType As UShort
    Public wCreatorVersion As UShort
End Structure

''' <summary>FLASHWINFO. A class, so that a new instance already carries its cbSize.</summary>
<StructLayout(LayoutKind.Sequential)>
Public NotInheritable Class NativeFlashInfo
    Public cbSize As Integer = Marshal.SizeOf(GetType(NativeFlashInfo))
    Public hwnd As IntPtr
    Public dwFlags As FlashWindowFlags
    Public uCount As Integer
    Public dwTimeout As Integer
End Class

''' <summary>TITLEBARINFO: rgstate holds the STATE_SYSTEM_* of the bar and its buttons.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure NativeTitleBarInfo
    Public cbSize As Integer
    Public rcTitleBar As NativeRect
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)>
    Public rgstate As Integer()
End Structure

''' <summary>SCROLLINFO. A class, so that a new instance already carries its cbSize.</summary>
<StructLayout(LayoutKind.Sequential)>
Public NotInheritable Class NativeScrollInfo
    Public cbSize As Integer = Marshal.SizeOf(GetType(NativeScrollInfo))
    Public fMask As ScrollInfoMask
    Public nMin As Integer
    Public nMax As Integer
    Public nPage As Integer
    Public nPos As Integer
    Public nTrackPos As Integer
End Class
