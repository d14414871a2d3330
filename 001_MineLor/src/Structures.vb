' Declares value types whose sequential field layout is what native calls read, so reordering
' fields changes the data native code sees. MarshalAs attributes control how strings cross the
' boundary. LPTStr fields go across as pointers to strings in the platform character set, while
' ByValTStr embeds a fixed inline buffer.
Imports System.Runtime.InteropServices

Public Structure FileTypeInfo
    Public Header As InfoHeader
    <MarshalAs(UnmanagedType.LPTStr)>
    Public Text As String
    ''' <summary>
    ''' A title longer than the 80-character inline buffer, which includes the terminator, is cut to
    ''' 79 characters.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
    Public Title As String
    Public Handle As IntPtr
    Public Flags As ToolInfoFlags
    Public Param As IntPtr
End Structure

Public Structure TimestampValue
    Public Value As Long
End Structure

Public Structure ItemPosition
    Public Location As Point
    Public Index As Integer
    Public Width As Integer
    Public Height As Integer
    Public Handle As IntPtr
End Structure

Public Structure FileMetadata
    Public Attributes As FileFlags
    Public CreationTime As System.Runtime.InteropServices.ComTypes.FILETIME
    Public LastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
    Public LastWriteTime As System.Runtime.InteropServices.ComTypes.FILETIME
    Public VolumeSerialNumber As Integer
    ''' <summary>
    ''' The 64-bit size is FileSizeHigh shifted left 32 plus FileSizeLow, with the low part read as
    ''' unsigned. For example, High 1 and Low 0 give 4294967296.
    ''' </summary>
    Public FileSizeHigh As Integer
    Public FileSizeLow As Integer
    Public NumberOfLinks As Integer
    Public FileIndexHigh As Integer
    Public FileIndexLow As Integer
End Structure

Public Structure WindowBounds
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
    Public Flags As Integer
    Public Handle As IntPtr
End Structure

Public Structure FileOperationInfo
    Public hwnd As IntPtr
    Public wFunc As FileOperationKind
    <MarshalAs(UnmanagedType.LPTStr)>
    Public pFrom As String
    <MarshalAs(UnmanagedType.LPTStr)>
    Public pTo As String
    Public fFlags As FileOperationFlags
    ''' <summary>
    ''' This is marshaled as a 4-byte Win32 BOOL, not a 1-byte value, to keep the native layout.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)>
    Public fAnyOperationsAborted As Boolean
    Public hNameMappings As IntPtr
    <MarshalAs(UnmanagedType.LPTStr)>
    Public lpszProgressTitle As String
End Structure

Public Structure FolderSettings
    Public ViewMode As UInteger
    Public fFlags As UInteger
End Structure
