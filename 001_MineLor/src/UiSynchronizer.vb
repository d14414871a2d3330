''' <summary>
''' Runs calls on the thread that created it (the UI thread), whichever thread asks. It owns a
''' hidden window handle, so it works before any form of the application exists.
''' </summary>
Public NotInheritable Class UiSynchronizer
    Private ReadOnly _marshaler As Control

    ''' <summary>
    ''' Binds the synchronizer to the calling thread, which must be the one that runs the message
    ''' loop.
    ''' </summary>
    Public Sub New()
        _marshaler = New Control
        ' Reading Handle creates the window on this thread; Invoke marshals to its owner.
        Dim handle As IntPtr = _marshaler.Handle
    End Sub

    ''' <summary>
    ''' Calls <paramref name="method"/> with <paramref name="args"/> on the UI thread and waits for
    ''' it to return; on the UI thread itself the call is made directly.
    ''' </summary>
    Public Function Invoke(ByVal method As [Delegate], ByVal args As Object()) As Object
        If _marshaler.InvokeRequired Then Return _marshaler.Invoke(method, args)
        Return method.DynamicInvoke(args)
    End Function
End Class
