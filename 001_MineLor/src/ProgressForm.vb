' Runs a worker thread while this form is shown, and closes the form when the work ends or the
' user cancels. ShowProgress picks the visible controls from the flags, starts the worker and a
' watcher thread, and then shows the form modally or modelessly. Both the watcher, at the end of
' the work, and Cancel reach StopNow on the UI thread through Invoke. StopNow aborts the worker,
' runs the cancel callback only on a cancel, and then closes and disposes the form. The _bCanceled
' flag, shared between threads, stops the watcher from calling StopNow after a cancel.
Imports System.ComponentModel
Imports ComponentFactory.Krypton.Toolkit
Imports System.Threading

Public NotInheritable Class ProgressForm
    Public Sub New()
        _workThread = Nothing
        InitializeComponent()
        ' MouseDown is wired here and MouseMove through Handles; together they let the user drag
        ' the form.
        AddHandler MouseDown, AddressOf ProgressForm_MouseDown
    End Sub
    ''' <summary>
    ''' These are flags and combine with Or. For example, ShowModal Or ShowProgressBar is 3.
    ''' </summary>
    <System.Flags()> _
    Public Enum ProgressOptions
        None = 0
        ShowModal = 1
        ShowProgressBar = 2
        ShowPauseButton = 4
    End Enum
    Private _workThread As Threading.Thread
    ''' <summary>
    ''' Invoked only when the user cancels, not when the work ends normally.
    ''' </summary>
    Private _cancelCallback As Action
    Private _bIsPaused As Boolean
    Private _bCanceled As Boolean
    Private _mouseMovementOffset As Point
    Private Sub ProgressForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Stores the negated click point, so that the form moves to cursor minus click point. For
        ' example, a click at (40,10) with the cursor at screen (500,300) places the form at
        ' (460,290).
        _mouseMovementOffset = New Point(-e.X, -e.Y)
    End Sub
    Private Sub ProgressForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = MouseButtons.Left Then
            Dim pt As Point = System.Windows.Forms.Control.MousePosition
            pt.Offset(_mouseMovementOffset.X, _mouseMovementOffset.Y)
            Me.Location = pt
        End If
    End Sub
    Public ReadOnly Property ProgressBar() As System.Windows.Forms.ProgressBar
        Get
            Return Me.PB
        End Get
    End Property
    ''' <summary>
    ''' Without a thread the form is only displayed; nothing closes it automatically.
    ''' </summary>
    Public Sub ShowProgress(ByVal iFlags As ProgressOptions)
        ShowProgress(iFlags, Nothing, Nothing)
    End Sub
    Public Sub ShowProgress(ByVal iFlags As ProgressOptions, ByVal t As Thread, ByVal cb As Action)
        L.Text = (Me.Text & AppEnvironment.NewLine & UtilityHelper.GetResourceString(ErrorCode.Calculating))
        ' Each flag is tested with And. With ShowModal Or ShowProgressBar (3), 3 And 2 = 2, so PB
        ' is shown, and 3 And 4 = 0, so the pause button stays hidden.
        PB.Visible = (iFlags And ProgressOptions.ShowProgressBar) <> 0
        ButPause.Visible = (iFlags And ProgressOptions.ShowPauseButton) <> 0
        Me._cancelCallback = cb
        If t IsNot Nothing Then
            Me._workThread = t
            ' The work starts before the form is shown because ShowDialog blocks until the form
            ' closes. The handle comes first, so that the watcher can Invoke even when the work
            ' ends before the form is shown.
            If Not IsHandleCreated Then CreateHandle()
            t.Start()
            Dim watcher As New Thread(New ThreadStart(AddressOf Me.WatchThread))
            watcher.Start()
        End If
        If (iFlags And ProgressOptions.ShowModal) <> 0 Then
            ShowDialog()
        Else
            MyBase.Show()
        End If
    End Sub
    Private Sub WatchThread()
        ' Polls every 500 ms, so the form closes up to half a second after the work ends.
        While _workThread IsNot Nothing AndAlso _workThread.IsAlive
            Thread.Sleep(500)
        End While
        ' After a cancel, StopNow has already run, so it is not called a second time.
        If _bCanceled = False Then
            Invoke(New Action(Of Boolean)(AddressOf Me.StopNow), New Object() {False})
        End If
    End Sub
    Private Sub ButCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButCancel.Click
        Cancel()
    End Sub
    Private Sub ButPause_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButPause.Click
        If Me._workThread IsNot Nothing AndAlso Me._workThread.IsAlive Then
            ' _bIsPaused flips only while the worker is alive, so the button text and the flag
            ' stay matched.
            If _bIsPaused Then
                _workThread.Resume()
                ButPause.Text = "Pause"
            Else
                _workThread.Suspend()
                ButPause.Text = "Resume"
            End If
            _bIsPaused = Not _bIsPaused
        End If
    End Sub

    ''' <summary>
    ''' Invoke marshals the call to the UI thread, so Cancel can be called from any thread.
    ''' </summary>
    Public Sub Cancel()
        Invoke(New Action(Of Boolean)(AddressOf Me.StopNow), New Object() {True})
    End Sub
    ''' <summary>
    ''' bCancel separates a user cancel (True) from normal completion (False); both set _bCanceled
    ''' and close the form.
    ''' </summary>
    Private Sub StopNow(ByVal bCancel As Boolean)
        _bCanceled = True
        Me.L.Text = (Me.Text & AppEnvironment.NewLine & "Canceling ...")
        If _workThread IsNot Nothing Then
            ' A paused thread is resumed first: aborting a suspended thread throws.
            If _bIsPaused Then _workThread.Resume()
            _workThread.Abort()
        End If
        If bCancel AndAlso Me._cancelCallback IsNot Nothing Then
            Me._cancelCallback.Invoke()
        End If
        Me.Close()
        ' The form is disposed after closing, so an instance is not reused after StopNow.
        Me.Dispose()
    End Sub
    Public Shared Sub Run(ByVal ts As ThreadStart, Optional ByVal bModal As Boolean = False)
        Dim progress As New ProgressForm
        progress.ProgressBar.Style = ProgressBarStyle.Marquee
        ' Uses a marquee bar with no pause button and no cancel callback; a modal call blocks the
        ' caller until the work ends.
        progress.ShowProgress(If(bModal, ProgressOptions.ShowModal, ProgressOptions.None) Or ProgressOptions.ShowProgressBar, New Thread(ts), Nothing)
    End Sub
End Class
