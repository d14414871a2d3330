' Stand-in for the Krypton Toolkit: the button, check box and radio button, which are the Windows
' Forms controls with Values (text, extra text, image) on top.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>A Button whose Values set its text and image and add an extra text.</summary>
    Public Class KryptonButton
        Inherits Button

        Private ReadOnly m_values As ButtonValues

        Public Sub New()
            MyBase.New()
            m_values = New ButtonValues(Me, Sub() Invalidate())
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Values() As ButtonValues
            Get
                Return m_values
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ContentPainter.DrawExtraText(e.Graphics, Me, m_values.ExtraText)
        End Sub
    End Class

    ''' <summary>A CheckBox on a transparent background whose Values set its text and image.</summary>
    Public Class KryptonCheckBox
        Inherits CheckBox

        Private ReadOnly m_values As ContentValues

        Public Sub New()
            MyBase.New()
            BackColor = Color.Transparent
            m_values = New ContentValues(Me, Sub() Invalidate())
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Values() As ContentValues
            Get
                Return m_values
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ContentPainter.DrawExtraText(e.Graphics, Me, m_values.ExtraText)
        End Sub
    End Class

    ''' <summary>A RadioButton on a transparent background whose Values set its text and image.</summary>
    Public Class KryptonRadioButton
        Inherits RadioButton

        Private ReadOnly m_values As ContentValues

        Public Sub New()
            MyBase.New()
            BackColor = Color.Transparent
            m_values = New ContentValues(Me, Sub() Invalidate())
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Values() As ContentValues
            Get
                Return m_values
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ContentPainter.DrawExtraText(e.Graphics, Me, m_values.ExtraText)
        End Sub
    End Class

End Namespace
