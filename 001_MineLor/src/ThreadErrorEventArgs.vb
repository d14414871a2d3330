Public Class ThreadErrorEventArgs
    Inherits System.Threading.ThreadExceptionEventArgs

#Region " Member "
    Public Continuable As Boolean
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Continuable is set here; the exception goes to the base class.
    ''' </summary>
    Public Sub New(ByVal continuable As Boolean, ByVal e As Exception)
        MyBase.New(e)
        Me.Continuable = continuable
    End Sub
#End Region
End Class
