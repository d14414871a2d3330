''' <summary>
''' Implements a popup window similar to the ToolStripDropDown that hosts a single control.
''' </summary>
Public Class ControlDropDown
    Inherits ToolStripDropDown

    ''' <summary>
    ''' The control hosted in the popup window.
    ''' </summary>
    Private m_content As Control

    ''' <summary>
    ''' True if the window may take focus when opened.</summary>
    Private m_takeFocus As Boolean = True

    ''' <summary>
    ''' Gets the control displayed in the popup window.
    ''' </summary>
    Public Property HostedControl() As Control
        Get
            Return m_content
        End Get
        Set(ByVal value As Control)
            'Detach the previous content
            If (m_content IsNot Nothing) Then
                ' Clearing the items drops the old host so only one control is ever shown.
                ' Removing the handlers stops a former control from disposing or reshaping this
                ' window.
                Items.Clear()
                RemoveHandler m_content.Disposed, AddressOf OnContentDisposed
                RemoveHandler m_content.RegionChanged, AddressOf OnContentRegionChanged
            End If

            'Save the value
            m_content = value
            ' The control sits at the host's origin so it fills the drop-down from the top-left
            ' corner.
            value.Location = System.Drawing.Point.Empty

            'Wrap control in host for placing into the drop down
            Dim host As ToolStripControlHost = New ToolStripControlHost(value)
            host.Padding = New Padding(0)
            host.Margin = New Padding(0)
            host.Size = m_content.Size
            ' AutoSize is off, so the window takes the control's size here, and OnSizeChanged then
            ' pins the control to it.
            Size = m_content.Size
            Items.Add(host)

            'Handle disposing and region changes
            AddHandler m_content.Disposed, AddressOf OnContentDisposed
            AddHandler m_content.RegionChanged, AddressOf OnContentRegionChanged
            ' RegionChanged only reports later changes, so the current region is copied now.
            SyncRegion()
        End Set
    End Property

#Region "Properties"
    ''' <summary>
    ''' True if the window may take focus when opened.
    ''' </summary>
    Public Property FocusOnOpen() As Boolean
        Get
            Return m_takeFocus
        End Get
        Set(ByVal value As Boolean)
            m_takeFocus = value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' With AutoSize off, the items cannot resize the window away from the size set by
        ' HostedControl.
        Me.AutoSize = False
        Me.Padding = System.Windows.Forms.Padding.Empty
        Me.Margin = System.Windows.Forms.Padding.Empty
    End Sub
    ''' <summary>
    ''' Initialize a new instance of the class.
    ''' </summary>
    ''' <param name="content">The control to host inside the window control.</param>
    Public Sub New(ByVal content As Control)
        Me.New()
        If (content Is Nothing) Then
            Throw New ArgumentNullException("content")
        End If

        Me.HostedControl = content
    End Sub
#End Region

#Region "Region changes"
    ''' <summary>
    ''' The old region is disposed before it is replaced. The window keeps a clone, so it never
    ''' shares the control's region object. A control without a region leaves the window
    ''' rectangular.
    ''' </summary>
    Protected Sub SyncRegion()
        If (Region IsNot Nothing) Then
            Region.Dispose()
            Region = Nothing
        End If

        If (m_content.Region IsNot Nothing) Then
            Region = m_content.Region.Clone()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shows the drop-down just below the given control.
    ''' </summary>
    ''' <param name="control">The control to show beside.</param>
    ''' <remarks>The control is also used to find the correct display on a multi-monitor system.</remarks>
    Public Sub ShowBelow(ByVal control As Control)
        If (control Is Nothing) Then
            Throw New ArgumentNullException("control")
        End If

        ShowBelow(control, control.ClientRectangle)
    End Sub

    ''' <summary>
    ''' Shows the drop-down just below the given area of a control.
    ''' </summary>
    ''' <param name="control">The control used to position the drop-down.</param>
    ''' <param name="area">The area of the control to show the drop-down below.</param>
    Public Sub ShowBelow(ByVal control As Control, ByVal area As Rectangle)
        If (control Is Nothing) Then
            Throw New ArgumentNullException("control")
        End If

        'Position just under the provided control
        Dim pos As Point = control.PointToScreen(New Point(area.Left, area.Top + area.Height))

        'If the too far to the right then move left
        Dim screenArea As Rectangle = Screen.FromControl(control).WorkingArea
        ' Clamp to the right edge. For example, with a work area spanning 0 to 1920, a width of
        ' 300 and pos.X of 1800, pos.X becomes 1620.
        If (pos.X + Size.Width > screenArea.Left + screenArea.Width) Then
            pos.X = screenArea.Left + screenArea.Width - Size.Width
        End If

        'If too far below then float above instead
        If (pos.Y + Size.Height > screenArea.Top + screenArea.Height) Then
            ' Lifting by the window's height plus the area's height puts the bottom on the area's
            ' top edge. For example, with area top 500, area height 20 and window height 200,
            ' pos.Y goes from 520 to 300.
            pos.Y = pos.Y - (Size.Height + area.Height)
        End If

        'Show at the calculated position
        pos = control.PointToClient(pos)
        Show(control, pos, ToolStripDropDownDirection.BelowRight)
    End Sub
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        'Keep internal content aligned to our display area
        If (m_content IsNot Nothing) Then
            ' Equal minimum and maximum sizes keep the control from growing or shrinking apart
            ' from the window.
            m_content.MinimumSize = Size
            m_content.MaximumSize = Size
            m_content.Size = Size
        End If

        MyBase.OnSizeChanged(e)
    End Sub
    ''' <summary>
    ''' Raises the Opening event.
    ''' </summary>
    ''' <param name="e">A CancelEventArgs that contains the event data.</param>
    Protected Overrides Sub OnOpening(ByVal e As System.ComponentModel.CancelEventArgs)
        'If the content is disposed then we cannot open
        If (m_content.IsDisposed OrElse m_content.Disposing) Then
            e.Cancel = True
            Return
        End If

        'Before displaying, ensure our dropdown region is correctly set
        SyncRegion()

        'Let the base class prepare things ready for display
        MyBase.OnOpening(e)
    End Sub
    ''' <summary>
    ''' Raises the Opened event.
    ''' </summary>
    ''' <param name="e">An EventArgs that contains the event data.</param>
    Protected Overrides Sub OnOpened(ByVal e As EventArgs)
        If (m_takeFocus) Then
            m_content.Focus()
        End If

        MyBase.OnOpened(e)
    End Sub

    Private Sub OnContentDisposed(ByVal sender As Object, ByVal e As EventArgs)
        ' The drop-down is disposed with its content, so it never outlives the control it shows.
        Dispose()
    End Sub
    Private Sub OnContentRegionChanged(ByVal sender As Object, ByVal e As EventArgs)
        SyncRegion()
    End Sub
End Class
