Imports System.Reflection

' The library's controls driven as a user drives them: their mouse and click handlers (through a
' small subclass where the class is inheritable, by reflection where it is sealed), their events
' and their painting into a bitmap.
Public Class ControlTests

#Region " Helpers "
    ''' <summary>Calls a protected On* handler of a sealed control, as Windows Forms would.</summary>
    Private Shared Sub Raise(ByVal target As Object, ByVal handler As String, ByVal e As EventArgs)
        ' Starts at the runtime type and climbs through its base types, looking only at methods
        ' each type declares itself. The first match is therefore the most derived override, so
        ' the control's own handler runs. If no type declares the name, the climb passes Object,
        ' type becomes Nothing and the next GetMethod call throws.
        Dim method As MethodInfo = Nothing
        Dim type As Type = target.GetType()
        While method Is Nothing
            method = type.GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            type = type.BaseType
        End While
        ' On* handlers take one EventArgs argument, passed here as the only element.
        method.Invoke(target, New Object() {e})
    End Sub

    Private Shared Function Paint(ByVal control As Control) As Bitmap
        ' DrawToBitmap runs the control's own painting into the bitmap, so the controls can be
        ' drawn without being on a shown form.
        Dim bmp As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(bmp, New Rectangle(Point.Empty, control.Size))
        Return bmp
    End Function

    Private Shared Function Near(ByVal c As Color, ByVal expected As Color, ByVal tolerance As Integer) As Boolean
        ' Converting one side to Integer makes each subtraction Integer rather than Byte, so a
        ' negative difference doesn't overflow. Alpha is not compared.
        Return Math.Abs(CInt(c.R) - expected.R) <= tolerance AndAlso Math.Abs(CInt(c.G) - expected.G) <= tolerance AndAlso Math.Abs(CInt(c.B) - expected.B) <= tolerance
    End Function

    ''' <summary>Counts the pixels in area for which test holds.</summary>
    Private Shared Function CountPixels(ByVal bmp As Bitmap, ByVal area As Rectangle, ByVal test As Func(Of Color, Boolean)) As Integer
        Dim n As Integer = 0
        ' The area is clipped to the bitmap, so only pixels inside it are counted. For example,
        ' the area (55, 0, 5, h) on a 60-wide bitmap checks x 55 to 59; an area wholly outside
        ' counts 0.
        For y As Integer = Math.Max(0, area.Top) To Math.Min(bmp.Height, area.Bottom) - 1
            For x As Integer = Math.Max(0, area.Left) To Math.Min(bmp.Width, area.Right) - 1
                If test(bmp.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    Private Shared Function SolidImage(ByVal size As Size, ByVal color As Color) As Bitmap
        Dim bmp As New Bitmap(size.Width, size.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(color)
        End Using
        Return bmp
    End Function

    ''' <summary>A ListView whose mouse and drag handlers a test can call.</summary>
    Private NotInheritable Class UserListView
        Inherits ListView
        ''' <summary>
        ''' The methods expose the protected handlers so a test can drive a column click, a
        ''' drag-enter and a drop directly.
        ''' </summary>
        Public Sub ClickColumn(ByVal column As Integer)
            OnColumnClick(New ColumnClickEventArgs(column))
        End Sub
        Public Sub DragEnterWith(ByVal e As DragEventArgs)
            OnDragEnter(e)
        End Sub
        Public Sub DropAt(ByVal data As Object, ByVal clientPoint As Point)
            ' DragEventArgs carries screen coordinates, so the client point is converted. This
            ' needs the list on a shown form.
            Dim screenPoint As Point = PointToScreen(clientPoint)
            ' Key state 0 and Move as both the allowed and the chosen effect make it a plain
            ' move-drop of the wrapped object.
            OnDragDrop(New DragEventArgs(New DataObject(data), 0, screenPoint.X, screenPoint.Y, DragDropEffects.Move, DragDropEffects.Move))
        End Sub
    End Class

    Private Shared Function ItemTexts(ByVal list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>A borderless form placed at bounds and shown, so that controls on it have screen positions.</summary>
    Private Shared Function ShowForm(ByVal bounds As Rectangle) As Form
        Dim f As New Form()
        ' With no border the client area is the whole form. Manual start position keeps Bounds as
        ' given, and DoEvents lets the form finish showing before controls are measured.
        f.FormBorderStyle = FormBorderStyle.None
        f.StartPosition = FormStartPosition.Manual
        f.ShowInTaskbar = False
        f.Bounds = bounds
        f.Show()
        Application.DoEvents()
        Return f
    End Function
#End Region

#Region " HoverLabel "
    <Fact>
    Public Sub HoverLabelHoversThenClickSelectsOnceAndIgnoresLaterHover()
        Using lbl As New HoverLabel("Open")
            Dim raised As Integer = 0
            AddHandler lbl.StateChanged, Sub(s, e) raised += 1

            ' Entering shows the hand cursor and sets Hover, but Hover alone raises no
            ' StateChanged.
            Raise(lbl, "OnMouseEnter", EventArgs.Empty)
            Assert.Equal(HoverLabel.LinkState.Hover, lbl.State)
            Assert.Same(Cursors.Hand, lbl.Cursor)
            Assert.Equal(0, raised)

            ' A click moves to Selected, raises StateChanged once and restores the default cursor.
            Raise(lbl, "OnClick", EventArgs.Empty)
            Assert.Equal(HoverLabel.LinkState.Selected, lbl.State)
            Assert.Equal(1, raised)
            Assert.Same(Cursors.Default, lbl.Cursor)

            ' Once the label is selected, leaving, re-entering and clicking change neither the
            ' state, the cursor nor the count.
            Raise(lbl, "OnMouseLeave", EventArgs.Empty)
            Raise(lbl, "OnMouseEnter", EventArgs.Empty)
            Raise(lbl, "OnClick", EventArgs.Empty)
            Assert.Equal(HoverLabel.LinkState.Selected, lbl.State)
            Assert.Equal(1, raised)
            Assert.Same(Cursors.Default, lbl.Cursor)

            ' Selected text is drawn in SelectedColor (RoyalBlue).
            Using bmp As Bitmap = Paint(lbl)
                ' Only pixels with alpha above 200 and within 40 per channel of RoyalBlue count,
                ' which skips transparent background and faint anti-aliased edges.
                Assert.True(CountPixels(bmp, New Rectangle(Point.Empty, bmp.Size), Function(c) c.A > 200 AndAlso Near(c, Color.RoyalBlue, 40)) > 0)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub HoverLabelSizesForImageAndMenuArrowAndGreysImageWhenDisabled()
        Using lbl As New HoverLabel("Open"), menu As New ContextMenuStrip(), img As Bitmap = SolidImage(New Size(16, 16), Color.Red)
            ' This is the text-only size, before any image or menu is added.
            Dim textOnly As Size = lbl.Size
            lbl.LeadingImage = img
            ' The image adds its 16 px width, and the height becomes the larger of the image and
            ' the text.
            Assert.Equal(textOnly.Width + 16, lbl.Width)
            Assert.Equal(Math.Max(16, textOnly.Height), lbl.Height)
            lbl.ContextMenuStrip = menu
            Assert.True(lbl.HasContextMenuStrip)
            ' The arrow strip adds a 5 px gap and a 10 px arrow.
            Assert.Equal(textOnly.Width + 16 + 15, lbl.Width)

            ' The image sits at x 0, centred vertically; all 16x16 = 256 pixels are pure red while
            ' the label is enabled.
            Dim imageArea As New Rectangle(0, (lbl.Height - 16) \ 2, 16, 16)
            Using bmp As Bitmap = Paint(lbl)
                Assert.Equal(256, CountPixels(bmp, imageArea, Function(c) c.ToArgb() = Color.Red.ToArgb()))
            End Using
            lbl.Enabled = False
            Using bmp As Bitmap = Paint(lbl)
                ' When the label is disabled, no pixel stays red, and some pixels in that area
                ' have equal R, G and B, meaning the image is drawn greyed.
                Assert.Equal(0, CountPixels(bmp, imageArea, Function(c) c.ToArgb() = Color.Red.ToArgb()))
                Assert.True(CountPixels(bmp, imageArea, Function(c) c.A > 0 AndAlso c.R = c.G AndAlso c.G = c.B) > 0)
            End Using

            ' A label that is not Clickable stays in Hover and raises nothing on click.
            lbl.Enabled = True
            lbl.ContextMenuStrip = Nothing
            ' The menu is removed first, so only Clickable decides what the click does.
            lbl.Clickable = False
            Dim raised As Integer = 0
            AddHandler lbl.StateChanged, Sub(s, e) raised += 1
            Raise(lbl, "OnMouseEnter", EventArgs.Empty)
            Raise(lbl, "OnClick", EventArgs.Empty)
            Assert.Equal(HoverLabel.LinkState.Hover, lbl.State)
            Assert.Equal(0, raised)
        End Using
    End Sub

    <Fact>
    Public Sub HoverLabelFromTextAndImageGreysWhenDisabledAndKeepsItsSizeWithoutAutoSize()
        Using img As Bitmap = SolidImage(New Size(16, 16), Color.Red), lbl As New HoverLabel("Open", img)
            lbl.Enabled = False
            Using bmp As Bitmap = Paint(lbl)
                Assert.Equal(0, CountPixels(bmp, New Rectangle(0, (lbl.Height - 16) \ 2, 16, 16), Function(c) c.ToArgb() = Color.Red.ToArgb()))
            End Using
            ' With AutoSize off, the size set here must survive the hover.
            lbl.AutoSize = False
            lbl.Size = New Size(200, 40)
            Raise(lbl, "OnMouseEnter", EventArgs.Empty)
            Assert.Equal(New Size(200, 40), lbl.Size)
        End Using
    End Sub
#End Region

#Region " GradientHeader "
    <Fact>
    Public Sub GradientHeaderPaintsVerticalGradientAndText()
        Using header As New GradientHeader()
            header.Size = New Size(200, 40)
            header.Text = "Hi"
            header.ForeColor = Color.White
            header.Font = New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold, GraphicsUnit.Pixel)
            Using bmp As Bitmap = Paint(header)
                ' The top row is near the first colour and the bottom row near the second; these
                ' match the HeaderPrimary back colours of PaletteOffice2007Blue. A tolerance of 6
                ' allows for the gradient's step at the edge rows.
                Assert.True(Near(bmp.GetPixel(100, 0), Color.FromArgb(88, 134, 213), 6))
                Assert.True(Near(bmp.GetPixel(100, 39), Color.FromArgb(5, 58, 148), 6))
                ' Text at the top-left, in ForeColor.
                Assert.True(CountPixels(bmp, New Rectangle(0, 0, 40, 40), Function(c) Near(c, Color.White, 30)) > 0)
                ' Short text aligned top-left leaves no white from x 60 onward.
                Assert.Equal(0, CountPixels(bmp, New Rectangle(60, 0, 140, 40), Function(c) Near(c, Color.White, 30)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GradientHeaderPlacesImageAtThreePixelsAndTextAfterIt()
        Using header As New GradientHeader(), img As Bitmap = SolidImage(New Size(10, 10), Color.Red)
            header.Size = New Size(200, 40)
            ' Black on black makes every non-black pixel part of either the image or the text.
            header.GradientMode = Drawing2D.LinearGradientMode.Horizontal
            header.GradientStartColor = Color.Black
            header.GradientEndColor = Color.Black
            header.HeaderImage = img
            header.Padding = New Padding(4, 0, 0, 0)
            header.Text = "Hi"
            header.ForeColor = Color.White
            header.LineAlignment = StringAlignment.Center
            Using bmp As Bitmap = Paint(header)
                ' The 10x10 image starts at x 3, not after Padding.Left, and is centred
                ' vertically: (40 - 10) \ 2 = 15. All 100 pixels are red.
                Assert.Equal(100, CountPixels(bmp, New Rectangle(3, 15, 10, 10), Function(c) c.ToArgb() = Color.Red.ToArgb()))
                Assert.Equal(0, CountPixels(bmp, New Rectangle(0, 0, 3, 40), Function(c) c.R > 0))
                ' Text starts after Padding.Left + 3 + image width = 17.
                Assert.Equal(0, CountPixels(bmp, New Rectangle(13, 0, 4, 40), Function(c) c.G > 60))
                Assert.True(CountPixels(bmp, New Rectangle(17, 0, 40, 40), Function(c) c.G > 60) > 0)
            End Using
        End Using
    End Sub
#End Region

#Region " GradientPanel "
    ''' <summary>The settings screen's options box: MakeExpandable, then clicks on the caption strip.</summary>
    <Fact>
    Public Sub GradientPanelCaptionClickCollapsesAndExpands()
        Using panel As New GradientPanel()
            panel.Size = New Size(400, 65)
            panel.MakeExpandable()
            ' The caption strip is the font height plus the top padding; the collapsed panel
            ' shrinks to exactly this height.
            Dim strip As Integer = panel.Font.Height + panel.Padding.Top

            ' A click below the strip changes nothing; each click inside the strip toggles between
            ' the strip's height and the full 65.
            Raise(panel, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 20, strip + 10, 0))
            Assert.Equal(65, panel.Height)
            Raise(panel, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 20, 2, 0))
            Assert.Equal(strip, panel.Height)
            Raise(panel, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 20, 2, 0))
            Assert.Equal(65, panel.Height)
        End Using
    End Sub

    <Fact>
    Public Sub GradientPanelBreaksTopBorderBehindCaption()
        Using panel As New GradientPanel()
            panel.Size = New Size(200, 80)
            panel.Text = "Options"
            ' The caption is measured with the same flags the test expects the panel to draw with,
            ' and the top border is taken to run through its vertical middle.
            Dim caption As Size = TextRenderer.MeasureText("Options", panel.Font, panel.ClientSize, TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
            Dim borderY As Integer = caption.Height \ 2
            Using bmp As Bitmap = Paint(panel)
                Dim border As Func(Of Color, Boolean) = Function(c) c.ToArgb() = Color.LightSteelBlue.ToArgb()
                ' The top border runs right of the caption, not behind it.
                Assert.True(Enumerable.Range(caption.Width + 10, 150 - caption.Width).All(Function(x) border(bmp.GetPixel(x, borderY))))
                ' From x 6 to the caption's width the border row has no border pixel, because the
                ' caption covers it.
                Assert.Equal(0, CountPixels(bmp, New Rectangle(6, borderY, caption.Width - 6, 1), border))
                ' Left and bottom borders, AliceBlue inside, caption text in ForeColor.
                Assert.True(border(bmp.GetPixel(0, 40)))
                Assert.True(border(bmp.GetPixel(100, 79)))
                Assert.True(border(bmp.GetPixel(199, 40)))
                Assert.Equal(Color.AliceBlue.ToArgb(), bmp.GetPixel(100, 40).ToArgb())
                ' The caption text is dark, so pixels with R below 100 mark it.
                Assert.True(CountPixels(bmp, New Rectangle(5, 0, caption.Width, caption.Height), Function(c) c.A > 0 AndAlso c.R < 100) > 0)
            End Using
            ' A larger top-left radius moves the caption right, and the border's gap with it; Paint handlers run.
            panel.CornerRadius = 20
            Dim painted As Integer = 0
            AddHandler panel.Paint, Sub(s, e) painted += 1
            Using bmp As Bitmap = Paint(panel)
                ' With radius 20 the gap starts at x 21 and stays at least the caption's width
                ' plus 4.
                Assert.Equal(0, CountPixels(bmp, New Rectangle(21, borderY, caption.Width + 4, 1), Function(c) c.ToArgb() = Color.LightSteelBlue.ToArgb()))
                ' DrawToBitmap raises the Paint event once, so attached handlers run during this
                ' drawing.
                Assert.Equal(1, painted)
            End Using
            panel.CornerRadius = 5
            ' A caption wider than the panel ends one corner radius (5) short of its right edge.
            panel.Width = 60
            panel.Text = "Options and more options"
            Using bmp As Bitmap = Paint(panel)
                ' On a 60 px panel the long caption still draws up to x 55, but nothing is drawn
                ' above the border line from 55 to 59: one radius of 5 short of the edge.
                Assert.True(CountPixels(bmp, New Rectangle(30, 0, 25, borderY), Function(c) c.A > 0) > 0)
                Assert.Equal(0, CountPixels(bmp, New Rectangle(55, 0, 5, borderY), Function(c) c.A > 0))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GradientPanelFillsGradientAndRoundsOnlyChosenCorners()
        ' Ties go down: 12.5 gives 12 and -0.5 gives -1, where Math.Round's default of rounding to
        ' even would give 0 for -0.5.
        Assert.Equal(12, GradientPanel.RoundToInt(12.5))
        Assert.Equal(-1, GradientPanel.RoundToInt(-0.5))
        ' A sunken bevel: dark lines top and left, light lines bottom and right.
        Using bevel As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bevel)
            ' In a 10x10 bevel the two outer lines at 0 and 1 are dark and the two at 8 and 9 are
            ' light, both down column 5 and along row 5.
            GradientPanel.DrawBevel(g, New Rectangle(0, 0, 10, 10))
            Assert.Equal({SystemColors.ControlDark, SystemColors.ControlDarkDark, SystemColors.ControlLight, SystemColors.ControlLightLight}.Select(Function(c) c.ToArgb()).ToArray(),
                         {0, 1, 8, 9}.Select(Function(y) bevel.GetPixel(5, y).ToArgb()).ToArray())
            Assert.Equal({SystemColors.ControlDark, SystemColors.ControlDarkDark, SystemColors.ControlLight, SystemColors.ControlLightLight}.Select(Function(c) c.ToArgb()).ToArray(),
                         {0, 1, 8, 9}.Select(Function(x) bevel.GetPixel(x, 5).ToArgb()).ToArray())
        End Using
        Using parent As New Panel(), panel As New GradientPanel()
            ' The parent is red, so red in the panel's bitmap marks where the panel is cut away
            ' and the parent shows through.
            parent.BackColor = Color.Red
            parent.Controls.Add(panel)
            panel.Location = New Point(10, 10)
            panel.Size = New Size(100, 60)
            panel.BorderColor = Color.Black
            panel.GradientDirection = GradientPanel.GradientDirection2.Vertical
            panel.GradientStartColor = Color.White
            panel.GradientEndColor = Color.Blue
            panel.CornerRadius = 40
            panel.RoundedCorners = GradientPanel.RoundedCorners2.TopLeft
            Using bmp As Bitmap = Paint(panel)
                ' Vertical gradient from white to blue.
                Assert.True(bmp.GetPixel(50, 3).R > 200)
                Assert.True(bmp.GetPixel(50, 56).R < 60)
                ' Only the top-left corner is rounded: its radius is clamped to half the height (30),
                ' and the parent shows outside it.
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(0, 0).ToArgb())
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(3, 3).ToArgb())
                ' (0, 40) is below the clamped 30 px arc, so the straight left border is already
                ' there; the other three corners are square and black.
                Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(0, 40).ToArgb())
                Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(99, 0).ToArgb())
                Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(99, 59).ToArgb())
                Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(0, 59).ToArgb())
            End Using
            ' RightSide and BottomSide round the two corners of that side (R: the parent shows).
            Dim corners As Func(Of Bitmap, String) = Function(b) String.Concat({b.GetPixel(0, 0), b.GetPixel(99, 0), b.GetPixel(99, 59), b.GetPixel(0, 59)}.Select(Function(c) If(c.ToArgb() = Color.Red.ToArgb(), "R", "-")))
            panel.RoundedCorners = GradientPanel.RoundedCorners2.RightSide
            Using bmp As Bitmap = Paint(panel)
                Assert.Equal("-RR-", corners(bmp))
            End Using
            panel.RoundedCorners = GradientPanel.RoundedCorners2.BottomSide
            Using bmp As Bitmap = Paint(panel)
                Assert.Equal("--RR", corners(bmp))
            End Using
        End Using
    End Sub
#End Region

#Region " CheckableTreeView and ButtonSkin "
    <Fact>
    Public Sub CheckableTreeViewGlyphClicksToggleRadioAndCheckNodes()
        ' The tree is put on a shown form so that its nodes have real Bounds for clicking and
        ' painting.
        Using f As Form = ShowForm(New Rectangle(0, 0, 300, 200)), tree As New CheckableTreeView()
            tree.Bounds = New Rectangle(0, 0, 280, 180)
            f.Controls.Add(tree)
            Dim a As TreeNode = tree.Nodes.Add("A"), b As TreeNode = tree.Nodes.Add("B")
            Dim c As TreeNode = tree.Nodes.Add("C"), d As TreeNode = tree.Nodes.Add("D")
            ' A and B share one radio style; C is a checkbox; D is a checkbox with Enabled set to
            ' False.
            Dim radio As New CheckableTreeView.NodeStyle() With {.Kind = CheckableTreeView.NodeKind.RadioButton}
            tree.SetNodeStyle(a, radio)
            tree.SetNodeStyle(b, radio)
            tree.SetNodeStyle(c, New CheckableTreeView.NodeStyle() With {.Kind = CheckableTreeView.NodeKind.CheckBox})
            tree.SetNodeStyle(d, New CheckableTreeView.NodeStyle() With {.Kind = CheckableTreeView.NodeKind.CheckBox, .Enabled = False})
            a.Checked = True
            Application.DoEvents()

            ' x + 8 hits the 16 px glyph column left of the text; the later click at x + 20 hits
            ' the text.
            Dim clickGlyph As Action(Of TreeNode) = Sub(n) Raise(tree, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(n, MouseButtons.Left, 1, n.Bounds.X + 8, n.Bounds.Y + 4))
            ' Checking radio B unchecks A and selects B; clicking a checked radio again leaves it
            ' checked.
            clickGlyph(b)
            Assert.True(b.Checked)
            Assert.False(a.Checked)
            Assert.Same(b, tree.SelectedNode)
            clickGlyph(b)
            Assert.True(b.Checked)

            ' A checkbox toggles on each glyph click.
            clickGlyph(c)
            Assert.True(c.Checked)
            clickGlyph(c)
            Assert.False(c.Checked)
            ' A click on the text selects without toggling.
            Raise(tree, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(c, MouseButtons.Left, 1, c.Bounds.X + 20, c.Bounds.Y + 4))
            Assert.False(c.Checked)
            Assert.Same(c, tree.SelectedNode)
            ' A disabled node ignores the click.
            clickGlyph(d)
            Assert.False(d.Checked)
            Assert.Same(c, tree.SelectedNode)

            ' Node text is painted after the 16 px glyph column: in ForeColor, or grey when disabled.
            Using bmp As Bitmap = Paint(tree)
                ' Dark pixels mark text in ForeColor; the disabled node has none of them, but has
                ' pixels within 8 of GrayText.
                Dim dark As Func(Of Color, Boolean) = Function(px) px.A > 0 AndAlso px.R < 80 AndAlso px.G < 80
                Dim grey As Color = SystemColors.GrayText
                Assert.True(CountPixels(bmp, New Rectangle(a.Bounds.X + 16, a.Bounds.Y, 40, a.Bounds.Height), dark) > 0)
                Assert.Equal(0, CountPixels(bmp, New Rectangle(d.Bounds.X + 16, d.Bounds.Y, 40, d.Bounds.Height), dark))
                Assert.True(CountPixels(bmp, New Rectangle(d.Bounds.X + 16, d.Bounds.Y, 40, d.Bounds.Height), Function(px) Near(px, grey, 8)) > 0)
            End Using
        End Using
    End Sub

    ''' <summary>A 20x100 strip of five solid 20 px bands, each with its own 3x3 top-left corner colour.</summary>
    Private Shared ReadOnly BandColors As Color() = {Color.Red, Color.Lime, Color.Blue, Color.Yellow, Color.Cyan}

    Private Shared Function BandStrip() As Bitmap
        ' Each 20 px band is filled with its colour, then its top-left 3x3 is painted black, so
        ' corner handling shows up as black.
        Dim bmp As New Bitmap(20, 100)
        Using g As Graphics = Graphics.FromImage(bmp)
            For i As Integer = 0 To 4
                Using br As New SolidBrush(BandColors(i))
                    g.FillRectangle(br, 0, i * 20, 20, 20)
                End Using
                g.FillRectangle(Brushes.Black, 0, i * 20, 3, 3)
            Next
        End Using
        Return bmp
    End Function

    <Fact>
    Public Sub ButtonSkinStretchesABandKeepingItsCorners()
        Using strip As Bitmap = BandStrip(), skin As New ButtonSkin(strip, 5, 3, 0, 1, 2, 3, 4), canvas As New Bitmap(100, 40)
            ' A 100 px strip split for five buttons gives 20x20 parts.
            Assert.Equal(New Size(20, 20), skin.PartSize)
            Using g As Graphics = Graphics.FromImage(canvas)
                skin.DrawStretched(g, New Rectangle(0, 0, 100, 40), ButtonSkin.SkinPart.Top)
            End Using
            ' Band 1 (Lime) everywhere, edges included, but the 3x3 corner, which keeps its size.
            Assert.Equal(9, CountPixels(canvas, New Rectangle(0, 0, 3, 3), Function(c) c.ToArgb() = Color.Black.ToArgb()))
            Assert.Equal(0, CountPixels(canvas, New Rectangle(3, 3, 97, 37), Function(c) c.ToArgb() = Color.Black.ToArgb()))
            Dim lime As Func(Of Color, Boolean) = Function(c) c.ToArgb() = Color.Lime.ToArgb()
            ' The canvas holds 100 x 40 = 4000 pixels. Subtracting the lime found in the 6x6
            ' top-left square must leave 4000 - 36, so every pixel outside that square is lime.
            Assert.Equal(4000 - 36, CountPixels(canvas, New Rectangle(0, 0, 100, 40), lime) - CountPixels(canvas, New Rectangle(0, 0, 6, 6), lime))
        End Using
    End Sub

    <Fact>
    Public Sub ButtonSkinPartsPresetsAndChanges()
        Using strip As Bitmap = BandStrip(), skin As New ButtonSkin(strip, 5, 3, 0, 1, 2, 3, 4)
            ' DrawPart stretches the whole part, corner included: 3x3 becomes 15x6 on 100x40.
            Using canvas As New Bitmap(100, 40), g As Graphics = Graphics.FromImage(canvas)
                ' DrawPart scales the whole 20x20 part by 5 across and 2 down, so the 3x3 corner
                ' becomes 15x6 and (12, 4) falls inside it.
                skin.DrawPart(g, New Rectangle(0, 0, 100, 40), ButtonSkin.SkinPart.Right)
                Assert.Equal(Color.Black.ToArgb(), canvas.GetPixel(12, 4).ToArgb())
                Assert.Equal(Color.Cyan.ToArgb(), canvas.GetPixel(50, 20).ToArgb())
            End Using
            ' The short constructor gives the corners the center, left, right and center bands.
            Assert.Equal(Color.Red.ToArgb(), CType(skin.Parts(ButtonSkin.SkinPart.TopLeft), Bitmap).GetPixel(10, 10).ToArgb())
            Assert.Equal(Color.Yellow.ToArgb(), CType(skin.Parts(ButtonSkin.SkinPart.TopRight), Bitmap).GetPixel(10, 10).ToArgb())
            Assert.Equal(Color.Cyan.ToArgb(), CType(skin.Parts(ButtonSkin.SkinPart.BottomLeft), Bitmap).GetPixel(10, 10).ToArgb())

            ' RenderParts pre-stretches every part; drawing at that size copies it as is.
            skin.RenderParts(New Size(60, 30))
            Assert.Equal(New Size(60, 30), skin.Parts(ButtonSkin.SkinPart.Center).Size)
            Using canvas As New Bitmap(60, 30), g As Graphics = Graphics.FromImage(canvas)
                skin.DrawStretched(g, New Rectangle(0, 0, 60, 30), ButtonSkin.SkinPart.Center)
                ' At the rendered size nothing is scaled again, so the corner stays 3x3 at (2, 2)
                ' and the middle is the centre part's red.
                Assert.Equal(Color.Black.ToArgb(), canvas.GetPixel(2, 2).ToArgb())
                Assert.Equal(Color.Red.ToArgb(), canvas.GetPixel(30, 15).ToArgb())
            End Using

            ' Changes re-split and raise ImageChanged; a zero count is refused.
            Dim changes As Integer = 0
            AddHandler skin.ImageChanged, Sub() changes += 1
            ' Ten buttons over the 100 px strip give 10 px parts. This and clearing SourceImage
            ' each raise ImageChanged, for two in all.
            skin.ButtonCount = 10
            Assert.Equal(New Size(20, 10), skin.PartSize)
            skin.SourceImage = Nothing
            Assert.Null(skin.Parts(ButtonSkin.SkinPart.Top))
            Assert.Equal(2, changes)
            Assert.Throws(Of ArgumentException)(Sub() skin.ButtonCount = 0)
            ' The clone is taken from a fresh skin with the original settings, so its Top part is
            ' still lime.
            Dim copy As ButtonSkin = CType(New ButtonSkin(strip, 5, 3, 0, 1, 2, 3, 4).Clone(), ButtonSkin)
            Assert.Equal(Color.Lime.ToArgb(), CType(copy.Parts(ButtonSkin.SkinPart.Top), Bitmap).GetPixel(10, 10).ToArgb())
        End Using
        ' Preloaded styles are shared, Create builds a new one; None gives nothing.
        Assert.Same(ButtonSkin.Preloaded(ButtonSkin.SkinPreset.Green), ButtonSkin.Preloaded(ButtonSkin.SkinPreset.Green))
        Using fresh As ButtonSkin = ButtonSkin.Create(ButtonSkin.SkinPreset.Green)
            Assert.NotSame(ButtonSkin.Preloaded(ButtonSkin.SkinPreset.Green), fresh)
        End Using
        Assert.Null(ButtonSkin.Preloaded(ButtonSkin.SkinPreset.None))
    End Sub

    <Fact>
    Public Sub ButtonSkinResplitsOnIndexAndCountChangesAndFreesRenderedOverParts()
        Using strip As Bitmap = BandStrip(), skin As New ButtonSkin()
            ' The parameterless constructor, then SourceImage and the indices.
            skin.SourceImage = strip
            ' A 20 px part height from the 100 px strip means that, with only the image set, the
            ' strip is split into five.
            Assert.Equal(New Size(20, 20), skin.PartSize)
            skin.TopIndex = 2
            Assert.Equal(Color.Blue.ToArgb(), CType(skin.Parts(ButtonSkin.SkinPart.Top), Bitmap).GetPixel(10, 10).ToArgb())
            ' Fewer bands than an assigned index leave that part empty.
            skin.ButtonCount = 2
            Assert.Null(skin.Parts(ButtonSkin.SkinPart.Top))
            skin.TopIndex = 1
            Dim old As Image = skin.Parts(ButtonSkin.SkinPart.Top)
            skin.RenderParts(New Size(30, 30))
            ' RenderParts disposes the part it replaces; reading Width of a disposed Bitmap throws
            ' ArgumentException.
            Assert.Throws(Of ArgumentException)(Function() old.Width)
        End Using
    End Sub
#End Region

#Region " ControlDropDown "
    <Fact>
    Public Sub ControlDropDownShowsBelowClampedToTheRightEdge()
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' The form sits 20 px from the right of the working area, so a 300 px drop-down under the
        ' button would overrun; it is moved left to end at the right edge.
        Using f As Form = ShowForm(New Rectangle(area.Right - 120, area.Top + 100, 100, 60)), button As New Button(), content As New Panel()
            button.Bounds = New Rectangle(0, 0, 80, 20)
            f.Controls.Add(button)
            content.Size = New Size(300, 200)
            Using drop As New ControlDropDown(content)
                Assert.Same(content, drop.HostedControl)
                Assert.Equal(New Size(300, 200), drop.Size)
                drop.FocusOnOpen = False
                drop.ShowBelow(button)
                Application.DoEvents()
                Assert.True(drop.Visible)
                Assert.Equal(area.Right - 300, drop.Left)
                ' The drop-down's top is the button's bottom edge in screen coordinates.
                Assert.Equal(button.PointToScreen(New Point(0, 20)).Y, drop.Top)
                drop.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ControlDropDownFlipsAboveCopiesRegionAndDiesWithItsControl()
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' The form sits 80 px above the bottom of the working area, which leaves no room for 200
        ' px below the button.
        Using f As Form = ShowForm(New Rectangle(area.Left + 10, area.Bottom - 80, 100, 60)), button As New Button()
            button.Bounds = New Rectangle(0, 10, 80, 20)
            f.Controls.Add(button)
            Dim content As New Panel()
            content.Size = New Size(120, 200)
            ' The content is 120 wide but its region covers only the left 60 px; the drop-down
            ' takes that region, visible at (10, 10) but not at (100, 10).
            content.Region = New Region(New Rectangle(0, 0, 60, 200))
            Dim drop As New ControlDropDown(content)
            Assert.NotNull(drop.Region)
            Assert.True(drop.Region.IsVisible(10, 10))
            Assert.False(drop.Region.IsVisible(100, 10))
            drop.FocusOnOpen = False
            drop.ShowBelow(button)
            Application.DoEvents()
            ' No room below: the bottom of the drop-down meets the top of the button.
            Assert.Equal(button.PointToScreen(Point.Empty).Y - 200, drop.Top)
            ' Above or below, the drop-down's left edge stays aligned with the button's left edge.
            Assert.Equal(button.PointToScreen(Point.Empty).X, drop.Left)
            drop.Close()
            ' The drop-down is never disposed directly; disposing the hosted control disposes it.
            content.Dispose()
            Assert.True(drop.IsDisposed)
        End Using
    End Sub
#End Region

#Region " ControlArranger "
    <Fact>
    Public Sub ControlArrangerReflowsGroupWhenOneControlGrows()
        Using b1 As New Button(), b2 As New Button(), b3 As New Button(), arranger As New ControlArranger()
            ' The buttons start 6 px apart, which equals a Button's default margins of 3 on each
            ' side.
            b1.Bounds = New Rectangle(10, 10, 50, 20)
            b2.Bounds = New Rectangle(66, 10, 50, 20)
            b3.Bounds = New Rectangle(122, 10, 50, 20)
            Dim group As Integer = 1
            ' All three share index 1 in groups 1, 2 and 3, so each follows the one before it.
            For Each b As Button In {b1, b2, b3}
                arranger.SetArrangeGroupIndex(b, 1)
                arranger.SetArrangeGroup(b, group)
                group += 1
            Next
            b1.Width += 20
            ' b1 grows to 70 px wide, with its right edge at 80, so b2 moves to 86 and b3 to 86 +
            ' 50 + 6 = 142; tops are not changed.
            Assert.Equal(b1.Right + 6, b2.Left)
            Assert.Equal(b2.Right + 6, b3.Left)
            Assert.Equal(10, b2.Top)
            ' Growing b2 moves only what comes after it.
            b2.Width = 100
            Assert.Equal(10, b1.Left)
            Assert.Equal(b2.Right + 6, b3.Left)
        End Using
    End Sub

    <Fact>
    Public Sub ControlArrangerSharesLinesStacksVerticallyAndHonoursInitAndRemoval()
        Using a As New Label(), b As New Label(), c As New Label(), arranger As New ControlArranger()
            a.Bounds = New Rectangle(0, 0, 40, 20)
            b.Bounds = New Rectangle(0, 50, 40, 20)
            c.Bounds = New Rectangle(0, 90, 40, 20)
            a.Margin = New Padding(2) : b.Margin = New Padding(5) : c.Margin = New Padding(5)
            arranger.ArrangeVertically = True
            ' A is in group 1; B and C are both in group 2, so they share one line.
            arranger.SetArrangeGroup(a, 1) : arranger.SetArrangeGroupIndex(a, 2)
            arranger.SetArrangeGroup(b, 2) : arranger.SetArrangeGroupIndex(b, 2)
            arranger.SetArrangeGroup(c, 2) : arranger.SetArrangeGroupIndex(c, 2)
            ' MaxGroupIndex is the highest index assigned, here 2.
            Assert.Equal(2, arranger.MaxGroupIndex)

            ' Between BeginInit and EndInit, size changes do not move the others.
            arranger.BeginInit()
            a.Height = 30
            Assert.Equal(50, b.Top)
            arranger.EndInit()

            a.Height = 40
            ' Below a by a's bottom margin and b's top margin; c shares b's line.
            Assert.Equal(40 + 2 + 5, b.Top)
            Assert.Equal(b.Top, c.Top)

            ' Index 0 takes a control out: it no longer drives the others.
            arranger.SetArrangeGroupIndex(a, 0)
            Assert.Equal(0, arranger.GetArrangeGroup(a))
            a.Height = 10
            ' Once A is taken out, shrinking it to 10 leaves B at 47.
            Assert.Equal(47, b.Top)
        End Using
    End Sub
#End Region

#Region " ListViewSorter "
    ''' <summary>The settings list: ListViewSorter.Create(LV), then header clicks, renumbering on ColumnSorted.</summary>
    <Fact>
    Public Sub ListViewSorterSortsOnColumnClickAndReversesOnSecondClick()
        Using lv As New UserListView()
            lv.View = View.Details
            lv.Columns.Add("#") : lv.Columns.Add("Name")
            ' CreateControl gives the list a handle before the sorter is attached and rows are
            ' added.
            lv.CreateControl()
            Dim sorter As ListViewSorter = ListViewSorter.Create(lv)
            lv.Sort()
            ' Rows keep the order they are added in until a header is clicked.
            Dim names As String() = {"b", "C", "a"}.Concat(Enumerable.Range(10, 30).Select(Function(i) "n" & i)).ToArray()
            For Each name As String In names
                lv.Items.Add(New ListViewItem({"", name}))
            Next
            Dim shown As Func(Of String()) = Function() lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
            Assert.Equal(names, shown())
            Dim sorted As New List(Of Integer)
            ' After each sort the handler renumbers the first column from 1.
            AddHandler sorter.ColumnSorted, Sub(s, e)
                                                sorted.Add(e.Column)
                                                For Each item As ListViewItem In lv.Items
                                                    item.Text = CStr(item.Index + 1)
                                                Next
                                            End Sub
            Dim ascending As String() = {"a", "b", "C"}.Concat(names.Skip(3)).ToArray()
            lv.ClickColumn(1)
            Assert.Equal(ascending, shown())
            Assert.Equal(Enumerable.Range(1, names.Length).Select(Function(i) CStr(i)).ToArray(), ItemTexts(lv))
            lv.ClickColumn(1)
            Assert.Equal(ascending.Reverse().ToArray(), shown())
            ' Both sorts were on column 1, and ColumnSorted reported each one.
            Assert.Equal({1, 1}, sorted.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ListViewSorterKindsCancelAndVirtualMode()
        Using lv As New UserListView()
            lv.View = View.Details
            lv.Columns.Add("n") : lv.Columns.Add("date") : lv.Columns.Add("flag")
            lv.CreateControl()
            ' One kind per column, in order: numbers, dates and check state.
            Dim sorter As ListViewSorter = ListViewSorter.Create(lv, ListViewSorter.SortKind.Numeric, ListViewSorter.SortKind.Date, ListViewSorter.SortKind.Checked)
            ' The dates, in order of time, are d2, d1 and d3, so sorting by date puts the rows in
            ' the same order as sorting by number.
            Dim d1 As String = New Date(2020, 5, 1).ToString(), d2 As String = New Date(2019, 12, 31).ToString(), d3 As String = New Date(2021, 1, 2).ToString()
            lv.Items.Add(New ListViewItem({"10", d1, ""}))
            lv.Items.Add(New ListViewItem({"9", d2, ""}) With {.Checked = True})
            lv.Items.Add(New ListViewItem({"100", d3, ""}))

            lv.ClickColumn(0)
            ' Compared as numbers, 9 < 10 < 100, where text order would give "10", "100", "9".
            Assert.Equal({"9", "10", "100"}, ItemTexts(lv))
            lv.ClickColumn(0)
            Assert.Equal({"100", "10", "9"}, ItemTexts(lv))
            ' Another column keeps the direction (descending here).
            lv.ClickColumn(1)
            ' A click on another column keeps the current direction, here descending.
            Assert.Equal({"100", "10", "9"}, ItemTexts(lv))
            lv.ClickColumn(1)
            Assert.Equal({"9", "10", "100"}, ItemTexts(lv))
            ' With ascending order in effect, the one checked row, "9", sorts last.
            lv.ClickColumn(2)
            Assert.Equal("9", lv.Items(2).Text)

            ' A cancelled ColumnSorting leaves order and state alone and raises no ColumnSorted.
            Dim sortedCount As Integer = 0
            AddHandler sorter.ColumnSorted, Sub(s, e) sortedCount += 1
            Dim cancel As ListViewSorter.ColumnSortingHandler = Sub(s, e)
                                                                   ' The event reports the kind of the clicked column:
                                                                   ' Numeric for column 0.
                                                                   Assert.Equal(ListViewSorter.SortKind.Numeric, e.Kind)
                                                                   e.Cancel = True
                                                               End Sub
            AddHandler sorter.ColumnSorting, cancel
            Dim before As String() = ItemTexts(lv)
            lv.ClickColumn(0)
            Assert.Equal(before, ItemTexts(lv))
            Assert.Equal(0, sortedCount)
            RemoveHandler sorter.ColumnSorting, cancel
        End Using

        ' Virtual mode: the handler supplies the items, which are sorted in place.
        Using lv As New UserListView()
            ' In virtual mode the list has no items of its own; VirtualCollectionRequest hands
            ' over the list of rows, which is then sorted in place by text.
            Dim rows As New List(Of ListViewItem) From {New ListViewItem("b"), New ListViewItem("a"), New ListViewItem("c")}
            lv.VirtualMode = True
            lv.VirtualListSize = rows.Count
            AddHandler lv.RetrieveVirtualItem, Sub(s, e) e.Item = rows(e.ItemIndex)
            Dim sorter As ListViewSorter = ListViewSorter.Create(lv)
            AddHandler sorter.VirtualCollectionRequest, Sub(s As Object, ByRef items As ICollection(Of ListViewItem)) items = rows
            lv.ClickColumn(0)
            Assert.Equal({"a", "b", "c"}, rows.Select(Function(i) i.Text).ToArray())
        End Using
    End Sub
#End Region

#Region " ListViewDragReorder "
    Private Shared Function DragList(ByVal f As Form) As UserListView
        Dim lv As New UserListView()
        lv.View = View.Details
        ' The list is 200x150 with four rows, leaving empty space below the last row for the drop
        ' tests.
        lv.Bounds = New Rectangle(0, 0, 200, 150)
        lv.Columns.Add("Name", 150)
        For Each name As String In {"one", "two", "three", "four"}
            lv.Items.Add(name)
        Next
        f.Controls.Add(lv)
        ListViewDragReorder.AttachDragHandlers(lv)
        Application.DoEvents()
        Return lv
    End Function

    <Fact>
    Public Sub ListViewDragReorderDropsRowOnUpperHalfOfFirstRow()
        Using f As Form = ShowForm(New Rectangle(50, 50, 220, 170))
            Dim lv As UserListView = DragList(f)
            Dim dragged As ListViewItem = lv.Items(2)
            dragged.Selected = True
            Dim target As Rectangle = lv.Items(0).Bounds
            ' A drop on the upper half of a row inserts before it; the moved item is the same
            ' object and stays selected.
            lv.DropAt(dragged, New Point(target.X + 10, target.Y + 1))
            Assert.Equal({"three", "one", "two", "four"}, ItemTexts(lv))
            Assert.Same(dragged, lv.Items(0))
            Assert.True(dragged.Selected)
        End Using
    End Sub

    <Fact>
    Public Sub ListViewDragReorderDropsAfterLowerHalfAtEndsAndOnlyListItems()
        Using f As Form = ShowForm(New Rectangle(50, 50, 220, 170))
            Dim lv As UserListView = DragList(f)
            Dim target As Rectangle = lv.Items(2).Bounds
            ' A drop on the lower half of row 2 ("three") puts the dragged "one" after it.
            lv.DropAt(lv.Items(0), New Point(target.X + 10, target.Bottom - 1))
            Assert.Equal({"two", "three", "one", "four"}, ItemTexts(lv))
            ' Below the rows: to the end; above the list: to the top.
            lv.DropAt(lv.Items(0), New Point(10, 140))
            Assert.Equal({"three", "one", "four", "two"}, ItemTexts(lv))
            lv.DropAt(lv.Items(3), New Point(10, -5))
            Assert.Equal({"two", "three", "one", "four"}, ItemTexts(lv))
            ' Other data is neither accepted nor moved.
            Dim enter As New DragEventArgs(New DataObject("text"), 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy)
            ' Drag-enter with text sets the effect to None; with a ListViewItem it sets Move.
            lv.DragEnterWith(enter)
            Assert.Equal(DragDropEffects.None, enter.Effect)
            enter = New DragEventArgs(New DataObject(lv.Items(0)), 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy)
            lv.DragEnterWith(enter)
            Assert.Equal(DragDropEffects.Move, enter.Effect)
            ' Dropping data that is not a ListViewItem leaves the order as it was.
            lv.DropAt("text", New Point(10, -5))
            Assert.Equal({"two", "three", "one", "four"}, ItemTexts(lv))
            ' Detached: drops do nothing.
            ListViewDragReorder.DetachDragHandlers(lv)
            ' After DetachDragHandlers the drop handler no longer reorders.
            lv.DropAt(lv.Items(3), New Point(10, -5))
            Assert.Equal({"two", "three", "one", "four"}, ItemTexts(lv))
        End Using
    End Sub
#End Region

#Region " PatternHelperButton "
    Private Shared Function PatternMenu(ByVal button As PatternHelperButton) As ContextMenuStrip
        ' The menu is held in a private field, read here by reflection.
        Return CType(GetType(PatternHelperButton).GetField("_ctxExpression", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(button), ContextMenuStrip)
    End Function

    ''' <summary>Clicks the button, then the menu item with this text, as a user does with the mouse.</summary>
    Private Shared Sub Choose(ByVal button As PatternHelperButton, ByVal text As String)
        Dim menu As ContextMenuStrip = PatternMenu(button)
        ' Clicking opens the menu; the item is then hit with move, down and up at its middle, as a
        ' mouse would, and the menu must close.
        Raise(button, "OnClick", EventArgs.Empty)
        Application.DoEvents()
        Assert.True(menu.Visible)
        Dim item As Rectangle = menu.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = text).Bounds
        Dim click As New MouseEventArgs(MouseButtons.Left, 1, item.X + 5, item.Y + item.Height \ 2, 0)
        Raise(menu, "OnMouseMove", click)
        Raise(menu, "OnMouseDown", click)
        Raise(menu, "OnMouseUp", click)
        Application.DoEvents()
        Assert.False(menu.Visible)
    End Sub

    <Fact>
    Public Sub PatternHelperButtonPastesChosenTokenAndPlacesCaret()
        Using f As Form = ShowForm(New Rectangle(0, 0, 300, 100)), box As New TextBox(), button As New PatternHelperButton()
            f.Controls.Add(box)
            button.Left = 200
            f.Controls.Add(button)
            button.PatternMode = PatternHelperButton.PatternKind.Regex
            button.TargetTextBox = box
            box.Text = "ab"
            ' The caret is placed at the end of "ab".
            box.SelectionStart = 2
            Dim chosen As New List(Of Tuple(Of String, Integer))
            AddHandler button.ExpressionSeleted, Sub(s, e, offset) chosen.Add(Tuple.Create(e, offset))

            Choose(button, "[ ]  Any one character in set")
            ' The token "[ ]" is pasted without its space, and the caret goes between the
            ' brackets: position 3, reported as offset 1.
            Assert.Equal("ab[]", box.Text)
            Assert.Equal(3, box.SelectionStart)
            Assert.Equal({Tuple.Create("[]", 1)}, chosen.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub PatternHelperButtonMenuFollowsModeAndTokensWithoutSpaceOrTarget()
        Using f As Form = ShowForm(New Rectangle(0, 0, 300, 100)), button As New PatternHelperButton(), box As New TextBox()
            f.Controls.Add(button)
            Dim menu As ContextMenuStrip = PatternMenu(button)
            Dim tokens As Func(Of String()) = Function() menu.Items.OfType(Of ToolStripMenuItem)().Select(Function(i) CStr(i.Tag)).ToArray()
            ' Wildcard mode is the default, and its six tokens are read from the items' Tags.
            Assert.Equal({"*", "?", "#", "[ ]", "[! ]", "\"}, tokens())
            button.PatternMode = PatternHelperButton.PatternKind.Regex
            ' Regex mode rebuilds the menu with 16 tokens split by 3 separators.
            Assert.Equal(16, tokens().Length)
            Assert.Equal(3, menu.Items.OfType(Of ToolStripSeparator)().Count())
            button.PatternMode = PatternHelperButton.PatternKind.Wildcard

            Dim chosen As New List(Of Tuple(Of String, Integer))
            AddHandler button.ExpressionSeleted, Sub(s, e, offset) chosen.Add(Tuple.Create(e, offset))
            ' No target text box: the event still carries the token and its caret offset.
            Choose(button, "[! ]  Any one character not in set")
            ' A token without a space replaces the selection and leaves the caret after it.
            f.Controls.Add(box)
            box.Text = "x"
            box.SelectionStart = 0
            box.SelectionLength = 1
            button.TargetTextBox = box
            Choose(button, "*  Zero or more")
            Assert.Equal("*", box.Text)
            Assert.Equal(1, box.SelectionStart)
            ' With no target the event still fires for "[!]" with offset 2, after "[!". "*" has no
            ' space, so it replaces the selected "x", leaves the caret after it and reports offset
            ' -1.
            Assert.Equal({Tuple.Create("[!]", 2), Tuple.Create("*", -1)}, chosen.ToArray())
        End Using
    End Sub
#End Region

End Class
