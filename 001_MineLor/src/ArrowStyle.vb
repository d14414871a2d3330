''' <summary>
''' The direction in which a drawn arrow points.
''' </summary>
Public Enum ArrowStyle As Integer
    Up = 0
    Down = 1
End Enum
