Imports System.Runtime.InteropServices

''' <summary>
''' STARTUPINFOW for CreateProcess. A class, so that New sets cb to the record's size as the call
''' requires.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Public NotInheritable Class StartupInfo
    Public cb As Integer = Marshal.SizeOf(GetType(StartupInfo))
    Public lpReserved As IntPtr
    Public lpDesktop As IntPtr
    Public lpTitle As IntPtr
    Public dwX As Integer
    Public dwY As Integer
    Public dwXSize As Integer
    Public dwYSize As Integer
    Public dwXCountChars As Integer
    Public dwYCountChars As Integer
    Public dwFillAttribute As Integer
    Public dwFlags As StartupFlags
    ''' <summary>A ShowCommands value, read when dwFlags has UseShowWindow.</summary>
    Public wShowWindow As Short
    Public cbReserved2 As Short
    Public lpReserved2 As IntPtr
    Public hStdInput As IntPtr
    Public hStdOutput As IntPtr
    Public hStdError As IntPtr
End Class

''' <summary>PROCESS_INFORMATION filled by CreateProcess. The two handles belong to the caller.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure ProcessInformation
    Public hProcess As IntPtr
    Public hThread As IntPtr
    Public dwProcessId As Integer
    Public dwThreadId As Integer
End Structure

''' <summary>
''' SHELLEXECUTEINFOW for ShellExecuteEx. A class, so that New sets cbSize to the record's size as
''' the call requires.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Public NotInheritable Class ShellExecuteInfo
    Public cbSize As Integer = Marshal.SizeOf(GetType(ShellExecuteInfo))
    Public fMask As ShellExecuteMaskFlags
    Public hwnd As IntPtr
    <MarshalAs(UnmanagedType.LPWStr)> Public lpVerb As String
    <MarshalAs(UnmanagedType.LPWStr)> Public lpFile As String
    <MarshalAs(UnmanagedType.LPWStr)> Public lpParameters As String
    <MarshalAs(UnmanagedType.LPWStr)> Public lpDirectory As String
    ''' <summary>A ShowCommands value.</summary>
    Public nShow As Integer
    Public hInstApp As IntPtr
    Public lpIDList As IntPtr
    <MarshalAs(UnmanagedType.LPWStr)> Public lpClass As String
    Public hkeyClass As IntPtr
    Public dwHotKey As Integer
    ''' <summary>hIcon or hMonitor (one field in the native record).</summary>
    Public hIcon As IntPtr
    Public hProcess As IntPtr
End Class

''' <summary>
''' The native UNICODE_STRING: Length and MaximumLength count bytes, Length without the
''' terminating null.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Public Structure UnicodeString
    Public Length As UShort
    Public MaximumLength As UShort
    <MarshalAs(UnmanagedType.LPWStr)> Public Buffer As String

    Public Sub New(ByVal text As String)
        Buffer = text
        Length = CUShort(text.Length * 2)
        MaximumLength = CUShort(Length + 2)
    End Sub
End Structure

''' <summary>The native NMHDR that starts every notification record.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure InfoHeader
    Public hwndFrom As IntPtr
    Public idFrom As IntPtr
    Public code As Integer
End Structure
