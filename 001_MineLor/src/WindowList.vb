''' <summary>
''' Holds Window2 wrappers for the windows EnumChildWindows reports under a parent handle, refilled
''' on demand instead of tracked. Populate clears the list and enumerates, with AddWindow as the
''' callback filtering by the public desktopOnly and visibleOnly fields. The one-argument
''' constructor leaves both fields False and does not fill the list. The find and remove helpers
''' scan from index 0 and act on the first match.
''' </summary>
Public NotInheritable Class WindowList
    Inherits List(Of Window2)

    Private _parentHandle As IntPtr
    Public _desktopOnly As Boolean
    Public _visibleOnly As Boolean

    Public Sub New(parentHandle As IntPtr)
        _parentHandle = parentHandle
    End Sub

    Public Sub New(parentHandle As IntPtr, desktopOnly As Boolean, visibleOnly As Boolean, fillNow As Boolean)
        _parentHandle = parentHandle
        _desktopOnly = desktopOnly
        _visibleOnly = visibleOnly
        If fillNow Then
            Populate()
        End If
    End Sub

    Public Sub Populate()
        Clear()
        ' The delegate is created for each call and only needs to live during the synchronous
        ' enumeration.
        NativeMethods2.EnumChildWindows(_parentHandle, New NativeMethods2.EnumChildProc(AddressOf AddWindow), IntPtr.Zero)
    End Sub

    Private Function AddWindow(windowHandle As IntPtr, lParam As IntPtr) As Boolean
        Dim include As Boolean
        Dim window As New Window2(windowHandle)
        include = True
        If _desktopOnly And Not window.IsTopLevel Then
            include = False
        End If
        If _visibleOnly And Not window.IsVisible() Then
            include = False
        End If
        If include Then
            Add(window)
        End If
        ' Always returns True, so enumeration continues past filtered windows.
        Return True
    End Function

    Public Function FindByHandle(windowHandle As IntPtr) As Window2
        For index As Integer = 0 To Count - 1
            If Me(index).Handle = windowHandle Then
                Return Me(index)
            End If
        Next
        Return Nothing
    End Function

    Public Function FindByClassAndTitle(className As String, title As String) As Window2
        Dim matchTitle As Boolean
        ' Nothing or empty criteria are ignored, so passing both empty returns the first element.
        Dim matchClass As Boolean = Not String.IsNullOrEmpty(className)
        matchTitle = Not String.IsNullOrEmpty(title)
        For index As Integer = 0 To Count - 1
            Dim window As Window2 = Me(index)
            If matchClass AndAlso window.ClassName <> className Then
                Continue For
            End If
            If matchTitle AndAlso window.Title <> title Then
                Continue For
            End If
            Return Me(index)
        Next
        Return Nothing
    End Function

    Public Sub RemoveByHandle(windowHandle As IntPtr)
        For index As Integer = 0 To Count - 1
            If Me(index).Handle = windowHandle Then
                RemoveAt(index)
                Return
            End If
        Next
    End Sub

End Class
