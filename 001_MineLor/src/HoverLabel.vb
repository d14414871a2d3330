''' <summary>
''' Link label that changes its font and colour on hover and when selected
''' </summary>
Partial Public NotInheritable Class HoverLabel
	Inherits Control

#Region "Classes and structor"
	''' <summary>
	''' Link state
	''' </summary>
	Public Enum LinkState As Integer
		Normal = 0
		Hover = 1
		Selected = 2
	End Enum

	''' <summary>
	''' State change handler
	''' </summary>
	Public Delegate Sub StateChangedHandler(ByVal sender As Object, ByVal e As EventArgs)

	''' <summary>
	''' size defs for the label parts
	''' </summary>
	Private Structure LayoutMetrics
		Public ImageSize As Size
		Public NormalTextSize As Size
		Public HoverTextSize As Size
		Public SelectedTextSize As Size
		Public ArrowSize As Size
		Public NormalSize As Size
		Public HoverSize As Size
		Public SelectedSize As Size

		Public Sub ComputeSizes()
			' Parts sit side by side, so widths add while the height is the tallest part. For
			' example, image 16x16, text 60x13 and arrow 10x8 give 86x16.
			NormalSize.Width = ImageSize.Width + NormalTextSize.Width + ArrowSize.Width
			HoverSize.Width = ImageSize.Width + HoverTextSize.Width + ArrowSize.Width
			SelectedSize.Width = ImageSize.Width + SelectedTextSize.Width + ArrowSize.Width
			NormalSize.Height = MaxOf(ImageSize.Height, NormalTextSize.Height, ArrowSize.Height)
			HoverSize.Height = MaxOf(ImageSize.Height, HoverTextSize.Height, ArrowSize.Height)
			SelectedSize.Height = MaxOf(ImageSize.Height, SelectedTextSize.Height, ArrowSize.Height)
		End Sub
	End Structure

	''' <summary>
	''' The arrow's height and the gap before it; the arrow is twice as wide
	''' </summary>
	Private Const ArrowUnit As Integer = 5

	''' <summary>
	''' Raised when the label becomes selected
	''' </summary>
	Public Event StateChanged As StateChangedHandler

#End Region

#Region "Ctor"

	''' <summary>
	''' Creates label instance. Set up events and drawing options
	''' </summary>
	Public Sub New()
		' SupportsTransparentBackColor must be set before BackColor becomes Transparent on the
		' next line, because Windows Forms rejects a transparent BackColor otherwise.
		SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or ControlStyles.UserMouse Or ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.CacheText Or ControlStyles.OptimizedDoubleBuffer, True)

		BackColor = Color.Transparent

		_textFormat.LineAlignment = StringAlignment.Center
	End Sub

	''' <summary>
	''' Creates label instance. Specify text only
	''' </summary>
	''' <param name="labelText">target text</param>
	Public Sub New(ByVal labelText As String)
		' Styles, transparent back colour and text alignment are set up before Text is assigned,
		' since a text change can trigger size recalculation.
		Me.New()

		Text = labelText
	End Sub

	''' <summary>
	''' Creates label instance. Specify text and leading image
	''' </summary>
	''' <param name="labelText">target text</param>
	''' <param name="image">leading image</param>
	Public Sub New(ByVal labelText As String, ByVal image As Image)
		Me.New()

		LeadingImage = image
		Text = labelText
	End Sub
#End Region

#Region "Fields"
	''' <summary>
	''' The current state
	''' </summary>
	Private _state As LinkState

	''' <summary>
	''' The font in the hover state
	''' </summary>
	Private _hoverFont As New Font("Tahoma", 8.25F, FontStyle.Underline, GraphicsUnit.Point)

	''' <summary>
	''' The font in the selected state
	''' </summary>
	Private _selectedFont As New Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point)

	''' <summary>
	''' The text colour in the hover state
	''' </summary>
	Private _hoverColor As Color = Color.CornflowerBlue

	''' <summary>
	''' The text colour in the selected state
	''' </summary>
	Private _selectedColor As Color = Color.RoyalBlue

	''' <summary>
	''' The text brush in the normal state
	''' </summary>
	Private _normalBrush As Brush = New SolidBrush(ForeColor)

	''' <summary>
	''' The text brush in the hover state
	''' </summary>
	Private _hoverBrush As Brush = New SolidBrush(_hoverColor)

	''' <summary>
	''' The text brush in the selected state
	''' </summary>
	Private _selectedBrush As Brush = New SolidBrush(_selectedColor)

	''' <summary>
	''' The text format
	''' </summary>
	Private _textFormat As New StringFormat()

	''' <summary>
	''' The leading image and its disabled form
	''' </summary>
	Private _leadingImage, _disabledImage As Image

	''' <summary>
	''' The size of the arrow area
	''' </summary>
	Private Shared _arrowTriangleSize As Size

	''' <summary>
	''' Whether the size follows the content
	''' </summary>
	Private _autoSize As Boolean = True

	''' <summary>
	''' Whether a click selects the label
	''' </summary>
	Private _clickable As Boolean = True

	''' <summary>
	''' The sizes of the label parts
	''' </summary>
	Private _metrics As LayoutMetrics
#End Region

#Region "Properties"
	''' <summary>
	''' Gets or sets the state.
	''' </summary>
	''' <value>The state.</value>
	Public Property State() As LinkState
		Get
			Return _state
		End Get
		Set(ByVal v As LinkState)
			If _state = v Then
				Return
			End If
			_state = v
			' With AutoSize on, the size is switched before repainting, so the label width follows
			' the state, since the hover and selected fonts can measure wider than the normal one.
			If _autoSize Then
				ApplyStateSize()
			End If
			Invalidate()
			' StateChanged fires only on entering Selected. Moving to Hover or Normal raises
			' nothing, and the equality check above stops a repeat for a label that is already
			' selected.
			If v = LinkState.Selected Then
				RaiseEvent StateChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the font of the control when it is in the hover state.
	''' </summary>
	''' <value>The underline font.</value>
	Public Property UnderlineFont() As Font
		Get
			Return _hoverFont
		End Get
		Set(ByVal value As Font)
			_hoverFont = value
			If _autoSize Then
				RecalculateSize()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the font of the control when it is in the selected state.
	''' </summary>
	''' <value>The bold font.</value>
	Public Property BoldFont() As Font
		Get
			Return _selectedFont
		End Get
		Set(ByVal value As Font)
			_selectedFont = value
			If _autoSize Then
				RecalculateSize()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the text colour in the hover state.
	''' </summary>
	''' <value>The hover colour.</value>
	Public Property HoverColor() As Color
		Get
			Return _hoverColor
		End Get
		Set(ByVal value As Color)
			_hoverBrush = New SolidBrush(value)
			_hoverColor = value
			If _autoSize Then
				RecalculateSize()
			End If
			Invalidate()
		End Set
	End Property

	''' <summary>
	''' Gets or sets the text colour in the selected state.
	''' </summary>
	''' <value>The selected colour.</value>
	Public Property SelectedColor() As Color
		Get
			Return _selectedColor
		End Get
		Set(ByVal value As Color)
			_selectedBrush = New SolidBrush(value)
			_selectedColor = value
			If _autoSize Then
				RecalculateSize()
			End If
			Invalidate()
		End Set
	End Property

	''' <summary>
	''' Gets or sets the leading image.
	''' </summary>
	''' <value>The leading image.</value>
	Public Property LeadingImage() As Image
		Get
			Return _leadingImage
		End Get
		Set(ByVal value As Image)
			_leadingImage = value

			If _leadingImage Is Nothing Then
				_disabledImage = Nothing
			Else
				' The greyed copy is built once here and used by OnPaint while the control is
				' disabled. Clearing the image clears the copy too.
				_disabledImage = ToolStripRenderer.CreateDisabledImage(_leadingImage)
			End If

			If _autoSize Then
				RecalculateSize()
			End If

			Invalidate()
		End Set
	End Property

	''' <summary>
	''' Gets or sets a value indicating whether [automatic size].
	''' </summary>
	''' <value>
	'''   <c>true</c> if [automatic size]; otherwise, <c>false</c>.
	''' </value>
	Public Overrides Property AutoSize() As Boolean
		Get
			Return _autoSize
		End Get
		Set(ByVal v As Boolean)
			_autoSize = v
			If _autoSize Then
				RecalculateSize()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets whether a click selects the label
	''' </summary>
	Public Property Clickable() As Boolean
		Get
			Return _clickable
		End Get
		Set(ByVal value As Boolean)
			_clickable = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the text.
	''' </summary>
	''' <value>The text.</value>
	Public Overrides Property Text() As String
		Get
			Return MyBase.Text
		End Get
		Set(ByVal value As String)
			MyBase.Text = value
		End Set
	End Property

#End Region

#Region "Methods"
	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.FontChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
		If _autoSize Then
			RecalculateSize()
		End If

		MyBase.OnFontChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.ForeColorChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
		' The normal-state brush follows ForeColor. The hover and selected brushes change only
		' through their own colour properties.
		_normalBrush = New SolidBrush(ForeColor)

		MyBase.OnForeColorChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.TextChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
		If _autoSize Then
			RecalculateSize()
		End If

		MyBase.OnTextChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.Click" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnClick(ByVal e As EventArgs)
		' Selecting comes before the menu check, so a click in the arrow strip still selects the
		' label when Clickable is on.
		If _clickable Then
			State = LinkState.Selected
		End If

		' The hand cursor set on hover is cleared here, because a selected label no longer reacts
		' to mouse enter or leave.
		Cursor = Cursors.[Default]

		If HasContextMenuStrip Then
			Dim clickPoint As Point = Control.MousePosition
			clickPoint = PointToClient(clickPoint)

			' The menu opens only for clicks in the arrow strip at the right edge. With
			' HoverSize.Width 90 and an arrow width of 10, clicks at X 78 or more show it. Such a
			' click returns before MyBase.OnClick, so no Click event is raised. The hover width is
			' used whatever the current state, and _arrowTriangleSize is shared by all labels.
			If clickPoint.X >= _metrics.HoverSize.Width - _arrowTriangleSize.Width - 2 Then
				ContextMenuStrip.Show(Me, clickPoint)
				Return
			End If
		End If

		MyBase.OnClick(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.MouseEnter" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
		' A selected label ignores hover and keeps its state and cursor. It returns before the
		' base handler, so MouseEnter is not raised for it. Within this class, only a State
		' assignment takes a label out of Selected.
		If _state = LinkState.Selected Then
			Return
		End If

		Cursor = Cursors.Hand

		State = LinkState.Hover

		MyBase.OnMouseEnter(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.MouseLeave" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
		' This mirrors OnMouseEnter: a selected label stays selected and MouseLeave is not raised.
		If _state = LinkState.Selected Then
			Return
		End If

		Cursor = Cursors.[Default]

		State = LinkState.Normal

		MyBase.OnMouseLeave(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.ParentChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
		If _autoSize Then
			RecalculateSize()
		End If

		MyBase.OnParentChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.LocationChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
		If _autoSize Then
			RecalculateSize()
		End If

		MyBase.OnLocationChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.SizeChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
		MyBase.OnSizeChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.ContextMenuStripChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnContextMenuStripChanged(ByVal e As EventArgs)
		If _autoSize Then
			RecalculateSize()
		End If

		MyBase.OnContextMenuStripChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.Paint" /> event.
	''' </summary>
	''' <param name="e">A <see cref="T:System.Windows.Forms.PaintEventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		Dim hasImage As Boolean = Me._leadingImage IsNot Nothing
		Dim g As Graphics = e.Graphics
		Dim rect As New Rectangle()

		If hasImage Then
			Dim bimage As Image = If(Enabled, _leadingImage, _disabledImage)
			' The enabled state picks the original image and the disabled state the greyed copy.
			' The image is centred with integer division, so a Height of 20 and a 16-pixel image
			' give y = 2.
			g.DrawImage(bimage, _
			  0, (Height - _leadingImage.Height) \ 2, _
			  bimage.Width, bimage.Height)
		End If

		Dim drawFont As Font = Nothing
		Select Case _state

			Case LinkState.Normal
				drawFont = Font
				Exit Select
			Case LinkState.Hover
				drawFont = _hoverFont
				Exit Select
			Case LinkState.Selected
				drawFont = _selectedFont
				Exit Select
		End Select

		Dim brush As SolidBrush = Nothing
		Select Case _state
			Case LinkState.Normal
				' The brush fields are typed Brush, but every assignment in this class stores a
				' SolidBrush, which this cast depends on.
				brush = CType(_normalBrush, SolidBrush)
				' Text starts right after the image in a rectangle of the measured text size, and
				' the centred LineAlignment places it vertically inside that rectangle.
				rect = New Rectangle(_metrics.ImageSize.Width, 0, _metrics.NormalTextSize.Width, _metrics.NormalTextSize.Height)
				Exit Select
			Case LinkState.Hover
				brush = CType(_hoverBrush, SolidBrush)
				rect = New Rectangle(_metrics.ImageSize.Width, 0, _metrics.HoverTextSize.Width, _metrics.HoverTextSize.Height)
				Exit Select
			Case LinkState.Selected
				brush = CType(_selectedBrush, SolidBrush)
				rect = New Rectangle(_metrics.ImageSize.Width, 0, _metrics.SelectedTextSize.Width, _metrics.SelectedTextSize.Height)
				Exit Select
		End Select

		g.DrawString(Text, drawFont, brush, rect, _textFormat)

		If HasContextMenuStrip Then
			' right side
			g.DrawLine(New Pen(ForeColor), rect.Right + 2, 0, rect.Right + 2, rect.Height)

			drawUpDownArrow(g, New Rectangle(rect.Right + 5, (Height - _metrics.ArrowSize.Height) \ 2, _arrowTriangleSize.Width, _arrowTriangleSize.Height), brush, ArrowStyle.Down)
		End If
	End Sub

	''' <summary>
	''' Draws the arrow.
	''' </summary>
	''' <param name="graphics">The graphics.</param>
	''' <param name="drawingRectangle">The drawing rectangle.</param>
	''' <param name="backColor">Color of the back.</param>
	''' <param name="direction">The arrow style.</param>
	Private Shared Sub drawUpDownArrow(ByVal graphics As Graphics, ByVal drawingRectangle As Rectangle, ByVal backColor As Color, ByVal direction As ArrowStyle)
		drawUpDownArrow(graphics, drawingRectangle, New SolidBrush(Color.CadetBlue), direction)
	End Sub

	''' <summary>
	''' Fills a triangle as wide as the rectangle, pointing down or up, centred vertically in it.
	''' </summary>
	Private Shared Sub drawUpDownArrow(ByVal graphics As Graphics, ByVal drawingRectangle As Rectangle, ByVal brush As Brush, ByVal direction As ArrowStyle)
		Dim half As Integer = drawingRectangle.Width \ 2
		Dim top As Integer = drawingRectangle.Y + (drawingRectangle.Height - half) \ 2
		Dim points As Point()
		If direction = ArrowStyle.Down Then
			points = New Point() {New Point(drawingRectangle.Left, top), New Point(drawingRectangle.Left + 2 * half, top), New Point(drawingRectangle.Left + half, top + half)}
		Else
			points = New Point() {New Point(drawingRectangle.Left, top + half), New Point(drawingRectangle.Left + 2 * half, top + half), New Point(drawingRectangle.Left + half, top)}
		End If
		graphics.FillPolygon(brush, points)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.AutoSizeChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnAutoSizeChanged(ByVal e As EventArgs)
		If _autoSize Then
			ApplyStateSize()
		End If

		MyBase.OnAutoSizeChanged(e)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.VisibleChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
		If _autoSize Then
			RecalculateSize()
		End If

		MyBase.OnVisibleChanged(e)
	End Sub

	''' <summary>
	''' Measures the image, the text in each state's font and the arrow strip, then sets the size
	''' that fits the current state.
	''' </summary>
	Private Sub RecalculateSize()
		' The arrow is a triangle twice ArrowUnit wide; the strip adds the ArrowUnit gap before it.
		_arrowTriangleSize = New Size(2 * ArrowUnit, ArrowUnit)
		If _leadingImage Is Nothing Then
			_metrics.ImageSize = Size.Empty
		Else
			_metrics.ImageSize = _leadingImage.Size
		End If
		Using measureImage As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(measureImage)
			_metrics.NormalTextSize = Size.Ceiling(g.MeasureString(Text, Font, PointF.Empty, _textFormat))
			_metrics.HoverTextSize = Size.Ceiling(g.MeasureString(Text, _hoverFont, PointF.Empty, _textFormat))
			_metrics.SelectedTextSize = Size.Ceiling(g.MeasureString(Text, _selectedFont, PointF.Empty, _textFormat))
		End Using
		If HasContextMenuStrip Then
			_metrics.ArrowSize = New Size(ArrowUnit + _arrowTriangleSize.Width, _arrowTriangleSize.Height)
		Else
			_metrics.ArrowSize = Size.Empty
		End If
		_metrics.ComputeSizes()
		ApplyStateSize()
	End Sub

	''' <summary>
	''' Sets the size that fits the current state.
	''' </summary>
	Private Sub ApplyStateSize()
		' This applies the precomputed size for the current state without measuring anything, so
		' the metrics in _metrics must already be current.
		Select Case _state

			Case LinkState.Normal
				Size = _metrics.NormalSize
				Exit Select
			Case LinkState.Hover
				Size = _metrics.HoverSize
				Exit Select
			Case LinkState.Selected
				Size = _metrics.SelectedSize
				Exit Select
		End Select
	End Sub

	''' <summary>
	''' Gets a value indicating whether context menu
	''' </summary>
	''' <value>
	'''   <c>true</c> if [has context menu]; otherwise, <c>false</c>.
	''' </value>
	Public ReadOnly Property HasContextMenuStrip() As Boolean
		Get
			' Any assigned ContextMenuStrip adds the separator and arrow in OnPaint and the arrow
			' hit area in OnClick.
			Return ContextMenuStrip IsNot Nothing
		End Get
	End Property

	''' <summary>
	''' Loops the values, and returns the max value
	''' </summary>
	''' <param name="values">The values.</param>
	''' <returns></returns>
	Private Shared Function MaxOf(ByVal ParamArray values As Integer()) As Integer
		' The first element seeds the maximum, so at least one value is required and an empty
		' array throws here. Every caller passes three.
		Dim max As Integer = values(0)

		For Each value As Integer In values
			If max < value Then
				max = value
			End If
		Next

		Return max
	End Function
#End Region

End Class
