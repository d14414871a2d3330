Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

' GraphicsUtil's managed geometry, region, path and image helpers.
Public Class DrawingTests

    ''' <summary>
    ''' Converting one side to Integer makes each channel difference signed, so a channel below the
    ''' expected one gives a negative number that Math.Abs folds back before it is compared with the
    ''' tolerance; the tolerance absorbs blending from interpolation and anti-aliasing.
    ''' </summary>
    Private Shared Function Near(ByVal c As Color, ByVal expected As Color, ByVal tolerance As Integer) As Boolean
        Return Math.Abs(CInt(c.A) - expected.A) <= tolerance AndAlso Math.Abs(CInt(c.R) - expected.R) <= tolerance AndAlso Math.Abs(CInt(c.G) - expected.G) <= tolerance AndAlso Math.Abs(CInt(c.B) - expected.B) <= tolerance
    End Function

    <Fact>
    Public Sub GeometryContainmentRoundingAndFitting()
        Dim outer As New Rectangle(0, 0, 10, 10)
        ' Contains takes the inner rectangle first and the container second: (1, 1, 5, 5) ends at
        ' (6, 6), well inside (0, 0)-(10, 10).
        Assert.True(GraphicsUtil.Contains(New Rectangle(1, 1, 5, 5), outer))
        ' Edges that coincide count as contained, so a rectangle contains itself.
        Assert.True(GraphicsUtil.Contains(outer, outer))
        ' X 5 plus width 6 ends at 11, one past the container's right edge of 10.
        Assert.False(GraphicsUtil.Contains(New Rectangle(5, 5, 6, 5), outer))
        ' Starts at x -1, left of the container.
        Assert.False(GraphicsUtil.Contains(New Rectangle(-1, 2, 3, 3), outer))
        Assert.True(GraphicsUtil.ContainsF(New RectangleF(0.5F, 0.5F, 9.5F, 9.5F), outer))
        Assert.False(GraphicsUtil.ContainsF(New RectangleF(0.5F, 0.5F, 9.6F, 9.5F), outer))

        ' By default the edges are inside, so x 10 on the right edge passes (unlike
        ' Rectangle.Contains), while 11 is outside.
        Assert.True(GraphicsUtil.PointInRectangle(New Point(10, 5), outer))
        Assert.False(GraphicsUtil.PointInRectangle(New Point(11, 5), outer))
        ' With False the edges are excluded: both x 10 and x 0 fail, and only a point strictly
        ' inside such as (1, 9) passes.
        Assert.False(GraphicsUtil.PointInRectangle(New Point(10, 5), outer, False))
        Assert.False(GraphicsUtil.PointInRectangle(New Point(0, 5), outer, False))
        Assert.True(GraphicsUtil.PointInRectangle(New Point(1, 9), outer, False))

        ' Each field is rounded on its own, and half values go to the even neighbour: X 0.5 gives
        ' 0, Y 1.5 gives 2, width 2.5 gives 2, height 3.6 gives 4.
        Assert.Equal(New Rectangle(0, 2, 2, 4), GraphicsUtil.RoundToRectangle(New RectangleF(0.5F, 1.5F, 2.5F, 3.6F)))

        ' The longer side becomes the limit and the other keeps the ratio: 1600x900 at factor 0.5
        ' gives 800x450. A square goes to 800x800, and 400x300, already within 800, is left as it
        ' is.
        Assert.Equal(New Size(800, 450), GraphicsUtil.ScaleToMaxSide(New Size(1600, 900), 800))
        Assert.Equal(New Size(450, 800), GraphicsUtil.ScaleToMaxSide(New Size(900, 1600), 800))
        Assert.Equal(New Size(800, 800), GraphicsUtil.ScaleToMaxSide(New Size(1000, 1000), 800))
        Assert.Equal(New Size(400, 300), GraphicsUtil.ScaleToMaxSide(New Size(400, 300), 800))

        Dim bounds As New Size(800, 600)
        ' The smaller of the two ratios wins: 2000x1000 has 800/2000 = 0.4 and 600/1000 = 0.6, so
        ' 0.4 gives 800x400; 1000x2000 uses 0.3 and gives 300x600; 1000x300 uses 0.8 and gives
        ' 800x240; 300x900 uses 2/3 and gives 200x600.
        Assert.Equal(New Size(800, 400), GraphicsUtil.FitSizeWithin(New Size(2000, 1000), bounds))
        Assert.Equal(New Size(300, 600), GraphicsUtil.FitSizeWithin(New Size(1000, 2000), bounds))
        Assert.Equal(New Size(800, 240), GraphicsUtil.FitSizeWithin(New Size(1000, 300), bounds))
        Assert.Equal(New Size(200, 600), GraphicsUtil.FitSizeWithin(New Size(300, 900), bounds))
        ' 300x200 could grow to 800x533 but comes back unchanged, so a size that already fits is
        ' never enlarged.
        Assert.Equal(New Size(300, 200), GraphicsUtil.FitSizeWithin(New Size(300, 200), bounds))
    End Sub

    <Fact>
    Public Sub BitmapToRegionKeepsPixelsThatAreNotTheKeyColour()
        ' Every pixel starts as the key colour; the four SetPixel calls below then mark the pixels
        ' the region should keep.
        Using bmp As New Bitmap(4, 2, PixelFormat.Format32bppArgb)
            For y As Integer = 0 To 1
                For x As Integer = 0 To 3
                    bmp.SetPixel(x, y, Color.Magenta)
                Next
            Next
            bmp.SetPixel(1, 0, Color.Red) : bmp.SetPixel(2, 0, Color.Red)
            ' Green next to red shows that any colour other than the key is kept, not just one.
            bmp.SetPixel(0, 1, Color.Red) : bmp.SetPixel(3, 1, Color.Green)
            Using r As Region = GraphicsUtil.BitmapToRegion(bmp, Color.Magenta)
                ' Indexed (y, x), one row per bitmap row, mirroring the pixels set above.
                Dim inside As Boolean(,) = {{False, True, True, False}, {True, False, False, True}}
                For y As Integer = 0 To 1
                    For x As Integer = 0 To 3
                        ' Sampling at the pixel centre (x + 0.5, y + 0.5) avoids asking about a
                        ' point on a region's boundary.
                        Assert.Equal(inside(y, x), r.IsVisible(x + 0.5F, y + 0.5F))
                    Next
                Next
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RoundedPathsRoundOnlyTheirCorners()
        ' A 100x40 rectangle with radius 10, so a point one pixel in from any corner lies outside
        ' a rounded arc.
        Dim rect As New Rectangle(0, 0, 100, 40)
        Using full As GraphicsPath = GraphicsUtil.RoundedRectanglePath(rect, 10),
              top As GraphicsPath = GraphicsUtil.RoundedTopPath(rect, 10),
              bottom As GraphicsPath = GraphicsUtil.RoundedBottomPath(rect, 10)
            ' Each path keeps the centre and points just inside the edge midpoints, and its bounds
            ' stay exactly the rectangle, so rounding neither grows nor shrinks the outline.
            For Each p As GraphicsPath In {full, top, bottom}
                Assert.True(p.IsVisible(50, 20))
                Assert.True(p.IsVisible(1, 20))
                Assert.True(p.IsVisible(50, 1))
                Assert.Equal(New RectangleF(0, 0, 100, 40), p.GetBounds())
            Next
            ' Corner points: top-left, top-right, bottom-left, bottom-right.
            Dim corners As PointF() = {New PointF(1, 1), New PointF(99, 1), New PointF(1, 39), New PointF(99, 39)}
            ' The full path rounds all four corners; the top path rounds only the top two, so its
            ' bottom corners stay filled, and the bottom path the reverse.
            Assert.Equal({False, False, False, False}, corners.Select(Function(c) full.IsVisible(c)).ToArray())
            Assert.Equal({False, False, True, True}, corners.Select(Function(c) top.IsVisible(c)).ToArray())
            Assert.Equal({True, True, False, False}, corners.Select(Function(c) bottom.IsVisible(c)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ReplaceColorWithTransparentClearsExactArgbMatchesOnly()
        ' Exact red, half-alpha red and blue, to show that only a full ARGB match is cleared.
        Using bmp As New Bitmap(3, 1, PixelFormat.Format32bppArgb)
            bmp.SetPixel(0, 0, Color.Red)
            bmp.SetPixel(1, 0, Color.FromArgb(128, 255, 0, 0))
            bmp.SetPixel(2, 0, Color.Blue)
            GraphicsUtil.ReplaceColorWithTransparent(bmp, Color.Red)
            ' Colours are compared through ToArgb because Color equality also weighs whether a
            ' colour is a named one.
            Assert.Equal(Color.Transparent.ToArgb(), bmp.GetPixel(0, 0).ToArgb())
            ' Same RGB as red but alpha 128, so it is not a match and stays as it was.
            Assert.Equal(Color.FromArgb(128, 255, 0, 0).ToArgb(), bmp.GetPixel(1, 0).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(2, 0).ToArgb())
        End Using
    End Sub

    ''' <summary>A 20x20 image: red, green, blue and yellow 10x10 quarters.</summary>
    Private Shared Function Quarters() As Bitmap
        ' Lime is used for the green quarter because it is full-intensity green, matching what
        ' Near compares against.
        Dim bmp As New Bitmap(20, 20, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.FillRectangle(Brushes.Red, 0, 0, 10, 10)
            g.FillRectangle(Brushes.Lime, 10, 0, 10, 10)
            g.FillRectangle(Brushes.Blue, 0, 10, 10, 10)
            g.FillRectangle(Brushes.Yellow, 10, 10, 10, 10)
        End Using
        Return bmp
    End Function

    <Fact>
    Public Sub ResizeCropAndClipImages()
        Using src As Bitmap = Quarters()
            ' Upscaling by 4 across and 2 down makes each quarter 40x20; the samples sit at the
            ' quarter centres, far from the seams where interpolation blends colours.
            Using big As Bitmap = GraphicsUtil.ResizeImage(src, 80, 40)
                Assert.Equal(New Size(80, 40), big.Size)
                Assert.True(Near(big.GetPixel(20, 10), Color.Red, 10))
                Assert.True(Near(big.GetPixel(60, 10), Color.Lime, 10))
                Assert.True(Near(big.GetPixel(20, 30), Color.Blue, 10))
                Assert.True(Near(big.GetPixel(60, 30), Color.Yellow, 10))
            End Using

            ' The crop covers source x 10..19 and y 5..14: crop (5, 2) is source (15, 7) in the
            ' lime quarter and crop (5, 7) is source (15, 12) in the yellow one.
            Using crop As Bitmap = GraphicsUtil.CropImage(src, New Rectangle(10, 5, 10, 10))
                Assert.Equal(New Size(10, 10), crop.Size)
                Assert.Equal(Color.Lime.ToArgb(), crop.GetPixel(5, 2).ToArgb())
                Assert.Equal(Color.Yellow.ToArgb(), crop.GetPixel(5, 7).ToArgb())
            End Using
            ' Past the image edge the crop stays transparent.
            Using crop As Bitmap = GraphicsUtil.CropImage(src, New Rectangle(15, 15, 10, 10))
                ' Only a 5x5 corner overlaps the source: crop (2, 2) is source (17, 17), yellow,
                ' while crop (8, 8) would be source (23, 23), past the edge.
                Assert.Equal(Color.Yellow.ToArgb(), crop.GetPixel(2, 2).ToArgb())
                Assert.Equal(0, crop.GetPixel(8, 8).A)
            End Using
            ' A zero-width crop rectangle is refused with an ArgumentException or a subclass of
            ' it.
            Assert.ThrowsAny(Of ArgumentException)(Function() GraphicsUtil.CropImage(src, New Rectangle(0, 0, 0, 5)))

            Using path As New GraphicsPath()
                ' The result takes the path's bounds, 16x16, with its origin at source (2, 2):
                ' clip (5, 5) is source (7, 7), red, and clip (11, 11) is source (13, 13), yellow,
                ' while the box corners lie outside the ellipse and stay transparent.
                path.AddEllipse(2, 2, 16, 16)
                Using clip As Bitmap = GraphicsUtil.ClipImageToPath(src, path)
                    Assert.Equal(New Size(16, 16), clip.Size)
                    Assert.Equal(0, clip.GetPixel(0, 0).A)
                    Assert.Equal(0, clip.GetPixel(15, 15).A)
                    Assert.Equal(Color.Red.ToArgb(), clip.GetPixel(5, 5).ToArgb())
                    Assert.Equal(Color.Yellow.ToArgb(), clip.GetPixel(11, 11).ToArgb())
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DrawImageCenteredFitsAndCentresInTheControl()
        ' A 400x100 image in a 200x100 control scales by min(200/400, 100/100) = 0.5 to 200x50 and
        ' is centred at y (100 - 50) / 2 = 25, covering rows 25 to 74.
        Using control As New Panel(), img As New Bitmap(400, 100), canvas As New Bitmap(200, 100)
            ' The fit uses the control's size, not the canvas; the panel is never shown, so only
            ' its Size matters.
            control.Size = New Size(200, 100)
            Using g As Graphics = Graphics.FromImage(img)
                g.Clear(Color.Red)
            End Using
            Using g As Graphics = Graphics.FromImage(canvas)
                GraphicsUtil.DrawImageCentered(g, control, img)
            End Using
            ' Drawn 200x50 at (0, 25).
            Assert.Equal(0, canvas.GetPixel(100, 22).A)
            ' Samples sit a few pixels in from the drawn edges, at 27 and 72, and out from them,
            ' at 22 and 77, so anti-aliased border rows are never tested.
            Assert.True(Near(canvas.GetPixel(100, 27), Color.Red, 10))
            Assert.True(Near(canvas.GetPixel(3, 50), Color.Red, 10))
            Assert.True(Near(canvas.GetPixel(100, 72), Color.Red, 10))
            Assert.Equal(0, canvas.GetPixel(100, 77).A)
        End Using
    End Sub

End Class
