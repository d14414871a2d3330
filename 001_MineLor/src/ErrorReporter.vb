''' <summary>
''' Tells the user about an exception that the application did not handle: a message box with the
''' message, the exception type and where it was thrown. One reporter serves the whole process.
''' </summary>
Public NotInheritable Class ErrorReporter
    Private Shared ReadOnly _lock As New Object
    Private Shared _instance As ErrorReporter

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the reporter of this process, created on first use.
    ''' </summary>
    Public Shared Function Instance() As ErrorReporter
        SyncLock _lock
            If _instance Is Nothing Then _instance = New ErrorReporter
            Return _instance
        End SyncLock
    End Function

    ''' <summary>
    ''' Shows <paramref name="exception"/> to the user. Reports from several threads are shown one
    ''' after another.
    ''' </summary>
    Public Sub Report(ByVal exception As Exception)
        If exception Is Nothing Then Return
        Dim report As New System.Text.StringBuilder
        report.AppendLine(exception.Message)
        report.AppendLine()
        report.AppendLine(exception.GetType().FullName)
        If exception.StackTrace IsNot Nothing Then report.AppendLine(exception.StackTrace)
        Dim inner As Exception = exception.InnerException
        While inner IsNot Nothing
            report.AppendLine()
            report.AppendLine(inner.GetType().FullName & ": " & inner.Message)
            inner = inner.InnerException
        End While
        SyncLock Me
            MessageBox.Show(report.ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End SyncLock
    End Sub
End Class
