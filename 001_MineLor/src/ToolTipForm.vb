' Shows a borderless, topmost popup that does not take activation. It draws a title, an optional
' image with body text beside it, and a footer on a rounded gradient background. Each change
' reported by the TipContent runs UpdateLayout, which measures the parts, stores their rectangles
' and resizes the form. OnPaint then draws from those stored rectangles. ShowNearCursor places the
' form using its current size, so the content should be set first.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public NotInheritable Class ToolTipForm
    Inherits Form

    ''' <summary>
    ''' Returning True makes Show display the form without taking focus from the active window.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        If value Then
            ' ShowWithoutActivation makes the base call show the form with a no-activate command
            ' (SW_SHOWNOACTIVATE), and the form records that it is visible.
            MyBase.SetVisibleCore(value)
        Else
            MyBase.SetVisibleCore(value)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base handler runs first, so these results replace its answer. HTTRANSPARENT (-1) for
        ' hit tests lets the mouse fall through to the window beneath, and MA_NOACTIVATE keeps
        ' clicks from activating the form.
        MyBase.WndProc(m)
        Select Case m.Msg
            Case &H84 ' WM_NCHITTEST
                m.Result = New IntPtr(-1)
            Case &H21 ' WM_MOUSEACTIVATE
                m.Result = New IntPtr(3) ' MA_NOACTIVATE
        End Select
    End Sub

    Private Const CornerRadius As Integer = 5
    Private Const Spacing As Integer = 6
    ''' <summary>
    ''' The limit passed to GraphicsUtil.ScaleToMaxSide when sizing the image.
    ''' </summary>
    Private Const MaxImageSide As Integer = 200

    Public Sub New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.OptimizedDoubleBuffer Or _
                    ControlStyles.ResizeRedraw Or _
                    ControlStyles.UserPaint, True)
        Me.BackColor = SystemColors.Info
        ' A tooltip has no frame and no taskbar button, and shows on top where ShowNearCursor puts it.
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.TopMost = True
        _toolTipInfo = New TipContent
        AddHandler _toolTipInfo.PropertyChanged, AddressOf OnTipContentPropertyChanged
    End Sub

    Private _toolTipInfo As TipContent

    Public ReadOnly Property ToolTipInfo() As TipContent
        Get
            Return _toolTipInfo
        End Get
    End Property

    Private Sub OnTipContentPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        UpdateLayout()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The width in pixels that the layout wraps text to.
    ''' </summary>
    Private _maxWidth As Integer = 200

    Public Property MaxWidth() As Integer
        Get
            Return _maxWidth
        End Get
        Set(ByVal value As Integer)
            _maxWidth = value
            UpdateLayout()
        End Set
    End Property

    Private _borderColor As Color = Color.Black

    Public Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            _borderColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' UpdateLayout writes these layout results and OnPaint reads them. The title rectangle's
    ''' location is never set, so it stays at the origin.
    ''' </summary>
    Private _titleRect As RectangleF

    Private _imageRect As RectangleF

    Private _bodyRect As RectangleF

    Private _footerRect As RectangleF

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
            ' Text color follows the background: a brightness above 0.5 gives black, otherwise
            ' light gray. Setting SystemColors.Info in the constructor therefore sets the fore
            ' color too.
            If value.GetBrightness() > 0.5 Then
                MyBase.ForeColor = Color.Black
            Else
                MyBase.ForeColor = Color.FromArgb(220, 220, 220)
            End If
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics

        Using gfxPath As GraphicsPath = GraphicsUtil.RoundedRectanglePath(Me.ClientRectangle, CornerRadius)
            Try
                Dim backBrush As LinearGradientBrush
                ' Light backgrounds fade from white down to the back color; dark ones fade from
                ' the back color to dark gray.
                If Me.BackColor.GetBrightness() > 0.5 Then
                    backBrush = New LinearGradientBrush(Me.ClientRectangle, Color.White, Me.BackColor, LinearGradientMode.Vertical)
                Else
                    backBrush = New LinearGradientBrush(Me.ClientRectangle, Me.BackColor, Color.FromArgb(60, 60, 60), LinearGradientMode.Vertical)
                End If
                e.Graphics.FillPath(backBrush, gfxPath)
            Catch ex As Exception

            End Try

        End Using

        Dim r As Rectangle = Me.ClientRectangle

        ' Shrinking by one pixel keeps the outline's right and bottom edges inside the client
        ' area.
        r.Width -= 1
        r.Height -= 1

        Using gfxPath As GraphicsPath = GraphicsUtil.RoundedRectanglePath(r, CornerRadius)
            e.Graphics.DrawPath(New Pen(Me._borderColor), gfxPath)
        End Using

        Dim forePen = New Pen(Me.ForeColor)

        If Not String.IsNullOrEmpty(Me.ToolTipInfo.Title) Then
            Dim headingFont As Font = New Font(Me.Font, FontStyle.Bold)
            g.DrawString(Me.ToolTipInfo.Title, headingFont, forePen.Brush, _titleRect)
        End If

        If Me.ToolTipInfo.Image IsNot Nothing Then
            g.DrawImage(Me.ToolTipInfo.Image, _imageRect)
        End If

        If Not String.IsNullOrEmpty(Me.ToolTipInfo.Contents) Then
            g.DrawString(Me.ToolTipInfo.Contents, Me.Font, forePen.Brush, _bodyRect)
        End If

        If Not String.IsNullOrEmpty(Me.ToolTipInfo.Footer) Then
            ' A two-line separator sits Spacing pixels above the footer: one line in the back
            ' color, and a white line one pixel higher.
            g.DrawLine(New Pen(Me.BackColor), _footerRect.X, _footerRect.Y - Spacing, _footerRect.Right, _footerRect.Y - Spacing)
            g.DrawLine(New Pen(Color.White), _footerRect.X, _footerRect.Y - Spacing - 1, _footerRect.Right, _footerRect.Y - Spacing - 1)
            g.DrawString(Me.ToolTipInfo.Footer, Me.Font, forePen.Brush, _footerRect)
        End If

        MyBase.OnPaint(e)
    End Sub

    Private Sub UpdateLayout()
        ' This Graphics is used only for measuring, and it is disposed before the form is resized.
        Dim g As Graphics = Me.CreateGraphics()

        If String.IsNullOrEmpty(Me.ToolTipInfo.Title) Then
            _titleRect.Size = Size.Empty
        Else
            _titleRect.Size = g.MeasureString(Me.ToolTipInfo.Title, New Font(Me.Font, FontStyle.Bold), Me._maxWidth - 2 * Spacing)
        End If

        ' The image and the body share a top 12 pixels under the title; with no title both start
        ' at y = 12.
        _imageRect.Y = _titleRect.Bottom + 12
        _bodyRect.Y = _imageRect.Y

        If Me.ToolTipInfo.Image Is Nothing Then
            _imageRect.Size = Size.Empty
            _bodyRect.X = 12
        Else
            _imageRect.Size = GraphicsUtil.ScaleToMaxSide(Me.ToolTipInfo.Image.Size, MaxImageSide)
            _bodyRect.X = _imageRect.Right + 12
        End If

        If String.IsNullOrEmpty(Me.ToolTipInfo.Contents) Then
            _bodyRect.Size = Size.Empty
        Else
            ' Body text wraps to MaxWidth minus a 12-pixel margin on each side and the body's left
            ' edge. With no image and the default 200, that gives 200 - 24 - 12 = 164.
            _bodyRect.Size = g.MeasureString(Me.ToolTipInfo.Contents, Me.Font, CInt(_maxWidth - 2 * 12 - _bodyRect.X))
        End If

        ' The footer starts under whichever of the image and the body reaches lower.
        _footerRect.Y = Math.Max(_imageRect.Bottom, _bodyRect.Bottom)

        If String.IsNullOrEmpty(Me.ToolTipInfo.Footer) Then
            _footerRect.Height = 0
            ' Without a footer its height is zero, but its width still reaches the widest right
            ' edge, so its Right matches that edge in the size below.
            _footerRect.Width = UtilityHelper.MaxFloat(New Single() {_titleRect.Right, _bodyRect.Right}) - _footerRect.X
        Else
            ' The 24-pixel gap above a footer leaves room for the separator drawn Spacing pixels
            ' above it.
            _footerRect.Y += 12 * 2
            _footerRect.Size = g.MeasureString(Me.ToolTipInfo.Footer, Me.Font, _maxWidth - 2 * Spacing)
            _footerRect.Width = UtilityHelper.MaxFloat(New Single() {_titleRect.Right, _bodyRect.Right, _footerRect.Right}) - _footerRect.X
        End If

        g.Dispose()

        ' Spacing is added on the right and at the bottom; a widest edge of 150 and a footer
        ' bottom of 80 give a 162x92 form.
        Me.Size = New Size(CInt(UtilityHelper.MaxFloat(New Single() {_titleRect.Right, _bodyRect.Right, _footerRect.Right}) + 2 * Spacing), CInt(_footerRect.Bottom + 2 * Spacing))
    End Sub

    Public Sub ShowNearCursor(ByVal owner As Control)
        Dim currentScreen As Screen = Screen.FromPoint(Cursor.Position)
        Dim p As Point = Control.MousePosition
        p.X -= 2 * 8
        ' Starting 16 pixels left of the cursor, the form is pulled left if it would cross the
        ' working area's right edge, but not past its left edge.
        If p.X + Me.Width > currentScreen.WorkingArea.Right Then
            p.X = Math.Max(currentScreen.WorkingArea.X, currentScreen.WorkingArea.Right - Me.Width)
        End If
        ' It flips above the cursor only if it would cross the bottom and there is room above.
        ' With bottom 1040, cursor y 1000 and height 80, 1080 > 1040 and 920 > 0, so y becomes
        ' 912. Otherwise it sits 16 pixels below.
        If p.Y + Me.Height > currentScreen.WorkingArea.Bottom AndAlso p.Y - Me.Height > currentScreen.WorkingArea.Y Then
            p.Y -= (Me.Height + 8)
        Else
            p.Y += 2 * 8
        End If
        Me.Location = p

        MyBase.Show()
    End Sub

End Class
