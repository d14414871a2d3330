Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports MineLor.SimpleCollection

''' <summary>
''' Bar that stacks navigation groups and paints a gradient background
''' </summary>
<Designer(GetType(NavBarGroupDesigner))> _
Public NotInheritable Class SectionBar
	Inherits ScrollableControl

#Region "EnumeCollections"
	''' <summary>
	''' Pre-build styles
	''' </summary>
	Public Enum BarTheme As Integer
		Strong = 0
		Medium = 1
		Pale = 2
		None = 3
	End Enum

#End Region

#Region "Fields"
	''' <summary>
	''' The theme
	''' </summary>
	Private _theme As BarTheme = BarTheme.None

	''' <summary>
	''' The indent of the groups
	''' </summary>
	Private _itemIndent As Integer = 10

	''' <summary>
	''' The spacing between the groups
	''' </summary>
	Private _itemSpacing As Integer = 5

	''' <summary>
	''' Whether the groups are laid out automatically
	''' </summary>
	Private _autoLayout As Boolean = True

	''' <summary>
	''' Whether opening a group collapses the others
	''' </summary>
	Private _exclusiveExpand As Boolean = True

	Private _imageList As ImageList

	''' <summary>
	''' The gradient colours
	''' </summary>
	Private _gradientStart, _gradientEnd As Color

	Private WithEvents _items As CollectionWithEvents(Of NavBarGroup)

#End Region

#Region "Properties"
	''' <summary>
	''' Gets or sets the theme.
	''' </summary>
	''' <value>
	''' The theme.
	''' </value>
	Public Property Theme() As BarTheme
		Get
			Return _theme
		End Get
		Set(ByVal value As BarTheme)
			' Returning on an unchanged value skips rebuilding the background bitmap.
			If _theme = value Then
				Return
			End If

			_theme = value

			Select Case _theme
				' None leaves the current gradient colours and background as they are.
				Case BarTheme.None
					Return
				Case BarTheme.Strong
					_gradientStart = Color.FromArgb(125, 168, 255)
					_gradientEnd = Color.FromArgb(84, 134, 222)
				Case BarTheme.Medium
					_gradientStart = Color.FromArgb(221, 236, 254)
					_gradientEnd = Color.FromArgb(157, 190, 235)
				Case BarTheme.Pale
					_gradientStart = Color.FromArgb(238, 243, 253)
					_gradientEnd = Color.FromArgb(203, 220, 245)
			End Select
			bg_setup()
		End Set
	End Property

	Public Overrides Property BackgroundImage() As Image
		Get
			Return MyBase.BackgroundImage
		End Get
		Set(ByVal value As Image)
			MyBase.BackgroundImage = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the start colour of the gradient.
	''' </summary>
	Public Property GradientStart() As Color
		Get
			Return _gradientStart
		End Get
		Set(ByVal value As Color)
			If _gradientStart = value Then
				Return
			End If

			_gradientStart = value
			bg_setup()
		End Set
	End Property

	''' <summary>
	''' Gets or sets the end colour of the gradient.
	''' </summary>
	Public Property GradientEnd() As Color
		Get
			Return _gradientEnd
		End Get
		Set(ByVal value As Color)
			If _gradientEnd = value Then
				Return
			End If

			_gradientEnd = value
			bg_setup()
		End Set
	End Property

	''' <summary>
	''' Gets or sets the spacing between the groups.
	''' </summary>
	Public Property ItemSpacing() As Integer
		Get
			Return _itemSpacing
		End Get
		Set(ByVal v As Integer)
			_itemSpacing = v
			If Me._autoLayout Then
				ArrangeSections()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the indent of the groups.
	''' </summary>
	Public Property ItemIndent() As Integer
		Get
			Return _itemIndent
		End Get
		Set(ByVal v As Integer)
			_itemIndent = v
			If Me._autoLayout Then
				ArrangeSections()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets a value indicating whether the groups are laid out automatically.
	''' </summary>
	Public Property AutoLayout() As Boolean
		Get
			Return _autoLayout
		End Get
		Set(ByVal v As Boolean)
			_autoLayout = v
			If _autoLayout Then
				ArrangeSections()
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets a value indicating whether opening a group collapses the others.
	''' </summary>
	Public Property ExclusiveExpand() As Boolean
		Get
			Return _exclusiveExpand
		End Get
		Set(ByVal v As Boolean)
			' This is read only in OnControlAdded, so it governs only groups added after it is
			' set.
			_exclusiveExpand = v
		End Set
	End Property

	''' <summary>
	''' Gets the items.NOTE: Only add (And Manipulate controls) in this collection
	''' </summary>
	''' <value>
	''' The items.
	''' </value>
	Public ReadOnly Property Items() As CollectionWithEvents(Of NavBarGroup)
		Get
			Return _items
		End Get
	End Property

#End Region

#Region "Code"
	''' <summary>
	''' Creates a new bar. Initialises all vars.
	''' </summary>
	Public Sub New()
		'fill collection
		_items = New CollectionWithEvents(Of NavBarGroup)()

		SetStyle(ControlStyles.UserPaint Or ControlStyles.UserMouse Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
		' With layout None the bitmap is drawn at the top left at its own size, which bg_setup
		' keeps equal to the control size.
		MyBase.BackgroundImageLayout = ImageLayout.None
		MyBase.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point)
		MyBase.ForeColor = Color.RoyalBlue
	End Sub

	''' <summary>
	''' Inserts a given group into the bar
	''' </summary>
	''' <param name="section"></param>
	Public Sub AddSection(ByVal section As NavBarGroup)
		Controls.Add(section)
	End Sub

	''' <summary>
	''' Adds a new group with the given text.
	''' </summary>
	''' <param name="text">The text.</param>
	Public Sub AddNewSection(ByVal text As String)
		Controls.Add(New NavBarGroup(text))
	End Sub

	''' <summary>
	''' Removes the group.
	''' </summary>
	''' <param name="section">The group.</param>
	Public Sub RemoveSection(ByVal section As NavBarGroup)
		Controls.Remove(section)
	End Sub

	''' <summary>
	''' Inserts a group at the given index.
	''' </summary>
	''' <param name="index">The index.</param>
	''' <param name="section">The group.</param>
	Public Sub InsertSection(ByVal index As Integer, ByVal section As NavBarGroup)
		' The group enters _items first so it keeps this index, and OnControlAdded then finds it
		' already present. With the two lines swapped, OnControlAdded would append it at the end
		' and Insert would then add it a second time.
		_items.Insert(index, section)
		Controls.Add(section)
	End Sub

	''' <summary>
	''' Inserts a new group with the given text at the given index.
	''' </summary>
	''' <param name="index">The index.</param>
	''' <param name="text">The text.</param>
	Public Sub InsertNewSection(ByVal index As Integer, ByVal text As String)
		Dim section As New NavBarGroup(text)
		_items.Insert(index, section)
		Controls.Add(section)
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.ControlAdded" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.Windows.Forms.ControlEventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
		' Only controls whose exact type is NavBarGroup are accepted; subclasses are rejected too,
		' because this compares types rather than using TypeOf. The throw comes before the base
		' handler, so no ControlAdded event is raised for a rejected control.
		If Not e.Control.[GetType]() Is GetType(NavBarGroup) Then
			Throw New InvalidCastException()
		End If

		MyBase.OnControlAdded(e)

		Dim section As NavBarGroup = DirectCast(e.Control, NavBarGroup)
		' Groups that come from _items.Insert are already in the collection, so this check keeps
		' each group in _items once. A plain Controls.Add appends the group at the end.
		If Not _items.Contains(section) Then
			_items.Add(section)
		End If

		AddHandler section.SizeChanged, AddressOf OnGroupSizeChanged

		' The handler is attached only if ExclusiveExpand is on when the group is added. Later
		' changes to that property do not touch groups already in the bar.
		If _exclusiveExpand Then
			section.AddStateChanged(AddressOf OnGroupStateChanged)
		End If

		If _autoLayout Then
			ArrangeSections()
		End If
	End Sub

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.ControlRemoved" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.Windows.Forms.ControlEventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
		MyBase.OnControlRemoved(e)
		' Every child passed the type check in OnControlAdded, so the cast holds. Removing from
		' _items raises Removed, and OnItemRemoved then finds the control already gone.
		If _items.Contains(DirectCast(e.Control, NavBarGroup)) Then
			_items.Remove(DirectCast(e.Control, NavBarGroup))
		End If
		If _autoLayout Then
			ArrangeSections()
		End If
	End Sub

	''' <summary>
	''' Lays out all groups.
	''' </summary>
	Private Sub ArrangeSections()
		SuspendLayout()

		' Each group sits ItemIndent from the left and ItemSpacing below the previous one. With
		' spacing 5, indent 10 and heights 40 and 60, groups land at (10, 5) and (10, 50), and a
		' next group would start at 115.
		Dim yloc As Integer = _itemSpacing
		For i As Integer = 0 To _items.Count - 1
			Dim section As Control = _items(i)
			section.Location = New Point(_itemIndent, yloc)
			yloc += section.Height + _itemSpacing
		Next
		ResumeLayout()
	End Sub

	''' <summary>
	''' Lays out the groups below the one whose size changed.
	''' </summary>
	''' <param name="sender">The source of the event.</param>
	''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
	Private Sub OnGroupSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
		If Not _autoLayout Then
			Return
		End If

		SuspendLayout()

		Dim changedSection As NavBarGroup = DirectCast(sender, NavBarGroup)
		' Only groups after the resized one move, and groups above it keep their places. The walk
		' starts from the resized group's current bottom, not from the top of the bar.
		Dim y As Integer = changedSection.Bottom + _itemSpacing
		For i As Integer = _items.IndexOf(changedSection) + 1 To _items.Count - 1
			Dim section As Control = _items(i)
			section.Location = New Point(_itemIndent, y)
			y += section.Height + _itemSpacing
		Next

		ResumeLayout()
	End Sub

	''' <summary>
	''' Resets the item states of all other groups.
	''' </summary>
	''' <param name="sender">The source of the event.</param>
	''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
	Private Sub OnGroupStateChanged(ByVal sender As Object, ByVal e As EventArgs)
		For Each section As NavBarGroup In Items
			If section IsNot sender Then
				section.ResetItemStates()
			End If
		Next
	End Sub

	''' <summary>
	''' Clears the items.
	''' </summary>
	Private Sub OnItemsCleared() Handles _items.Cleared
		' Each removed control goes through OnControlRemoved, which finds nothing left in _items
		' to remove.
		Controls.Clear()
	End Sub

	''' <summary>
	''' Inserts the item.
	''' </summary>
	''' <param name="index">The index.</param>
	''' <param name="item">The item.</param>
	Private Sub OnItemInserted(ByVal index As Integer, ByVal item As NavBarGroup) Handles _items.Inserted
		Controls.Add(item)
	End Sub

	''' <summary>
	''' Removes the specified group.
	''' </summary>
	''' <param name="section">The group.</param>
	Private Sub OnItemRemoved(ByVal section As NavBarGroup) Handles _items.Removed
		' When removal starts from Controls.Remove, the group has already left Controls before it
		' leaves _items, so this check stops a second removal.
		If Controls.Contains(section) Then
			Controls.Remove(section)
		End If
	End Sub

	''' <summary>
	''' Gets the link labels of all groups.
	''' </summary>
	''' <returns></returns>
	Public Function GetLinkLabels() As List(Of HoverLabel)
		Dim labels As New List(Of HoverLabel)()

		For Each section As NavBarGroup In Items
			For Each control As Control In section.Items
				' This is an exact type match, so controls derived from HoverLabel are not
				' returned.
				If control.[GetType]() Is GetType(HoverLabel) Then
					labels.Add(DirectCast(control, HoverLabel))
				End If
			Next
		Next

		Return labels
	End Function

	''' <summary>
	''' Raises the <see cref="E:System.Windows.Forms.Control.SizeChanged" /> event.
	''' </summary>
	''' <param name="e">An <see cref="T:System.EventArgs" /> that contains the event data.</param>
	Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
		' The background is rebuilt before the base handler raises SizeChanged, so handlers
		' already see the new image.
		bg_setup()
		MyBase.OnSizeChanged(e)
	End Sub

	''' <summary>
	''' Paints the gradient background.
	''' </summary>
	Private Sub bg_setup()
		' A zero width or height would make the Bitmap constructor throw, so no image is built
		' until the bar has area.
		If Me.Width <> 0 Then
			If Me.Height = 0 Then
				Return
			End If
			Dim bmp As New Bitmap(Me.Width, Me.Height, PixelFormat.Format24bppRgb)
			Dim g As Graphics = Graphics.FromImage(bmp)
			g.PixelOffsetMode = PixelOffsetMode.HighQuality
			Dim gradient As LinearGradientBrush
			' The gradient runs vertically, with GradientStart at the top and GradientEnd at the
			' bottom. The 24bpp bitmap has no alpha channel.
			gradient = New LinearGradientBrush(New Point(0, 0), New Point(0, Me.Height), _gradientStart, _gradientEnd)
			gradient.GammaCorrection = True
			g.FillRectangle(gradient, 0, 0, Me.Width, Me.Height)
			gradient.Dispose()
			g.Dispose()
			If BackgroundImage IsNot Nothing Then BackgroundImage.Dispose()
			BackgroundImage = bmp
		End If
	End Sub

#End Region

End Class
