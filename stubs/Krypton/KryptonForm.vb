' Stand-in for the Krypton Toolkit: a Form with a palette and button specs.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>
    ''' A Form that has a palette and shows its button specs as small buttons in a strip at the top
    ''' right corner of its client area, above its other controls.
    ''' </summary>
    Public Class KryptonForm
        Inherits Form

        Private ReadOnly m_buttonSpecs As New ButtonSpecCollection
        Private ReadOnly m_specHandlers As New List(Of ButtonSpec)
        Private m_strip As ButtonSpecStrip
        Private m_palette As IPalette

        Public Sub New()
            MyBase.New()
            AddHandler m_buttonSpecs.ListChanged, AddressOf ButtonSpecs_ListChanged
        End Sub

        ''' <summary>The extra buttons shown at the top right of the form.</summary>
        Public ReadOnly Property ButtonSpecs() As ButtonSpecCollection
            Get
                Return m_buttonSpecs
            End Get
        End Property

        ''' <summary>The form's palette; while none is set, the global one.</summary>
        Public Property Palette() As IPalette
            Get
                If m_palette Is Nothing Then Return KryptonManager.CurrentGlobalPalette
                Return m_palette
            End Get
            Set(ByVal value As IPalette)
                m_palette = value
                If m_strip IsNot Nothing Then m_strip.Invalidate()
            End Set
        End Property

        Private Sub ButtonSpecs_ListChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Follow the Changed event of exactly the specs now in the collection.
            For Each spec As ButtonSpec In m_specHandlers
                RemoveHandler spec.Changed, AddressOf Spec_Changed
            Next
            m_specHandlers.Clear()
            For Each spec As ButtonSpec In m_buttonSpecs
                AddHandler spec.Changed, AddressOf Spec_Changed
                m_specHandlers.Add(spec)
            Next

            If m_strip Is Nothing Then
                m_strip = New ButtonSpecStrip(Me)
                Controls.Add(m_strip)
            End If
            m_strip.UpdateLayout()
            PlaceStrip()
        End Sub

        Private Sub Spec_Changed(ByVal sender As Object, ByVal e As EventArgs)
            If m_strip IsNot Nothing Then m_strip.Invalidate()
        End Sub

        Private Sub Manager_Changed(ByVal sender As Object, ByVal e As EventArgs)
            If m_strip IsNot Nothing Then m_strip.Invalidate()
        End Sub

        ''' <summary>Keeps the strip in the top right corner and in front of the other controls.</summary>
        Private Sub PlaceStrip()
            If m_strip Is Nothing Then Return
            m_strip.Location = New Point(Math.Max(0, ClientSize.Width - m_strip.Width - 2), 2)
            m_strip.BringToFront()
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If m_strip IsNot Nothing AndAlso e.Control IsNot m_strip Then m_strip.BringToFront()
        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            PlaceStrip()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            AddHandler KryptonManager.GlobalPaletteChanged, AddressOf Manager_Changed
            AddHandler KryptonManager.FormChromeChanged, AddressOf Manager_Changed
        End Sub

        Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
            RemoveHandler KryptonManager.GlobalPaletteChanged, AddressOf Manager_Changed
            RemoveHandler KryptonManager.FormChromeChanged, AddressOf Manager_Changed
            MyBase.OnHandleDestroyed(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                For Each spec As ButtonSpec In m_specHandlers
                    RemoveHandler spec.Changed, AddressOf Spec_Changed
                Next
                m_specHandlers.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
