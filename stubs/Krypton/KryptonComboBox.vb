' Stand-in for the Krypton Toolkit: a control that hosts a real ComboBox.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>A control filled by a ComboBox; its height is the ComboBox's.</summary>
    Public Class KryptonComboBox
        Inherits Control

        Private ReadOnly m_comboBox As ComboBox

        Public Sub New()
            MyBase.New()
            m_comboBox = New ComboBox()
            m_comboBox.Dock = DockStyle.Fill
            AddHandler m_comboBox.SizeChanged, AddressOf ComboBox_SizeChanged
            Controls.Add(m_comboBox)
            Height = m_comboBox.Height
        End Sub

        ''' <summary>The hosted ComboBox.</summary>
        Public ReadOnly Property ComboBox() As ComboBox
            Get
                Return m_comboBox
            End Get
        End Property

        Public ReadOnly Property Items() As ComboBox.ObjectCollection
            Get
                Return m_comboBox.Items
            End Get
        End Property

        Public Property SelectedIndex() As Integer
            Get
                Return m_comboBox.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                m_comboBox.SelectedIndex = value
            End Set
        End Property

        Private Sub ComboBox_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Height <> m_comboBox.Height Then Height = m_comboBox.Height
        End Sub

        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
            ' The ComboBox decides the height; the base constructor sets bounds before it exists.
            If m_comboBox IsNot Nothing Then height = m_comboBox.Height
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            m_comboBox.Focus()
        End Sub

    End Class

End Namespace
