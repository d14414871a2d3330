' Stand-in for the Krypton Toolkit: the header (a band with heading, description and image) and the
' header group (a panel under such a band), painted in the global palette's colours.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>
    ''' A band painted with the global palette's header colours: the image at the left, the heading
    ''' (the control's Text) and, under it, the description. Primary draws a bold single-line
    ''' heading; Banner wraps the heading over several lines.
    ''' </summary>
    Public Class KryptonHeader
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly m_values As HeaderValues
        Private m_headerStyle As HeaderStyle = HeaderStyle.Primary
        Private m_initializing As Boolean

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                     ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            m_values = New HeaderValues(Me, AddressOf ContentChanged)
        End Sub

        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(200, 30)
            End Get
        End Property

        Public Property HeaderStyle() As HeaderStyle
            Get
                Return m_headerStyle
            End Get
            Set(ByVal value As HeaderStyle)
                m_headerStyle = value
                ContentChanged()
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Values() As HeaderValues
            Get
                Return m_values
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_initializing = False
            Invalidate()
        End Sub

        Private Sub ContentChanged()
            If Not m_initializing Then Invalidate()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            ContentChanged()
        End Sub

        Private Sub Manager_GlobalPaletteChanged(ByVal sender As Object, ByVal e As EventArgs)
            Invalidate()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            AddHandler KryptonManager.GlobalPaletteChanged, AddressOf Manager_GlobalPaletteChanged
        End Sub

        Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
            RemoveHandler KryptonManager.GlobalPaletteChanged, AddressOf Manager_GlobalPaletteChanged
            MyBase.OnHandleDestroyed(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' Any HeaderStyle other than Banner gets the primary look in this stub, including a
            ' number cast to the enum, whereas the Krypton Toolkit gives its other header styles,
            ' such as Secondary, their own palette colours.
            Dim banner As Boolean = (m_headerStyle = HeaderStyle.Banner)
            HeaderPainter.Draw(e.Graphics, Me, ClientRectangle, Text, m_values, banner)
        End Sub

    End Class

    ''' <summary>
    ''' A Panel under a primary header band that shows ValuesPrimary (heading = Text, description,
    ''' image). Child controls are laid out below the band, inside a border.
    ''' </summary>
    Public Class KryptonHeaderGroup
        Inherits Panel

        ''' <summary>
        ''' Only the primary band is kept and drawn in this stub, whereas the real
        ''' KryptonHeaderGroup also has a secondary header along its bottom edge with its own
        ''' ValuesSecondary.
        ''' </summary>
        Private ReadOnly m_valuesPrimary As HeaderValues

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            m_valuesPrimary = New HeaderValues(Me, AddressOf ContentChanged)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ValuesPrimary() As HeaderValues
            Get
                Return m_valuesPrimary
            End Get
        End Property

        ''' <summary>The band fits the font and the image, with 4 px above and below.</summary>
        Private ReadOnly Property HeaderHeight() As Integer
            Get
                Dim content As Integer = Font.Height
                If m_valuesPrimary.Description.Length > 0 Then content += Font.Height
                If m_valuesPrimary.Image IsNot Nothing Then content = Math.Max(content, m_valuesPrimary.Image.Height)
                Return content + 8
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayRectangle() As Rectangle
            Get
                Dim r As Rectangle = MyBase.DisplayRectangle
                Dim h As Integer = HeaderHeight
                ' One pixel of border at the left, right and bottom.
                Return New Rectangle(r.X + 1, r.Y + h, Math.Max(0, r.Width - 2), Math.Max(0, r.Height - h - 1))
            End Get
        End Property

        Private Sub ContentChanged()
            PerformLayout()
            Invalidate()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            ContentChanged()
        End Sub

        Private Sub Manager_GlobalPaletteChanged(ByVal sender As Object, ByVal e As EventArgs)
            Invalidate()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            AddHandler KryptonManager.GlobalPaletteChanged, AddressOf Manager_GlobalPaletteChanged
        End Sub

        Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
            RemoveHandler KryptonManager.GlobalPaletteChanged, AddressOf Manager_GlobalPaletteChanged
            MyBase.OnHandleDestroyed(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim band As New Rectangle(0, 0, ClientSize.Width, HeaderHeight)
            HeaderPainter.Draw(e.Graphics, Me, band, Text, m_valuesPrimary, False)
            Dim palette As IPalette = KryptonManager.CurrentGlobalPalette
            Using pen As New Pen(palette.GetBackColor2(PaletteBackStyle.HeaderPrimary, PaletteColors.StateOf(Me)))
                e.Graphics.DrawRectangle(pen, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End Using
        End Sub

    End Class

    Friend Module HeaderPainter

        ''' <summary>
        ''' Draws a header band: the palette's gradient, the image at the left, then the heading and,
        ''' when there is one, the description in a smaller font below it.
        ''' </summary>
        Friend Sub Draw(ByVal g As Graphics, ByVal control As Control, ByVal bounds As Rectangle, _
                        ByVal heading As String, ByVal values As HeaderValues, ByVal banner As Boolean)
            Dim palette As IPalette = KryptonManager.CurrentGlobalPalette
            Dim state As PaletteState = PaletteColors.StateOf(control)
            Dim backStyle As PaletteBackStyle = If(banner, PaletteBackStyle.HeaderBanner, PaletteBackStyle.HeaderPrimary)
            Dim textStyle As PaletteContentStyle = If(banner, PaletteContentStyle.HeaderBanner, PaletteContentStyle.HeaderPrimary)
            Dim back2 As Color = palette.GetBackColor2(backStyle, state)
            PaletteColors.FillGradient(g, bounds, palette.GetBackColor1(backStyle, state), back2)
            Using pen As New Pen(ControlPaint.Dark(back2, 0.1F))
                g.DrawLine(pen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1)
            End Using

            Dim inner As Rectangle = Rectangle.Inflate(bounds, -5, -3)
            If values.Image IsNot Nothing Then
                Dim img As Image = values.Image
                Dim y As Integer = inner.Top + (inner.Height - img.Height) \ 2
                If control.Enabled Then
                    g.DrawImage(img, New Rectangle(inner.Left, y, img.Width, img.Height))
                Else
                    ControlPaint.DrawImageDisabled(g, img, inner.Left, y, back2)
                End If
                inner = New Rectangle(inner.Left + img.Width + ContentPainter.ImageGap, inner.Top, _
                                      inner.Width - img.Width - ContentPainter.ImageGap, inner.Height)
            End If
            If inner.Width <= 0 OrElse inner.Height <= 0 Then Return

            Dim color As Color = palette.GetContentShortTextColor1(textStyle, state)
            Dim headingFlags As TextFormatFlags = TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
            If banner Then
                headingFlags = headingFlags Or TextFormatFlags.WordBreak
            Else
                headingFlags = headingFlags Or TextFormatFlags.SingleLine
            End If

            Using headingFont As New Font(control.Font, If(banner, control.Font.Style, control.Font.Style Or FontStyle.Bold))
                Dim description As String = values.Description
                If description.Length = 0 Then
                    TextRenderer.DrawText(g, heading, headingFont, inner, color, headingFlags Or TextFormatFlags.VerticalCenter)
                    Return
                End If
                Using descriptionFont As New Font(control.Font.FontFamily, Math.Max(1.0F, control.Font.Size - 1.0F), control.Font.Style)
                    Dim descriptionHeight As Integer = descriptionFont.Height
                    Dim headingRect As New Rectangle(inner.Left, inner.Top, inner.Width, Math.Max(0, inner.Height - descriptionHeight))
                    Dim descriptionRect As New Rectangle(inner.Left, headingRect.Bottom, inner.Width, descriptionHeight)
                    TextRenderer.DrawText(g, heading, headingFont, headingRect, color, headingFlags Or TextFormatFlags.VerticalCenter)
                    TextRenderer.DrawText(g, description, descriptionFont, descriptionRect, color, _
                        TextFormatFlags.Left Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
                End Using
            End Using
        End Sub

    End Module

End Namespace
