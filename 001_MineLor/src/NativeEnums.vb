''' <summary>Access rights for CreateFile.</summary>
<Flags()>
Public Enum FileAccessFlags As UInteger
    GenericRead = &H80000000UI
End Enum

''' <summary>Share modes for CreateFile (FILE_SHARE_*).</summary>
<Flags()>
Public Enum FileShareMode As Integer
    Read = &H1
    Write = &H2
    ReadWrite = &H3
    Delete = &H4
End Enum

''' <summary>File attributes and flags (FILE_ATTRIBUTE_*, FILE_FLAG_*).</summary>
<Flags()>
Public Enum FileFlags As Integer
    None = &H0
End Enum

''' <summary>
''' Windows versions in release order, so later versions compare greater. Win7 stands for every
''' 6.x version (Vista to 8.1). NtRenameKey exists from WinXP on.
''' </summary>
Public Enum OsVersionLevel As Integer
    NT4 = 0
    Win2000 = 1
    WinXP = 2
    Win2003 = 3
    Win7 = 4
End Enum

''' <summary>SHChangeNotify item flags (SHCNF_*).</summary>
Public Enum ChangeNotifyFlags As Integer
    IdList = &H0
End Enum

''' <summary>STARTUPINFO flags (STARTF_*).</summary>
<Flags()>
Public Enum StartupFlags As Integer
    UseShowWindow = &H1
End Enum

''' <summary>SHELLEXECUTEINFO mask flags (SEE_MASK_*).</summary>
<Flags()>
Public Enum ShellExecuteMaskFlags As Integer
    SEE_MASK_INVOKEIDLIST = &HC
End Enum

''' <summary>EnumDateFormatsEx flags (DATE_*).</summary>
Public Enum DateFormatFlags As Integer
    LongDate = &H2
End Enum

''' <summary>wFunc of the file-operation record FileOperationInfo (FO_*).</summary>
Public Enum FileOperationKind As Integer
    FO_MOVE = &H1
    FO_DELETE = &H3
End Enum

''' <summary>Tooltip tool flags (TTF_*).</summary>
<Flags()>
Public Enum ToolInfoFlags As Integer
    IdIsHwnd = &H1
    Subclass = &H10
    Track = &H20
    Absolute = &H80
End Enum

''' <summary>The fdwSound flags of PlaySound (SND_*).</summary>
<Flags()>
Public Enum SoundFlags As Integer
    Sync = &H0
    Async = &H1
    NoDefault = &H2
    Memory = &H4
    [Loop] = &H8
    NoStop = &H10
    Purge = &H40
    NoWait = &H2000
    [Alias] = &H10000
    FileName = &H20000
    Resource = &H40004
    AliasId = &H110000
End Enum

''' <summary>The predefined resource types (RT_*).</summary>
Public Enum ResourceKind As Integer
    Cursor = 1
    Bitmap = 2
    Icon = 3
    Menu = 4
    Dialog = 5
    [String] = 6
    FontDir = 7
    Font = 8
    Accelerator = 9
    RCData = 10
    MessageTable = 11
    GroupCursor = 12
    GroupIcon = 14
    Version = 16
    DlgInclude = 17
    PlugPlay = 19
    Vxd = 20
    AniCursor = 21
    AniIcon = 22
    Html = 23
    Manifest = 24
End Enum
