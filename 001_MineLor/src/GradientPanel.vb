' A panel that paints its own background: a gradient or solid fill inside an outline with a chosen
' set of rounded corners, a border stroked along that outline, and an optional one-line caption at
' the top. CalculateLayout derives two rectangles and is rerun on text, size, radius and corner
' changes. One rectangle holds the caption; the other is the body, which starts half a caption
' height down so the top border crosses the caption's middle. OnPaintBackground builds the outline
' from these rectangles through CreateOutlinePath, then fills and strokes it, and OnPaint draws
' the caption text afterwards. MakeExpandable optionally lets a click on the caption strip
' collapse and restore the panel.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.ComponentModel

<ToolboxBitmap(GetType(Panel))> _
Public NotInheritable Class GradientPanel
    Inherits Panel

    ''' <summary>
    ''' Values 0 to 3 equal the LinearGradientMode members of the same names, and the cast in
    ''' OnPaintBackground relies on that. None has no counterpart and is kept out of that cast.
    ''' </summary>
    Public Enum GradientDirection2
        Horizontal = 0
        Vertical = 1
        ForwardDiagonal = 2
        BackwardDiagonal = 3
        None = 4
    End Enum

    ''' <summary>
    ''' The corner bits are TopLeft 1, TopRight 2, BottomLeft 4 and BottomRight 8. Each other
    ''' nonzero member is a sum of these; for example, AllButBottomLeft 11 = 1 + 2 + 8. The code
    ''' tests each corner with And.
    ''' </summary>
    Public Enum RoundedCorners2
        None = 0
        TopLeft = 1
        TopRight = 2
        TopSide = 3
        BottomLeft = 4
        LeftSide = 5
        RightSide = 10
        BottomSide = 12
        BottomRight = 8
        TopLeftAndBottomRight = 9
        AllButBottomLeft = 11
        AllButTopRight = 13
        AllButTopLeft = 14
        All = 15
    End Enum

    Private _gradientStartColor As Color
    Private _gradientEndColor As Color
    Private _gradientDirection As GradientDirection2
    Private _edgeStyle As BorderStyle
    Private _borderColor As Color
    Private _borderWidth As Integer
    Private _cornerRadius As Integer
    Private _roundedCorners As RoundedCorners2
    Private _textFormat As StringFormat
    ''' <summary>
    ''' Area the outline is drawn in. It is the client area, moved down and shortened by half the
    ''' caption height when there is text.
    ''' </summary>
    Private _bodyRect As Rectangle
    ''' <summary>
    ''' Where the caption text goes. Only CalculateLayout sets it, and only when Text is non-empty.
    ''' </summary>
    Private _captionRect As Rectangle

    Public Sub New()
        Me._gradientStartColor = Color.AliceBlue
        Me._gradientEndColor = SystemColors.Window
        Me._gradientDirection = GradientDirection2.None
        Me._edgeStyle = BorderStyle.FixedSingle
        Me._borderColor = Color.LightSteelBlue
        Me._borderWidth = 1
        Me._cornerRadius = 5
        Me._roundedCorners = RoundedCorners2.All
        Me._textFormat = New StringFormat(StringFormatFlags.NoWrap)
        Me.InitializeComponents()
        Me.Padding = New Padding(3)
    End Sub

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' Unlike the other setters, this one repaints at run time too. The layout is
            ' recomputed separately, through OnTextChanged.
            Me.Invalidate()
        End Set
    End Property

    Public Property GradientStartColor() As Color
        Get
            Return Me._gradientStartColor
        End Get
        Set(ByVal value As Color)
            Me._gradientStartColor = value
            ' Outside the designer these setters only store the value, and the change shows on the
            ' next repaint.
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property GradientEndColor() As Color
        Get
            Return Me._gradientEndColor
        End Get
        Set(ByVal value As Color)
            Me._gradientEndColor = value
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property GradientDirection() As GradientDirection2
        Get
            Return Me._gradientDirection
        End Get
        Set(ByVal value As GradientDirection2)
            Me._gradientDirection = value
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property EdgeStyle() As BorderStyle
        Get
            Return Me._edgeStyle
        End Get
        Set(ByVal value As BorderStyle)
            Me._edgeStyle = value
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return Me._borderColor
        End Get
        Set(ByVal value As Color)
            Me._borderColor = value
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property BorderWidth() As Integer
        Get
            Return Me._borderWidth
        End Get
        Set(ByVal value As Integer)
            Me._borderWidth = value
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property CornerRadius() As Integer
        Get
            Return Me._cornerRadius
        End Get
        Set(ByVal value As Integer)
            Me._cornerRadius = value
            ' The radius feeds ArcRadius, which sets the caption's left inset, so the layout is
            ' redone before any repaint.
            Me.CalculateLayout()
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property RoundedCorners() As RoundedCorners2
        Get
            Return Me._roundedCorners
        End Get
        Set(ByVal value As RoundedCorners2)
            Me._roundedCorners = value
            ' Which corners are rounded decides whether the caption is inset, hence the layout
            ' pass.
            Me.CalculateLayout()
            If Me.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Effective radius. It is zero when no corner is rounded; otherwise it is CornerRadius capped
    ''' at half the body's width and then at half its height, using RoundToInt, which floors.
    ''' Example: a body of 40 x 15 with radius 10 keeps 10 after the width check, then 7.5 floors to
    ''' 7.
    ''' </summary>
    Private ReadOnly Property ArcRadius() As Integer
        Get
            Dim radius As Integer = 0
            If (Me._roundedCorners <> RoundedCorners2.None) Then
                If (Me._cornerRadius > Me._bodyRect.Width / 2) Then
                    radius = RoundToInt(Me._bodyRect.Width / 2)
                Else
                    radius = Me._cornerRadius
                End If
                If (radius > (Me._bodyRect.Height / 2)) Then
                    radius = RoundToInt((Me._bodyRect.Height / 2))
                End If
            End If
            Return radius
        End Get
    End Property

    Private Sub InitializeComponents()
        MyBase.SetStyle(ControlStyles.DoubleBuffer, True)
        MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
        MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
        MyBase.SetStyle(ControlStyles.UserPaint, True)
        MyBase.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim borderPath As GraphicsPath
        ' When corners are rounded, the parent background is painted first so the pixels outside
        ' the outline show the parent. Without visual styles the renderer draws nothing, so the
        ' parent paints its background here itself, moved to this panel's place.
        If (Me._cornerRadius > 0) AndAlso (Me._roundedCorners <> RoundedCorners2.None) Then
            If VisualStyles.VisualStyleRenderer.IsSupported Then
                GroupBoxRenderer.DrawParentBackground(e.Graphics, e.ClipRectangle, Me)
            ElseIf Me.Parent IsNot Nothing Then
                ' The state is saved and restored so that the shift used for the parent's paint
                ' does not carry into this panel's own fill and border.
                Dim state As GraphicsState = e.Graphics.Save()
                Dim clip As Rectangle = e.ClipRectangle
                clip.Offset(Me.Location)
                e.Graphics.TranslateTransform(-Me.Left, -Me.Top)
                Me.InvokePaintBackground(Me.Parent, New PaintEventArgs(e.Graphics, clip))
                e.Graphics.Restore(state)
            End If
        End If
        borderPath = Me.CreateOutlinePath
        ' A gradient is used only when a direction is set and the body has area, since
        ' LinearGradientBrush rejects an empty rectangle. Otherwise the start color alone fills
        ' the outline.
        If ((Me._gradientDirection <> GradientDirection2.None) AndAlso (Me._bodyRect.Width > 0)) AndAlso (Me._bodyRect.Height > 0) Then
            Using newBrush As LinearGradientBrush = New LinearGradientBrush(Me._bodyRect, Me._gradientStartColor, Me._gradientEndColor, CType(Me._gradientDirection, System.Drawing.Drawing2D.LinearGradientMode))
                e.Graphics.FillPath(newBrush, borderPath)
            End Using
        Else
            e.Graphics.FillPath(New SolidBrush(Me._gradientStartColor), borderPath)
        End If
        ' Stroked after the fill, so the border sits on top of it.
        Using borderPen As Pen = New Pen(Me._borderColor, CSng(Me._borderWidth))
            e.Graphics.DrawPath(borderPen, borderPath)
        End Using
        borderPath.Dispose()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Drawn in the caption rectangle on a transparent background and cut with an ellipsis if
        ' too wide. MyBase.OnPaint runs last, so Paint handlers draw over the caption.
        If (MyBase.Text.Length > 0) Then
            TextRenderer.DrawText(e.Graphics, Me.Text, Me.Font, Me._captionRect, Me.ForeColor, Color.Transparent, (TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis))
        End If
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Builds the outline clockwise, starting at the top edge. Fixed3D gives the plain body
    ''' rectangle with no corners and no border allowance. Otherwise the rectangle is narrowed and
    ''' shortened by BorderWidth before the corners are placed, and a zero radius gives a plain
    ''' rectangle.
    ''' </summary>
    Protected Function CreateOutlinePath() As GraphicsPath
        Dim roundSize As Integer
        Dim arcSize As Integer
        Dim graphicsPath As GraphicsPath = New GraphicsPath
        Dim borderRect As Rectangle = Me._bodyRect
        If (Me._edgeStyle = BorderStyle.Fixed3D) Then
            graphicsPath.AddRectangle(borderRect)
            Return graphicsPath
        End If
        roundSize = Me.ArcRadius
        borderRect.Width = (borderRect.Width - Me._borderWidth)
        borderRect.Height = (borderRect.Height - Me._borderWidth)
        If (roundSize = 0) Then
            graphicsPath.AddRectangle(borderRect)
            Return graphicsPath
        End If
        arcSize = 1
        If ((Me._roundedCorners And RoundedCorners2.TopRight) <> 0) Then
            arcSize = (roundSize * 2)
        Else
            arcSize = 1
        End If
        ' With no caption, the top edge runs between the two corner arcs. With a caption, it
        ' starts 5 pixels right of the caption, and if the caption reaches within 5 pixels of the
        ' top-right arc, no top line is added. Example: width 99 after the border allowance,
        ' radius 5 and caption right edge 30 give a line from 35 to 94.
        If (Me.Text.Length = 0) Then
            graphicsPath.AddLine(roundSize, borderRect.Y, (borderRect.Width - roundSize), borderRect.Y)
        ElseIf (Me._captionRect.Right < ((borderRect.Width - roundSize) - 5)) Then
            graphicsPath.AddLine((Me._captionRect.Right + 5), borderRect.Y, (borderRect.Width - roundSize), borderRect.Y)
        End If
        If ((Me._roundedCorners And RoundedCorners2.TopRight) <> 0) Then
            arcSize = (roundSize * 2)
        Else
            arcSize = 1
        End If
        ' A corner missing from RoundedCorners gets a 1-pixel arc, which draws as a square corner;
        ' a rounded corner gets an arc whose diameter is twice the radius.
        graphicsPath.AddArc(((borderRect.Width - arcSize)), borderRect.Y, arcSize, arcSize, 270.0!, 90.0!)
        If ((Me._roundedCorners And RoundedCorners2.BottomRight) <> 0) Then
            arcSize = (roundSize * 2)
        Else
            arcSize = 1
        End If
        ' Bottom arcs are placed from the client height, since borderRect.Height is a height, not
        ' a bottom coordinate, once the caption offsets Y.
        graphicsPath.AddArc(((borderRect.Width - arcSize)), ((Me.ClientRectangle.Height - arcSize) - 1), arcSize, arcSize, 0, 90.0!)
        If ((Me._roundedCorners And RoundedCorners2.BottomLeft) <> 0) Then
            arcSize = (roundSize * 2)
        Else
            arcSize = 1
        End If
        graphicsPath.AddArc(0, ((Me.ClientRectangle.Height - arcSize) - 1), arcSize, arcSize, 90.0!, 90.0!)
        If ((Me._roundedCorners And RoundedCorners2.TopLeft) <> 0) Then
            arcSize = (roundSize * 2)
        Else
            arcSize = 1
        End If
        ' The figure is never closed. FillPath closes it implicitly, but DrawPath does not stroke
        ' the closing segment from the end of the top-left arc back to the first point, which
        ' leaves the border open behind the caption.
        graphicsPath.AddArc(0, borderRect.Y, arcSize, arcSize, 180.0!, 90.0!)
        Return graphicsPath
    End Function

    ''' <summary>
    ''' Draws a two-pixel sunken edge with the system control pens: darker lines on the top and
    ''' left, lighter ones on the bottom and right. The right and bottom lines are placed at Width -
    ''' 1 and Height - 1. The passed Graphics is left with SmoothingMode set to Default.
    ''' </summary>
    Public Shared Sub DrawBevel(ByVal graphics As Graphics, ByVal rectangle As Rectangle)
        graphics.SmoothingMode = SmoothingMode.Default
        graphics.DrawLine(SystemPens.ControlDark, rectangle.X, rectangle.Y, (rectangle.Width - 1), rectangle.Y)
        graphics.DrawLine(SystemPens.ControlDark, rectangle.X, rectangle.Y, rectangle.X, (rectangle.Height - 1))
        graphics.DrawLine(SystemPens.ControlDarkDark, (rectangle.X + 1), (rectangle.Y + 1), (rectangle.Width - 1), (rectangle.Y + 1))
        graphics.DrawLine(SystemPens.ControlDarkDark, (rectangle.X + 1), (rectangle.Y + 1), (rectangle.X + 1), (rectangle.Height - 1))
        graphics.DrawLine(SystemPens.ControlLight, (rectangle.X + 1), (rectangle.Height - 2), (rectangle.Width - 2), (rectangle.Height - 2))
        graphics.DrawLine(SystemPens.ControlLight, (rectangle.Width - 2), (rectangle.Y + 1), (rectangle.Width - 2), (rectangle.Height - 2))
        graphics.DrawLine(SystemPens.ControlLightLight, rectangle.X, (rectangle.Height - 1), (rectangle.Width - 1), (rectangle.Height - 1))
        graphics.DrawLine(SystemPens.ControlLightLight, (rectangle.Width - 1), rectangle.Y, (rectangle.Width - 1), (rectangle.Height - 1))
    End Sub

    ''' <summary>
    ''' Floors rather than rounds, going through the value's text form and Decimal: 12.5 gives 12
    ''' and -2.5 gives -3.
    ''' </summary>
    Public Shared Function RoundToInt(ByVal value As Double) As Integer
        Return CInt(Decimal.Floor(Decimal.Parse(value.ToString())))
    End Function

    Private _expandedHeight As Integer

    ''' <summary>
    ''' A click on the caption strip then collapses the panel to that strip, and the next click
    ''' restores the height it had when this was called.
    ''' </summary>
    Public Sub MakeExpandable()
        ' The height at this moment becomes the expanded height, so call this once the panel has
        ' its full size.
        Me._expandedHeight = Me.Height
        ' Each call adds another handler. With two attached, one click would collapse and then
        ' restore at once.
        AddHandler Me.MouseClick, AddressOf Me.ToggleExpanded
    End Sub

    Private Sub ToggleExpanded(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' The strip is the taller of the caption and the font line, plus the top padding. For
        ' example, caption 15, font 13 and padding 3 give 18, and clicks below that are ignored.
        Dim captionHeight As Integer = Math.Max(Me._captionRect.Height, Me.Font.Height) + Me.Padding.Top
        If e.Y > captionHeight Then Return
        ' Any height other than the saved one, whether collapsed or otherwise resized, is treated
        ' as collapsed, so the click restores the saved height.
        If Me.Height = Me._expandedHeight Then
            Me.Height = captionHeight
        Else
            Me.Height = Me._expandedHeight
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        ' The caption size depends on the text, and the body offset depends on the caption.
        Me.CalculateLayout()
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' Keeps both rectangles in step with the client area, so the repaint after a resize uses
        ' current values.
        Me.CalculateLayout()
    End Sub

    ''' <summary>
    ''' With no text, the body is the whole client area and the caption rectangle keeps its earlier
    ''' values. With text, the caption is measured on one line and capped at the body width less the
    ''' inset on both sides. The body then moves down by half the caption height, using integer
    ''' division. Example: client 200 x 100, text 80 x 15, TopLeft rounded with radius 5 gives
    ''' caption (5, 0, 80, 15) and body (0, 7, 200, 93).
    ''' </summary>
    Private Sub CalculateLayout()
        Dim size As Size
        Dim inset As Integer
        Me._bodyRect = Me.ClientRectangle
        If (MyBase.Text.Length > 0) Then
            size = TextRenderer.MeasureText(Me.Text, Me.Font, Me.ClientSize, (TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis))
            ' The caption starts at the arc radius when the top-left corner is rounded, so the
            ' text clears the curve; otherwise inset stays 0.
            If ((Me._roundedCorners And RoundedCorners2.TopLeft) <> 0) Then
                ' ArcRadius is measured against the full client area here, since _bodyRect was
                ' reset above and has not yet been shifted.
                inset = Me.ArcRadius
            End If
            Me._captionRect.X = inset
            Me._captionRect.Y = 0
            If (size.Width > (Me._bodyRect.Width - inset * 2)) Then
                Me._captionRect.Width = (Me._bodyRect.Width - inset * 2)
            Else
                Me._captionRect.Width = size.Width
            End If
            Me._captionRect.Height = size.Height
            Me._bodyRect.Location = New Point(0, (Me._captionRect.Height \ 2))
            Me._bodyRect.Height = (Me._bodyRect.Height - (Me._captionRect.Height \ 2))
        End If
    End Sub
End Class
