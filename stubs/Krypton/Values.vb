' Stand-in for the Krypton Toolkit: the Values and StateCommon objects through which the designer
' files set a control's text, extra text, image and text placement.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>
    ''' Text, extra text and image of a control. Text is the control's own Text. On a ButtonBase the
    ''' Image is the control's own Image, drawn before the text; other owners draw it themselves.
    ''' </summary>
    Public Class ContentValues

        Private ReadOnly m_owner As Control
        Private ReadOnly m_changed As Action
        Private m_extraText As String = ""
        Private m_image As Image

        Friend Sub New(ByVal owner As Control, ByVal changed As Action)
            m_owner = owner
            m_changed = changed
        End Sub

        Public Property Text() As String
            Get
                Return m_owner.Text
            End Get
            Set(ByVal value As String)
                m_owner.Text = value
            End Set
        End Property

        ''' <summary>A second, dimmer text drawn at the right of the control.</summary>
        Public Property ExtraText() As String
            Get
                Return m_extraText
            End Get
            Set(ByVal value As String)
                m_extraText = If(value, "")
                m_changed.Invoke()
            End Set
        End Property

        Public Property Image() As Image
            Get
                If TypeOf m_owner Is ButtonBase Then Return DirectCast(m_owner, ButtonBase).Image
                Return m_image
            End Get
            Set(ByVal value As Image)
                If TypeOf m_owner Is ButtonBase Then
                    Dim button As ButtonBase = DirectCast(m_owner, ButtonBase)
                    button.Image = value
                    button.TextImageRelation = If(value Is Nothing, TextImageRelation.Overlay, TextImageRelation.ImageBeforeText)
                Else
                    m_image = value
                End If
                m_changed.Invoke()
            End Set
        End Property

    End Class

    ''' <summary>Images a checkable button shows while checked.</summary>
    Public Class CheckedImageValues
        Private m_normal, m_pressed, m_tracking As Image

        Public Property ImageCheckedNormal() As Image
            Get
                Return m_normal
            End Get
            Set(ByVal value As Image)
                m_normal = value
            End Set
        End Property

        Public Property ImageCheckedPressed() As Image
            Get
                Return m_pressed
            End Get
            Set(ByVal value As Image)
                m_pressed = value
            End Set
        End Property

        Public Property ImageCheckedTracking() As Image
            Get
                Return m_tracking
            End Get
            Set(ByVal value As Image)
                m_tracking = value
            End Set
        End Property
    End Class

    ''' <summary>The values of a button: those of any content plus the checked-state images.</summary>
    Public Class ButtonValues
        Inherits ContentValues

        Private ReadOnly m_imageStates As New CheckedImageValues

        Friend Sub New(ByVal owner As Control, ByVal changed As Action)
            MyBase.New(owner, changed)
        End Sub

        Public ReadOnly Property ImageStates() As CheckedImageValues
            Get
                Return m_imageStates
            End Get
        End Property
    End Class

    ''' <summary>Heading (the control's Text), description and image of a header.</summary>
    Public Class HeaderValues

        Private ReadOnly m_owner As Control
        Private ReadOnly m_changed As Action
        Private m_description As String = ""
        Private m_image As Image

        Friend Sub New(ByVal owner As Control, ByVal changed As Action)
            m_owner = owner
            m_changed = changed
        End Sub

        Public Property Heading() As String
            Get
                Return m_owner.Text
            End Get
            Set(ByVal value As String)
                m_owner.Text = value
            End Set
        End Property

        ''' <summary>A smaller line drawn under the heading.</summary>
        Public Property Description() As String
            Get
                Return m_description
            End Get
            Set(ByVal value As String)
                m_description = If(value, "")
                m_changed.Invoke()
            End Set
        End Property

        Public Property Image() As Image
            Get
                Return m_image
            End Get
            Set(ByVal value As Image)
                m_image = value
                m_changed.Invoke()
            End Set
        End Property

    End Class

    ''' <summary>Horizontal and vertical placement of a control's text.</summary>
    Public Class TextAlignValues

        Private ReadOnly m_changed As Action
        Private m_textH As PaletteRelativeAlign = PaletteRelativeAlign.Near
        Private m_textV As PaletteRelativeAlign = PaletteRelativeAlign.Center

        Friend Sub New(ByVal changed As Action)
            m_changed = changed
        End Sub

        Public Property TextH() As PaletteRelativeAlign
            Get
                Return m_textH
            End Get
            Set(ByVal value As PaletteRelativeAlign)
                m_textH = value
                m_changed.Invoke()
            End Set
        End Property

        Public Property TextV() As PaletteRelativeAlign
            Get
                Return m_textV
            End Get
            Set(ByVal value As PaletteRelativeAlign)
                m_textV = value
                m_changed.Invoke()
            End Set
        End Property

        ''' <summary>The two placements as one ContentAlignment.</summary>
        Friend Function ToContentAlignment() As ContentAlignment
            Dim column As Integer
            Select Case m_textH
                Case PaletteRelativeAlign.Center : column = 1
                Case PaletteRelativeAlign.Far : column = 2
                Case Else : column = 0
            End Select
            Dim row As Integer
            Select Case m_textV
                Case PaletteRelativeAlign.Center : row = 1
                Case PaletteRelativeAlign.Far : row = 2
                Case Else : row = 0
            End Select
            ' ContentAlignment: bit (column) in the nibble of the row: TopLeft = 1, MiddleCenter = &H20, BottomRight = &H400.
            Return CType((1 << column) << (4 * row), ContentAlignment)
        End Function

    End Class

    ''' <summary>The common state of a label: where its text goes.</summary>
    Public Class LabelStateCommon
        Private ReadOnly m_shortText As TextAlignValues

        Friend Sub New(ByVal changed As Action)
            m_shortText = New TextAlignValues(changed)
        End Sub

        Public ReadOnly Property ShortText() As TextAlignValues
            Get
                Return m_shortText
            End Get
        End Property
    End Class

    ''' <summary>The common state of a panel: how its background is filled.</summary>
    Public Class PanelStateCommon
        Private ReadOnly m_changed As Action
        Private m_colorStyle As PaletteColorStyle = PaletteColorStyle.Solid

        Friend Sub New(ByVal changed As Action)
            m_changed = changed
        End Sub

        Public Property ColorStyle() As PaletteColorStyle
            Get
                Return m_colorStyle
            End Get
            Set(ByVal value As PaletteColorStyle)
                m_colorStyle = value
                m_changed.Invoke()
            End Set
        End Property
    End Class

    ''' <summary>Drawing shared by the Krypton controls.</summary>
    Friend Module ContentPainter

        Friend Const ImageGap As Integer = 3

        ''' <summary>Draws the extra text at the right of the control, between ForeColor and BackColor.</summary>
        Friend Sub DrawExtraText(ByVal g As Graphics, ByVal control As Control, ByVal text As String)
            If String.IsNullOrEmpty(text) Then Return
            Dim fore As Color = If(control.Enabled, control.ForeColor, SystemColors.GrayText)
            ' A transparent control shows its parent's background, so the parent's colour is blended.
            Dim owner As Control = control
            While owner.BackColor.A < 255 AndAlso owner.Parent IsNot Nothing
                owner = owner.Parent
            End While
            Dim back As Color = owner.BackColor
            Dim dim1 As Color = Color.FromArgb((fore.R * 2 + back.R) \ 3, (fore.G * 2 + back.G) \ 3, (fore.B * 2 + back.B) \ 3)
            Dim rect As Rectangle = Rectangle.Inflate(control.ClientRectangle, -3, -1)
            TextRenderer.DrawText(g, text, control.Font, rect, dim1, _
                TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
        End Sub

        ''' <summary>Draws an image at x, centred vertically, greyed when the control is disabled.</summary>
        Friend Sub DrawLeadingImage(ByVal g As Graphics, ByVal control As Control, ByVal image As Image, ByVal x As Integer)
            If image Is Nothing Then Return
            Dim y As Integer = (control.ClientSize.Height - image.Height) \ 2
            If control.Enabled Then
                g.DrawImage(image, New Rectangle(x, y, image.Width, image.Height))
            Else
                ControlPaint.DrawImageDisabled(g, image, x, y, control.BackColor)
            End If
        End Sub

        ''' <summary>
        ''' Makes room at the left for a leading image: takes the room given for the old image out of
        ''' the left padding and puts the new one in. Returns the room now given.
        ''' </summary>
        Friend Function ReserveImageRoom(ByVal control As Control, ByVal oldRoom As Integer, ByVal image As Image) As Integer
            Dim room As Integer = If(image Is Nothing, 0, image.Width + ImageGap)
            If room <> oldRoom Then
                Dim p As Padding = control.Padding
                control.Padding = New Padding(Math.Max(0, p.Left - oldRoom) + room, p.Top, p.Right, p.Bottom)
            End If
            Return room
        End Function

    End Module

End Namespace
