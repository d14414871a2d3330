''' <summary>
''' Exposes the Winmm PlaySound function as a shared method on a class that cannot be instantiated;
''' the sound is given as a pointer, with SoundFlags controlling playback.
''' </summary>
Public NotInheritable Class SoundPlayer

    Private Sub New()
    End Sub

    <System.Runtime.InteropServices.DllImport(
        "Winmm.dll", EntryPoint:="PlaySound",
        CharSet:=System.Runtime.InteropServices.CharSet.Auto,
        SetLastError:=True)>
    Public Shared Function PlaySound(ByVal pszSound As System.IntPtr,
                                     ByVal hmod As System.IntPtr,
                                     ByVal fdwSound As SoundFlags) _
    As Boolean
    End Function
End Class
