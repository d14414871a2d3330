Imports System.Threading

''' <summary>
''' Runs a WinForms message loop around a main form. Run calls Prepare first, then calls
''' RunApplication either directly or through SingleInstanceGuard, which is also given
''' ReceiveArguments. An optional secondary form runs on its own thread until the main form is first
''' shown.
''' </summary>
Public Class FormApplicationBase
    Public Event Starting As StartingHandler
    Public Event ArgumentsReceived As ArgumentsReceivedHandler
    Public Event Exited As EventHandler
    Public Event ThreadException As ThreadExceptionHandler
    Public Event UnhandledException As UnhandledExceptionHandler

    ''' <summary>
    ''' _args is replaced by each batch that ReceiveArguments gets, while _startupArgs keeps the
    ''' arguments the constructor received.
    ''' </summary>
    Private _args As String()
    Private _startupArgs As String()

    Public MainFormType As Type
    Public SecondaryFormType As Type

    Private _backgroundForm As Form

    Public UseSingleInstance As Boolean
    ''' <summary>
    ''' Enable VisualStyles based on Themes (Visual Themes) of Windows.<br/>
    ''' Default: true.
    ''' </summary>
    Public EnableVisualStyles As Boolean = True

    ''' <summary>
    ''' With Yes, closing the main form hands that role to another open form; otherwise the
    ''' ApplicationContext ends the loop when its main form closes.
    ''' </summary>
    Public ExitBehavior As YesNo

    ''' <summary>
    ''' Window state and taskbar button of the main form, applied when it is created.
    ''' </summary>
    Public DisplayMode As DisplayMode
    Public ShowInTaskbar As Boolean = True

    Private _appContext As ApplicationContext

    ''' <summary>
    ''' Read by RunApplication and ReceiveArguments: when it is False, received arguments go through
    ''' _synchronizer.
    ''' </summary>
    Public _onUiThread As Boolean

    Private _synchronizer As UiSynchronizer

    Sub New(arguments As String())
        _args = arguments
        _startupArgs = arguments
    End Sub

    Sub New(arguments As String(), formType As Type)
        _args = arguments
        _startupArgs = arguments
        MainFormType = formType
    End Sub

    Public ReadOnly Property Args As String()
        Get
            Return _args
        End Get
    End Property

    Public ReadOnly Property StartupArgs As String()
        Get
            Return _startupArgs
        End Get
    End Property

    Public ReadOnly Property GetAppContext As ApplicationContext
        Get
            Return _appContext
        End Get
    End Property

    Public Overridable Sub Run()
        If Prepare() Then
            If UseSingleInstance Then
                SingleInstanceGuard.Run(_args, New Action(Of String())(AddressOf RunApplication), New Action(Of String())(AddressOf ReceiveArguments))
            Else
                RunApplication(Args)
            End If
        End If
    End Sub

    Protected Overridable Function Prepare() As Boolean
        ' WinForms requires both calls before any window is created, which is why Prepare runs
        ' before RunApplication.
        If EnableVisualStyles Then Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Return True
    End Function

    Private Sub RunApplication(arguments As String())
        ' Attached only for the lifetime of the loop and removed at the end, so a later call adds
        ' no duplicate handlers.
        AddHandler Application.ThreadException, AddressOf OnThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException

        ' Made on the thread that runs RunApplication, before the loop starts; ReceiveArguments
        ' calls it whenever _onUiThread is False.
        If Not _onUiThread AndAlso _synchronizer Is Nothing AndAlso UseSingleInstance Then
            _synchronizer = New UiSynchronizer
        End If

        Dim startingArgs As New CancellablePathEventArgs(arguments)
        ' A Starting handler that sets Cancel skips form creation and the loop, but Exited is
        ' still raised.
        OnStarting(startingArgs)

        Dim mainForm As Form
        Dim backgroundFormLoadThread As Thread
        If Not startingArgs.Cancel AndAlso MainFormType IsNot Nothing Then
            If _appContext Is Nothing Then _appContext = New ApplicationContext

            If SecondaryFormType IsNot Nothing Then
                ' The secondary form is built on another thread while the main form is being
                ' created here.
                backgroundFormLoadThread = New Thread(AddressOf _backgroundFormLoadThread_DoWork)
                backgroundFormLoadThread.Start()
            End If

            mainForm = UtilityHelper.CreateInstance(Of Form)(MainFormType)
            mainForm.ShowInTaskbar = ShowInTaskbar
            ' Hidden leaves the form's own window state alone; any other mode is cast to
            ' FormWindowState, so the two enums must share their numeric values.
            If DisplayMode <> DisplayMode.Hidden Then AddHandler mainForm.Load, AddressOf ApplyDisplayMode
            If SecondaryFormType IsNot Nothing Then AddHandler mainForm.Shown, AddressOf MainForm_Shown
            ' Hooks FormClosed before the loop starts; the call after the loop unhooks it and
            ' clears the main form.
            SetMainForm(mainForm)
            ' Blocks until the context's loop ends.
            Application.Run(_appContext)
            SetMainForm(Nothing)
        End If

        RaiseEvent Exited(Me, EventArgs.Empty)

        RemoveHandler Application.ThreadException, AddressOf OnThreadException
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
    End Sub

    ''' <summary>
    ''' Runs when the main form raises Load, so a form that closes itself while loading keeps its state.
    ''' </summary>
    Private Sub ApplyDisplayMode(sender As Object, e As EventArgs)
        DirectCast(sender, Form).WindowState = CType(DisplayMode, FormWindowState)
    End Sub

    Private Sub _backgroundFormLoadThread_DoWork()
        _backgroundForm = UtilityHelper.CreateInstance(Of Form)(SecondaryFormType)
        ' A second message loop, on the background thread; it ends when MainForm_Shown disposes
        ' this form.
        Application.Run(_backgroundForm)
    End Sub

    Private Sub MainForm_Shown(sender As Object, e As EventArgs)
        ' Unhooked first, so the secondary form is torn down only once.
        RemoveHandler DirectCast(sender, Form).Shown, AddressOf MainForm_Shown
        ' The second thread may still be building its form: wait until its window is made there, so
        ' that Invoke runs Dispose on that thread (Mono shows the handle before it knows the thread).
        SpinWait.SpinUntil(Function() _backgroundForm IsNot Nothing AndAlso _backgroundForm.InvokeRequired)
        BackgroundForm.Invoke(New Action(AddressOf _backgroundForm.Dispose))
        ' Cleared so that BackgroundForm reads Nothing afterwards.
        _backgroundForm = Nothing
        GetMainForm.Activate()
    End Sub

    Protected Overridable Sub OnStarting(e As CancellablePathEventArgs)
        RaiseEvent Starting(Me, e)
    End Sub

    Private Sub ReceiveArguments(arguments As String())
        ' Stored first, so that ProcessArguments and Args both see the new batch.
        _args = arguments
        If _onUiThread Then
            ProcessArguments()
        Else
            ' Passes an empty argument array because ProcessArguments takes no parameters.
            _synchronizer.Invoke(New Action(AddressOf ProcessArguments), New Object() {})
        End If
    End Sub

    Private Sub ProcessArguments()
        Dim receivedArgs As New PathEventArgs(_args)
        OnArgumentsReceived(receivedArgs)

        ' Before the loop has a main form, the event is raised but no window is touched.
        If _appContext.MainForm IsNot Nothing Then
            Dim mainWindow As New Window2(_appContext.MainForm)
            ' The flags that ArgumentsReceived handlers leave set choose the action: AllowUndo
            ' activates and flashes the window, AllowCancel restores it if minimized, and
            ' ShowProgress shows it if hidden.
            If receivedArgs.AllowUndo Then
                mainWindow.Activate()
                mainWindow.Flash()
            End If

            If receivedArgs.AllowCancel AndAlso mainWindow.IsMinimized() Then
                mainWindow.SetShowState(ShowCommands.Restore)
            End If
            If receivedArgs.ShowProgress AndAlso Not mainWindow.IsVisible() Then
                mainWindow.SetVisible(True)
            End If
        End If
    End Sub

    Protected Overridable Sub OnArgumentsReceived(e As PathEventArgs)
        RaiseEvent ArgumentsReceived(Me, e)
    End Sub

    Protected Overridable Sub OnThreadException(sender As Object, e As ThreadExceptionEventArgs)
        RaiseEvent ThreadException(Me, e)
    End Sub

    Protected Overridable Sub OnUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        RaiseEvent UnhandledException(Me, e)
    End Sub

    Public ReadOnly Property BackgroundForm As Form
        Get
            Return _backgroundForm
        End Get
    End Property

    Public ReadOnly Property GetMainForm As Form
        Get
            ' Valid only after RunApplication has created the context.
            Return _appContext.MainForm
        End Get
    End Property

    Public Sub SetMainForm(mainForm As Form)
        ' Moves the FormClosed handler from the old main form to the new one, so only the current
        ' main form reaches MainForm_FormClosed.
        If _appContext.MainForm IsNot Nothing Then RemoveHandler _appContext.MainForm.FormClosed, AddressOf MainForm_FormClosed
        _appContext.MainForm = mainForm
        If _appContext.MainForm IsNot Nothing Then AddHandler _appContext.MainForm.FormClosed, AddressOf MainForm_FormClosed
    End Sub

    Private Sub MainForm_FormClosed(sender As Object, e As FormClosedEventArgs)
        ' The form that closes may still be listed (or, on Mono, one closed while it loaded): the
        ' next main form is an open one that is neither.
        Dim nextForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot sender AndAlso Not f.IsDisposed)
        ' If no other form is open, nothing is reassigned and the context closes the loop along
        ' with the closed form.
        If ExitBehavior = YesNo.Yes AndAlso nextForm IsNot Nothing Then
            SetMainForm(nextForm)
        End If
    End Sub

    Public Delegate Sub StartingHandler(sender As Object, e As CancellablePathEventArgs)
    Public Delegate Sub UnhandledExceptionHandler(sender As Object, e As UnhandledExceptionEventArgs)
    Public Delegate Sub ArgumentsReceivedHandler(sender As Object, e As PathEventArgs)
    Public Delegate Sub ThreadExceptionHandler(sender As Object, e As ThreadExceptionEventArgs)
End Class
