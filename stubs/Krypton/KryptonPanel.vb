' Stand-in for the Krypton Toolkit: a Panel whose background can be filled from the global palette.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>
    ''' A Panel. With StateCommon.ColorStyle Linear it fills its background with a vertical gradient
    ''' of the global palette's panel colours, otherwise with its BackColor. Between BeginInit and
    ''' EndInit changes to the style are not drawn.
    ''' </summary>
    Public Class KryptonPanel
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_stateCommon As PanelStateCommon
        Private m_initializing As Boolean

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            m_stateCommon = New PanelStateCommon(AddressOf ColorStyleChanged)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property StateCommon() As PanelStateCommon
            Get
                Return m_stateCommon
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_initializing = False
            Invalidate()
        End Sub

        Private Sub ColorStyleChanged()
            If Not m_initializing Then Invalidate()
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

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            If m_stateCommon.ColorStyle = PaletteColorStyle.Linear Then
                Dim palette As IPalette = KryptonManager.CurrentGlobalPalette
                Dim state As PaletteState = PaletteColors.StateOf(Me)
                PaletteColors.FillGradient(e.Graphics, ClientRectangle, _
                    palette.GetBackColor1(PaletteBackStyle.PanelClient, state), _
                    palette.GetBackColor2(PaletteBackStyle.PanelClient, state))
            Else
                MyBase.OnPaintBackground(e)
            End If
        End Sub

    End Class

End Namespace
