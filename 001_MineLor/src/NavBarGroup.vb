#Region "NavBar Controls"

#Region "NavBarGroupDesigner Class"
Friend NotInheritable Class NavBarGroupDesigner
    Inherits System.Windows.Forms.Design.ParentControlDesigner

    Dim _sectionBar As SectionBar

    ''' <summary>
    ''' Component must be a SectionBar. CType throws for any other component.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal Component As System.ComponentModel.IComponent)
        MyBase.Initialize(Component)
        _sectionBar = CType(Component, SectionBar)
        Verbs.Add(New System.ComponentModel.Design.DesignerVerb("Add Group", AddressOf Me.AddGroupClicked))
    End Sub

    Protected Sub AddGroupClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim designerHost As System.ComponentModel.Design.IDesignerHost = GetService(GetType(System.ComponentModel.Design.IDesignerHost))
        Dim group As NavBarGroup
        Dim changeService As System.ComponentModel.Design.IComponentChangeService = GetService(GetType(System.ComponentModel.Design.IComponentChangeService))
        ' The transaction groups the whole addition into one undoable unit in the designer.
        Dim transaction As System.ComponentModel.Design.DesignerTransaction = designerHost.CreateTransaction("Add NavBarGroup")

        ' The bar is reported as changing before Sections is touched, so the designer can record
        ' its prior state.
        changeService.OnComponentChanging(_sectionBar, Nothing)

        ' CreateComponent lets the host site and name the new group so it is serialized with the
        ' form.
        group = designerHost.CreateComponent(GetType(NavBarGroup))
        group.Text = "NavBarGroup"
        _sectionBar.Sections.Add(group)

        ' The change is reported only after the group is in Sections and before the transaction
        ' commits.
        changeService.OnComponentChanged(_sectionBar, Nothing, Nothing, Nothing)
        transaction.Commit()
    End Sub
End Class
#End Region

#Region "NavBarGroup Class - Undocumented"
<ComponentModel.Designer(GetType(NavBarDesignerBase))> Partial Public NotInheritable Class NavBarGroup
    Inherits Windows.Forms.Control

#Region "Declarations"
    Private _closedTopLeft As Drawing.Bitmap
    Private _closedTopMiddle As Drawing.Bitmap
    Private _closedTopRight As Drawing.Bitmap
    Private _closedBottomLeft As Drawing.Bitmap
    Private _closedBottomMiddle As Drawing.Bitmap
    Private _closedBottomRight As Drawing.Bitmap
    Private _openTopLeft As Drawing.Bitmap
    Private _openTopMiddle As Drawing.Bitmap
    Private _openTopRight As Drawing.Bitmap
    Private _openBodyLeft As Drawing.Bitmap
    Private _openBodyMiddle As Drawing.Bitmap
    Private _openBodyRight As Drawing.Bitmap
    Private _openBottomLeft As Drawing.Bitmap
    Private _openBottomMiddle As Drawing.Bitmap
    Private _openBottomRight As Drawing.Bitmap
    Private _headerHeight As Integer
    Private _bodyHeight As Integer
    Private _headerRect As Drawing.Rectangle
    Private _bodyRect As Drawing.Rectangle
    Private _bottomRect As Drawing.Rectangle
    Private _itemSpacing As Integer
    Private _itemMargin As Integer
    Private _fontFormat As Drawing.StringFormat
    Private _colorScheme As ColorScheme
    Private _groupState As GroupExpansionState
    Private _mouseState As HoverState
    Private _textFont As Drawing.Font
    Private _normalTextColor, _highlightTextColor As Drawing.Color
    Private _normalTextBrush, _highlightTextBrush As Drawing.Brush
    Private _collapsedBackGroundImage As Drawing.Bitmap
    Private _expandedBackGroundImage As Drawing.Bitmap
    Private _autoSize As Boolean
    Private _layoutVertically As Boolean
    Private _removeOtherItemsOnExpand As Boolean

    ' Collection of the group's item controls
    Private WithEvents _controlCollection As MineLor.SimpleCollection.CollectionWithEvents(Of Windows.Forms.Control)

    ''' <summary>
    ''' This is raised only from ItemStateChanged, never when the group itself expands or collapses.
    ''' </summary>
    Public Event StateChanged As StateChangedEventHandler

    Public Enum ColorScheme
        Light = 0
        Blue = 1
    End Enum

    Public Delegate Sub StateChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    Public Enum HoverState
        Normal = 0
        Hovered = 1
    End Enum

    Public Enum GroupExpansionState
        Collapsed = 0
        Expanded = 1
    End Enum

#End Region

#Region "Constructors"
    '''<summary>
    ''' Initializes a new instance of the <see cref="NavBarGroup"></see> class.
    ''' </summary>
    ''' <param name="headerText">The text shown in the header of the <see cref="NavBarGroup"></see>.</param>
    Public Sub New(ByVal headerText As String)
        ' Text is set after the parameterless constructor, so the header invalidation in
        ' OnTextChanged runs on a set-up control.
        Me.New()
        Me.Text = headerText
    End Sub

#End Region

#Region "Custom Properties"

    ''' <summary>
    ''' Whether the group is collapsed or expanded.
    ''' </summary>
    Public Function GetExpansionState() As GroupExpansionState
        Return _groupState
    End Function

    ''' <summary>
    ''' Setting the current value returns at once, without resizing or repainting.
    ''' </summary>
    Public Sub SetExpansionState(ByVal Value As GroupExpansionState)
        If _groupState = Value Then Exit Sub
        _groupState = Value

        If _groupState = GroupExpansionState.Collapsed Then
            ' The collapsed height is the two rows that SetupCollapsedBitmap draws, at 0 and at
            ' _headerHeight.
            Height = _closedTopLeft.Height + _closedBottomLeft.Height
        ElseIf _autoSize Then
            Height = _openTopLeft.Height + _openBottomLeft.Height + GetContentHeight()
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' Color scheme of the group (light or blue).
    ''' </summary>
    Public Function GetColorScheme() As ColorScheme
        Return _colorScheme
    End Function

    ''' <summary>
    ''' Setting the current scheme returns at once, without reloading images or brushes.
    ''' </summary>
    Public Sub SetColorScheme(ByVal Value As ColorScheme)
        If _colorScheme = Value Then Exit Sub
        _colorScheme = Value

        Select Case _colorScheme
            Case ColorScheme.Light
                _closedTopLeft = Resources2.NavBarCloseTopLeftImage
                _closedTopMiddle = Resources2.NavBarCloseTopMiddleImage
                _closedTopRight = Resources2.NavBarCloseTopRightImage

                _openTopLeft = Resources2.NavBarOpenTopLeftImage
                _openTopMiddle = Resources2.NavBarOpenTopMiddleImage
                _openTopRight = Resources2.NavBarOpenTopRightImage

                _normalTextColor = Drawing.Color.White
                _highlightTextColor = Drawing.Color.FromArgb(160, 210, 255)

                _normalTextBrush = New SolidBrush(_normalTextColor)
                _highlightTextBrush = New SolidBrush(_highlightTextColor)
            Case ColorScheme.Blue
                _closedTopLeft = Resources2.NavBarCloseTopLeft2Image
                _closedTopMiddle = Resources2.NavBarCloseTopMiddle2Image
                _closedTopRight = Resources2.NavBarCloseTopRight2Image

                _openTopLeft = Resources2.NavBarOpenTopLeft2Image
                _openTopMiddle = Resources2.NavBarOpenTopMiddle2Image
                _openTopRight = Resources2.NavBarOpenTopRight2Image

                _normalTextColor = Drawing.Color.RoyalBlue
                _highlightTextColor = Drawing.Color.CornflowerBlue

                _normalTextBrush = New SolidBrush(_normalTextColor)
                _highlightTextBrush = New SolidBrush(_highlightTextColor)
        End Select
        SetupCollapsedBitmap()

        ' The collapsed image is always rebuilt. The expanded image is rebuilt only while
        ' expanded, because it depends on the current content height.
        If _groupState = GroupExpansionState.Collapsed Then
            MyBase.BackgroundImage = _collapsedBackGroundImage
        Else
            SetupExpandedBitmap()
            MyBase.BackgroundImage = _expandedBackGroundImage
        End If
    End Sub

    ''' <summary>
    ''' Font used for drawing the group's text.
    ''' </summary>
    Public Function GetHeaderFont() As System.Drawing.Font
        Return _textFont
    End Function

    Public Sub SetHeaderFont(ByVal Value As System.Drawing.Font)
        _textFont = Value
        InvalidateHeader()
    End Sub

    ''' <summary>
    ''' Color used in rendering the text when the mouse is away from the header.
    ''' </summary>
    Public Function GetNormalTextColor() As System.Drawing.Color
        Return _normalTextColor
    End Function

    ''' <summary>
    ''' The header is repainted only when the normal color is the one on screen, that is, when the
    ''' mouse is away.
    ''' </summary>
    Public Sub SetNormalTextColor(ByVal Value As System.Drawing.Color)
        _normalTextBrush = New SolidBrush(Value)
        _normalTextColor = Value

        If (_mouseState = HoverState.Normal) Then InvalidateHeader()
    End Sub

    ''' <summary>
    ''' Color used in rendering the text when the mouse hovers over the header.
    ''' </summary>
    Public Function GetHoverTextColor() As System.Drawing.Color
        Return _highlightTextColor
    End Function

    ''' <summary>
    ''' The header is repainted only while the mouse is over it, when the hover color is the one on
    ''' screen.
    ''' </summary>
    Public Sub SetHoverTextColor(ByVal Value As System.Drawing.Color)
        _highlightTextBrush = New SolidBrush(Value)
        _highlightTextColor = Value

        If (_mouseState = HoverState.Hovered) Then InvalidateHeader()
    End Sub

    ''' <summary>
    ''' Pixels between two items.
    ''' </summary>
    Public Function GetItemSpacing() As Integer
        Return _itemSpacing
    End Function

    ''' <summary>
    ''' The new spacing takes effect on the items only when vertical arrangement is on.
    ''' </summary>
    Public Sub SetItemSpacing(ByVal Value As Integer)
        _itemSpacing = Value
        If _layoutVertically Then LayoutItems()
    End Sub

    ''' <summary>
    ''' Pixels between the left edge of the group and the items.
    ''' </summary>
    Public Function GetItemIndent() As Integer
        Return _itemMargin
    End Function

    ''' <summary>
    ''' While expanded, the whole control repaints, not just the items.
    ''' </summary>
    Public Sub SetItemIndent(ByVal Value As Integer)
        _itemMargin = Value
        If _layoutVertically Then LayoutItems()
        If _groupState = GroupExpansionState.Expanded Then Invalidate()
    End Sub

    ''' <summary>
    ''' Automatically resize according to the content.
    ''' </summary>
    Public Overrides Property AutoSize() As Boolean
        Get
            Return _autoSize
        End Get
        Set(ByVal Value As Boolean)
            ' Turning AutoSize on resizes immediately using the expanded height formula, whatever
            ' the expansion state.
            _autoSize = Value
            If _autoSize = True Then
                Height = _openTopLeft.Height + _openBottomLeft.Height + GetContentHeight()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Arrange the items inside the group one below the other.
    ''' </summary>
    Public Function GetArrangeItems() As Boolean
        Return _layoutVertically
    End Function

    Public Sub SetArrangeItems(ByVal Value As Boolean)
        _layoutVertically = Value
        If _layoutVertically Then LayoutItems()
    End Sub

    ''' <summary>
    ''' Return the other items to their normal state when an item changes state.
    ''' </summary>
    Public Function GetCollapseOthersOnExpand() As Boolean
        Return _removeOtherItemsOnExpand
    End Function

    Public Sub SetCollapseOthersOnExpand(ByVal Value As Boolean)
        _removeOtherItemsOnExpand = Value
    End Sub

    ''' <summary>
    ''' Items inside the group.
    ''' </summary>
    Public ReadOnly Property Items() As MineLor.SimpleCollection.CollectionWithEvents(Of Windows.Forms.Control)
        Get
            Return _controlCollection
        End Get
    End Property

    Public Overrides Property BackgroundImage() As Drawing.Image
        Get
            Return MyBase.BackgroundImage
        End Get

        Set(ByVal value As System.Drawing.Image)
            MyBase.BackgroundImage = value
        End Set
    End Property

#End Region

#Region "Overridden Methods"
    ''' <summary>
    ''' Handles setting the NavBarGroup's text.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        InvalidateHeader()
    End Sub

    ''' <summary>
    ''' OnControlAdded
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        ' Items inserted through Items reach here again through AddOriginalControls. The Contains
        ' check keeps them from being listed in Items twice.
        MyBase.OnControlAdded(e)

        Dim ctrl As Control = e.Control
        If Not Items.Contains(ctrl) Then Items.Add(ctrl)

        ' The position is provisional, because LayoutItems below re-places every item when
        ' vertical arrangement is on.
        If _layoutVertically Then ctrl.Location = New Drawing.Point(_itemMargin, _headerHeight + GetContentHeight())
        ' When an item is resized, the items after it are moved and the group height is refreshed.
        AddHandler ctrl.SizeChanged, AddressOf SetNextItemLocation
        If TypeOf (ctrl) Is HoverLabel Then
            AddHandler CType(ctrl, HoverLabel).StateChanged, AddressOf ItemStateChanged
        End If

        If _layoutVertically Then LayoutItems()
    End Sub

    ''' <summary>
    ''' OnControlRemoved
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        MyBase.OnControlRemoved(e)
        ' This keeps Items in step with Controls. RemoveOriginalControls checks Contains, so the
        ' round trip stops here.
        Items.Remove(e.Control)
        If _layoutVertically Then LayoutItems()
    End Sub

    ''' <summary>
    ''' Toggle the NavBarGroup only when the mouse is above the header.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnMouseClick(ByVal e As Windows.Forms.MouseEventArgs)
        ' Only clicks at or above _headerHeight toggle the group. Clicks in the body are ignored.
        If Not e.Y > _headerHeight Then
            If _groupState = GroupExpansionState.Collapsed Then
                Me.SetExpansionState(GroupExpansionState.Expanded)
            Else
                Me.SetExpansionState(GroupExpansionState.Collapsed)
            End If
        End If
    End Sub

    ''' <summary>
    ''' OnMouseEnter
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        MyBase.OnMouseEnter(e)

        If PointToClient(Control.MousePosition).Y <= _headerHeight Then
            Me.Cursor = Cursors.Hand
            _mouseState = HoverState.Hovered
            InvalidateHeader()
        Else
            Me.Cursor = Cursors.Hand
        End If
    End Sub

    ''' <summary>
    ''' OnMouseLeave
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        Me.Cursor = Cursors.Default

        If _mouseState = HoverState.Hovered Then
            _mouseState = HoverState.Normal
            InvalidateHeader()
        End If
    End Sub

    ''' <summary>
    ''' When the mouse is in the header change the cursor from Arrow to Hand.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnMouseMove(ByVal e As Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' The header test is inclusive at _headerHeight. Repaints happen only on a state
        ' transition, not on every move.
        If e.Y <= _headerHeight Then
            Me.Cursor = Cursors.Hand
            If _mouseState = HoverState.Normal Then
                _mouseState = HoverState.Hovered
                InvalidateHeader()
            End If
        Else
            Me.Cursor = Cursors.Default
            If _mouseState = HoverState.Hovered Then
                _mouseState = HoverState.Normal
                InvalidateHeader()
            End If
        End If
    End Sub
#End Region

#Region "Setup"
    ''' <summary>
    ''' Repaint the header area.
    ''' </summary>
    Private Sub InvalidateHeader()
        ' Passing False leaves child controls out of the repaint.
        Me.Invalidate(_headerRect, False)
    End Sub

    ''' <summary>
    ''' Build the background of the collapsed group.
    ''' </summary>
    Private Sub SetupCollapsedBitmap()
        Dim g As Drawing.Graphics

        ' Create a new bitmap.
        _collapsedBackGroundImage = New Drawing.Bitmap(Width, _headerHeight + _bodyHeight, Imaging.PixelFormat.Format32bppArgb)

        ' Draw the bitmaps
        g = Drawing.Graphics.FromImage(_collapsedBackGroundImage)
        DrawBitmap(g, _closedTopLeft, _closedTopMiddle, _closedTopRight, 0)
        ' The second row starts directly below the header.
        DrawBitmap(g, _closedBottomLeft, _closedBottomMiddle, _closedBottomRight, _headerHeight)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Build the background of the expanded group.
    ''' </summary>
    Private Sub SetupExpandedBitmap()
        Dim g As Drawing.Graphics

        ' Create a new bitmap.
        Me._expandedBackGroundImage = New Drawing.Bitmap(Me.Width, _headerHeight + GetContentHeight() + _bodyHeight, Imaging.PixelFormat.Format32bppArgb)

        ' Draw the bitmaps
        g = Drawing.Graphics.FromImage(_expandedBackGroundImage)
        DrawBitmap(g, _openTopLeft, _openTopMiddle, _openTopRight, 0)
        ' The body tile set is repeated over the full body height using the tiling overload.
        DrawBitmap(g, _openBodyLeft, _openBodyMiddle, _openBodyRight, _headerHeight, _bodyRect.Height)
        ' The bottom row is drawn at _bottomRect.Top, below the tiled body.
        DrawBitmap(g, _openBottomLeft, _openBottomMiddle, _openBottomRight, _bottomRect.Top)
        g.Dispose()
    End Sub

#End Region

#Region "Drawing"
    ''' <summary>
    ''' OnPaint
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnPaint(ByVal e As Windows.Forms.PaintEventArgs)
        Dim g As Drawing.Graphics

        g = e.Graphics
        ' Text is drawn only when the clip reaches the header, so repaints limited to the body
        ' skip it. The y position uses integer division of the header height.
        If e.ClipRectangle.Top <= _headerRect.Bottom Then
            If _mouseState = HoverState.Normal Then
                g.DrawString(Text, _textFont, _normalTextBrush, 15, _headerHeight \ 2, _fontFormat)
            Else
                g.DrawString(Text, _textFont, _highlightTextBrush, 15, _headerHeight \ 2, _fontFormat)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Draw the Left, Center, and Right bitmaps.
    ''' </summary>
    ''' <param name="g">Graphics component used for drawing.</param>
    ''' <param name="left">Left bitmap.</param>
    ''' <param name="center">Center bitmap.</param>
    ''' <param name="right">Right bitmap.</param>
    ''' <param name="y">Y origin of the bitmaps.</param>
    Private Shared Sub DrawBitmap(ByVal g As Drawing.Graphics, ByVal left As Drawing.Bitmap, ByVal center As Drawing.Bitmap, ByVal right As Drawing.Bitmap, ByVal y As Integer)
        g.DrawImageUnscaled(left, 0, y)
        g.DrawImageUnscaled(center, left.Width, y)
        g.DrawImageUnscaled(right, left.Width + center.Width, y)
        y += left.Height
    End Sub

    ''' <summary>
    ''' Draw the Left, Center, and Right bitmaps.
    ''' </summary>
    ''' <param name="g">Graphics component used for drawing.</param>
    ''' <param name="left">Left bitmap.</param>
    ''' <param name="center">Center bitmap.</param>
    ''' <param name="right">Right bitmap.</param>
    ''' <param name="y">Y origin of the bitmaps.</param>
    ''' <param name="height">Total height of the drawing region.</param>
    Private Shared Sub DrawBitmap(ByVal g As Drawing.Graphics, ByVal left As Drawing.Bitmap, ByVal center As Drawing.Bitmap, ByVal right As Drawing.Bitmap, ByVal y As Integer, ByVal height As Integer)
        ' Tiles the three bitmaps down the region in rows as tall as the left bitmap, then clips a
        ' partial last row. For example, height 50 with 16-pixel tiles draws three full rows (48
        ' px) and a 2-pixel clipped row. The left bitmap must have a height above zero, or the
        ' division fails.
        Dim segmentHeight As Integer = left.Height
        Dim i As Integer
        Dim remainingHeight As Integer

        For i = 0 To height \ segmentHeight - 1
            g.DrawImageUnscaled(left, 0, y)
            g.DrawImageUnscaled(center, left.Width, y)
            g.DrawImageUnscaled(right, left.Width + center.Width, y)

            y += segmentHeight
        Next

        ' After the For loop, i is one past the last pass, which equals height \ segmentHeight.
        ' When height is smaller than one tile, i is 0 and the whole height is drawn clipped.
        remainingHeight = height - i * segmentHeight
        If remainingHeight > 0 Then
            ' Clipping to remainingHeight keeps the last row from spilling below the requested
            ' region.
            g.DrawImageUnscaledAndClipped(left, New Drawing.Rectangle(0, y, left.Width, remainingHeight))
            g.DrawImageUnscaledAndClipped(center, New Drawing.Rectangle(left.Width, y, center.Width, remainingHeight))
            g.DrawImageUnscaledAndClipped(right, New Drawing.Rectangle(left.Width + center.Width, y, right.Width, remainingHeight))

            y += remainingHeight
        End If
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Add given HoverLabel to the group Controls.
    ''' </summary>
    ''' <param name="item">Item to add.</param>
    ''' <remarks>Same as Controls.Add(item).</remarks>
    Public Sub AddItem(ByVal item As HoverLabel)
        Me.Controls.Add(item)
    End Sub

    ''' <summary>
    ''' Add a new HoverLabel with given text to the items.
    ''' </summary>
    ''' <param name="itemText">Text of item.</param>
    ''' <returns>Newly added HoverLabel.</returns>
    ''' <remarks>Same as Controls.Add(New HoverLabel(itemText)).</remarks>
    Public Function CreateItem(ByVal itemText As String) As HoverLabel
        Dim item As New HoverLabel(itemText)
        Controls.Add(item)
        Return item
    End Function

    ''' <summary>
    ''' Remove given HoverLabel from the group Controls.
    ''' </summary>
    ''' <param name="item">Item to remove.</param>
    ''' <remarks>Same as Controls.Remove(item).</remarks>
    Public Sub RemoveItem(ByVal item As HoverLabel)
        Me.Controls.Remove(item)
    End Sub


    ''' <summary>
    ''' Insert given HoverLabel in the group.
    ''' </summary>
    ''' <param name="index">Index to insert at.</param>
    ''' <param name="item">An instance of HoverLabel control to insert.</param>
    ''' <remarks>
    ''' <strong>Note:</strong>Same as "Me.Items.Insert(index, item)" then
    ''' "Me.Controls.Add(item)".
    ''' </remarks>
    Public Sub InsertItem(ByVal index As Integer, ByVal item As HoverLabel)
        ' Items.Insert runs first so the item keeps its index. OnControlAdded then finds it
        ' already listed and does not append it.
        Me.Items.Insert(index, item)
        Me.Controls.Add(item)
    End Sub


    ''' <summary>
    ''' Insert a new HoverLabel with given text in the group.
    ''' </summary>
    ''' <param name="index">Index to insert at.</param>
    ''' <param name="itemText">Text for new HoverLabel to insert.</param>
    ''' <remarks>
    ''' <strong>Note:</strong>Same as "Dim item As New HoverLabel(itemText):Me.Items.Insert(index, item)" followed by
    ''' "Me.Controls.Add(item)".
    ''' </remarks>
    Public Sub InsertNewItem(ByVal index As Integer, ByVal itemText As String)
        Dim item As New HoverLabel(itemText)
        Me.Items.Insert(index, item)
        Me.Controls.Add(item)
    End Sub

    ''' <summary>
    ''' Place the items one below the other.
    ''' </summary>
    Public Sub LayoutItems()
        Dim loopCounter As Integer
        Dim ctrl As Control
        ' Items are placed in Items order, not Controls order, each one spacing below the last.
        ' For example, header 25, spacing 4 and items 20 high land at 29, 53 and 77.
        Dim nextItemY As Integer = _headerHeight + _itemSpacing

        For loopCounter = 0 To _controlCollection.Count - 1
            ctrl = _controlCollection.Item(loopCounter)
            ctrl.Location = New Drawing.Point(_itemMargin, nextItemY)

            nextItemY = nextItemY + ctrl.Height + _itemSpacing
        Next

        If _autoSize = True Then
            ' The height is the top and bottom body rows plus the content height.
            Height = _openTopLeft.Height + _openBottomLeft.Height + GetContentHeight()
        End If
    End Sub

    ''' <summary>
    ''' Height taken by the items below the header.
    ''' </summary>
    Public Function GetContentHeight() As Integer
        ' In vertical layout, this measures from the header to the last item's bottom plus one
        ' spacing. For example, bottom 97, header 25 and spacing 4 give 76. Otherwise the lowest
        ' child bottom is used. It returns 0 when there are no items or when no child bottom is
        ' above zero.
        Dim maxBottom As Integer
        Dim ctrl As Control

        If _layoutVertically Then
            If _controlCollection.Count > 0 Then
                Return _controlCollection.Item(_controlCollection.Count - 1).Bottom - _headerHeight + _itemSpacing
            End If
        Else
            For Each ctrl In Controls
                If maxBottom < ctrl.Bottom Then maxBottom = ctrl.Bottom
            Next
            If maxBottom > 0 Then
                Return maxBottom - _headerHeight + _itemSpacing
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Return selected items to their normal state.
    ''' </summary>
    Public Sub ResetItemStates()
        Dim ctrl As Control
        Dim item As HoverLabel

        ' Only Selected items are changed. Items in any other state keep it.
        For Each ctrl In Controls
            If TypeOf (ctrl) Is HoverLabel Then
                item = CType(ctrl, HoverLabel)
                If item.State = HoverLabel.LinkState.Selected Then item.State = HoverLabel.LinkState.Normal
            End If
        Next
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' This method is executed when a control from <see cref="NavBarGroup">NavBarGroup's</see> Controls collection is resized.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="e">The event data.</param>
    Private Sub SetNextItemLocation(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the items after the resized one are moved, so the earlier items are assumed to be
        ' already in place.
        Dim loopCounter As Integer

        If _layoutVertically Then
            Dim ctrl As Control = CType(sender, Control)
            Dim nextItemY As Integer = ctrl.Bottom + _itemSpacing
            For loopCounter = _controlCollection.IndexOf(ctrl) + 1 To _controlCollection.Count - 1
                ctrl = _controlCollection.Item(loopCounter)
                ctrl.Location = New Drawing.Point(_itemMargin, nextItemY)

                nextItemY = nextItemY + ctrl.Height + _itemSpacing
            Next
        End If

        ' The height follows the content only while expanded with AutoSize on.
        If _groupState = GroupExpansionState.Expanded And _autoSize = True Then
            Height = _openTopLeft.Height + _openBottomLeft.Height + GetContentHeight()
        End If

        ' This keeps the resized group visible inside the scrolling bar.
        If TypeOf (Parent) Is SectionBar Then
            CType(Parent, SectionBar).ScrollControlIntoView(Me)
        End If
    End Sub

    ''' <summary>
    ''' Executed when an item changes its state.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ItemStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As HoverLabel

        ' Every other HoverLabel item is set to Normal, whatever its current state; other controls
        ' are passed over. The sender keeps its new state.
        If _removeOtherItemsOnExpand = True Then
            For Each ctrl As Control In Items
                item = TryCast(ctrl, HoverLabel)
                If item IsNot Nothing AndAlso item IsNot sender Then item.State = HoverLabel.LinkState.Normal
            Next
        End If

        ' The group is passed as sender, not the item that changed.
        RaiseEvent StateChanged(Me, e)
    End Sub

    ''' <summary>
    ''' ClearOriginalControls
    ''' </summary>
    Private Sub ClearOriginalControls() Handles _controlCollection.Cleared
        ' Clearing Items clears Controls. Each removal then passes back through OnControlRemoved.
        Controls.Clear()
    End Sub

    ''' <summary>
    ''' AddOriginalControls
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="ctrl"></param>
    Private Sub AddOriginalControls(ByVal index As Integer, ByVal ctrl As Control) Handles _controlCollection.Inserted
        Controls.Add(ctrl)
    End Sub

    ''' <summary>
    ''' RemoveOriginalControls
    ''' </summary>
    ''' <param name="ctrl"></param>
    Private Sub RemoveOriginalControls(ByVal ctrl As Control) Handles _controlCollection.Removed
        ' The Contains check covers controls already removed from Controls before Items reported
        ' the removal.
        If Controls.Contains(ctrl) Then Controls.Remove(ctrl)
    End Sub
#End Region
End Class

#End Region

#End Region
