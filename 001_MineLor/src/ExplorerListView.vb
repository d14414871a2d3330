''' <summary>
''' Applies the Explorer visual theme to a list view and keeps its extended list styles as a
''' ListViewFlags bit set. The Boolean properties and SetFlag only change the stored bits. The
''' native window receives those bits through ApplyFlags, which runs when Flags is assigned or when
''' the handle is created, and only on Windows 7 or later as reported by AppEnvironment.
''' FullRowSelect, CheckBoxes and GridLines hide the base ListView properties, so those options are
''' carried by the flags and not by the base class.
''' </summary>
Public NotInheritable Class ExplorerListView
    Inherits ListView

    ''' <summary>
    ''' Holds the bits for every option exposed here. Zero means no extended styles are requested.
    ''' </summary>
    Private _flags As ListViewFlags

#Region "Construction"

    Public Sub New()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets or clears one or more bits without sending anything to the window. A change made here
    ''' after the handle exists appears only at the next Flags assignment or handle creation.
    ''' </summary>
    Public Sub SetFlag(ByVal flag As ListViewFlags, ByVal value As Boolean)
        If value Then
            Me._flags = Me._flags Or flag
        Else
            Me._flags = Me._flags And Not flag
        End If
    End Sub

    Public Property Flags() As ListViewFlags
        Get
            Return Me._flags
        End Get
        Set(ByVal value As ListViewFlags)
            Me._flags = value

            'Update the style
            Me.ApplyFlags()
        End Set
    End Property

    Public Shadows Property FullRowSelect() As Boolean
        Get
            Return (Me._flags And ListViewFlags.FullRowSelect) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.FullRowSelect, value)
        End Set
    End Property

    Public Shadows Property CheckBoxes() As Boolean
        Get
            Return (Me._flags And ListViewFlags.CheckBoxes) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.CheckBoxes, value)
        End Set
    End Property

    Public Shadows Property GridLines() As Boolean
        Get
            Return (Me._flags And ListViewFlags.GridLines) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.GridLines, value)
        End Set
    End Property

    Public Property DoubleBuffer() As Boolean
        Get
            Return (Me._flags And ListViewFlags.DoubleBuffer) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.DoubleBuffer, value)
        End Set
    End Property

    Public Property HeaderDragDrop() As Boolean
        Get
            Return (Me._flags And ListViewFlags.HeaderDragDrop) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.HeaderDragDrop, value)
        End Set
    End Property

    Public Property OneClickActivate() As Boolean
        Get
            Return (Me._flags And ListViewFlags.OneClickActivate) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.OneClickActivate, value)
        End Set
    End Property

    Public Property SubItemImages() As Boolean
        Get
            Return (Me._flags And ListViewFlags.SubItemImages) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.SubItemImages, value)
        End Set
    End Property

    Public Property TrackSelect() As Boolean
        Get
            Return (Me._flags And ListViewFlags.TrackSelect) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.TrackSelect, value)
        End Set
    End Property

    Public Property InfoTip() As Boolean
        Get
            Return (Me._flags And ListViewFlags.InfoTip) <> 0
        End Get
        Set(ByVal value As Boolean)
            Me.SetFlag(ListViewFlags.InfoTip, value)
        End Set
    End Property

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)

        ' The theme is set on every handle creation, including recreation, before the stored flags
        ' are applied again.
        ThemeInterop.SetWindowTheme(Me.Handle, "explorer", Nothing)

        ' With no bits set, nothing is sent, so the native extended styles keep their defaults.
        If CInt(Me._flags) > 0 Then
            Me.ApplyFlags()
        End If
    End Sub

    Private Sub ApplyFlags()
        ' Does nothing before the handle exists or when AppEnvironment.WindowsVersion is below Win7.
        ' The mask (&H1047F) covers every ListViewFlags style, so styles left out of _flags are
        ' cleared.
        If Me.IsHandleCreated AndAlso AppEnvironment.WindowsVersion >= OsVersionLevel.Win7 Then
            NativeMethods2.SendMessage(Me.Handle, CType(4150, WindowMessage), New IntPtr(&H1047F), New IntPtr(CInt(Me._flags)))
        End If
    End Sub
#End Region

End Class
