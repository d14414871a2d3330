Imports System.Runtime.InteropServices

' Records and flag sets that Window2 passes to user32, under the short names Window2 uses.

''' <summary>SetLayeredWindowAttributes flags (LWA_*).</summary>
<Flags()>
Public Enum a As Integer
    ''' <summary>LWA_COLORKEY.</summary>
    a = 1
    ''' <summary>LWA_ALPHA.</summary>
    b = 2
End Enum

''' <summary>GetWindowLong / SetWindowLong indexes (GWL_*, GWLP_*).</summary>
Public Enum aa7 As Integer
    ''' <summary>GWL_EXSTYLE.</summary>
    a = -20
    ''' <summary>GWLP_HWNDPARENT: the owner of a top-level window.</summary>
    c = -8
    ''' <summary>GWL_STYLE.</summary>
    e = -16
    ''' <summary>GWLP_HWNDPARENT.</summary>
    g = -8
End Enum

''' <summary>GetClassLong indexes (GCLP_*).</summary>
Public Enum dm As Integer
    GCLP_HICON = -14
    GCLP_HICONSM = -34
End Enum

''' <summary>Extended window styles (WS_EX_*), read and written through GWL_EXSTYLE.</summary>
<Flags()>
Public Enum dv As Integer
    ''' <summary>WS_EX_TOPMOST.</summary>
    u = &H8
    ''' <summary>WS_EX_TOOLWINDOW.</summary>
    t = &H80
    ''' <summary>WS_EX_APPWINDOW.</summary>
    b = &H40000
    ''' <summary>WS_EX_LAYERED.</summary>
    h = &H80000
End Enum

''' <summary>RedrawWindow flags (RDW_*).</summary>
<Flags()>
Public Enum iq As Integer
    ''' <summary>RDW_INVALIDATE.</summary>
    a = &H1
    ''' <summary>RDW_ERASE.</summary>
    c = &H4
    ''' <summary>RDW_ALLCHILDREN.</summary>
    h = &H80
    ''' <summary>RDW_UPDATENOW.</summary>
    i = &H100
    ''' <summary>RDW_FRAME.</summary>
    k = &H400
End Enum

''' <summary>WM_NCHITTEST results (HT*).</summary>
Public Enum p2 As Integer
    HTNOWHERE = 0
End Enum

''' <summary>GetWindow relations (GW_*).</summary>
Public Enum q0 As Integer
    ''' <summary>GW_OWNER.</summary>
    e = 4
End Enum

''' <summary>SetWindowPos flags (SWP_*).</summary>
<Flags()>
Public Enum s1 As Integer
    ''' <summary>SWP_NOSIZE.</summary>
    b = &H1
    ''' <summary>SWP_NOMOVE.</summary>
    c = &H2
    ''' <summary>SWP_NOZORDER.</summary>
    d = &H4
    ''' <summary>SWP_NOACTIVATE.</summary>
    f = &H10
    ''' <summary>SWP_SHOWWINDOW.</summary>
    g = &H40
    ''' <summary>SWP_NOOWNERZORDER.</summary>
    k = &H200
    ''' <summary>SWP_NOSENDCHANGING.</summary>
    l = &H400
    ''' <summary>SWP_DEFERERASE.</summary>
    o = &H2000
End Enum

''' <summary>FlashWindowEx flags (FLASHW_*).</summary>
<Flags()>
Public Enum s6 As Integer
    ''' <summary>FLASHW_ALL: caption and taskbar button.</summary>
    d = 3
End Enum

''' <summary>GetAncestor relations (GA_*).</summary>
Public Enum sj As Integer
    ''' <summary>GA_PARENT.</summary>
    a = 1
    ''' <summary>GA_ROOT.</summary>
    b = 2
    ''' <summary>GA_ROOTOWNER.</summary>
    c = 3
End Enum

''' <summary>SCROLLINFO.fMask (SIF_*).</summary>
<Flags()>
Public Enum ut As Integer
    ''' <summary>SIF_ALL: range, page, position and track position.</summary>
    f = &H17
End Enum

''' <summary>WINDOWINFO: a = cbSize, acj = rcWindow, b = rcClient.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure ea
    Public a As Integer
    Public acj As NativeRect
    Public b As NativeRect
    Public dwStyle As Integer
    Public dwExStyle As Integer
    Public dwWindowStatus As Integer
    Public cxWindowBorders As Integer
    Public cyWindowBorders As Integer
    Public atomWindowType As UShort
    Public wCreatorVersion As UShort
End Structure

''' <summary>
''' FLASHWINFO. A class, so that a new instance already carries its cbSize: sp = hwnd,
''' sr = dwFlags, b = uCount.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public NotInheritable Class kw
    Public cbSize As Integer = Marshal.SizeOf(GetType(kw))
    Public sp As IntPtr
    Public sr As s6
    Public b As Integer
    Public dwTimeout As Integer
End Class

''' <summary>TITLEBARINFO: a = cbSize, aax = rgstate (STATE_SYSTEM_* of the bar and its buttons).</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure no
    Public a As Integer
    Public rcTitleBar As NativeRect
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)>
    Public aax As Integer()
End Structure

''' <summary>
''' SCROLLINFO. A class, so that a new instance already carries its cbSize: yj = fMask.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public NotInheritable Class y0
    Public cbSize As Integer = Marshal.SizeOf(GetType(y0))
    Public yj As ut
    Public nMin As Integer
    Public nMax As Integer
    Public nPage As Integer
    Public nPos As Integer
    Public nTrackPos As Integer
End Class
