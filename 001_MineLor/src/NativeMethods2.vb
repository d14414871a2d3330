Imports System.Runtime.InteropServices

''' <summary>
''' user32 declarations for window, monitor, clipboard, hotkey and resource calls. Functions whose
''' callers read the last error (through Win32Exception) set SetLastError.
''' </summary>
Public NotInheritable Class NativeMethods2

    Private Sub New()
    End Sub

    Public Delegate Function EnumChildProc(ByVal windowHandle As IntPtr, ByVal lParam As IntPtr) As Boolean

    Public Delegate Function MonitorEnumProc(ByVal hMonitor As IntPtr, ByVal hdc As IntPtr, ByRef monitorRect As NativeRect, ByVal data As IntPtr) As Boolean

#Region " Window long and class long "

    ''' <summary>
    ''' Reads a window long at pointer width. User32 exports GetWindowLongPtrW only in 64-bit
    ''' Windows; a 32-bit process reads GetWindowLongW.
    ''' </summary>
    Public Shared Function ReadWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As WindowLongIndex) As IntPtr
        If IntPtr.Size = 8 Then
            Return GetWindowLongPtr(hWnd, nIndex)
        End If
        Return New IntPtr(GetWindowLong(hWnd, nIndex))
    End Function

    ''' <summary>
    ''' Reads a class long (for example the class icon) at pointer width: GetClassLongPtrW in a
    ''' 64-bit process, GetClassLongW in a 32-bit one.
    ''' </summary>
    Public Shared Function ReadClassLong(ByVal hWnd As IntPtr, ByVal nIndex As ClassLongIndex) As IntPtr
        If IntPtr.Size = 8 Then
            Return GetClassLongPtr64(hWnd, nIndex)
        End If
        Return New IntPtr(GetClassLong32(hWnd, nIndex))
    End Function

    <DllImport("user32.dll", EntryPoint:="GetClassLongPtrW", SetLastError:=True)>
    Private Shared Function GetClassLongPtr64(ByVal hWnd As IntPtr, ByVal nIndex As ClassLongIndex) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="GetClassLongW", SetLastError:=True)>
    Private Shared Function GetClassLong32(ByVal hWnd As IntPtr, ByVal nIndex As ClassLongIndex) As Integer
    End Function

    ''' <summary>Exported by 64-bit user32 only.</summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowLongPtrW", SetLastError:=True)>
    Public Shared Function GetWindowLongPtr(ByVal hWnd As IntPtr, ByVal nIndex As WindowLongIndex) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="GetWindowLongW", SetLastError:=True)>
    Public Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As WindowLongIndex) As Integer
    End Function

    ''' <summary>Exported by 64-bit user32 only.</summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowLongPtrW", SetLastError:=True)>
    Public Shared Function SetWindowLongPtr(ByVal hWnd As IntPtr, ByVal nIndex As WindowLongIndex, ByVal dwNewLong As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowLongW", SetLastError:=True)>
    Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As WindowLongIndex, ByVal dwNewLong As Integer) As Integer
    End Function

#End Region

#Region " Window lookup and relations "

    <DllImport("user32.dll")>
    Public Shared Function GetDesktopWindow() As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetShellWindow() As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetTopWindow(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetActiveWindow() As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetActiveWindow(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetForegroundWindow() As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function WindowFromPoint(ByVal point As NativePoint) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ChildWindowFromPoint(ByVal hWndParent As IntPtr, ByVal point As NativePoint) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function WindowFromDC(ByVal hDC As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function FindWindowEx(ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function EnumChildWindows(ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumChildProc, ByVal lParam As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetWindow(ByVal hWnd As IntPtr, ByVal uCmd As WindowRelation) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetAncestor(ByVal hWnd As IntPtr, ByVal gaFlags As AncestorRelation) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function

#End Region

#Region " Window state "

    <DllImport("user32.dll")>
    Public Shared Function IsWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function IsWindowEnabled(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function EnableWindow(ByVal hWnd As IntPtr, ByVal bEnable As Boolean) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function IsIconic(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function IsZoomed(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As ShowCommands) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As SetWindowPosFlags) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function BringWindowToTop(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function DestroyWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function UpdateWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function FlashWindow(ByVal hWnd As IntPtr, ByVal bInvert As Boolean) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function FlashWindowEx(<[In]()> ByVal pwfi As NativeFlashInfo) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As NativeRect) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetClientRect(ByVal hWnd As IntPtr, ByRef lpRect As NativeRect) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetWindowInfo(ByVal hwnd As IntPtr, ByRef pwi As NativeWindowInfo) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetTitleBarInfo(ByVal hwnd As IntPtr, ByRef pti As NativeTitleBarInfo) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function GetWindowText(ByVal hWnd As IntPtr, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function SetWindowText(ByVal hWnd As IntPtr, ByVal lpString As String) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function RealGetWindowClass(ByVal hwnd As IntPtr, ByVal pszType As String, ByVal cchType As Integer) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetLayeredWindowAttributes(ByVal hwnd As IntPtr, ByRef pcrKey As Integer, ByRef pbAlpha As Byte, ByRef pdwFlags As LayeredWindowFlags) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetLayeredWindowAttributes(ByVal hwnd As IntPtr, ByVal crKey As Integer, ByVal bAlpha As Byte, ByVal dwFlags As LayeredWindowFlags) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetScrollInfo(ByVal hwnd As IntPtr, ByVal nBar As Integer, <[In](), Out()> ByVal lpsi As NativeScrollInfo) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function SetScrollInfo(ByVal hwnd As IntPtr, ByVal nBar As Integer, <[In]()> ByVal lpsi As NativeScrollInfo, ByVal redraw As Boolean) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetMenu(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetMenu(ByVal hWnd As IntPtr, ByVal hMenu As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function SetWindowRgn(ByVal hWnd As IntPtr, ByVal hRgn As IntPtr, ByVal bRedraw As Boolean) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetWindowRgn(ByVal hWnd As IntPtr, ByVal hRgn As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function GetProp(ByVal hWnd As IntPtr, ByVal lpString As String) As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function SetProp(ByVal hWnd As IntPtr, ByVal lpString As String, ByVal hData As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function RemoveProp(ByVal hWnd As IntPtr, ByVal lpString As String) As IntPtr
    End Function

    ''' <summary>nFlags True is PW_CLIENTONLY (1): a Boolean marshals as 1 or 0.</summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function PrintWindow(ByVal hwnd As IntPtr, ByVal hdcBlt As IntPtr, ByVal nFlags As Boolean) As Boolean
    End Function

#End Region

#Region " Input "

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function SetCapture(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function SetFocus(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function MapVirtualKey(ByVal uCode As VirtualKey, ByVal uMapType As MapType) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function RegisterHotKey(ByVal hWnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As HotKeyModifiers, ByVal vk As VirtualKey) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function UnregisterHotKey(ByVal hWnd As IntPtr, ByVal id As Integer) As Boolean
    End Function

#End Region

#Region " Messages "

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function SendNotifyMessage(ByVal hWnd As IntPtr, ByVal Msg As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function

#End Region

#Region " Painting "

    <DllImport("user32.dll")>
    Public Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function

    ''' <summary>A zero lpRect invalidates the whole client area.</summary>
    <DllImport("user32.dll")>
    Public Shared Function InvalidateRect(ByVal hWnd As IntPtr, ByVal lpRect As IntPtr, ByVal bErase As Boolean) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function InvalidateRect(ByVal hWnd As IntPtr, <[In]()> ByRef lpRect As NativeRect, ByVal bErase As Boolean) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function InvalidateRgn(ByVal hWnd As IntPtr, ByVal hRgn As IntPtr, ByVal bErase As Boolean) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function InvertRect(ByVal hDC As IntPtr, <[In]()> ByRef lprc As NativeRect) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function RedrawWindow(ByVal hWnd As IntPtr, ByVal lprcUpdate As IntPtr, ByVal hrgnUpdate As IntPtr, ByVal flags As RedrawFlags) As Boolean
    End Function

#End Region

#Region " Monitors "

    <DllImport("user32.dll")>
    Public Shared Function MonitorFromPoint(ByVal pt As NativePoint, ByVal dwFlags As MonitorDefaultFlags) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function MonitorFromRect(<[In]()> ByRef lprc As NativeRect, ByVal dwFlags As MonitorDefaultFlags) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Public Shared Function MonitorFromWindow(ByVal hwnd As IntPtr, ByVal dwFlags As MonitorDefaultFlags) As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function GetMonitorInfo(ByVal hMonitor As IntPtr, <[In](), Out()> ByVal lpmi As NativeMonitorInfo) As Boolean
    End Function

    ''' <summary>Zero hdc and lprcClip enumerate every monitor of the virtual screen.</summary>
    <DllImport("user32.dll")>
    Public Shared Function EnumDisplayMonitors(ByVal hdc As IntPtr, ByVal lprcClip As IntPtr, ByVal lpfnEnum As MonitorEnumProc, ByVal dwData As IntPtr) As Boolean
    End Function

#End Region

#Region " Clipboard "

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function OpenClipboard(ByVal hWndNewOwner As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function CloseClipboard() As Boolean
    End Function

    ''' <summary>Returns the format after the one given; 0 ends the list (or reports an error).</summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function EnumClipboardFormats(ByVal format As ClipboardFormat) As ClipboardFormat
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function GetClipboardData(ByVal uFormat As ClipboardFormat) As IntPtr
    End Function

#End Region

#Region " Resources and system "

    ''' <summary>uType is IMAGE_BITMAP (0), IMAGE_ICON (1) or IMAGE_CURSOR (2).</summary>
    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function LoadImage(ByVal hinst As IntPtr, ByVal lpszName As String, ByVal uType As Integer, ByVal cxDesired As Integer, ByVal cyDesired As Integer, ByVal fuLoad As LoadImageFlags) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function LoadString(ByVal hInstance As IntPtr, ByVal uID As Integer, ByVal lpBuffer As String, ByVal cchBufferMax As Integer) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function SystemParametersInfo(ByVal uiAction As Integer, ByVal uiParam As Integer, ByVal pvParam As String, ByVal fWinIni As SystemParametersInfoFlags) As Boolean
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Public Shared Function ExitWindowsEx(ByVal uFlags As ExitWindowsFlags, ByVal dwReason As Integer) As Boolean
    End Function

#End Region

End Class
