Public NotInheritable Class ThemeInterop

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Each string is a buffer filled in place, so size it to at least the character count that
    ''' follows it before the call. Returns an HRESULT, zero on success.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(
        "Uxtheme.dll", EntryPoint:="GetCurrentThemeName",
        CharSet:=System.Runtime.InteropServices.CharSet.Auto,
        SetLastError:=True)>
    Public Shared Function GetCurrentThemeName(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef A_0 As String,
                                               ByVal A_1 As Integer,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef A_2 As String,
                                               ByVal A_3 As Integer,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef A_4 As String,
                                               ByVal A_5 As Integer) _
    As Integer
    End Function
    ''' <summary>
    ''' Returns an HRESULT, zero on success. The theme affects only the window whose handle is
    ''' passed, so that handle must already exist.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport(
       "Uxtheme.dll", EntryPoint:="SetWindowTheme",
       CharSet:=System.Runtime.InteropServices.CharSet.Auto,
       SetLastError:=True)>
    Public Shared Function SetWindowTheme(ByVal A_0 As System.IntPtr,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef A_1 As String,
                                               <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef A_2 As String) _
    As Integer
    End Function

End Class
