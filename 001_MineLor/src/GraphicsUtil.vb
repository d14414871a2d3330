''' <summary>
''' Collects shared drawing helpers, a value type that packs a hotkey into one Integer, and a window
''' that registers system hotkeys. GraphicsUtil's helpers feed one another: FitSizeWithin sizes
''' images for DrawImageCentered, RoundToRectangle and CropImage finish ClipImageToPath, and
''' GetMouseCorner, OppositeCorner and CornerPosition chain into MouseCornerPosition. The helpers
''' that reach GDI through a Graphics take its device context with GetHdc and hand it back with
''' ReleaseHdc before returning. HotKey puts modifiers in the high 16 bits and the key in the low 16
''' bits of an Integer. HotKeyWindow sends that Integer to its own WndProc, which registers it under
''' an id equal to the next index of two parallel lists, and routes later presses back by that id.
''' </summary>
Public NotInheritable Class GraphicsUtil

#Region "Ham ho tro Rect"
    ''' <summary>
    ''' Kiem tra hinh chu nhat A co nam trong hinh chu nhat B hay ko
    ''' </summary>
    ''' <param name="inner">Vung chu nhat A</param>
    ''' <param name="outer">Vung chu nhat B</param>
    ''' <returns>Ket qua kiem tra</returns>
    Public Shared Function Contains(ByVal inner As Rectangle, ByVal outer As Rectangle) As Boolean
        ' Returns False as soon as any edge of inner sticks out past outer, so equal edges count
        ' as contained. E.g. inner (10,10,5,5) in outer (0,0,20,20) passes, since 0≤10 and 20≥15
        ' on both axes.
        If outer.X > inner.X OrElse outer.X + outer.Width < inner.X + inner.Width OrElse outer.Y > inner.Y OrElse outer.Y + outer.Height < inner.Y + inner.Height Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Kiem tra hinh chu nhat A co nam trong hinh chu nhat B hay ko
    ''' </summary>
    ''' <param name="inner">Vung chu nhat A</param>
    ''' <param name="outer">Vung chu nhat B</param>
    ''' <returns>Ket qua kiem tra</returns>
    Public Shared Function ContainsF(ByVal inner As RectangleF, ByVal outer As RectangleF) As Boolean
        ' Same test as Contains, written positively with Right and Bottom, so a rectangle contains
        ' itself.
        If outer.X <= inner.X AndAlso outer.Right >= inner.Right AndAlso outer.Y <= inner.Y AndAlso outer.Bottom >= inner.Bottom Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Kiem tra 1 diem co nam trong vung hinh chu nhat hay ko
    ''' </summary>
    ''' <param name="point">Diem can kiem tra</param>
    ''' <param name="rect">Hinh chu nhat</param>
    ''' <param name="includeEdge">Xet truong hop diem nam tren canh chu nhat</param>
    Public Shared Function PointInRectangle(ByVal point As Point, ByVal rect As Rectangle, Optional ByVal includeEdge As Boolean = True) As Boolean
        ' With includeEdge the far edges X+Width and Y+Height count as inside, one pixel past what
        ' Rectangle.Contains accepts: for rect (0,0,10,10) the point (10,5) is inside here.
        If includeEdge Then
            If (point.X < rect.X) OrElse (point.Y < rect.Y) OrElse (point.X > rect.X + rect.Width) OrElse (point.Y > rect.Y + rect.Height) Then
                Return False
            End If
        Else
            ' Without edges every border coordinate is outside: for rect (0,0,10,10), both (0,5)
            ' and (10,5) fail, which leaves 1 to 9 on each axis.
            If point.X <= rect.X OrElse point.Y <= rect.Y OrElse point.X >= rect.X + rect.Width OrElse point.Y >= rect.Y + rect.Height Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' chuyen kieu RectangleF thanh Rectangle
    ''' </summary>
    ''' <param name="rect">hinh chu nhat can chuyen</param>
    ''' <returns>hinh chu nhat</returns>
    Public Shared Function RoundToRectangle(ByVal rect As RectangleF) As Rectangle
        ' Each field is converted separately with CInt, which rounds halves to even: X 2.5 becomes
        ' 2 and 3.5 becomes 4, so Right may differ from a rounded rect.Right.
        Return New Rectangle(CInt(rect.X), CInt(rect.Y), CInt(rect.Width), CInt(rect.Height))
    End Function
    ''' <summary>
    ''' Builds a region of all pixels whose ARGB value differs from transparentColor, one row at a
    ''' time, as runs one pixel high.
    ''' </summary>
    Public Shared Function BitmapToRegion(ByVal bitmap As Bitmap, ByVal transparentColor As Color) As Region
        Dim _GraphicsPath As Drawing2D.GraphicsPath
        Dim _intHeight As Integer
        Dim _intWidth As Integer
        Dim _intY As Integer
        Dim _intX2 As Integer
        Dim _intX As Integer
        Dim _intX1 As Integer
        Dim _RegionResult As Region

        _intHeight = bitmap.Height
        _intWidth = bitmap.Width
        ' Gets one rectangle for each horizontal run of opaque pixels. E.g. a row at y=3 of
        ' transparent, transparent, opaque, opaque, transparent adds (2,3,2,1).
        _GraphicsPath = New Drawing2D.GraphicsPath
        For _intY = 0 To _intHeight - 1
            For _intX = 0 To _intWidth - 1
                ' Colors are compared as whole ARGB integers, so a pixel with the same RGB but a
                ' different alpha is kept.
                If bitmap.GetPixel(_intX, _intY).ToArgb() <> transparentColor.ToArgb() Then
                    _intX1 = _intX
                    ' The While leaves _intX on the first transparent pixel or at the width. The
                    ' For's Next then skips that pixel, which cannot start a run anyway.
                    While (_intX < _intWidth) AndAlso bitmap.GetPixel(_intX, _intY).ToArgb() <> transparentColor.ToArgb()
                        _intX += 1
                    End While
                    _intX2 = _intX
                    _GraphicsPath.AddRectangle(New Rectangle(_intX1, _intY, _intX2 - _intX1, 1))
                End If
            Next
        Next
        ' The path is only needed to build the region and is disposed right after. The caller owns
        ' the returned Region.
        _RegionResult = New Region(_GraphicsPath)
        _GraphicsPath.Dispose()
        Return _RegionResult
    End Function

    ''' <summary>
    '''chuyen mau trong suot trong hinh
    ''' </summary>
    ''' <param name="bitmap">hinh can chuyen</param>
    ''' <param name="color">mau can bo</param>
    Public Shared Sub ProcessBitmapColor(ByVal bitmap As Bitmap, ByVal color As Color)
        ' Delegates to BitmapColorReplacer. ReplaceColorWithTransparent below is a separate
        ' routine in this class.
        BitmapColorReplacer.ReplaceColorWithTransparent(bitmap, color)
    End Sub


    Public Shared Sub ReplaceColorWithTransparent(ByVal bitmap As Bitmap, ByVal color As Color)
        Dim _BitmapData As System.Drawing.Imaging.BitmapData
        Dim _intSize As Integer
        Dim _intHeight As Integer
        Dim _arrIntPixels As Integer()
        Dim _intNumCalColor As Integer
        Dim _intNumColorTrans As Integer
        Dim _intWidth As Integer
        Dim _intIndex As Integer

        _intHeight = bitmap.Height
        _intWidth = bitmap.Width
        ' Locking as Format32bppArgb lets each pixel be read as one Integer, whatever format the
        ' bitmap stores.
        _BitmapData = bitmap.LockBits(New Rectangle(0, 0, _intWidth, _intHeight), _
            Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
        _intSize = (bitmap.Width * bitmap.Height)
        ReDim _arrIntPixels(_intSize - 1)
        ' Pixels are edited in a managed copy. The second Copy writes them back, and it has to run
        ' before UnlockBits because Scan0 is only valid while the bits are locked.
        Runtime.InteropServices.Marshal.Copy(_BitmapData.Scan0, _arrIntPixels, 0, _intSize)
        _intNumCalColor = color.ToArgb
        _intNumColorTrans = Drawing.Color.Transparent.ToArgb
        For _intIndex = 0 To _intSize - 1
            ' Only exact ARGB matches change: replacing opaque magenta leaves half-transparent
            ' magenta pixels as they are.
            If _arrIntPixels(_intIndex) = _intNumCalColor Then
                _arrIntPixels(_intIndex) = _intNumColorTrans
            End If
        Next
        Runtime.InteropServices.Marshal.Copy(_arrIntPixels, 0, _BitmapData.Scan0, _intSize)
        bitmap.UnlockBits(_BitmapData)
    End Sub

    ''' <summary>
    ''' thay doi kich thuoc hinh anh
    ''' </summary>
    ''' <param name="image">hinh can thay doi</param>
    ''' <param name="width">chieu ngang</param>
    ''' <param name="height">chieu cao</param>
    ''' <returns>anh sau thay doi</returns>
    Public Shared Function ResizeImage(ByVal image As Image, ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim _BitmapResult As Bitmap

        ' The image is stretched to exactly width×height without keeping its aspect ratio. The
        ' caller owns the new bitmap.
        _BitmapResult = New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)
        Using _Graphics As Graphics = Graphics.FromImage(_BitmapResult)
            _Graphics.DrawImage(image, 0, 0, width, height)
        End Using
        Return _BitmapResult
    End Function
    ''' <summary>
    ''' Tao hinh ch nhat co goc moc 
    ''' </summary>
    ''' <param name="rect">đối tuong chua kich thuoc hinh chu nhat</param>
    ''' <param name="radius">duong kinh goc mo</param>
    ''' <returns>duong gap khuc kin tao hinh chu nhat</returns>
    Public Shared Function RoundedTopPath(ByVal rect As Rectangle, ByVal radius As Integer) As Drawing2D.GraphicsPath
        Dim _GraphicsPathResult As Drawing2D.GraphicsPath
        Dim _intDiameter As Integer
        Dim _intLeft As Integer
        Dim _intHeight As Integer
        Dim _intTop As Integer
        Dim _intWidth As Integer

        _GraphicsPathResult = New Drawing2D.GraphicsPath
        _intLeft = rect.Left : _intTop = rect.Top
        _intWidth = rect.Width : _intHeight = rect.Height
        ' Arc boxes are one diameter, twice radius, on each side: radius 5 gives 10×10.
        _intDiameter = radius << 1
        With _GraphicsPathResult
            ' The top-left arc starts at 180° and sweeps 90°, then comes the top edge, then the
            ' top-right arc from 270°. Each line starts where the previous arc ends: for rect
            ' (0,0,100,40) with radius 5, the top line runs from x 5 to 95.
            .AddArc(_intLeft, _intTop, _intDiameter, _intDiameter, 180, 90)
            .AddLine(_intLeft + radius, _intTop, _intLeft + _intWidth - radius, _intTop)
            .AddArc(_intLeft + _intWidth - _intDiameter, _intTop, _intDiameter, _intDiameter, 270, 90)
            ' The right, bottom and left edges are straight, so the bottom corners stay square.
            ' The left line ends at top+radius, where the first arc began, and CloseFigure joins
            ' them.
            .AddLine(_intLeft + _intWidth, _intTop + radius, _intLeft + _intWidth, _intTop + _intHeight)
            .AddLine(_intLeft + _intWidth, _intTop + _intHeight, _intLeft, _intTop + _intHeight)
            .AddLine(_intLeft, _intTop + _intHeight, _intLeft, _intTop + radius)
            .CloseFigure()
        End With
        Return _GraphicsPathResult
    End Function
    Public Shared Function RoundedBottomPath(ByVal rect As Rectangle, ByVal radius As Integer) As Drawing2D.GraphicsPath
        Dim _GraphicsPathResult As Drawing2D.GraphicsPath
        Dim _intDiameter As Integer
        Dim _intLeft As Integer
        Dim _intHeight As Integer
        Dim _intTop As Integer
        Dim _intWidth As Integer

        _GraphicsPathResult = New Drawing2D.GraphicsPath
        _intLeft = rect.Left : _intTop = rect.Top
        _intWidth = rect.Width : _intHeight = rect.Height
        _intDiameter = radius << 1
        With _GraphicsPathResult
            ' The top has no arcs: its corners are square.
            .AddLine(_intLeft, _intTop, _intLeft + _intWidth, _intTop)
            ' The right edge stops radius above the bottom, where the 0° arc begins. The arcs
            ' mirror RoundedTopPath and turn the bottom corners instead.
            .AddLine(_intLeft + _intWidth, _intTop, _intLeft + _intWidth, _intTop + _intHeight - radius)
            .AddArc(_intLeft + _intWidth - _intDiameter, _intTop + _intHeight - _intDiameter, _intDiameter, _intDiameter, 0, 90)
            .AddLine(_intLeft + _intWidth - radius, _intTop + _intHeight, _intLeft + radius, _intTop + _intHeight)
            .AddArc(_intLeft, _intTop + _intHeight - _intDiameter, _intDiameter, _intDiameter, 90, 90)
            .AddLine(_intLeft, _intTop + _intHeight - radius, _intLeft, _intTop)
            .CloseFigure()
        End With
        Return _GraphicsPathResult
    End Function


    ''' <summary>
    ''' Tao GraphicsPath dang chu nhat co 4 goc cong
    ''' </summary>
    ''' <param name="rect">kich thuoc chu nhat</param>
    ''' <param name="radius">kich thuoc canh cong</param>
    ''' <returns>Graphicspath</returns>
    Public Shared Function RoundedRectanglePath(ByVal rect As Rectangle, ByVal radius As Integer) As Drawing2D.GraphicsPath
        Dim _GraphicsPathResult As Drawing2D.GraphicsPath
        Dim _intDiameter As Integer
        Dim _intLeft As Integer
        Dim _intHeight As Integer
        Dim _intTop As Integer
        Dim _intWidth As Integer

        _GraphicsPathResult = New Drawing2D.GraphicsPath
        _intLeft = rect.Left : _intTop = rect.Top
        _intWidth = rect.Width : _intHeight = rect.Height
        ' Gives the same diameter as radius << 1 in the other path builders. Both arcs on an edge
        ' fit only while the diameter is at most that edge's length, since the straight line
        ' between them runs from radius to length minus radius.
        _intDiameter = radius * 2
        With _GraphicsPathResult
            ' Goes clockwise from the top-left corner with arcs starting at 180°, 270°, 0° and
            ' 90°, and a straight edge between each pair of arcs.
            .AddArc(_intLeft, _intTop, _intDiameter, _intDiameter, 180, 90)
            .AddLine(_intLeft + radius, _intTop, _intLeft + _intWidth - radius, _intTop)
            .AddArc(_intLeft + _intWidth - _intDiameter, _intTop, _intDiameter, _intDiameter, 270, 90)
            .AddLine(_intLeft + _intWidth, _intTop + radius, _intLeft + _intWidth, _intTop + _intHeight - radius)
            .AddArc(_intLeft + _intWidth - _intDiameter, _intTop + _intHeight - _intDiameter, _intDiameter, _intDiameter, 0, 90)
            .AddLine(_intLeft + _intWidth - radius, _intTop + _intHeight, _intLeft + radius, _intTop + _intHeight)
            .AddArc(_intLeft, _intTop + _intHeight - _intDiameter, _intDiameter, _intDiameter, 90, 90)
            .AddLine(_intLeft, _intTop + _intHeight - radius, _intLeft, _intTop + radius)
            .CloseFigure()
        End With
        Return _GraphicsPathResult
    End Function

    Public Shared Function GetMouseCorner() As Corner
        Dim _RectangleScreenArea As Rectangle
        Dim _boolLeft As Boolean
        Dim _boolTop As Boolean

        ' Uses the bounds of the monitor that holds the mouse. For a second monitor at
        ' (1920,0,1920,1080), the middle is x 2880, y 540.
        _RectangleScreenArea = MonitorInfo.GetMonitorFromMouse().GetMonitorBounds()
        ' The mouse side is decided against the middle of the monitor under it.
        _boolLeft = Control.MousePosition.X < (_RectangleScreenArea.Left + _RectangleScreenArea.Width \ 2)
        _boolTop = Control.MousePosition.Y < (_RectangleScreenArea.Top + _RectangleScreenArea.Height \ 2)
        ' E.g. the mouse at (3000,100) on that monitor is right of 2880 and above 540, giving
        ' TopRight.
        If _boolLeft = False Then
            If _boolTop = False Then
                Return Corner.BottomRight
            Else
                Return Corner.TopRight
            End If
        Else
            Return If(_boolTop = False, Corner.BottomLeft, Corner.TopLeft)
        End If
    End Function
    Public Shared Function OppositeCorner(ByVal corner As Corner) As Corner
        ' Adds 2 to the enum's numeric value and wraps at 4: value 3 gives 1 and value 1 gives 3.
        Return CType((CInt(corner) + 2) Mod 4, Corner)
    End Function
    Public Shared Function CornerPosition(ByVal corner As Corner, ByVal margin As Integer, ByVal size As Size) As Point
        Dim _RectangleScreenArea As Rectangle
        Dim _PointResult As Point

        ' Measures positions inside the monitor under the mouse, as GetMouseCorner does.
        _RectangleScreenArea = MonitorInfo.GetMonitorFromMouse().GetMonitorBounds()
        ' A Corner that matches none of these four cases leaves the result at (0,0).
        Select Case corner
            Case Corner.TopLeft
                _PointResult.X = _RectangleScreenArea.Left + margin
                _PointResult.Y = _RectangleScreenArea.Top + margin
            Case Corner.TopRight
                _PointResult.X = _RectangleScreenArea.Right - margin - size.Width
                _PointResult.Y = _RectangleScreenArea.Top + margin
            Case Corner.BottomRight
                ' E.g. bounds (0,0,1920,1080), margin 10 and size 300×200 give X = 1920-10-300 =
                ' 1610 and Y = 1080-10-200 = 870, so the box's far edges sit margin inside the
                ' monitor's edges.
                _PointResult.X = _RectangleScreenArea.Right - margin - size.Width
                _PointResult.Y = _RectangleScreenArea.Bottom - margin - size.Height
            Case Corner.BottomLeft
                _PointResult.X = _RectangleScreenArea.Left + margin
                _PointResult.Y = _RectangleScreenArea.Bottom - margin - size.Height
        End Select
        Return _PointResult
    End Function
    Public Shared Function MouseCornerPosition(ByVal margin As Integer, ByVal size As Size) As Point
        ' Places a box of the given size in the corner that OppositeCorner gives for the mouse's
        ' corner, on the same monitor and at margin from both edges.
        Return GraphicsUtil.CornerPosition(GraphicsUtil.OppositeCorner(GraphicsUtil.GetMouseCorner()), margin, size)
    End Function


    ''' <summary>
    ''' capture khung hinh mong muon tu hinh
    ''' </summary>
    ''' <param name="image">hinh can capture</param>
    ''' <param name="area">khung hinh can capture</param>
    ''' <returns>khung hinh da capture</returns>

    Public Shared Function CropImage(ByVal image As Image, ByVal area As Rectangle) As Bitmap
        Dim _BitmapResult As Bitmap
        Dim _GraphicsResult As Graphics

        ' The result always has area's size, and the caller owns it.
        _BitmapResult = New Bitmap(area.Width, area.Height, Imaging.PixelFormat.Format32bppArgb)
        _GraphicsResult = Graphics.FromImage(_BitmapResult)
        Try
            ' Copies area of the source to the origin at 1:1 in pixels. Any exception is
            ' swallowed, so the caller then gets an untouched bitmap of area's size. Finally
            ' disposes the Graphics either way.
            _GraphicsResult.DrawImage(image, New Rectangle(0, 0, area.Width, area.Height), area, GraphicsUnit.Pixel)
        Catch
        Finally
            If _GraphicsResult IsNot Nothing Then
                _GraphicsResult.Dispose()
            End If
        End Try
        Return _BitmapResult
    End Function
    Public Shared Function ClipImageToPath(ByVal image As Image, ByVal path As Drawing2D.GraphicsPath) As Bitmap
        Dim _BitmapResult As Bitmap
        ' The bounds are read from the path before drawing, with each field rounded by
        ' RoundToRectangle. They must lie within the image for the crop to pick up pixels.
        Dim _RectangleAreaCapture As Rectangle = GraphicsUtil.RoundToRectangle(path.GetBounds)
        Dim _GraphicsResult As Graphics

        _BitmapResult = New Bitmap(image.Size.Width, image.Size.Height, Imaging.PixelFormat.Format32bppArgb)
        _GraphicsResult = Graphics.FromImage(_BitmapResult)
        ' With the clip set, only pixels inside path are drawn, and the rest of the new 32bpp ARGB
        ' bitmap stays fully transparent.
        _GraphicsResult.SetClip(path)
        _GraphicsResult.DrawImage(image, 0, 0)
        ' Cropping to the path's bounds drops the transparent margin around the shape.
        Return GraphicsUtil.CropImage(_BitmapResult, _RectangleAreaCapture)
    End Function

    Public Shared Function ScaleToMaxSide(ByVal size As Size, ByVal maxSide As Integer) As Size
        Dim _SizeResult As Size

        ' Only shrinks: when both sides are within maxSide, the size comes back unchanged.
        If size.Width > maxSide OrElse size.Height > maxSide Then
            ' The longer side becomes maxSide and the other keeps the ratio, using floating
            ' division and CInt rounding. E.g. 800×600 with max 400 gives 400×300, and a square
            ' 500×500 takes the Else branch and gives 400×400.
            If size.Width > size.Height Then
                _SizeResult.Width = maxSide
                _SizeResult.Height = CInt(_SizeResult.Width * (size.Height / size.Width))
            Else
                _SizeResult.Height = maxSide
                _SizeResult.Width = CInt(_SizeResult.Height * (size.Width / size.Height))
            End If
            Return _SizeResult
        End If
        Return size
    End Function

    ''' <summary>
    ''' tinh kich thuoc tuong ung trong he quy chieu.
    ''' </summary>
    ''' <param name="size">kich thuoc tuong doi</param>
    ''' <param name="bounds">kich thuoc quy chieu</param>
    Public Shared Function FitSizeWithin(ByVal size As Size, ByVal bounds As Size) As Size
        Dim _SizeResult As Size

        _SizeResult = size
        ' Only shrinks, never enlarges. When both sides overflow, the side with the larger
        ' overflow ratio is pinned: 1000×500 in 400×400 has 2.5 against 1.25, so the width becomes
        ' 400 and the height 200.
        If size.Width > bounds.Width AndAlso size.Height > bounds.Height Then
            If size.Width / bounds.Width > size.Height / bounds.Height Then
                _SizeResult.Width = bounds.Width
                _SizeResult.Height = CInt(_SizeResult.Width * (size.Height / size.Width))
            Else
                _SizeResult.Height = bounds.Height
                _SizeResult.Width = CInt(_SizeResult.Height * (size.Width / size.Height))
            End If
        Else
            ' When one side overflows, that side is pinned to the bound and the other is scaled by
            ' the original ratio. The other side only gets smaller, so it stays within bounds.
            If size.Width > bounds.Width Then
                _SizeResult.Width = bounds.Width
                _SizeResult.Height = CInt(_SizeResult.Width * (size.Height / size.Width))
            ElseIf size.Height > bounds.Height Then
                _SizeResult.Height = bounds.Height
                _SizeResult.Width = CInt(_SizeResult.Height * (size.Width / size.Height))
            End If
        End If
        Return _SizeResult
    End Function
#End Region

#Region "Ham ve draw"

    Public Shared Sub DrawLine(ByVal hdc As IntPtr, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        ' Sets the current position to (x1,y1) without keeping the old one, then draws to (x2,y2)
        ' with the DC's current pen and mix mode.
        Call GdiMethods.MoveToEx(hdc, x1, y1, Nothing)
        Call GdiMethods.LineTo(hdc, x2, y2)
    End Sub
    Public Shared Sub DrawLineSegments(ByVal hdc As IntPtr, ByVal ParamArray segments As LineSegment())
        ' Each segment starts with its own MoveToEx, so segments are drawn separately and never
        ' joined.
        For Each _Line As LineSegment In segments
            Call GdiMethods.MoveToEx(hdc, _Line.X1, _Line.Y1, Nothing)
            Call GdiMethods.LineTo(hdc, _Line.X2, _Line.Y2)
        Next
    End Sub
    Public Shared Sub DrawPolyline(ByVal hdc As IntPtr, ByVal ParamArray points As Point())
        ' Passes the whole array. DrawPolylineHandle uses only the first count points.
        GraphicsUtil.DrawPolylineHandle(hdc, points, points.Length)
    End Sub
    Public Shared Sub DrawPolylineHandle(ByVal hdc As IntPtr, ByVal points As Point(), ByVal count As Integer)
        ' The polyline is recorded into a path between BeginPath and EndPath, then StrokePath
        ' draws it in one stroke with the DC's current pen.
        Call GdiMethods.BeginPath(hdc)
        Call GdiMethods.Polyline(hdc, points, count)
        Call GdiMethods.EndPath(hdc)
        Call GdiMethods.StrokePath(hdc)
    End Sub
#End Region
#Region "Draw"
    Public Shared Sub DrawPolylineGraphics(ByVal graphics As Graphics, ByVal ParamArray points As Point())
        GraphicsUtil.DrawPolylineToDc(graphics, points, points.Length)
    End Sub
    Public Shared Sub DrawPolylineToDc(ByVal graphics As Graphics, ByVal points As Point(), ByVal count As Integer)
        Dim _IntPtrContextDC As IntPtr

        ' Between GetHdc and ReleaseHdc this code holds the Graphics' device context. ReleaseHdc
        ' must run before graphics can be used again.
        _IntPtrContextDC = graphics.GetHdc
        ' Sets the mix mode on the DC before drawing, so the polyline is drawn under
        ' RasterOperation.Invert.
        Call GdiMethods.SetROP2(_IntPtrContextDC, RasterOperation.Invert)
        GraphicsUtil.DrawPolylineHandle(_IntPtrContextDC, points, count)
        graphics.ReleaseHdc(_IntPtrContextDC)
    End Sub
    Public Shared Sub DrawThickLine(ByVal graphics As Graphics, ByVal width As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        GraphicsUtil.DrawSegmentsWithPen(graphics, width, New LineSegment(x1, y1, x2, y2))
    End Sub
    Public Shared Sub DrawSegmentsWithPen(ByVal graphics As Graphics, ByVal width As Integer, ByVal ParamArray segments As LineSegment())
        Dim _IntPtrContextDC As IntPtr
        Dim _IntPtrPenHandle As IntPtr
        Dim _IntPtrOldPenHandle As IntPtr

        _IntPtrContextDC = graphics.GetHdc
        ' Selects the new pen into the DC and keeps the pen it replaces so that pen can be
        ' restored.
        _IntPtrPenHandle = GdiMethods.CreatePen(0, width, 0)
        _IntPtrOldPenHandle = GdiMethods.SelectObject(_IntPtrContextDC, _IntPtrPenHandle)
        Call GdiMethods.SetROP2(_IntPtrContextDC, RasterOperation.Invert)
        GraphicsUtil.DrawLineSegments(_IntPtrContextDC, segments)
        ' A pen still selected into a DC cannot be deleted, so the earlier pen goes back first.
        Call GdiMethods.SelectObject(_IntPtrContextDC, _IntPtrOldPenHandle)
        GdiMethods.DeleteObject(_IntPtrPenHandle)
        graphics.ReleaseHdc(_IntPtrContextDC)
    End Sub
    Public Shared Sub DrawLine(ByVal graphics As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        GraphicsUtil.DrawSegments(graphics, New LineSegment(x1, y1, x2, y2))
    End Sub
    Public Shared Sub DrawSegments(ByVal graphics As Graphics, ByVal ParamArray segments As LineSegment())
        Dim _IntPtrContextDC As IntPtr

        _IntPtrContextDC = graphics.GetHdc
        Call GdiMethods.SetROP2(_IntPtrContextDC, RasterOperation.Invert)
        GraphicsUtil.DrawLineSegments(_IntPtrContextDC, segments)
        graphics.ReleaseHdc(_IntPtrContextDC)
    End Sub
    Public Shared Sub DrawArcRectangle(ByVal graphics As Graphics, ByVal rect As Rectangle)
        Dim _IntPtrContextDC As IntPtr

        _IntPtrContextDC = graphics.GetHdc
        Call GdiMethods.SetROP2(_IntPtrContextDC, RasterOperation.Invert)
        ' The start and end points are both the top-left corner. When they coincide, Arc draws the
        ' whole ellipse that fits rect.
        Call GdiMethods.Arc(_IntPtrContextDC, rect.Left, rect.Top, rect.Right, rect.Bottom, rect.Left, rect.Top, rect.Left, rect.Top)
        graphics.ReleaseHdc(_IntPtrContextDC)
    End Sub
    Public Shared Sub InvertBorder(ByVal graphics As Graphics, ByVal rect As Rectangle)
        GraphicsUtil.InvertRectangleBorder(graphics, rect, 1)
    End Sub
    Public Shared Sub InvertRectangleBorder(ByVal graphics As Graphics, ByVal rect As Rectangle, ByVal width As Integer)
        Dim _RegionOutter As Region

        _RegionOutter = New Region(rect)
        ' Shrinks rect, which is a copy, by width on every side, so excluding it leaves a ring
        ' width pixels thick: (0,0,100,50) with width 1 excludes (1,1,98,48).
        rect.Inflate(-width, -width)
        _RegionOutter.Exclude(rect)
        GraphicsUtil.InvertRegion(graphics, _RegionOutter)
    End Sub
    Public Shared Sub InvertRegion(ByVal graphics As Graphics, ByVal region As Region)
        Dim _IntPtrRegionHandle As IntPtr
        Dim _IntPtrContextDC As IntPtr

        ' GetHrgn makes a GDI region handle, which ReleaseHrgn frees after use.
        _IntPtrRegionHandle = region.GetHrgn(graphics)
        _IntPtrContextDC = graphics.GetHdc
        ' Inverts the color of every pixel in the region, so inverting the same region twice
        ' restores it.
        Call GdiMethods.InvertRgn(_IntPtrContextDC, _IntPtrRegionHandle)
        graphics.ReleaseHdc(_IntPtrContextDC)
        region.ReleaseHrgn(_IntPtrRegionHandle)
    End Sub
    Public Shared Sub FrameRegion(ByVal graphics As Graphics, ByVal region As Region)
        ' The default frame is 3 pixels wide.
        GraphicsUtil.FrameRegionWidth(graphics, region, 3)
    End Sub
    Public Shared Sub FrameRegionWidth(ByVal graphics As Graphics, ByVal region As Region, ByVal width As Integer)
        Dim _IntPtrRegionHandle As IntPtr
        Dim _IntPtrContextDC As IntPtr

        _IntPtrRegionHandle = region.GetHrgn(graphics)
        _IntPtrContextDC = graphics.GetHdc
        Call GdiMethods.SetROP2(_IntPtrContextDC, RasterOperation.Invert)
        ' The brush is created on each call and deleted once FrameRgn is done. width sets both the
        ' horizontal and the vertical thickness of the frame.
        Dim _IntPtrBrushHandle As IntPtr = GdiMethods.CreateSolidBrush(0)
        Call GdiMethods.FrameRgn(_IntPtrContextDC, _IntPtrRegionHandle, _IntPtrBrushHandle, width, width)
        GdiMethods.DeleteObject(_IntPtrBrushHandle)
        region.ReleaseHrgn(_IntPtrRegionHandle)
        graphics.ReleaseHdc(_IntPtrContextDC)
    End Sub
#End Region

#Region "Co ban draw "
    Public Shared Sub InvertRectangle(ByVal graphics As Graphics, ByVal rect As Rectangle)
        Dim _IntPtrcontextDC As IntPtr
        Dim _NativeRect As NativeRect

        _IntPtrcontextDC = graphics.GetHdc
        ' InvertRect takes a native RECT, so rect is converted to NativeRect first.
        _NativeRect = NativeRect.FromRectangle(rect)
        NativeMethods2.InvertRect(_IntPtrcontextDC, _NativeRect)
        rect = NativeRect.ToRectangle(_NativeRect)
        graphics.ReleaseHdc(_IntPtrcontextDC)
    End Sub
#End Region

#Region "Dsq Graphics"

    ''' <summary>
    ''' Ve hinh phù hop vao giua control
    ''' </summary>
    ''' <param name="graphics">Graphics can ve</param>
    ''' <param name="control">Control Dich</param>
    ''' <param name="image">Hinh ve</param>

    Public Shared Sub DrawImageCentered(ByVal graphics As Graphics, ByVal control As Control, ByVal image As Image)
        Dim _SizeControl As Size
        Dim _SizeResize As Size

        _SizeControl = control.Size
        ' Shrinks the image to fit the control's full Size, keeping its ratio, while a smaller
        ' image keeps its own size. E.g. 1000×500 in a 400×300 control becomes 400×200, drawn at
        ' (0,50).
        _SizeResize = GraphicsUtil.FitSizeWithin(image.Size, _SizeControl)
        graphics.DrawImage(image, (_SizeControl.Width - _SizeResize.Width) \ 2, (_SizeControl.Height - _SizeResize.Height) \ 2, _SizeResize.Width, _SizeResize.Height)
    End Sub

    Public Shared Function GetDesktopBitDepth() As Integer
        Dim _IntPtrDC As IntPtr
        Dim _intResult As Integer

        ' GetDC with a zero handle returns a DC for the whole screen, which has to be given back
        ' through ReleaseDC.
        _IntPtrDC = NativeMethods2.GetDC(IntPtr.Zero)
        _intResult = GraphicsUtil.GetBitsPerPixel(_IntPtrDC)
        Call NativeMethods2.ReleaseDC(IntPtr.Zero, _IntPtrDC)
        Return _intResult
    End Function
    Public Shared Function GetBitDepth(ByVal graphics As Graphics) As Integer
        Dim _IntPtrDeviceContext As IntPtr
        Dim _intResult As Integer

        _IntPtrDeviceContext = graphics.GetHdc
        _intResult = GraphicsUtil.GetBitsPerPixel(_IntPtrDeviceContext)
        graphics.ReleaseHdc(_IntPtrDeviceContext)
        Return _intResult
    End Function
    Private Shared Function GetBitsPerPixel(ByVal hdc As IntPtr) As Integer
        ' Returns the bits-per-pixel value that GetDeviceCaps reports for this DC.
        Return GdiMethods.GetDeviceCaps(hdc, DeviceCapability.BitsPixel)
    End Function
#End Region

End Class

''' <summary>
''' Holds a hotkey as modifiers plus a key and keeps a matching scan code. It converts to and from
''' an Integer with the modifiers in the high 16 bits and the key in the low 16.
''' </summary>
Public Structure HotKey

#Region " Mandatory Declarations "

    Private _modifiers As HotKeyModifiers
    Private _key As Keys
    Private _scanCode As Integer
    ''' <summary>
    ''' A default HotKey boxed as Object, so callers cast it back with CType. Its Value is 0.
    ''' </summary>
    Public Shared ReadOnly Empty As Object = New HotKey()

    Sub New(ByVal value As Integer)
        ' Takes the modifiers from the high word and the key from the low word, the layout Value
        ' produces. The key goes through its setter so the scan code is filled in; for key 0 the
        ' setter sees no change and the scan code stays 0.
        _modifiers = CType(PointConverter.HiWord(value), HotKeyModifiers)
        Me.Key = CType(CInt(PointConverter.LoWord(value)), Keys)
    End Sub
    Sub New(ByVal modifiers As HotKeyModifiers, ByVal key As Keys)
        _modifiers = modifiers
        Me.Key = key
    End Sub

#End Region

#Region " Properties "

    Public Property Modifiers() As HotKeyModifiers
        Get
            Return _modifiers
        End Get
        Set(ByVal value As HotKeyModifiers)
            _modifiers = value
        End Set
    End Property
    Public Property Key() As Keys
        Get
            Return _key
        End Get
        Set(ByVal value As Keys)
            ' Only a changed key is remapped. CByte throws OverflowException for a key above 255,
            ' which includes any Keys value that carries modifier flags.
            If _key <> value Then
                _key = value
                _scanCode = NativeMethods2.MapVirtualKey(CType(CByte(CInt(_key)), VirtualKey), MapType.VirtualKeyToScanCode)
            End If
        End Set
    End Property
    Public Property ScanCode() As Integer
        Get
            Return _scanCode
        End Get
        Set(ByVal value As Integer)
            If _scanCode <> value Then
                _scanCode = value
                ' Maps the other way: setting a scan code derives the key, and the scan code must
                ' also fit in a byte.
                _key = CType(CInt(NativeMethods2.MapVirtualKey(CType(CByte(_scanCode), VirtualKey), MapType.ScanCodeToVirtualKey)), Keys)
            End If
        End Set
    End Property

#End Region

#Region " Public Methods "
    Public Shared Widening Operator CType(ByVal hotKey As HotKey) As Integer
        ' Uses the same packing as Value: e.g. modifiers 2 and key 65 give (2 << 16) Or 65 =
        ' 131137.
        Return (CInt(hotKey._modifiers) << 16) Or (CInt(hotKey._key))
    End Operator
    Public Shared Widening Operator CType(ByVal value As Integer) As HotKey
        Return New HotKey(value)
    End Operator

    Public Shared Operator =(ByVal left As HotKey, ByVal right As HotKey) As Boolean
        ' Compares only Value, so the scan code plays no part. GetHashCode hashes the same Value
        ' to stay consistent.
        Return left.Value = right.Value
    End Operator
    Public Shared Operator <>(ByVal left As HotKey, ByVal right As HotKey) As Boolean
        Return left.Value <> right.Value
    End Operator
    Public Overrides Function ToString() As String
        Dim _stringResult As String

        _stringResult = ""
        ' Prefixes appear in a fixed order, Ctrl, Shift, Alt, Win, each followed by "+", whatever
        ' order the flags were set in.
        If (_modifiers And HotKeyModifiers.Control) <> 0 Then
            _stringResult += "Ctrl" & "+"
        End If
        If (_modifiers And HotKeyModifiers.Shift) <> 0 Then
            _stringResult += "Shift" & "+"
        End If
        If (_modifiers And HotKeyModifiers.Alt) <> 0 Then
            _stringResult += "Alt" & "+"
        End If
        If (_modifiers And HotKeyModifiers.Windows) <> 0 Then
            _stringResult += "Win" & "+"
        End If
        ' The key part is the character MapVirtualKey returns for the key, not the name from Keys.
        Return _stringResult & CStr(Convert.ToChar(NativeMethods2.MapVirtualKey(CType(CByte(CInt(_key)), VirtualKey), MapType.VirtualKeyToChar)))
    End Function
    Public ReadOnly Property HasKey() As Boolean
        Get
            ' KeyCode and Modifiers together cover every bit of a Keys value, so this is True for
            ' any nonzero key.
            Return (_key And (Keys.KeyCode Or Keys.Modifiers)) <> 0
        End Get
    End Property
    Public ReadOnly Property IsValid() As Boolean
        Get
            ' A valid hotkey needs both a key and modifiers above zero; a key alone is not enough.
            Return Me.HasKey AndAlso _modifiers > 0
        End Get
    End Property
    Public ReadOnly Property Value() As Integer
        Get
            Return (CInt(_modifiers) << 16) Or CInt(_key)
        End Get
    End Property
    Public Overrides Function GetHashCode() As Integer
        Return Me.Value.GetHashCode
    End Function
#End Region

End Structure

''' <summary>
''' Registers hotkeys against a window handle and sends their presses to the right handler.
''' _handlers and _hotKeys are parallel lists indexed by hotkey id, so entries are never removed,
''' only blanked.
''' </summary>
Public NotInheritable Class HotKeyWindow : Inherits NativeWindow : Implements IDisposable

    Private Enum HandlerKind As Integer '- hệ thống hot key
        [Default] = 0
        Custom = 1
    End Enum

    ''' <summary>
    ''' Raised for presses of hotkeys registered without a handler.
    ''' </summary>
    Public Event HotKeyPressed As HotKeyEventHandler

    ''' <summary>
    ''' Holds a KeyCallback, a MethodInvoker or Nothing for each id. Nothing means a press raises
    ''' HotKeyPressed.
    ''' </summary>
    Private _handlers As New List(Of [Delegate])
    Private _hotKeys As New List(Of HotKey)
    Private _disposed As Boolean = False

#Region "Public"

    Public Sub New()
        ' Creates a window handle of its own. The other constructors attach to an existing window,
        ' so its messages pass through WndProc here.
        Dim _CreateParams As New CreateParams

        With _CreateParams
            .ClassName = "Message"
        End With

        MyBase.CreateHandle(_CreateParams)
    End Sub

    Public Sub New(ByVal handle As IntPtr)
        MyBase.AssignHandle(handle)
    End Sub

    Public Sub New(ByVal window As IWin32Window)
        MyBase.AssignHandle(window.Handle)
    End Sub

    Public Function Register(ByVal hotKey As HotKey, ByVal callback As KeyCallback) As Integer

        Return Me.RegisterCore(hotKey, callback)

    End Function
    Public Function RegisterInvoker(ByVal hotKey As HotKey, ByVal invoker As MethodInvoker) As Integer

        Return Me.RegisterCore(hotKey, invoker)

    End Function
    Public Function RegisterWithoutHandler(ByVal hotKey As HotKey) As Integer

        Return Me.RegisterCore(hotKey, Nothing)

    End Function

    Private Function RegisterCore(ByVal hotKey As HotKey, ByVal handler As [Delegate]) As Integer
        Dim _IntPtrRegisterResult As IntPtr
        Dim _intHotKeyID As Integer

        ' SendMessage waits until WndProc has handled the message, so the id is known on return:
        ' _handlers.Count on success, -1 on failure.
        _IntPtrRegisterResult = _
            NativeMethods2.SendMessage(Me.Handle, WindowMessage.User, _
            CType(0, IntPtr), CType(hotKey.Value, IntPtr))
        _intHotKeyID = _IntPtrRegisterResult.ToInt32()

        ' On success the handler and the hotkey are appended together, keeping index equal to id.
        ' With two earlier registrations the id is 2 and both lists grow to 3.
        If _intHotKeyID > -1 Then
            Me._handlers.Add(handler)
            Me._hotKeys.Add(hotKey)
            Return _intHotKeyID
        End If
        Return _intHotKeyID

    End Function

    ''' <summary>
    ''' Remove the hotkey
    ''' </summary>
    ''' <param name="key">
    ''' The hotkey to remove
    ''' </param>
    Public Function UnregisterHotKey(ByVal key As HotKey) As Boolean

        ' Unregisters only the first entry whose Value matches. When nothing matches, the loop
        ' ends and the function returns False, the Boolean default.
        For _intIndexKey As Integer = 0 To Me._hotKeys.Count - 1
            If Me._hotKeys(_intIndexKey) = key Then
                ' The slot is overwritten with Empty instead of removed, so later entries keep
                ' index equal to id. The matching handler stays in _handlers for the same reason.
                Me._hotKeys(_intIndexKey) = CType(HotKey.Empty, HotKey)
                Return Me.UnregisterById(_intIndexKey)
            End If
        Next

    End Function

    Public Function UnregisterById(ByVal id As Integer) As Boolean
        ' Returns True only when WndProc set the result to 1. The lists are left as they are, so
        ' after a call by id GetHotKeyAt still returns that key.
        Return NativeMethods2.SendMessage( _
            Me.Handle, _
            WindowMessage.User, CType(1, IntPtr), CType(id, IntPtr)) <> IntPtr.Zero
    End Function


    ''' <summary>
    ''' Return the hotkey at the given index
    ''' </summary>
    ''' <param name="keyIndex">index of the hotkey</param>
    Public Function GetHotKeyAt(ByVal keyIndex As Integer) As HotKey

        ' Unregistered slots return Empty, and so does an index past the end. A negative index
        ' passes this check, and the list then throws ArgumentOutOfRangeException.
        If Me._hotKeys.Count > keyIndex Then
            Return Me._hotKeys(keyIndex)
        End If
        Return CType(HotKey.Empty, HotKey)

    End Function

#End Region


#Region "Implemetns"

    Protected Overrides Sub WndProc(ByRef m As Message)

        ' WindowMessage.User is sent by RegisterCore and UnregisterById. wParam 0 means
        ' register and lParam carries HotKey.Value. wParam 1 means unregister and lParam carries
        ' the id. Going through SendMessage runs RegisterHotKey on the thread that owns this
        ' window, which RegisterHotKey requires.
        If m.Msg = WindowMessage.User Then
            If m.WParam = CType(0, IntPtr) Then
                ' The new id is the next list index, which counts the slots left by earlier
                ' unregistrations.
                Dim _IntHotkeyID As Integer = Me._handlers.Count
                Dim _HotKey As HotKey = New HotKey(m.LParam.ToInt32())
                ' The key is narrowed with CByte, so a key above 255 throws OverflowException
                ' here.
                If NativeMethods2.RegisterHotKey( _
                    Me.Handle, _IntHotkeyID, _
                    _HotKey.Modifiers, CType(CByte(CInt(_HotKey.Key)), VirtualKey)) Then
                    m.Result = New IntPtr(_IntHotkeyID)
                Else
                    m.Result = New IntPtr(-1)
                End If
            ElseIf m.WParam = CType(1, IntPtr) Then
                Dim _IntHotKeyID As Integer = m.LParam.ToInt32()
                ' On failure Result is not set here.
                If NativeMethods2.UnregisterHotKey(Me.Handle, _IntHotKeyID) Then
                    m.Result = New IntPtr(1)
                End If
            End If
        ElseIf m.Msg = 786 Then
            ' Messages numbered 786 are handled as a press. Here the low word of lParam gives the
            ' modifiers and the high word gives the key, the reverse of the layout in
            ' HotKey.Value.
            Dim _PressedHotKey As New HotKey( _
                            CType(CInt(PointConverter.LoWord(m.LParam.ToInt32())), HotKeyModifiers), _
                            CType(CInt(PointConverter.HiWord(m.LParam.ToInt32())), Keys))
            ' wParam is the id given out at registration. It doubles as the index into _handlers,
            ' which only works because ids are handed out as 0, 1, 2 in the order the delegates
            ' are added.
            Dim _DelegateHandler As [Delegate] = Me._handlers.Item(m.WParam.ToInt32())
            If _DelegateHandler Is Nothing Then
                RaiseEvent HotKeyPressed(Me, _PressedHotKey)
            Else
                ' Any handler that is not Nothing and not a MethodInvoker is cast to KeyCallback
                ' and given the pressed key.
                If TypeOf _DelegateHandler Is MethodInvoker Then
                    DirectCast(_DelegateHandler, MethodInvoker).Invoke()  'Call the delegate that specifically handles this hotkey.
                Else
                    DirectCast(_DelegateHandler, KeyCallback).Invoke(_PressedHotKey)  'Call the delegate that specifically handles this hotkey.
                End If
            End If   'If

        Else

            ' Only messages not handled above reach the base WndProc.
            MyBase.WndProc(m)

        End If

    End Sub

    ''' <summary>
    ''' Do cleanup if necessary
    ''' </summary>
    Protected Sub ReleaseResources(ByVal disposing As Boolean)

        ' Hotkeys are unregistered only when disposing is True, and every id from 0 up to the
        ' handler count is tried, including ids already unregistered. _disposed is set either way,
        ' so a second call does nothing.
        If Me._disposed = False Then
            If disposing Then
                For _IntKeyID As Integer = 0 To Me._handlers.Count - 1
                    NativeMethods2.UnregisterHotKey(Me.Handle, _IntKeyID)
                Next
            End If
        End If
        Me._disposed = True

    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose

        Me.ReleaseResources(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region

End Class
