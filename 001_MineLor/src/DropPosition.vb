''' <summary>
''' Where a moved item goes relative to the item it is dropped on.
''' </summary>
Public Enum DropPosition As Integer
    Before = 0
    After = 1
End Enum
