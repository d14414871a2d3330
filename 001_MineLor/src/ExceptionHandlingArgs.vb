Public NotInheritable Class ExceptionHandlingArgs
    Inherits EventArgs

    Public LogException As Boolean = True
    Public ReportException As Boolean = True

    Public Exception As Exception

    Public Sub New(ex As Exception)
        Exception = ex
    End Sub
End Class
