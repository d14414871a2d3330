' Paints a header strip with a two-color linear gradient background, an optional image at the left
' edge and text in the padded area beside it. OnPaintBackground draws the gradient and OnPaint
' draws the image and text. Both passes read the color, mode and StringFormat fields that the
' properties set.
Imports System.Drawing.Drawing2D

<ToolboxBitmap(GetType(Panel))> _
Public NotInheritable Class GradientHeader
    Inherits Control

    Sub New()
        ' AllPaintingInWmPaint with OptimizedDoubleBuffer sends the background and foreground
        ' passes to one off-screen buffer, so the gradient never shows without its text.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.UserPaint Or _
                 ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' Holds both alignments: TextAlignment and LineAlignment read and write it directly, and
    ''' OnPaint hands it to DrawString.
    ''' </summary>
    Private _textFormat As StringFormat = New StringFormat()

    Private _gradientColor1 As Color = Color.FromArgb(88, 134, 213)

    Private _gradientColor2 As Color = Color.FromArgb(5, 58, 148)

    Private _gradientStyle As LinearGradientMode = LinearGradientMode.Vertical

    Private _image As Image

    Public Property TextAlignment() As StringAlignment
        Get
            Return _textFormat.Alignment
        End Get
        Set(ByVal value As StringAlignment)
            _textFormat.Alignment = value
            Me.Invalidate()
        End Set
    End Property

    Public Property LineAlignment() As StringAlignment
        Get
            Return _textFormat.LineAlignment
        End Get
        Set(ByVal value As StringAlignment)
            _textFormat.LineAlignment = value
            Me.Invalidate()
        End Set
    End Property

    Public Property GradientStartColor() As Color
        Get
            Return _gradientColor1
        End Get
        Set(ByVal value As Color)
            _gradientColor1 = value
            ' A repaint is requested only in the designer; at run time the new color appears on
            ' the next paint.
            If MyBase.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property GradientEndColor() As Color
        Get
            Return _gradientColor2
        End Get
        Set(ByVal value As Color)
            _gradientColor2 = value
            If MyBase.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property GradientMode() As LinearGradientMode
        Get
            Return Me._gradientStyle
        End Get
        Set(ByVal value As LinearGradientMode)
            Me._gradientStyle = value
            If MyBase.DesignMode Then
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            Me.Invalidate()
        End Set
    End Property

    Public Property HeaderImage() As Image
        Get
            Return _image
        End Get
        Set(ByVal value As Image)
            _image = value
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' The base call fills with BackColor first, and the gradient then covers the display
        ' rectangle.
        MyBase.OnPaintBackground(e)

        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias

        Dim rect As Rectangle = MyBase.DisplayRectangle
        Dim brush As LinearGradientBrush = New LinearGradientBrush(rect, _gradientColor1, _gradientColor2, Me._gradientStyle)
        g.FillRectangle(brush, rect)
        brush.Dispose()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim rect As Rectangle = MyBase.DisplayRectangle

        rect.X += Me.Padding.Left
        rect.Y += Me.Padding.Top
        rect.Width -= Me.Padding.Left + Me.Padding.Right
        ' The text area shrinks by the padding; e.g. 200x30 with padding 4 on each side becomes
        ' 192x22 at (4,4).
        rect.Height -= Me.Padding.Top + Me.Padding.Bottom

        ' draw icon
        If Me._image IsNot Nothing Then
            ' The image ignores padding: it sits 3 pixels from the left and is centered on the
            ' full height, so a 16-pixel image in a 30-pixel header draws at y = (30 - 16) \ 2 =
            ' 7.
            g.DrawImage(Me._image, 3, (Height - Me._image.Height) \ 2, Me._image.Width, Me._image.Height)
            ' adjust client area
            rect.X += 3 + Me._image.Width
            ' With the line above, this moves the text past the gap and the image, e.g. 19 pixels
            ' for a 16-pixel image.
            rect.Width -= 3 + Me._image.Width
        End If

        If (Me.Text.Length > 0) Then
            Using textBrush As New SolidBrush(Me.ForeColor)
                g.DrawString(Me.Text, Me.Font, textBrush, rect, _textFormat)
            End Using
        End If

        MyBase.OnPaint(e)
    End Sub
End Class
