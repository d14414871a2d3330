' Owns a native Win32 tooltip window and exposes it both as tips attached to controls and as a
' single tip placed by code. CreateToolTipHandle builds the window once, using the style bits held
' in _style, and caps its width to the narrowest monitor. SetToolTip then registers one TipInfo
' per control handle. Show and ShowAt drive a separate tracking tip, registered against the
' tooltip's own handle and positioned explicitly, and PopTimer hides it after Interval
' milliseconds. Hide runs from the timer, on mouse activation and on left clicks when Balloon is
' off; when Balloon is on, left clicks raise MouseClick instead.
Imports System.Runtime.InteropServices

''' <summary>Win32 NativeWindow based ToolTip class</summary>
<ComponentModel.ProvideProperty("Text", GetType(IWin32Window))> _
Public NotInheritable Class ToolTipExtender
    Inherits NativeWindow
    Implements ComponentModel.IExtenderProvider

#Region "Events"
    ''' <summary>
    ''' Raised only for left-button-down messages while Balloon is set, and the tip stays visible.
    ''' </summary>
    Public Event MouseClick As MouseHandler
#End Region

#Region "Members"
    ''' <summary>
    ''' Stays zero with the parameterless constructor, which gives the tooltip window no parent.
    ''' </summary>
    Private _parentHandle As IntPtr
    ''' <summary>
    ''' Set once the window exists. _window is Nothing before that, so the delay properties need
    ''' CreateToolTipHandle to have run first.
    ''' </summary>
    Private _created As Boolean
    Private _autoRestartTimer As Boolean
    Private _window As Window2
    Private _style As StateFlags
    ''' <summary>
    ''' Holds one registered TipInfo per control handle.
    ''' </summary>
    Private _tips As Dictionary(Of IntPtr, TipInfo)
    Private WithEvents PopTimer As Timer
    ''' <summary>
    ''' True from ShowAt until Hide, so Hide sends its message only once per showing.
    ''' </summary>
    Private _active As Boolean
    Private _providedTip As TipInfo

#Region "Native API"
    ''' <summary>
    ''' This overload takes a ToolInfo as lParam and is used wherever a message carries a tool
    ''' record.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As ToolInfo) As IntPtr
    End Function
#End Region

#End Region

    Public Sub New()
        Me._autoRestartTimer = True
        ' _style is read as the window style only when the handle is created. After that, the
        ' style properties push changes as an extended style.
        Me._style = CType(&H80000002, StateFlags)
        Me._tips = New Dictionary(Of IntPtr, TipInfo)
        Me.PopTimer = New Timer
        ' Sets a default hide delay of 2000 ms for tips placed by code; Interval changes it.
        Me.PopTimer.Interval = 2000
    End Sub

    Public Sub New(ByVal owner As IWin32Window)
        Me._autoRestartTimer = True
        Me._style = CType(&H80000002, StateFlags)
        Me._tips = New Dictionary(Of IntPtr, TipInfo)
        Me.PopTimer = New Timer
        Me.PopTimer.Interval = 2000
        ' The owner handle is read once here and becomes the parent when the window is first
        ' created.
        Me._parentHandle = owner.Handle
    End Sub

#Region "Methods"
    ''' <summary>
    ''' Calling this after the window exists does nothing. SetToolTip and ProvidedTip call it
    ''' themselves before they register tools.
    ''' </summary>
    Public Sub CreateToolTipHandle()
        If Me._created Then
            Return
        End If

        Dim params As CreateParams

        'Initialize the common controls
        Dim init As New CommonControlsInit()
        init.Classes = CommonControlClass.BarClasses
        CommonControlsNative.InitCommonControlsEx(init)

        params = New CreateParams
        params.ClassName = "tooltips_class32"
        params.Style = CInt(Me._style)
        params.ExStyle = 8
        params.Parent = Me._parentHandle
        MyBase.CreateHandle(params)
        Me._created = True
        ' Window2 wraps the same handle for the style changes and messages used by the properties
        ' below.
        Me._window = New Window2(Me.Handle)

        'Set Default MaxWidth
        Dim maxWidth As Integer
        Dim monitor As MonitorInfo
        ' Starting from ScreenSnapshot.Monitors.Size.Width, the loop keeps the narrowest working
        ' area. With working areas 1920 and 1280 wide, the tip width is capped at 1280.
        maxWidth = ScreenSnapshot.Monitors.Size.Width
        For Each monitor In ScreenSnapshot.Monitors
            If maxWidth > monitor.WorkingArea.Width Then
                maxWidth = monitor.WorkingArea.Width
            End If
        Next
        Me._window.SendMessage(CType(1048, WindowMessage), IntPtr.Zero, New IntPtr(maxWidth))
    End Sub

    ''' <summary>
    ''' Before the window exists, a change only waits in _style and is used at creation. After that,
    ''' the whole _style value, not just this bit, is written to _window.Style.
    ''' </summary>
    Public Property AlwaysTip() As Boolean
        Get
            Return (Me._style And StateFlags.AlwaysTip) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me._style = Me._style Or StateFlags.AlwaysTip
            Else
                Me._style = Me._style And Not StateFlags.AlwaysTip
            End If

            If Me._created Then
                Me._window.Style = CType(Me._style, WindowStyles)
            End If
        End Set
    End Property

    Public Property NoPrefix() As Boolean
        Get
            Return (Me._style And StateFlags.NoPrefix) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me._style = Me._style Or StateFlags.NoPrefix
            Else
                Me._style = Me._style And Not StateFlags.NoPrefix
            End If

            If Me._created Then
                Me._window.Style = CType(Me._style, WindowStyles)
            End If
        End Set
    End Property

    Public Property Balloon() As Boolean
        Get
            Return (Me._style And StateFlags.Balloon) <> 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me._style = Me._style Or StateFlags.Balloon
            Else
                Me._style = Me._style And Not StateFlags.Balloon
            End If

            If Me._created Then
                Me._window.Style = CType(Me._style, WindowStyles)
            End If
        End Set
    End Property

    ''' <summary>
    ''' All four delay properties follow one pattern. The getter sends message 1045 and the setter
    ''' sends SetDelayTime with the same wParam index (0 to 3), which picks the delay.
    ''' </summary>
    Public Property AutomaticDelay() As Integer
        Get
            Return Me._window.SendMessage(CType(1045, WindowMessage), New IntPtr(0), IntPtr.Zero).ToInt32()
        End Get
        Set(ByVal value As Integer)
            Me._window.SendMessage(WindowMessage.SetDelayTime, New IntPtr(0), New IntPtr(value))
        End Set
    End Property

    Public Property ReshowDelay() As Integer
        Get
            Return Me._window.SendMessage(CType(1045, WindowMessage), New IntPtr(1), IntPtr.Zero).ToInt32()
        End Get
        Set(ByVal value As Integer)
            Me._window.SendMessage(WindowMessage.SetDelayTime, New IntPtr(1), New IntPtr(value))
        End Set
    End Property

    Public Property AutoPopDelay() As Integer
        Get
            Return Me._window.SendMessage(CType(1045, WindowMessage), New IntPtr(2), IntPtr.Zero).ToInt32()
        End Get
        Set(ByVal value As Integer)
            Me._window.SendMessage(WindowMessage.SetDelayTime, New IntPtr(2), New IntPtr(value))
        End Set
    End Property

    Public Property InitialDelay() As Integer
        Get
            Return Me._window.SendMessage(CType(1045, WindowMessage), New IntPtr(3), IntPtr.Zero).ToInt32()
        End Get
        Set(ByVal value As Integer)
            Me._window.SendMessage(WindowMessage.SetDelayTime, New IntPtr(3), New IntPtr(value))
        End Set
    End Property

    ''' <summary>
    ''' Belongs to PopTimer and is separate from the native AutoPopDelay. It only matters while
    ''' AutoRestartTimer is on, because only ShowAt starts the timer.
    ''' </summary>
    Public Property Interval() As Integer
        Get
            Return Me.PopTimer.Interval
        End Get
        Set(ByVal value As Integer)
            Me.PopTimer.Interval = value
        End Set
    End Property

    Public Property AutoRestartTimer() As Boolean
        Get
            Return Me._autoRestartTimer
        End Get
        Set(ByVal value As Boolean)
            Me._autoRestartTimer = value
        End Set
    End Property

    ''' <summary>
    ''' Mouse activation, and left clicks on non-balloon tips, hide the tip. These messages are not
    ''' passed to the base procedure, so their default handling is skipped. For a balloon, the mouse
    ''' button comes from WParam and the position from the low and high words of LParam.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim msg As WindowMessage = CType(m.Msg, WindowMessage)
        If msg = WindowMessage.MouseActivate Then
            Me.Hide()
        ElseIf msg = WindowMessage.LeftButtonDown Then
            If Me.Balloon Then
                RaiseEvent MouseClick(New MouseEventArgs(CType(m.WParam.ToInt32(), MouseButtons), 0, CInt(PointConverter.LoWord(m.LParam.ToInt32())), CInt(PointConverter.HiWord(m.LParam.ToInt32())), 0))
            Else
                Me.Hide()
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Public Sub SetToolTip(ByVal window As IWin32Window, ByVal text As String)
        Me.SetToolTip(window.Handle, text)
    End Sub

    ''' <summary>
    ''' For a known handle, only the text changes, and TipInfo.Text pushes it to the registered
    ''' tool. For a new handle, a record is registered with the tooltip window as owner and the
    ''' control handle as tool id.
    ''' </summary>
    Public Sub SetToolTip(ByVal controlHandle As IntPtr, ByVal text As String)
        Me.CreateToolTipHandle()
        If Me._tips.ContainsKey(controlHandle) Then
            Dim tip As TipInfo = Me._tips.Item(controlHandle)
            tip.Text = text
        Else
            Dim tip As New TipInfo
            tip.Text = text
            tip.Register(Me.Handle, controlHandle)
            Me._tips.Add(controlHandle, tip)
        End If
    End Sub

    <ComponentModel.DefaultValue("")> _
    <ComponentModel.Editor(GetType(ComponentModel.Design.MultilineStringEditor), GetType(Drawing.Design.UITypeEditor))> _
    Public Function GetToolTip(ByVal window As IWin32Window) As String
        Return Me.GetToolTip(window.Handle)
    End Function

    ''' <summary>
    ''' Unknown handles return an empty string, not Nothing.
    ''' </summary>
    Public Function GetToolTip(ByVal controlHandle As IntPtr) As String
        Dim tip As TipInfo = Nothing
        If Me._tips.TryGetValue(controlHandle, tip) Then
            Return tip.Text
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Builds the tracking tip lazily, with the tooltip's own handle as its id, so Show and ShowAt
    ''' need no control. IsTracking is set before Register so the tool is registered with those
    ''' flags.
    ''' </summary>
    Private ReadOnly Property ProvidedTip() As TipInfo
        Get
            If Me._providedTip Is Nothing Then
                Me.CreateToolTipHandle()
                Me._providedTip = New TipInfo
                Me._providedTip.IsTracking = True
                Me._providedTip.Register(Me.Handle, Me.Handle)
            End If

            Return Me._providedTip
        End Get
    End Property

    Public ReadOnly Property Active() As Boolean
        Get
            Return Me._active
        End Get
    End Property

    Public Sub Show(ByVal text As String)
        Me.Show(text, ToggleSetting.FollowMouse)
    End Sub

    Public Sub Show(ByVal text As String, ByVal placement As ToggleSetting)
        Dim location As Point
        Dim tipSize As Size
        Dim workingArea As Rectangle

        With Me.ProvidedTip
            .Text = text
            ' The text is set first so that the size measured by the tooltip belongs to the new
            ' text.
            tipSize = .TextSize
        End With

        'Current point
        If placement = ToggleSetting.FollowMouse Then
            location = Control.MousePosition

            'Use our custom offset
            location.X -= 16

            'Rough reposition if needed
            workingArea = MonitorInfo.GetMonitorFromMouse().WorkingArea

            'Is the right edge of tip past right edge of screen?
            If (location.X + tipSize.Width > workingArea.Right) Then
                ' The tip is shifted left to end at the working area's right edge, but never past
                ' its left edge. With the mouse X at 1900, a 200-pixel tip and a right edge of
                ' 1920, X becomes 1884 and then 1720.
                location.X = Math.Max(workingArea.X, workingArea.Right - tipSize.Width)
            End If

            'Is the bottom edge of tip past bottom of screen?
            If (location.Y + tipSize.Height > workingArea.Bottom) AndAlso (location.Y - tipSize.Height > workingArea.Y) Then
                ' The tip moves above the cursor only when it would cross the bottom and there is
                ' room above. With the mouse Y at 1060, a 40-pixel tip and a bottom of 1080, Y
                ' becomes 1012.
                location.Y -= tipSize.Height + 8
            Else
                'Provide a +16 y offset so the cursor doesn't cover the tip
                location.Y += 16
            End If
        Else
            location = GraphicsUtil.MouseCornerPosition(10, tipSize)
        End If

        Me.ShowAt(location)
    End Sub

    ''' <summary>
    ''' Marks the tip active, moves it to the position and turns tracking on with wParam 1; Hide
    ''' sends the same message with 0.
    ''' </summary>
    Public Sub ShowAt(ByVal position As Point)
        Me._active = True

        'Reposition the tip
        NativeMethods2.SendMessage(Me.Handle, CType(1042, WindowMessage), IntPtr.Zero, PointConverter.ToLParam(position))

        'Send the Track message
        SendMessage(Me.Handle, CType(1041, WindowMessage), New IntPtr(1), Me.ProvidedTip._info)

        If Me._autoRestartTimer Then
            'Reset the AutoPopDelay
            Me.PopTimer.Stop()
            Me.PopTimer.Start()
        End If
    End Sub

    Public Sub ShowAt(ByVal text As String, ByVal position As Point)
        Me.ProvidedTip.Text = text
        Me.ShowAt(position)
    End Sub

#Region "Hide"
    Public Sub Hide()
        ' The timer always stops. The native message is sent only when a tip is active, so
        ' repeated calls from the timer and WndProc do no extra work.
        Me.PopTimer.Stop()

        'Send the deactivate message
        If Me._active Then
            Me._active = False
            SendMessage(Me.Handle, CType(1041, WindowMessage), New IntPtr(0), Me.ProvidedTip._info)
        End If
    End Sub
#End Region

#Region "EventHandlers"
    Private Sub PopTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles PopTimer.Tick
        Me.Hide()
    End Sub
#End Region

#Region "ExtenderProvider Control Interface"
    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements ComponentModel.IExtenderProvider.CanExtend
        Return (TypeOf extendee Is IWin32Window)
    End Function
#End Region
#End Region

#Region "Nested Types"
    ''' <summary>
    ''' Holds one tool record. _info is public so that ShowAt and Hide can pass it to the tracking
    ''' messages.
    ''' </summary>
    Private NotInheritable Class TipInfo
        Public _info As ToolInfo
        Private _owner As IntPtr
        Private _registered As Boolean

        Public Sub New()
            Me._info = New ToolInfo
            ' New records treat Id as a window handle and carry the Subclass flag until IsTracking
            ' changes them.
            Me._info.Flags = ToolInfoFlags.IdIsHwnd Or ToolInfoFlags.Subclass
        End Sub

        ''' <summary>
        ''' Registers the record only once; later calls are ignored, even with other handles. The
        ''' owner is the tooltip window that later update messages go to.
        ''' </summary>
        Friend Sub Register(ByVal owner As IntPtr, ByVal toolHandle As IntPtr)
            If Me._registered Then
                Return
            End If

            Me._owner = owner
            Me._info.Id = toolHandle
            ToolTipExtender.SendMessage(owner, CType(1074, WindowMessage), New IntPtr(0), Me._info)

            Me._registered = True
        End Sub

        Public Property Text() As String
            Get
                Return Me._info.Text
            End Get
            Set(ByVal value As String)
                ' Before registration, the text is only stored and is sent by Register. After
                ' registration, each set resends the record so the shown text updates.
                Me._info.Text = value
                If Me._registered Then
                    ToolTipExtender.SendMessage(Me._owner, CType(1081, WindowMessage), New IntPtr(0), Me._info)
                End If
            End Set
        End Property

        Public Property Image() As Bitmap
            Get
                ' A zero handle means no image. Otherwise each get builds a new Bitmap from the
                ' stored handle.
                If Me._info.BitmapHandle = IntPtr.Zero Then
                    Return Nothing
                End If
                Return System.Drawing.Image.FromHbitmap(Me._info.BitmapHandle)
            End Get
            Set(ByVal value As Bitmap)
                Me._info.BitmapHandle = value.GetHbitmap()
                If Me._registered Then
                    Me.UpdateToolInfo()
                End If
            End Set
        End Property

        Public Property IsTracking() As Boolean
            Get
                Return (Me._info.Flags And ToolInfoFlags.Track) <> 0
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    ' Turning tracking on adds Track and Absolute. Turning it off removes both and
                    ' restores Subclass.
                    Me._info.Flags = Me._info.Flags Or ToolInfoFlags.Track Or ToolInfoFlags.Absolute
                Else
                    Me._info.Flags = (Me._info.Flags And Not ToolInfoFlags.Track And Not ToolInfoFlags.Absolute) Or ToolInfoFlags.Subclass
                End If
                If Me._registered Then
                    Me.UpdateToolInfo()
                End If
            End Set
        End Property

        Private Sub UpdateToolInfo()
            ToolTipExtender.SendMessage(Me._owner, CType(1078, WindowMessage), IntPtr.Zero, Me._info)
        End Sub

        Public ReadOnly Property TextSize() As Size
            Get
                ' Asks the tooltip for the size of this record's text and converts the returned
                ' value with PointConverter.ToSize.
                Return PointConverter.ToSize(ToolTipExtender.SendMessage(Me._owner, CType(1054, WindowMessage), IntPtr.Zero, Me._info))
            End Get
        End Property
    End Class

    Public Delegate Sub MouseHandler(ByVal e As MouseEventArgs)
#End Region

End Class
