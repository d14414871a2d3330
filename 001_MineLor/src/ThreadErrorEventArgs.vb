Public Class ThreadErrorEventArgs
    Inherits System.Threading.ThreadExceptionEventArgs

#Region " Member "
    Public Continuable As Boolean
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Continuable comes from ae; the exception goes to the base class.
    ''' </summary>
    Public Sub New(ByVal ae As Boolean, ByVal e As Exception)
        MyBase.New(e)
        Me.Continuable = ae
    End Sub
#End Region
End Class
