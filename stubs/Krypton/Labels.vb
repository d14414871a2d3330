' Stand-in for the Krypton Toolkit: the label and link label, which are the Windows Forms labels on a
' transparent background with Values (text, extra text, leading image) on top.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>
    ''' A Label whose Values set its text, a leading image and an extra text, and whose StateCommon
    ''' places the text.
    ''' </summary>
    Public Class KryptonLabel
        Inherits Label

        Private ReadOnly m_values As ContentValues
        Private ReadOnly m_stateCommon As LabelStateCommon
        Private m_imageRoom As Integer

        Public Sub New()
            MyBase.New()
            BackColor = Color.Transparent
            m_values = New ContentValues(Me, AddressOf ValuesChanged)
            m_stateCommon = New LabelStateCommon(AddressOf AlignChanged)
            TextAlign = m_stateCommon.ShortText.ToContentAlignment()
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Values() As ContentValues
            Get
                Return m_values
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property StateCommon() As LabelStateCommon
            Get
                Return m_stateCommon
            End Get
        End Property

        Private Sub ValuesChanged()
            m_imageRoom = ContentPainter.ReserveImageRoom(Me, m_imageRoom, m_values.Image)
            Invalidate()
        End Sub

        Private Sub AlignChanged()
            TextAlign = m_stateCommon.ShortText.ToContentAlignment()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ContentPainter.DrawLeadingImage(e.Graphics, Me, m_values.Image, Padding.Left - m_imageRoom)
            ContentPainter.DrawExtraText(e.Graphics, Me, m_values.ExtraText)
        End Sub
    End Class

    ''' <summary>A LinkLabel whose Values set its text, a leading image and an extra text.</summary>
    Public Class KryptonLinkLabel
        Inherits LinkLabel

        Private ReadOnly m_values As ContentValues
        Private m_imageRoom As Integer

        Public Sub New()
            MyBase.New()
            BackColor = Color.Transparent
            m_values = New ContentValues(Me, AddressOf ValuesChanged)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Values() As ContentValues
            Get
                Return m_values
            End Get
        End Property

        Private Sub ValuesChanged()
            m_imageRoom = ContentPainter.ReserveImageRoom(Me, m_imageRoom, m_values.Image)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ContentPainter.DrawLeadingImage(e.Graphics, Me, m_values.Image, Padding.Left - m_imageRoom)
            ContentPainter.DrawExtraText(e.Graphics, Me, m_values.ExtraText)
        End Sub
    End Class

End Namespace
