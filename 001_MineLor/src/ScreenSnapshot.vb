#Region "Namespaces"

Imports System.Drawing.Imaging

#End Region

#Region " ScreenSnapshot Class "

''' <summary>
''' Provides access to the display monitors with an easy to use class that supports for each functionality.
''' </summary>
Partial Public NotInheritable Class ScreenSnapshot
    Implements IEnumerable(Of MonitorInfo)

#Region "Shared Members"

    ''' <summary>
    ''' Created by the shared initializer, so the constructor and its monitor enumeration run on
    ''' first use of the type.
    ''' </summary>
    Private Shared _Monitors As New ScreenSnapshot()

    ''' <summary>
    ''' The monitors as enumerated when the type was first used.
    ''' </summary>
    Public Shared ReadOnly Property Monitors() As ScreenSnapshot
        Get
            Return _Monitors
        End Get
    End Property

#End Region

#Region "Private Fields"

    Private _Collection As List(Of MonitorInfo)

#End Region

#Region "Private Constructor"

    ''' <summary>
    ''' _Collection is assigned before ComputeAllBounds because EnumerateMonitorsCallback reads its
    ''' Count and adds to it.
    ''' </summary>
    Private Sub New()
        _Collection = New List(Of MonitorInfo)()
        ComputeAllBounds()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Enumerates every monitor of the virtual screen into _Collection, then sizes the screen from
    ''' the origin (_Left, _Top) to the farthest right and bottom monitor edge.
    ''' </summary>
    Private Sub ComputeAllBounds()
        NativeMethods2.EnumDisplayMonitors(IntPtr.Zero, IntPtr.Zero, AddressOf EnumerateMonitorsCallback, IntPtr.Zero)

        Dim right As Integer = _Left
        Dim bottom As Integer = _Top
        For Each monitor As MonitorInfo In _Collection
            right = Math.Max(right, monitor.GetMonitorBounds().Right)
            bottom = Math.Max(bottom, monitor.GetMonitorBounds().Bottom)
        Next
        _Size = New Size(right - _Left, bottom - _Top)
    End Sub

    ''' <summary>
    ''' Callback for interop when enumerating monitors.
    ''' </summary>
    ''' <param name="hMonitor"></param>
    ''' <param name="hdc"></param>
    ''' <param name="monitorRect"></param>
    ''' <param name="data"></param>
    ''' <returns></returns>
    Private Function EnumerateMonitorsCallback(ByVal hMonitor As IntPtr, ByVal hdc As IntPtr, ByRef monitorRect As NativeRect, ByVal data As IntPtr) As Boolean

        ' The index is the count before adding, so monitors are numbered from 0 in enumeration
        ' order, the same order MonitorAt uses.
        Dim monitor As New MonitorInfo(hMonitor, _Collection.Count)

        ' If no monitor reports itself as primary, _PrimaryMonitor stays Nothing.
        If monitor.IsPrimary Then
            _PrimaryMonitor = monitor
        End If

        _Collection.Add(monitor)

        ' These tests only ever lower _Left and _Top, keeping the smallest origin seen. A monitor
        ' at -1920 to the left of the primary gives _Left = -1920. If every monitor starts at 0 or
        ' above, both keep their earlier value.
        If _Left > monitor.GetMonitorBounds().Left Then _Left = monitor.GetMonitorBounds().Left
        If _Top > monitor.GetMonitorBounds().Top Then _Top = monitor.GetMonitorBounds().Top

        ' Returning True lets EnumDisplayMonitors go on to the next monitor. False would end the
        ' enumeration early.
        Return True

    End Function

#End Region

#Region "Public Methods"

#Region "IEnumerable Support"

#Region "System.Collections"

    ''' <summary>
    ''' Returns enumerator that contains monitors in instance.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _Collection.GetEnumerator()
    End Function

#End Region

#Region "System.Collections.Generic"

    ''' <summary>
    ''' Returns enumerator that contains monitors in instance.
    ''' </summary>
    Private Function IEnumerableOfMonitorInfo_GetEnumerator() As IEnumerator(Of MonitorInfo) Implements IEnumerable(Of MonitorInfo).GetEnumerator
        Return _Collection.GetEnumerator()
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Creates and returns a screenshot of the current <see cref="ScreenSnapshot"/> instance.
    ''' </summary>
    ''' <returns></returns>
    Public Function CaptureScreen() As Bitmap

        ' Bitmap throws ArgumentException when Size has a zero width or height.
        Dim screenShot As New Bitmap(Size.Width, Size.Height, PixelFormat.Format32bppArgb)

        Dim windowsScreen As Graphics = Graphics.FromImage(screenShot)
        ' The source starts at the virtual screen's origin (_Left, _Top), so monitors left of or
        ' above the primary are captured too.
        windowsScreen.CopyFromScreen(_Left, _Top, 0, 0, screenShot.Size)
        windowsScreen.Dispose()

        ' The caller owns the returned bitmap and must dispose it.
        Return screenShot
    End Function

    ''' <summary>
    ''' Creates and returns a screenshot of the current <see cref="ScreenSnapshot"/> instance.
    ''' </summary>
    ''' <returns></returns>
    Public Function CaptureScreenFilled(ByVal backcolor As Color) As Bitmap

        Dim screenShot As New Bitmap(Size.Width, Size.Height, PixelFormat.Format32bppArgb)

        Dim windowsScreen As Graphics = Graphics.FromImage(screenShot)
        ' A new Format32bppArgb bitmap starts as transparent black (ARGB 0). Clearing first makes
        ' any pixels the copy does not cover show backcolor instead.
        windowsScreen.Clear(backcolor)
        windowsScreen.CopyFromScreen(_Left, _Top, 0, 0, screenShot.Size)
        windowsScreen.Dispose()

        Return screenShot
    End Function

    ''' <summary>
    ''' Creates and returns a screenshot of the current <see cref="ScreenSnapshot"/> instance scaled to the specified size.
    ''' </summary>
    ''' <returns></returns>
    Public Function CaptureScaled(ByVal width As Integer, ByVal height As Integer) As Bitmap

        ' Take the screenshot normally.
        Dim screenShot As New Bitmap(Me.Size.Width, Me.Size.Height, PixelFormat.Format32bppArgb)

        Dim windowsScreen As Graphics = Graphics.FromImage(screenShot)
        windowsScreen.CopyFromScreen(_Left, _Top, 0, 0, screenShot.Size)
        windowsScreen.Dispose()

        ' Resize it to the specified size as requested in the parameters.
        Dim resizedBitmap As New Bitmap(screenShot, width, height)

        ' Dispose of the original screenshot as it is large and no longer needed.
        screenShot.Dispose()

        ' The caller owns the resized bitmap. Bitmap throws for a zero or negative width or
        ' height.
        Return resizedBitmap

    End Function

#End Region

#Region "Public Properties"

#Region "IEnumerable Indexer"

    ''' <summary>
    ''' Number of monitors in the collection.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return _Collection.Count
        End Get
    End Property

    ''' <summary>
    ''' Support for indexing with IEnumerable.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks>Indexes items in the order in which the monitors were enumerated.</remarks>
    Public ReadOnly Property MonitorAt(ByVal index As Integer) As MonitorInfo
        Get
            ' Throws ArgumentOutOfRangeException for an index outside 0 to Count - 1.
            Return _Collection(index)
        End Get
    End Property

#End Region

#Region "Bounds Properties"

    Private _Size As Size
    ''' <summary>
    ''' Size of screen.
    ''' </summary>
    Public ReadOnly Property Size() As Size
        Get
            Return _Size
        End Get
    End Property

    Private _Left As Integer

    Private _Top As Integer

    ''' <summary>
    ''' Bounds of screen.
    ''' </summary>
    Public ReadOnly Property Bounds() As Rectangle
        Get
            ' The origin is the smallest monitor left and top. With _Left = -1920, _Top = 0 and
            ' Size 3840x1080 this gives (-1920, 0, 3840, 1080).
            Return New Rectangle(_Left, _Top, Size.Width, Size.Height)
        End Get
    End Property

    Private _PrimaryMonitor As MonitorInfo
    ''' <summary>
    ''' Returns the primary monitor.
    ''' </summary>
    Public ReadOnly Property PrimaryMonitor() As MonitorInfo
        Get
            ' Nothing when no enumerated monitor was flagged primary.
            Return _PrimaryMonitor
        End Get
    End Property

#End Region

#End Region

End Class

#End Region
