' Event arguments that carry an array of file paths. One kind can be cancelled through
' CancelEventArgs. The other adds undo, cancel and progress options, which default to on. GetPaths
' returns the stored array itself, so changes a handler makes to its elements are seen by every
' holder of the arguments.
Imports System.ComponentModel

Public Class CancellablePathEventArgs
    Inherits CancelEventArgs

    Private mFiles As String()

    Public Sub New(ByVal files As String())
        Me.mFiles = files
    End Sub

    Public Function GetPaths() As String()
        Return Me.mFiles
    End Function

End Class

Public Class PathEventArgs
    Inherits EventArgs

    Public AllowUndo As Boolean
    Public AllowCancel As Boolean
    Public ShowProgress As Boolean
    Private mFiles As String()

    Public Sub New(ByVal files As String())
        Me.AllowUndo = True
        Me.AllowCancel = True
        Me.ShowProgress = True
        Me.mFiles = files
    End Sub

    Public Sub New(ByVal files() As String, ByVal allowUndo As Boolean, ByVal allowCancel As Boolean, ByVal showProgress As Boolean)
        ' The defaults are set first and then replaced by the arguments, so the resulting flags
        ' match the arguments exactly.
        Me.AllowUndo = True
        Me.AllowCancel = True
        Me.ShowProgress = True
        Me.AllowUndo = allowUndo
        Me.AllowCancel = allowCancel
        Me.ShowProgress = showProgress
        Me.mFiles = files
    End Sub

    Public Function GetPaths() As String()
        Return Me.mFiles
    End Function

    ''' <summary>
    ''' Turns all three options off in one call and keeps the stored paths.
    ''' </summary>
    Public Sub ClearFlags()
        Me.AllowUndo = False
        Me.AllowCancel = False
        Me.ShowProgress = False
    End Sub

End Class
