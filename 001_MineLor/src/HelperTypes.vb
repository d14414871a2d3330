''' <summary>
''' Screen corners, numbered clockwise from 0 so that adding 2 modulo 4 gives the opposite corner.
''' </summary>
Public Enum Corner As Integer
    TopLeft = 0
    TopRight = 1
    BottomRight = 2
    BottomLeft = 3
End Enum

''' <summary>Direction of the drop-down arrow HoverLabel draws.</summary>
Public Enum ArrowStyle As Integer
    Down = 0
End Enum

''' <summary>Desktop wallpaper placement, as SystemHelper reads and writes it in the registry.</summary>
Public Enum WallpaperStyle As Integer
    Center = 0
    Tile = 1
    Stretch = 2
End Enum

''' <summary>A line from (X1, Y1) to (X2, Y2).</summary>
Public Structure LineSegment
    Public X1 As Integer
    Public Y1 As Integer
    Public X2 As Integer
    Public Y2 As Integer

    Public Sub New(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Me.X1 = x1
        Me.Y1 = y1
        Me.X2 = x2
        Me.Y2 = y2
    End Sub
End Structure

Public Delegate Sub HotKeyEventHandler(ByVal sender As Object, ByVal hotKey As HotKey)

Public Delegate Sub KeyCallback(ByVal hotKey As HotKey)
