' Imports two shell COM interfaces, each bound by its Guid and laid out as an IUnknown-based
' vtable, so the order of members must match the native order. Functions marked PreserveSig return
' the raw HRESULT as an Integer. For the Sub members, the interop layer turns a failing HRESULT
' into an exception.
Imports System.Runtime.InteropServices

<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214E3-0000-0000-C000-000000000046")>
Public Interface IShellView
    Sub GetWindow(<Out()> ByRef windowHandle As IntPtr)
    Sub ContextSensitiveHelp(ByVal enterMode As Boolean)
    ''' <summary>
    ''' Returning the HRESULT directly lets the caller tell a handled message from an unhandled one
    ''' without catching an exception.
    ''' </summary>
    <PreserveSig()>
    Function TranslateAccelerator(ByVal message As IntPtr) As Integer
    Sub EnableModeless(ByVal enable As Boolean)
    Sub UIActivate(ByVal state As UInteger)
    Sub Refresh()
    Sub CreateViewWindow(ByVal previousView As IntPtr, ByRef settings As FolderSettings, ByVal browser As IShellBrowser, ByRef viewRect As NativeRect, ByRef viewHandle As IntPtr)
    Sub DestroyViewWindow()
    Sub GetCurrentInfo(ByRef settings As FolderSettings)
    Sub AddPropertySheetPages(ByVal reserved As UInteger, ByVal addPageCallback As IntPtr, ByVal lParam As IntPtr)
    Sub SaveViewState()
    Sub SelectItem(ByVal itemId As IntPtr, ByVal flags As UInteger)
    ''' <summary>
    ''' The requested object comes back as a raw IntPtr. Under COM rules, a non-zero pointer is
    ''' owned by the caller and must be released.
    ''' </summary>
    <PreserveSig()>
    Function GetItemObject(ByVal item As UInteger, ByRef riid As Guid, ByRef ppv As IntPtr) As Integer
End Interface

<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214f4-0000-0000-c000-000000000046")>
Public Interface IContextMenu2
    Inherits IContextMenu

    ' A COM import interface gets no vtable slots from its base, so the three IContextMenu
    ' methods are declared again here, in their native order, before its own.
    <PreserveSig()>
    Shadows Function QueryContextMenu(ByVal menuHandle As IntPtr, ByVal index As UInteger, ByVal firstCommand As UInteger, ByVal lastCommand As UInteger, ByVal flags As UInteger) As Integer
    Shadows Sub InvokeCommand(ByVal commandInfo As IntPtr)
    Shadows Sub GetCommandString(ByVal command As UIntPtr, ByVal kind As UInteger, ByVal reserved As IntPtr, ByVal name As IntPtr, ByVal maxLength As UInteger)

    ''' <summary>
    ''' The HRESULT comes back unconverted, so a failure here raises no exception and must be
    ''' checked by the caller.
    ''' </summary>
    <PreserveSig()>
    Function HandleMenuMsg(ByVal message As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
End Interface
