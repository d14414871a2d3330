Public NotInheritable Class PolicyRefresher

    Public Sub New()
    End Sub
    ''' <summary>
    ''' A_0 True targets computer policy, False user policy.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Userenv.dll", SetLastError:=True,
        EntryPoint:="RefreshPolicy", ExactSpelling:=True,
        CharSet:=System.Runtime.InteropServices.CharSet.Ansi)>
    Public Shared Function RefreshPolicy(
        ByVal A_0 As Boolean) _
    As Boolean

    End Function
    ''' <summary>
    ''' ExactSpelling binds the export name as written; A_1 holds option flags.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Userenv.dll", SetLastError:=True,
        EntryPoint:="RefreshPolicyEx", ExactSpelling:=True,
        CharSet:=System.Runtime.InteropServices.CharSet.Ansi)>
    Public Shared Function RefreshPolicyEx(
        ByVal A_0 As Boolean,
        ByVal A_1 As Integer) _
    As Boolean

    End Function

End Class
