''' <summary>
''' Keep a reference to any instance given to native code; if it is collected, a later callback
''' fails.
''' </summary>
Public Delegate Function ProcessCallback(ByVal handle As IntPtr, ByVal text As UnicodeString, ByVal flags As UInteger, ByVal options As UInteger, ByVal name As String, ByVal data As UInteger) As UInteger

Public Delegate Function HookCallback(ByRef handle As IntPtr, ByVal access As RegistryAccess, ByVal data As HookData) As UInteger

''' <summary>
''' Being generic, this delegate cannot be marshaled to a native function pointer.
''' </summary>
Public Delegate Function QuadFunc(Of T1, T2, T3, T4, TResult)(ByVal arg1 As T1, ByVal arg2 As T2, ByVal arg3 As T3, ByVal arg4 As T4) As TResult
