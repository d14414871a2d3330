Public NotInheritable Class ExceptionHandlingArgs
    Inherits EventArgs

    Public LogException As Boolean = True
    Public ReportException As Boolean = True

    Public Exception As Exception

    Public Sub New(a0 As Exception)
        Exception = a0
    End Sub
End Class
