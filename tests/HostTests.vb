Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Microsoft.Win32
Imports MineLor.RegToy

''' <summary>
''' Runs UI code on a thread of its own (STA) and never lets a window outlive a test.
''' </summary>
Friend Module UiThread

    ''' <summary>
    ''' Runs body on a new STA thread and waits for it. A guard timer on that thread closes every
    ''' open form after timeoutMs, so a test whose job breaks fails instead of hanging.
    ''' </summary>
    Public Sub Run(ByVal body As Action, Optional ByVal timeoutMs As Integer = 6000)
        Dim failure As Exception = Nothing
        Dim timedOut As Boolean
        Dim t As New Thread(
            Sub()
                Dim guard As New Windows.Forms.Timer With {.Interval = timeoutMs}
                AddHandler guard.Tick,
                    Sub()
                        guard.Stop()
                        timedOut = True
                        CloseAll()
                    End Sub
                guard.Start()
                Try
                    body()
                Catch ex As Exception
                    failure = ex
                Finally
                    guard.Dispose()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                        f.Dispose()
                    Next
                End Try
            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        If Not t.Join(timeoutMs + 5000) Then Throw New TimeoutException("The UI thread did not end.")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
        Assert.False(timedOut, "A window was still open after " & timeoutMs & " ms.")
    End Sub

    Private Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
    End Sub

    ''' <summary>
    ''' Watches, every 30 ms on the calling thread, for a visible open form that matches; runs act
    ''' on the first one found, once. Works while a modal dialog or message box runs its loop.
    ''' </summary>
    Public Sub OnceOpen(ByVal match As Func(Of Form, Boolean), ByVal act As Action(Of Form))
        Dim poll As New Windows.Forms.Timer With {.Interval = 30}
        AddHandler poll.Tick,
            Sub()
                Dim found As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso match(f))
                If found Is Nothing Then Return
                poll.Dispose()
                act(found)
            End Sub
        poll.Start()
    End Sub

    ''' <summary>
    ''' Pumps messages on the calling thread until done() holds; False after timeoutMs.
    ''' </summary>
    Public Function PumpUntil(ByVal done As Func(Of Boolean), Optional ByVal timeoutMs As Integer = 3000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not done()
            If watch.ElapsedMilliseconds > timeoutMs Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Presses the button of a dialog whose text is text, as a user clicking it.
    ''' </summary>
    Public Sub Press(ByVal dialog As Form, ByVal text As String)
        DirectCast(FindButton(dialog, text), Button).PerformClick()
    End Sub

    Private Function FindButton(ByVal parent As Control, ByVal text As String) As Control
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso String.Equals(c.Text.Replace("&", ""), text, StringComparison.OrdinalIgnoreCase) Then Return c
            Dim inner As Control = FindButton(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

End Module

''' <summary>
''' The application host (FormApplicationBase, LauncherApp) as the program starts it.
''' </summary>
Public Class HostTests

    ''' <summary>
    ''' A tool of this suite's own, so a policy other tests set on the program's tool does not
    ''' reach these runs.
    ''' </summary>
    Private Const Tool As ApplicationName = ApplicationName.WindowManager

    ''' <summary>
    ''' A main form the host creates from its type; it hands itself to the test once shown.
    ''' </summary>
    Public Class ProbeForm
        Inherits Form

        Public Shared Instances As Integer
        Public Shared WhenLoad As Action(Of ProbeForm)
        Public Shared WhenShown As Action(Of ProbeForm)

        Public Sub New()
            Interlocked.Increment(Instances)
            Text = "Probe"
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim act As Action(Of ProbeForm) = WhenLoad
            If act IsNot Nothing Then act(Me)
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            Dim act As Action(Of ProbeForm) = WhenShown
            If act IsNot Nothing Then act(Me)
        End Sub

        Public Sub CloseLater()
            BeginInvoke(New MethodInvoker(AddressOf Close))
        End Sub
    End Class

    ''' <summary>
    ''' A splash form that takes a while to build on the host's second thread.
    ''' </summary>
    Public Class SlowSplash
        Inherits Form

        Public Shared Last As SlowSplash

        Public Sub New()
            Thread.CurrentThread.IsBackground = True
            Thread.Sleep(500)
            Last = Me
        End Sub
    End Class

    ''' <summary>
    ''' The log UtilityHelper.LogException appends to, as it names it. Other runs may write to it
    ''' too, so a test reads only what came after it started and takes out only its own entries:
    ''' those holding one of its markers.
    ''' </summary>
    Private NotInheritable Class LogWatch
        Implements IDisposable

        Private Const EntryEnd As String = ControlChars.CrLf & ControlChars.CrLf
        Private ReadOnly _file As String = Path.Combine(AppRegistry.LocalDataPath, Path.GetFileNameWithoutExtension(AppEnvironment.ExecutablePath) & ".log")
        Private ReadOnly _length As Long = If(File.Exists(_file), New FileInfo(_file).Length, 0)
        Private ReadOnly _markers As String()

        Public Sub New(ByVal ParamArray markers As String())
            _markers = markers
        End Sub

        Public Function Added() As String
            If Not File.Exists(_file) Then Return ""
            Using s As New FileStream(_file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                s.Position = _length
                Return New StreamReader(s).ReadToEnd()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not File.Exists(_file) Then Return
            Dim text As String = File.ReadAllText(_file)
            For Each marker As String In _markers
                Dim at As Integer = text.IndexOf(marker, StringComparison.Ordinal)
                While at >= 0
                    Dim first As Integer = text.LastIndexOf(EntryEnd, at, StringComparison.Ordinal)
                    first = If(first < 0, 0, first + EntryEnd.Length)
                    Dim last As Integer = text.IndexOf(EntryEnd, at, StringComparison.Ordinal)
                    last = If(last < 0, text.Length, last + EntryEnd.Length)
                    text = text.Remove(first, last - first)
                    at = text.IndexOf(marker, StringComparison.Ordinal)
                End While
            Next
            If text.Length = 0 Then
                File.Delete(_file)
            Else
                File.WriteAllText(_file, text)
            End If
        End Sub
    End Class

    Private Shared Function IsReport(ByVal f As Form) As Boolean
        Return Not TypeOf f Is ProbeForm AndAlso f.Text = Application.ProductName
    End Function

    Public Sub New()
        ProbeForm.WhenLoad = Nothing
        ProbeForm.WhenShown = Nothing
    End Sub

    <Fact>
    Public Sub RunShowsTheMainFormAsSetAndReturnsWhenItCloses()
        Dim app As New LauncherApp({"/Minimize"}, GetType(ProbeForm), Tool)
        app.DisplayMode = DisplayMode.Maximized
        app.ShowInTaskbar = False
        Dim events As New List(Of String)
        AddHandler app.Starting, Sub(s, e) events.Add("Starting " & String.Join(" ", e.GetPaths()))
        AddHandler app.Exited, Sub(s, e) events.Add("Exited")
        Dim shown As ProbeForm = Nothing
        Dim state As FormWindowState
        Dim inTaskbar As Boolean = True
        Dim isMain As Boolean
        ProbeForm.WhenShown =
            Sub(f)
                shown = f
                state = f.WindowState
                inTaskbar = f.ShowInTaskbar
                isMain = app.GetMainForm Is f
                f.CloseLater()
            End Sub

        UiThread.Run(AddressOf app.Run)

        Assert.True(app.IsStartup)
        Assert.NotNull(shown)
        Assert.Equal(FormWindowState.Maximized, state)
        Assert.False(inTaskbar)
        Assert.True(isMain)
        Assert.True(shown.IsDisposed)
        Assert.Null(app.GetMainForm)
        Assert.Equal({"Starting /Minimize", "Exited"}, events)
    End Sub

    <Fact>
    Public Sub ASplashStillBuildingWhenTheMainFormShowsIsClosedOnceItIsUp()
        Dim app As New FormApplicationBase({}, GetType(ProbeForm))
        app.SecondaryFormType = GetType(SlowSplash)
        Dim raised As Exception = Nothing
        AddHandler app.ThreadException, Sub(s, e) raised = e.Exception
        ProbeForm.WhenShown = Sub(f) f.CloseLater()

        UiThread.Run(AddressOf app.Run)

        Assert.Null(raised)
        Assert.True(SlowSplash.Last.IsDisposed)
        Assert.Null(app.BackgroundForm)
    End Sub

    <Fact>
    Public Sub StartingCanCancelAndStartupSwitchesAreFoundInAnyCase()
        Dim app As New LauncherApp({"/startup"}, GetType(ProbeForm), Tool)
        Dim exited As Boolean
        AddHandler app.Starting, Sub(s, e) e.Cancel = True
        AddHandler app.Exited, Sub(s, e) exited = True
        Dim created As Integer = ProbeForm.Instances

        UiThread.Run(AddressOf app.Run)

        Assert.Equal(created, ProbeForm.Instances)
        Assert.True(exited)
        Assert.True(app.IsStartup)
        Assert.True(New LauncherApp({"x", "/MINIMIZE"}, GetType(ProbeForm), Tool).IsStartup)
        Assert.False(New LauncherApp({"/Start", "Startup"}, GetType(ProbeForm), Tool).IsStartup)
        Assert.True(New LauncherApp({"/STARTUP"}, Tool).IsStartup)
    End Sub

    <Fact>
    Public Sub AnExceptionInAnEventHandlerIsLoggedReportedAndRaised()
        Dim app As New LauncherApp({}, GetType(ProbeForm), Tool)
        Dim boom As New InvalidOperationException("load failed " & Guid.NewGuid().ToString("N"))
        Dim raised As Exception = Nothing
        Dim reported As Boolean
        Dim logged As String
        AddHandler app.ThreadException, Sub(s, e) raised = e.Exception
        ' The form's Load handler fails; the window system calls it from the message loop.
        ProbeForm.WhenLoad = Sub(f) Throw boom
        ProbeForm.WhenShown = Sub(f) f.CloseLater()

        Using log As New LogWatch(boom.Message)
            UiThread.Run(Sub()
                             ' The reporter's message box is closed as a user would: OK.
                             UiThread.OnceOpen(AddressOf IsReport, Sub(box)
                                                                       reported = True
                                                                       UiThread.Press(box, "OK")
                                                                   End Sub)
                             app.Run()
                         End Sub)
            logged = log.Added()
        End Using

        Assert.Same(boom, raised)
        Assert.True(reported)
        Assert.Contains(boom.Message, logged)
        Assert.Contains(GetType(InvalidOperationException).FullName, logged)
    End Sub

    <Fact>
    Public Sub UnhandledExceptionsFollowTheFlagsOfExceptionHandling()
        Dim app As New LauncherApp({}, GetType(ProbeForm), Tool)
        Dim silent As New ApplicationException("kept quiet " & Guid.NewGuid().ToString("N"))
        Dim shown As New ApplicationException("shown only " & Guid.NewGuid().ToString("N"))
        Dim handling As New List(Of Exception)
        Dim unhandled As New List(Of Object)
        Dim reports As Integer
        Dim registered As Boolean
        AddHandler app.ExceptionHandling,
            Sub(s, e)
                handling.Add(e.Exception)
                e.ReportException = e.Exception IsNot silent
                e.LogException = e.Exception IsNot shown
            End Sub
        AddHandler app.UnhandledException, Sub(s, e) unhandled.Add(e.ExceptionObject)
        ProbeForm.WhenShown =
            Sub(f)
                UiThread.OnceOpen(AddressOf IsReport, Sub(box)
                                                           reports += 1
                                                           UiThread.Press(box, "OK")
                                                       End Sub)
                ' What the runtime does when a thread ends with an exception: it raises the
                ' domain's event, whose handler the host registered for the run.
                Dim handler As UnhandledExceptionEventHandler = HostHandler(app)
                registered = handler IsNot Nothing
                If registered Then
                    handler(AppDomain.CurrentDomain, New UnhandledExceptionEventArgs(silent, False))
                    handler(AppDomain.CurrentDomain, New UnhandledExceptionEventArgs(shown, False))
                    handler(AppDomain.CurrentDomain, New UnhandledExceptionEventArgs(CreateThreadAbort(), False))
                End If
                f.CloseLater()
            End Sub

        Dim logged As String
        Using log As New LogWatch(silent.Message, shown.Message)
            UiThread.Run(AddressOf app.Run)
            logged = log.Added()
        End Using

        Assert.True(registered)
        Assert.Null(HostHandler(app))
        Assert.Equal(New Exception() {silent, shown}, handling)
        Assert.Equal(New Object() {silent, shown}, unhandled)
        Assert.Equal(1, reports)
        Assert.Contains(silent.Message, logged)
        Assert.DoesNotContain(shown.Message, logged)
    End Sub

    ''' <summary>
    ''' The handler of AppDomain.UnhandledException that belongs to app, if registered.
    ''' </summary>
    Private Shared Function HostHandler(ByVal app As LauncherApp) As UnhandledExceptionEventHandler
        Dim field As FieldInfo = GetType(AppDomain).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).First(Function(x) x.FieldType Is GetType(UnhandledExceptionEventHandler))
        Dim all As UnhandledExceptionEventHandler = DirectCast(field.GetValue(AppDomain.CurrentDomain), UnhandledExceptionEventHandler)
        If all Is Nothing Then Return Nothing
        Return all.GetInvocationList().Cast(Of UnhandledExceptionEventHandler)().FirstOrDefault(Function(d) d.Target Is app)
    End Function

    Private Shared Function CreateThreadAbort() As ThreadAbortException
        Return DirectCast(Activator.CreateInstance(GetType(ThreadAbortException), True), ThreadAbortException)
    End Function

    <Fact>
    Public Sub RunOfAProtectedToolGoesThroughThePolicyPrompt()
        Dim policy As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Policies\VELDEDEX\RegToy")
        Dim savedHash As Object = policy.GetValue(String.Empty)
        Dim wasPermitted As Boolean = AppRegistry.IsAppProtected(Tool)
        Dim password As String = Guid.NewGuid().ToString("N")
        Dim created As Integer = ProbeForm.Instances
        Try
            AppRegistry.SetPolicyPassword(password)
            AppRegistry.SetAppProtected(Tool, True)

            ' Cancel at the prompt: the tool does not start.
            Dim cancelled As New LauncherApp({}, GetType(ProbeForm), Tool)
            Dim started As Boolean
            AddHandler cancelled.Starting, Sub(s, e) started = True
            UiThread.Run(Sub()
                             UiThread.OnceOpen(Function(f) TypeOf f Is PolicyPasswordForm, Sub(f) UiThread.Press(f, "Cancel"))
                             cancelled.Run()
                         End Sub)
            Assert.False(started)
            Assert.Equal(created, ProbeForm.Instances)

            ' The password at the prompt: the tool starts.
            Dim allowed As New LauncherApp({}, GetType(ProbeForm), Tool)
            ProbeForm.WhenShown = Sub(f) f.CloseLater()
            UiThread.Run(Sub()
                             UiThread.OnceOpen(Function(f) TypeOf f Is PolicyPasswordForm,
                                               Sub(f)
                                                   f.Controls.OfType(Of TextBox)().Single().Text = password
                                                   UiThread.Press(f, "OK")
                                               End Sub)
                             allowed.Run()
                         End Sub)
            Assert.Equal(created + 1, ProbeForm.Instances)
        Finally
            AppRegistry.SetAppProtected(Tool, wasPermitted)
            If savedHash Is Nothing Then
                policy.DeleteValue(String.Empty, False)
            Else
                policy.SetValue(String.Empty, savedHash, RegistryValueKind.Binary)
            End If
            ' Left open: under Mono, closing one handle of a key closes AppRegistry's as well.
        End Try
    End Sub

    <Fact>
    Public Sub ASecondStartHandsItsArgumentsToTheRunningOne()
        Dim first As New LauncherApp({"/first"}, GetType(ProbeForm), Tool)
        first.UseSingleInstance = True
        Dim received As String() = Nothing
        Dim receivedOnUiThread As Boolean
        Dim loopThread As Thread = Nothing
        Dim secondStart As Thread = Nothing
        Dim secondStarted As Boolean
        AddHandler first.ArgumentsReceived,
            Sub(s, e)
                received = e.GetPaths()
                receivedOnUiThread = Thread.CurrentThread Is loopThread
                ' The flags stay set: the running window is then activated, flashed and restored.
                DirectCast(first.GetMainForm, ProbeForm).CloseLater()
            End Sub
        ProbeForm.WhenShown =
            Sub(f)
                loopThread = Thread.CurrentThread
                ' The second start, as a separate start of the same program would run it.
                Dim second As New LauncherApp({"/second", "a b"}, GetType(ProbeForm), Tool)
                second.UseSingleInstance = True
                AddHandler second.Starting, Sub(s, e) secondStarted = True
                secondStart = New Thread(AddressOf second.Run)
                secondStart.IsBackground = True
                secondStart.Start()
            End Sub

        UiThread.Run(AddressOf first.Run)
        ' A failure after the handler (on the guard's listening thread) would show a report.
        Thread.Sleep(300)
        Dim reports As Form() = Application.OpenForms.Cast(Of Form)().Where(AddressOf IsReport).ToArray()
        For Each box As Form In reports
            box.Invoke(New MethodInvoker(AddressOf box.Close))
        Next

        Assert.Empty(reports)
        Assert.True(secondStart.Join(3000))
        Assert.False(secondStarted)
        Assert.Equal({"/second", "a b"}, received)
        Assert.True(receivedOnUiThread)
        Assert.Equal({"/second", "a b"}, first.Args)
    End Sub

End Class
