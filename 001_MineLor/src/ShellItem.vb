' Wraps one path or a bare extension such as ".txt" and answers shell questions about it: icon
' handle, icon location, display and type names, and association data. Icon, display and type
' queries all go through GetFileInfo, which refills one shared record on every read, so each
' property reads only the field its own call just filled. Association queries go through
' GetAssoData instead.
Imports System.IO

#Region "ShellItem"
Public NotInheritable Class ShellItem
    Private _path As String
    Private _info As ShellFileInfo
    Private isExtension As Boolean

    Public Sub New(ByVal itemPath As String)
        If itemPath Is Nothing Then
            Throw New NullReferenceException()
        End If
        _path = itemPath
        ' True only when the single last dot is the first character: ".txt" gives True, while
        ' "a.txt" (dot at 1) gives False.
        isExtension = itemPath.LastIndexOf("."c) = 0
    End Sub

    ''' <summary>
    ''' The record is created on first use and then overwritten by each later call. With
    ''' USEFILEATTRIBUTES the shell works from the name and the given attributes instead of reading
    ''' the path, so a bare extension needs no real file.
    ''' </summary>
    Private Sub GetFileInfo(ByVal flag As ShellFileInfoFlags)
        If _info Is Nothing Then
            _info = New ShellFileInfo()
        End If
        If isExtension Then
            PathResolver.SHGetFileInfo(_path, FileFlags.Directory, _info, ShellFileInfo.CB_SIZE, flag Or ShellFileInfoFlags.USEFILEATTRIBUTES)
        Else
            PathResolver.SHGetFileInfo(_path, FileFlags.None, _info, ShellFileInfo.CB_SIZE, flag)
        End If
    End Sub

    Public ReadOnly Property IconLocation(Optional ByVal includeIndex As Boolean = False) As String
        Get
            If isExtension Then
                Return SystemHelper.GetDefaultIconPath(_path)
            End If
            Dim index As Integer
            Dim location As String
            Dim folder As IShellFolder
            Dim flags As IShellFolder.ShellFolderAttributes
            ' A folder's icon comes from its ExtractIcon UI object. The location is read into a
            ' 1024-char null-filled buffer and cut at the first null. With includeIndex,
            ' "C:\x\shell32.dll" and index 4 give "C:\x\shell32.dll,4".
            If Directory.Exists(_path) Then
                Dim item As New ShellFolderItem(_path)
                folder = CType(item.GetUIObject(SpecialFolder.ExtractIcon), IShellFolder)
                location = New String(ControlChars.NullChar, 1024)
                folder.GetIconLocation(IShellFolder.ShellFolderDisplayFlags.None, location, location.Length, index, flags)
                location = location.Remove(location.IndexOf(AppEnvironment.NullChar))
                If Not includeIndex Then
                    Return location
                End If
                Return String.Concat(location, ",", CStr(index))
            End If
            Return SystemHelper.GetAssociatedIconPath(_path)
        End Get
    End Property

    Public ReadOnly Property hIcon(Optional ByVal Selected As Boolean = False) As IntPtr
        Get
            If Selected Then
                GetFileInfo(ShellFileInfoFlags.ICON Or ShellFileInfoFlags.SELECTED)
            Else
                GetFileInfo(ShellFileInfoFlags.ICON)
            End If
            Return _info.hIcon
        End Get
    End Property

    Public ReadOnly Property Icon(Optional ByVal Selected As Boolean = False) As Icon
        Get
            Dim pIcon As IntPtr = hIcon(Selected)
            ' A zero handle or a failing FromHandle both give Nothing rather than an exception.
            If pIcon = IntPtr.Zero Then
                Return Nothing
            End If
            Try
                Return System.Drawing.Icon.FromHandle(pIcon)
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            GetFileInfo(ShellFileInfoFlags.DISPLAYNAME)
            Return StringCutter.StripAfterSeparator(_info.szDisplayName)
        End Get
    End Property

    Public ReadOnly Property TypeName() As String
        Get
            GetFileInfo(ShellFileInfoFlags.TYPENAME)
            Return StringCutter.StripAfterSeparator(_info.szTypeName)
        End Get
    End Property

    Private Function GetAssoData(ByVal type As AssociationQueryType) As String
        Dim sExt As String
        If isExtension Then
            sExt = Me._path
        Else
            ' "C:\a\b.doc" gives ".doc", and a path without an extension gives "".
            sExt = System.IO.Path.GetExtension(Me._path)
        End If
        Dim iRet As Integer
        ' The first call passes no buffer and only reports the needed length in iRet. The second
        ' fills a buffer of that length, and only a 0 result counts as success, otherwise "" is
        ' returned.
        ShellNative.AssocQueryString(AssocFlags.None, type, sExt, Nothing, Nothing, iRet)
        Dim sOut As String = New String(ControlChars.NullChar, iRet)
        If ShellNative.AssocQueryString(AssocFlags.None, type, sExt, Nothing, sOut, iRet) = 0 Then
            Return StringCutter.StripAfterSeparator(sOut)
        End If
        Return ""
    End Function

    Public ReadOnly Property OpenCommand() As String
        Get
            Return GetAssoData(AssociationQueryType.Command)
        End Get
    End Property

    Public ReadOnly Property FileTypeName() As String
        Get
            Return GetAssoData(AssociationQueryType.FriendlyDocName)
        End Get
    End Property
End Class
#End Region
