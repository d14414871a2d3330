' Stand-in for the Krypton Toolkit: button specs, the small extra buttons a Krypton form shows
' beside its caption.

Imports System.Collections.ObjectModel

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>A small button: an image, or a glyph for its Type, that drops down its menu.</summary>
    Public MustInherit Class ButtonSpec
        Inherits Component

        Private m_image As Image
        Private m_menu As ContextMenuStrip
        Private m_type As PaletteButtonSpecStyle = PaletteButtonSpecStyle.Generic
        Private m_uniqueName As String = Guid.NewGuid().ToString()

        ''' <summary>Raised when anything that changes the look of the button changed.</summary>
        Public Event Changed As EventHandler

        Public Property Image() As Image
            Get
                Return m_image
            End Get
            Set(ByVal value As Image)
                m_image = value
                OnChanged()
            End Set
        End Property

        ''' <summary>The menu shown below the button when it is clicked.</summary>
        Public Property ContextMenuStrip() As ContextMenuStrip
            Get
                Return m_menu
            End Get
            Set(ByVal value As ContextMenuStrip)
                m_menu = value
            End Set
        End Property

        Public Property Type() As PaletteButtonSpecStyle
            Get
                Return m_type
            End Get
            Set(ByVal value As PaletteButtonSpecStyle)
                m_type = value
                OnChanged()
            End Set
        End Property

        ''' <summary>Names the button; no two specs of one form share a name.</summary>
        Public Property UniqueName() As String
            Get
                Return m_uniqueName
            End Get
            Set(ByVal value As String)
                m_uniqueName = value
                OnChanged()
            End Set
        End Property

        Protected Overridable Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A button spec for any purpose.</summary>
    Public Class ButtonSpecAny
        Inherits ButtonSpec
    End Class

    ''' <summary>The button specs of a form; adding or removing one updates the form's strip.</summary>
    Public Class ButtonSpecCollection
        Inherits Collection(Of ButtonSpecAny)

        Friend Event ListChanged As EventHandler

        Private Sub CheckNew(ByVal item As ButtonSpecAny, ByVal replacedIndex As Integer)
            If item Is Nothing Then Throw New ArgumentNullException("item")
            For i As Integer = 0 To Count - 1
                If i <> replacedIndex AndAlso String.Equals(Me(i).UniqueName, item.UniqueName, StringComparison.Ordinal) Then
                    Throw New ArgumentException("A button spec named '" & item.UniqueName & "' is already in the collection.", "item")
                End If
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ButtonSpecAny)
            CheckNew(item, -1)
            MyBase.InsertItem(index, item)
            RaiseEvent ListChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As ButtonSpecAny)
            CheckNew(item, index)
            MyBase.SetItem(index, item)
            RaiseEvent ListChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent ListChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent ListChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Draws a form's button specs side by side, each in a square cell, and opens a spec's menu
    ''' when its cell is clicked. With AllowFormChrome the strip takes the palette's caption colours,
    ''' otherwise the system's.
    ''' </summary>
    Friend NotInheritable Class ButtonSpecStrip
        Inherits Control

        Friend Const CellSize As Integer = 20

        Private ReadOnly m_owner As KryptonForm
        Private m_hot As Integer = -1

        Public Sub New(ByVal owner As KryptonForm)
            m_owner = owner
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                     ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            Name = "ButtonSpecStrip"
        End Sub

        Private ReadOnly Property Specs() As ButtonSpecCollection
            Get
                Return m_owner.ButtonSpecs
            End Get
        End Property

        ''' <summary>Sizes the strip to its cells and hides it when there are none.</summary>
        Friend Sub UpdateLayout()
            Dim count As Integer = Specs.Count
            Size = New Size(Math.Max(1, count) * CellSize + 2, CellSize + 2)
            Visible = count > 0
            m_hot = -1
            Invalidate()
        End Sub

        Private Function CellBounds(ByVal index As Integer) As Rectangle
            Return New Rectangle(1 + index * CellSize, 1, CellSize, CellSize)
        End Function

        Private Function CellAt(ByVal pt As Point) As Integer
            For i As Integer = 0 To Specs.Count - 1
                If CellBounds(i).Contains(pt) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim palette As IPalette = m_owner.Palette
            Dim state As PaletteState = PaletteColors.StateOf(Me)
            Dim glyphColor As Color
            If KryptonManager.AllowFormChrome Then
                PaletteColors.FillGradient(g, ClientRectangle, _
                    palette.GetBackColor1(PaletteBackStyle.HeaderPrimary, state), _
                    palette.GetBackColor2(PaletteBackStyle.HeaderPrimary, state))
                glyphColor = palette.GetContentShortTextColor1(PaletteContentStyle.HeaderPrimary, state)
            Else
                g.Clear(SystemColors.Control)
                ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Etched)
                glyphColor = If(Enabled, SystemColors.ControlText, SystemColors.GrayText)
            End If

            For i As Integer = 0 To Specs.Count - 1
                Dim spec As ButtonSpec = Specs(i)
                Dim cell As Rectangle = CellBounds(i)
                If i = m_hot Then
                    Using b As New SolidBrush(Color.FromArgb(80, SystemColors.Highlight))
                        g.FillRectangle(b, cell)
                    End Using
                    ControlPaint.DrawBorder(g, cell, SystemColors.Highlight, ButtonBorderStyle.Solid)
                End If
                ' In this stub only a spec with an image or of the Context type gets a glyph, so
                ' any other Type without an image leaves its cell empty; Krypton instead draws a
                ' palette glyph for each button style, such as Close or Next.
                If spec.Image IsNot Nothing Then
                    Dim w As Integer = Math.Min(16, spec.Image.Width)
                    Dim h As Integer = Math.Min(16, spec.Image.Height)
                    Dim r As New Rectangle(cell.X + (cell.Width - w) \ 2, cell.Y + (cell.Height - h) \ 2, w, h)
                    If Enabled Then
                        g.DrawImage(spec.Image, r)
                    Else
                        ControlPaint.DrawImageDisabled(g, spec.Image, r.X, r.Y, Color.Transparent)
                    End If
                ElseIf spec.Type = PaletteButtonSpecStyle.Context Then
                    ' A drop-down arrow: a triangle 7 px wide, pointing down, in the middle of the cell.
                    Dim cx As Integer = cell.X + cell.Width \ 2
                    Dim cy As Integer = cell.Y + cell.Height \ 2
                    Dim arrow() As Point = {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 2)}
                    Using b As New SolidBrush(glyphColor)
                        g.FillPolygon(b, arrow)
                    End Using
                End If
            Next
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim hot As Integer = CellAt(e.Location)
            If hot <> m_hot Then
                m_hot = hot
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            If m_hot <> -1 Then
                m_hot = -1
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim index As Integer = CellAt(e.Location)
            If index < 0 Then Return
            Dim menu As ContextMenuStrip = Specs(index).ContextMenuStrip
            If menu Is Nothing Then Return
            Dim cell As Rectangle = CellBounds(index)
            menu.Show(Me, New Point(cell.Left, cell.Bottom))
        End Sub
    End Class

End Namespace
