''' <summary>
''' Windows versions in release order, so a lower value is an older version. The Windows* names
''' are the same levels under their longer names.
''' </summary>
Public Enum OsVersionLevel As Integer
    NT4 = 0
    Win2000 = 1
    WinXP = 2
    Win2003 = 3
    WindowsVista = 4
    Win7 = 5
    Windows2000 = Win2000
    WindowsXP = WinXP
    WindowsServer2003 = Win2003
End Enum
