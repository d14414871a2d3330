''' <summary>
''' Packs and unpacks the 16-bit halves of message parameters (MAKELPARAM, LOWORD, HIWORD). Being
''' in the root namespace, it is the PointConverter these files mean, not System.Drawing's.
''' </summary>
Public NotInheritable Class PointConverter

    Private Sub New()
    End Sub

    ''' <summary>MAKELPARAM: x in the low word, y in the high word.</summary>
    Public Shared Function MakeLParam(ByVal x As Integer, ByVal y As Integer) As IntPtr
        Return New IntPtr((y << 16) Or (x And &HFFFF))
    End Function

    ''' <summary>The unsigned low 16 bits.</summary>
    Public Shared Function LoWord(ByVal value As Integer) As Integer
        Return value And &HFFFF
    End Function

    ''' <summary>The unsigned high 16 bits.</summary>
    Public Shared Function HiWord(ByVal value As Integer) As Integer
        Return (value >> 16) And &HFFFF
    End Function

End Class
