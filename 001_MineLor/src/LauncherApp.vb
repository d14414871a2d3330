Imports System.Threading
Imports MineLor.RegToy

''' <summary>
''' Adds a policy-password check before start-up and logs and reports exceptions; ExceptionHandling
''' handlers can turn off logging or reporting of unhandled ones.
''' </summary>
Public NotInheritable Class LauncherApp
    Inherits FormApplicationBase

    Public Event ExceptionHandling As ExceptionHandler

    Private _settings As AppSettings
    Private _isStartup As Boolean
    Public AskPolicyPassword As Boolean = True
    Public IsActive As Boolean = True

    Sub New(arguments As String(), formType As Type, appName As ApplicationName)
        MyBase.New(arguments, formType)
        _settings = New AppSettings(appName)
        ' With a form type, /Startup or /Minimize marks a start-up launch; the other constructor
        ' looks for /Startup only.
        _isStartup = StringListUtils.ContainsIgnoreCase(arguments, "/Startup") OrElse StringListUtils.ContainsIgnoreCase(arguments, "/Minimize")
    End Sub

    Sub New(arguments As String(), appName As ApplicationName)
        MyBase.New(arguments)
        _settings = New AppSettings(appName)
        _isStartup = StringListUtils.ContainsIgnoreCase(arguments, "/Startup")
    End Sub

    Public ReadOnly Property Settings As AppSettings
        Get
            Return _settings
        End Get
    End Property

    Public ReadOnly Property IsStartup As Boolean
        Get
            Return _isStartup
        End Get
    End Property

    Protected Overrides Function Prepare() As Boolean
        ' AndAlso asks for the password only if the base Prepare succeeded; a dialog that is not
        ' confirmed makes Run do nothing.
        If AskPolicyPassword Then Return MyBase.Prepare() AndAlso _settings.AskPolicyPassword()
        Return MyBase.Prepare()
    End Function

    Protected Overrides Sub OnThreadException(sender As Object, e As ThreadExceptionEventArgs)
        ' Every UI-thread exception is logged and reported before subscribers of ThreadException
        ' are told.
        UtilityHelper.LogException(e.Exception)
        ErrorReporter.Instance().Report(e.Exception)
        MyBase.OnThreadException(sender, e)
    End Sub

    Protected Overrides Sub OnUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        ' ThreadAbortException is dropped completely: no handlers, no log, no report and no
        ' UnhandledException event.
        If TypeOf e.ExceptionObject Is ThreadAbortException Then Exit Sub
        Dim handlingArgs As New ExceptionHandlingArgs(CType(e.ExceptionObject, Exception))

        ' Handlers run before the flags are read, so they can clear LogException or
        ' ReportException, both True by default.
        RaiseEvent ExceptionHandling(Me, handlingArgs)
        If handlingArgs.LogException Then UtilityHelper.LogException(CType(e.ExceptionObject, Exception))
        If handlingArgs.ReportException Then ErrorReporter.Instance().Report(CType(e.ExceptionObject, Exception))

        MyBase.OnUnhandledException(sender, e)
    End Sub

    Public Delegate Sub ExceptionHandler(sender As Object, e As ExceptionHandlingArgs)
End Class
