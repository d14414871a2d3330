Imports Microsoft.Win32.SafeHandles

''' <summary>
''' SafeHandle that owns a registry key; a value of zero or -1 counts as invalid, so ReleaseHandle
''' runs only for a real handle.
''' </summary>
Public NotInheritable Class RegistryKeyHandle
    Inherits SafeHandleZeroOrMinusOneIsInvalid

    Sub New(preexistingHandle As IntPtr)
        MyBase.New(True)
        SetHandle(preexistingHandle)
    End Sub

    Protected Overrides Function ReleaseHandle() As Boolean
        ' Closes the key when the handle is disposed or finalized.
        NativeRegistry.RegCloseKey(handle)
        Return True
    End Function
End Class
