Imports ComponentFactory.Krypton.Toolkit
Imports System.Drawing.Drawing2D

''' <summary>
''' TabControl that paints its tabs, and optionally its page backgrounds, with the current global
''' Krypton palette. All palette objects are shared by every instance.
''' </summary>
Public Class ThemedTabControl
    Inherits TabControl
    Shared sharedRenderer As IRenderer
    Shared sharedPalette As IPalette
    Shared sharedLayoutContext As ViewLayoutContext
    ''' <summary>
    ''' This control is never shown. It only hosts the shared layout context.
    ''' </summary>
    Shared sharedLayoutControl As Control = New Control()
    Shared sharedSelectedInherit As PaletteBackInheritRedirect
    Shared sharedSelectedBorderInherit As PaletteBorderInheritRedirect
    Shared sharedNormalInherit As PaletteBackInheritRedirect
    Shared sharedNormalBorderInherit As PaletteBorderInheritRedirect
    ''' <summary>
    ''' DrawBack returns an object that is passed back into the next DrawBack call. Each of these
    ''' fields keeps that object for one kind of fill.
    ''' </summary>
    Shared sharedPanelFillDelegate As IDisposable
    Shared sharedTabFillDelegate As IDisposable
    Shared sharedPageFillDelegate As IDisposable
    Shared sharedFontActive As Font
    Shared sharedFontInactive As Font
    Shared sharedBrushText As SolidBrush
    Shared sharedStringFormat As StringFormat = New StringFormat(StringFormatFlags.NoWrap)

    ''' <summary>
    ''' Text is centred and never wraps. The palette-change subscription is static and is never
    ''' removed.
    ''' </summary>
    Shared Sub New()
        sharedStringFormat.Alignment = StringAlignment.Center
        sharedStringFormat.LineAlignment = StringAlignment.Center

        SetupSharedFields()

        AddHandler KryptonManager.GlobalPaletteChanged, AddressOf OnGlobalPaletteChanged

    End Sub

    Private Shared Sub OnGlobalPaletteChanged(ByVal sender As Object, ByVal e As EventArgs)
        SetupSharedFields()
    End Sub

    ''' <summary>
    ''' Rebuilds every shared palette object from the current global palette. It runs once, then
    ''' again on every global palette change, so every instance picks up the new palette at its next
    ''' paint.
    ''' </summary>
    Private Shared Sub SetupSharedFields()

        sharedPalette = KryptonManager.CurrentGlobalPalette
        sharedRenderer = sharedPalette.GetRenderer()
        sharedLayoutContext = New ViewLayoutContext(sharedLayoutControl, sharedRenderer)

        ' All four redirects read through one PaletteRedirect to the current palette. The Style
        ' values set below choose which palette entries each one reads.
        Dim palRedirect As PaletteRedirect = New PaletteRedirect(sharedPalette)
        sharedSelectedInherit = New PaletteBackInheritRedirect(palRedirect)
        sharedSelectedBorderInherit = New PaletteBorderInheritRedirect(palRedirect)
        sharedNormalInherit = New PaletteBackInheritRedirect(palRedirect)
        sharedNormalBorderInherit = New PaletteBorderInheritRedirect(palRedirect)

        sharedSelectedInherit.Style = PaletteBackStyle.TabDockAutoHidden
        sharedSelectedBorderInherit.Style = PaletteBorderStyle.GridDataCellList
        sharedNormalInherit.Style = PaletteBackStyle.GridDataCellList
        sharedNormalBorderInherit.Style = PaletteBorderStyle.GridDataCellCustom1

        ' The inactive font is derived from the active one, so the two differ only in weight.
        sharedFontActive = New Font(sharedPalette.GetContentShortTextFont(PaletteContentStyle.GridDataCellList, PaletteState.Normal), FontStyle.Bold)
        sharedFontInactive = New Font(sharedFontActive, FontStyle.Regular)

        sharedBrushText = New SolidBrush(sharedPalette.GetContentShortTextColor1(PaletteContentStyle.GridDataCellList, PaletteState.Normal))

    End Sub

    Public Sub New()

        MyBase.New()

        SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.OptimizedDoubleBuffer Or _
                 ControlStyles.ResizeRedraw Or _
                 ControlStyles.UserPaint, True)

    End Sub

    Private _paintPages As Boolean

    Private _tabFont As Font

    ''' <summary>
    ''' Attaches or detaches the page fill handler on the existing pages. OnControlAdded and
    ''' OnControlRemoved keep pages added or removed later in step with this flag.
    ''' </summary>
    Public Property PaintPages() As Boolean
        Get
            Return _paintPages
        End Get
        Set(ByVal value As Boolean)
            _paintPages = value

            If _paintPages Then
                ' Attach paint event handler to every page
                For Each page As TabPage In TabPages
                    AddHandler page.Paint, AddressOf Page_Paint
                Next

                ' Make sure the selected tab gets a repaint
                If (SelectedTab IsNot Nothing) Then SelectedTab.Invalidate()
            Else
                ' Detach paint event handler from every page
                For Each page As TabPage In TabPages
                    RemoveHandler page.Paint, AddressOf Page_Paint
                Next

                ' Make sure the selected tab gets a repaint
                If SelectedTab IsNot Nothing Then SelectedTab.Invalidate()
            End If
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' fill the entire display rectangle
        Dim displayRect As Rectangle = DisplayRectangle
        ' Inflating by one pixel places the border just outside the pages' display area.
        displayRect.Inflate(1, 1)

        ' draw border around display rectangle
        Using borderPen As Pen = New Pen(sharedSelectedBorderInherit.GetBorderColor1(PaletteState.Normal))
            e.Graphics.DrawRectangle(borderPen, displayRect)
        End Using

        ' Only draw the tabs if we actually have pages
        If TabCount > 0 Then
            ' Create a standard view drawing context
            Using context As RenderContext = New RenderContext(Me, e.Graphics, e.ClipRectangle, sharedRenderer)

                ' Unselected tabs are drawn first so that the selected tab, drawn last, overlaps
                ' its neighbours.
                Dim selected As Integer = SelectedIndex

                ' Draw all the non-selected tabs first
                Dim i As Integer = 0

                While i < TabCount
                    If i <> selected Then
                        DrawTab(i, context)
                    End If

                    i += 1
                End While

                ' The seleced tab gets drawn last to overlap any left around
                If selected >= 0 Then
                    DrawTab(selected, context)
                End If
            End Using
        End If
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' Draw the parent's background behind the tabs
        GroupBoxRenderer.DrawParentBackground(pevent.Graphics, pevent.ClipRectangle, Me)
    End Sub

    Private Sub DrawTab(ByVal index As Integer, _
                        ByVal context As RenderContext)

        Const BACK As Integer = 2

        ' Find out which tab is selected
        Dim selected As Boolean = SelectedIndex = index
        Dim state As PaletteState

        ' Find correct tab rect allow for fact a page control draws with a
        ' border that overlaps the tab area. We include the overlap into
        ' the tab rectangle, this means the unselected tab overlaps the
        ' page graphic area and only the seleted tab paints a part of the 
        ' page graphic.
        Dim rect As Rectangle = Me.GetTabRect(index)
        ' The selected tab grows by BACK + 1 = 3 pixels at top and bottom, other tabs by 1. Only
        ' the selected tab reaches into the page border.
        rect.Inflate(0, If(selected, BACK + 1, 1))

        ' Work out what state the tab should be drawn as
        If (selected) Then
            state = PaletteState.Pressed
        Else
            ' Hover state is read from the mouse position at paint time.
            If (rect.Contains(PointToClient(MousePosition))) Then
                state = PaletteState.Tracking
            Else
                state = PaletteState.Normal
            End If
        End If

        ' Is the tabs location fixed or does it change?
        Dim orientation As VisualOrientation = Me.Alignment

        ' Selected and unselected tabs use the same inherit objects; only the state tells them
        ' apart.
        If sharedNormalInherit.GetBackDraw(state) = InheritBool.True Then

            Using path As GraphicsPath = sharedRenderer.RenderStandardBorder.GetBackPath(context, rect, sharedNormalBorderInherit, orientation, state)
                sharedTabFillDelegate = sharedRenderer.RenderStandardBack.DrawBack(context, rect, path, sharedNormalInherit, orientation, state, sharedTabFillDelegate)
            End Using

        End If

        ' Should the border be drawn for this state?
        If sharedNormalBorderInherit.GetBorderDraw(state) = InheritBool.True Then
            sharedRenderer.RenderStandardBorder.DrawBorder(context, rect, sharedNormalBorderInherit, orientation, state)
        End If

        ' Use current font with appropriate style: bold where this tab's caption, at full length, fits the tab
        If context.Graphics.MeasureString(TabPages.Item(index).Text, sharedFontActive, PointF.Empty, sharedStringFormat).Width <= rect.Width Then
            _tabFont = sharedFontActive
        Else
            _tabFont = sharedFontInactive
        End If

        ' Draw tab text
        context.Graphics.DrawString(TabPages.Item(index).Text, _tabFont, sharedBrushText, CType(rect, RectangleF), sharedStringFormat)

    End Sub

    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        ' Only need to add paint event handler if filling pages
        If _paintPages Then AddHandler e.Control.Paint, AddressOf Page_Paint

        MyBase.OnControlAdded(e)
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        ' Only need to remove paint event handler if filling pages
        If _paintPages Then RemoveHandler e.Control.Paint, AddressOf Page_Paint

        MyBase.OnControlRemoved(e)
    End Sub

    ''' <summary>
    ''' Fills each page with the selected-tab back style. The area is inflated by 2 pixels so the
    ''' fill reaches under the page border.
    ''' </summary>
    Private Sub Page_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim page As TabPage = CType(sender, TabPage)
        Using context As RenderContext = New RenderContext(page, e.Graphics, e.ClipRectangle, sharedRenderer)

            ' Calculate the correct display area
            Using path As GraphicsPath = New GraphicsPath()
                Dim pageRect As Rectangle = page.DisplayRectangle
                pageRect.Inflate(2 * 1, 2 * 1)

                path.AddRectangle(pageRect)
                sharedPageFillDelegate = sharedRenderer.RenderStandardBack.DrawBack(context, pageRect, path, sharedSelectedInherit, VisualOrientation.Top, PaletteState.Normal, sharedPageFillDelegate)
            End Using
        End Using
    End Sub

End Class
