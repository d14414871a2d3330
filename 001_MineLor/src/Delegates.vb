''' <summary>
''' Declares two native-style callback signatures returning UInteger; HookCallback takes its handle
''' ByRef, so the callee can replace it.
''' </summary>
Public Delegate Function ProcessCallback(ByVal handle As IntPtr, ByVal text As UnicodeString, ByVal flags As UInteger, ByVal options As UInteger, ByVal name As String, ByVal data As UInteger) As UInteger

Public Delegate Function HookCallback(ByRef handle As IntPtr, ByVal access As RegistryAccess, ByVal data As HookData) As UInteger
