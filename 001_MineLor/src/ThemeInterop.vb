''' <summary>
''' Wraps two Uxtheme functions as shared methods. One fills caller-supplied strings with the
''' current visual style's file, color and size names. The other applies a subapplication name and
''' ID list to the window whose handle is passed.
''' </summary>
Public NotInheritable Class ThemeInterop

    Public Sub New()
    End Sub


    ''' <summary>
    ''' VBByRefStr marshals each string by reference so the native call can write into it, so each
    ''' string must already hold at least as many characters as the count passed after it. The
    ''' Integer result is an HRESULT, where zero means success.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(
        "Uxtheme.dll", EntryPoint:="GetCurrentThemeName",
        CharSet:=System.Runtime.InteropServices.CharSet.Auto,
        SetLastError:=True)>
    Public Shared Function GetCurrentThemeName(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef pszThemeFileName As String,
                                               ByVal cchMaxNameChars As Integer,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef pszColorBuff As String,
                                               ByVal cchMaxColorChars As Integer,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef pszSizeBuff As String,
                                               ByVal cchMaxSizeChars As Integer) _
    As Integer
    End Function
    ''' <summary>
    ''' Returns an HRESULT as an Integer; both names are marshaled by reference, so anything native
    ''' code writes into them is copied back.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(
       "Uxtheme.dll", EntryPoint:="SetWindowTheme",
       CharSet:=System.Runtime.InteropServices.CharSet.Auto,
       SetLastError:=True)>
    Public Shared Function SetWindowTheme(ByVal hwnd As System.IntPtr,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef pszSubAppName As String,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef pszSubIdList As String) _
    As Integer
    End Function

End Class
