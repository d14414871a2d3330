Imports System.Runtime.InteropServices

''' <summary>
''' gdi32 declarations for pens, brushes, regions, paths, line drawing and raster modes.
''' </summary>
Public NotInheritable Class GdiMethods

    ''' <summary>
    ''' The private constructor stops instances being made; every member is a Shared declaration.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The mode is stored in the DC, so GraphicsUtil sets it again after each GetHdc.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function SetROP2(ByVal hdc As IntPtr, ByVal fnDrawMode As RasterOperation) As Integer
    End Function

    <DllImport("gdi32.dll")>
    Public Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As DeviceCapability) As Integer
    End Function

    ''' <summary>
    ''' GraphicsUtil passes style 0 and colour 0 and draws with this pen under the invert raster
    ''' operation.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function CreatePen(ByVal fnPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' The caller owns the brush and must free it with DeleteObject, as FrameRegionWidth does after
    ''' FrameRgn.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function CreateSolidBrush(ByVal crColor As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' The right and bottom coordinates lie outside the region.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function CreateRectRgn(ByVal nLeftRect As Integer, ByVal nTopRect As Integer, ByVal nRightRect As Integer, ByVal nBottomRect As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' The returned handle is the object previously selected, which callers keep so they can select
    ''' it back before deleting their own.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function SelectObject(ByVal hdc As IntPtr, ByVal hgdiobj As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' An object still selected into a DC cannot be deleted.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    <DllImport("gdi32.dll")>
    Public Shared Function DeleteDC(ByVal hdc As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' nWidth is the thickness of the vertical strokes and nHeight that of the horizontal ones.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function FrameRgn(ByVal hdc As IntPtr, ByVal hrgn As IntPtr, ByVal hbr As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As Boolean
    End Function

    <DllImport("gdi32.dll")>
    Public Shared Function InvertRgn(ByVal hdc As IntPtr, ByVal hrgn As IntPtr) As Boolean
    End Function

    ''' <summary>A zero lpPoint skips returning the previous position.</summary>
    <DllImport("gdi32.dll")>
    Public Shared Function MoveToEx(ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal lpPoint As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Draws from the current position set by MoveToEx, excluding the end point, and then moves the
    ''' current position there.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function LineTo(ByVal hdc As IntPtr, ByVal nXEnd As Integer, ByVal nYEnd As Integer) As Boolean
    End Function

    ''' <summary>System.Drawing.Point has the layout of POINT, so the array passes as is.</summary>
    <DllImport("gdi32.dll")>
    Public Shared Function Polyline(ByVal hdc As IntPtr, <[In]()> ByVal lppt As Point(), ByVal cPoints As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Equal start and end points give a full ellipse, which DrawArcRectangle relies on.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function Arc(ByVal hdc As IntPtr, ByVal nLeftRect As Integer, ByVal nTopRect As Integer, ByVal nRightRect As Integer, ByVal nBottomRect As Integer, ByVal nXStartArc As Integer, ByVal nYStartArc As Integer, ByVal nXEndArc As Integer, ByVal nYEndArc As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Calls that follow are recorded into the DC's path instead of drawn, until EndPath.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function BeginPath(ByVal hdc As IntPtr) As Boolean
    End Function

    <DllImport("gdi32.dll")>
    Public Shared Function EndPath(ByVal hdc As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Draws the closed path with the selected pen and then discards the path.
    ''' </summary>
    <DllImport("gdi32.dll")>
    Public Shared Function StrokePath(ByVal hdc As IntPtr) As Boolean
    End Function

End Class
