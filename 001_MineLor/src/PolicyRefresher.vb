Public NotInheritable Class PolicyRefresher

    Public Sub New()
    End Sub
    ''' <summary>
    ''' bMachine True targets computer policy, False user policy.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Userenv.dll", SetLastError:=True,
        EntryPoint:="RefreshPolicy", ExactSpelling:=True,
        CharSet:=System.Runtime.InteropServices.CharSet.Ansi)>
    Public Shared Function RefreshPolicy(
        ByVal bMachine As Boolean) _
    As Boolean

    End Function
    ''' <summary>
    ''' ExactSpelling binds the export name as written; dwOptions holds option flags.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Userenv.dll", SetLastError:=True,
        EntryPoint:="RefreshPolicyEx", ExactSpelling:=True,
        CharSet:=System.Runtime.InteropServices.CharSet.Ansi)>
    Public Shared Function RefreshPolicyEx(
        ByVal bMachine As Boolean,
        ByVal dwOptions As Integer) _
    As Boolean

    End Function

End Class
