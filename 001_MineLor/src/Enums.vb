''' <summary>
''' Collects integer constants that native window, menu, tree-view, shell and file-operation calls
''' read, with one enum for each family of values. Enums marked Flags are combined with Or, and zero
''' means that no option is set. Several enums give one value more than one name, so turning a value
''' back into its name is ambiguous and code should compare values instead.
''' </summary>
Public Enum UserMessageCode As Integer
    Activate = 1025
    SetDelayTime = 1027
    AddToolA = 1028
    ''' <summary>
    ''' Each A/W pair is the ANSI and the wide-character form of one message, and the gap between
    ''' them varies: AddToolW is AddToolA + 46, while SetTitleW is SetTitleA + 1. A W value
    ''' therefore can't be computed from its A value.
    ''' </summary>
    AddToolW = 1074
    DelToolA = 1029
    DelToolW = 1075
    NewToolRectA = 1030
    NewToolRectW = 1076
    RelayEvent = 1031
    GetToolInfoA = 1032
    GetToolInfoW = 1077
    SetToolInfoA = 1033
    SetToolInfoW = 1078
    HitTestA = 1034
    HitTestW = 1079
    GetTextA = 1035
    GetTextW = 1080
    UpdateTipTextA = 1036
    UpdateTipTextW = 1081
    GetToolCount = 1037
    EnumToolsA = 1038
    EnumToolsW = 1082
    GetCurrentToolA = 1039
    GetCurrentToolW = 1083
    WindowFromPoint = 1040
    TrackActivate = 1041
    TrackPosition = 1042
    SetTipBkColor = 1043
    SetTipTextColor = 1044
    GetDelayTime = 1045
    GetTipBkColor = 1046
    GetTipTextColor = 1047
    SetMaxTipWidth = 1048
    GetMaxTipWidth = 1049
    SetMargin = 1050
    GetMargin = 1051
    Pop = 1052
    Update = 1053
    GetBubbleSize = 1054
    AdjustRect = 1055
    SetTitleA = 1056
    SetTitleW = 1057
    Popup = 1058
    GetTitle = 1059
End Enum

<Flags()>
Public Enum StateFlags As Integer
    AlwaysTip = 1
    NoPrefix = 2
    NoAnimate = 16
    NoFade = 32
    Balloon = 64
    Close = 128
End Enum

Public Enum ItemState As Integer
    Unchecked = 0
    Checked = 1
End Enum

Public Enum DisplayMode As Integer
    Normal = 0
    Minimized = 1
    Maximized = 2
    Hidden = 3
    Information = 4
    Help = 5
    Note = 6
    Warning = 7
End Enum

Public Enum LayoutMode As Integer
    Horizontal = 1
    Vertical = 2
    Both = 3
    Fill = 4
    Center = 8
    Stretch = 16
End Enum

''' <summary>SHFileOperation flags (FOF_*).</summary>
<Flags()>
Public Enum FileOperationFlags As Integer
    ''' <summary>
    ''' Members are not in numeric order, because 4, 16, 64, 512 and 1024 are declared last. Check
    ''' the whole list before adding a bit so that no value is reused.
    ''' </summary>
    FOF_MULTIDESTFILES = 1
    FOF_CONFIRMMOUSE = 2
    FOF_RENAMEONCOLLISION = 8
    FOF_WANTMAPPINGHANDLE = 32
    FOF_FILESONLY = 128
    FOF_SIMPLEPROGRESS = 256
    FOF_NOCOPYSECURITYATTRIBS = 2048
    FOF_NORECURSION = 4096
    FOF_NO_CONNECTED_ELEMENTS = 8192
    FOF_WANTNUKEWARNING = 16384
    FOF_SILENT = 4
    FOF_NOCONFIRMATION = 16
    FOF_ALLOWUNDO = 64
    FOF_NOCONFIRMMKDIR = 512
    FOF_NOERRORUI = 1024
End Enum

Public Enum ToggleSetting As Integer
    Off = 0
    [On] = 1
End Enum

<Flags()>
Public Enum Permissions As Integer
    Read = 1
    Write = 2
    Execute = 4
    Delete = 16
End Enum

<Flags()>
Public Enum ExtensionFlags As Integer
    Normal = 0
    VerbsOnly = 2
    Explore = 4
    NoVerbs = 8
End Enum

''' <summary>
''' Left, None and Normal are all 0, so a combined style never shows them. Center and Right are
''' plain numbers below the single-bit values that start at 16.
''' </summary>
Public Enum NativeStyle As Integer
    Left = 0
    Center = 1
    Right = 2
    None = 0
    Flag16 = 16
    Flag32 = 32
    Flag64 = 64
    Flag128 = 128
    Normal = 0
    Flag4096 = 4096
    Flag8192 = 8192
    Flag16384 = 16384
    Flag32768 = 32768
    MaximizeBox = 65536
    MinimizeBox = 131072
    ThickFrame = 262144
    SysMenu = 524288
    Border = 8388608
    Maximize = 16777216
    ClipChildren = 33554432
    ClipSiblings = 67108864
    Disabled = 134217728
    Visible = 268435456
    Minimize = 536870912
    Child = 1073741824
    ''' <summary>
    ''' &amp;H80000000 is the sign bit, so Popup is negative as an Integer, and any style that
    ''' includes it compares below zero.
    ''' </summary>
    Popup = &H80000000
End Enum

<Flags()>
Public Enum ExtendedStyle As Integer
    ''' <summary>
    ''' Many names repeat a value: Style1 and Style4 are both 2, and Style2, Style6 and Style25 are
    ''' all 0. Some values are multi-bit masks, such as Style9 = 768 = 256 Or 512 and Style10 = 3840
    ''' = 256+512+1024+2048, so test them with (value And mask) = mask.
    ''' </summary>
    Style1 = 2
    Style2 = 0
    Style3 = 6
    Style4 = 2
    Style5 = 131072
    Style6 = 0
    Style7 = 256
    Style8 = 512
    Style9 = 768
    Style10 = 3840
    Style11 = 8
    Style12 = 16384
    Style13 = 64
    Style14 = 16
    Style15 = 48
    Style16 = 16
    Style17 = 64
    Style18 = 240
    Style19 = 32
    Style20 = 16
    Style21 = 48
    Style22 = 49152
    Style23 = 12288
    Style24 = 32768
    Style25 = 0
    Style26 = 1
    Style27 = 1
    Style28 = 5
    Style29 = 524288
    Style30 = 1048576
    Style31 = 262144
    Style32 = 65536
    Style33 = 4096
    Style34 = 8192
    Style35 = 262144
    Style36 = 15
    Style37 = 4
    Style38 = 128
    Style39 = 4
    Style40 = 3
End Enum

''' <summary>
''' SHChangeNotify event ids (SHCNE_*). SHCNE_INTERRUPT is the sign bit, negative as an Integer.
''' SHCNE_ALLEVENTS is Integer.MaxValue, which is every bit except the sign.
''' </summary>
Public Enum ChangeNotifyEvents As Integer
    SHCNE_RENAMEITEM = 1
    SHCNE_CREATE = 2
    SHCNE_DELETE = 4
    SHCNE_MKDIR = 8
    SHCNE_RMDIR = 16
    SHCNE_MEDIAINSERTED = 32
    SHCNE_MEDIAREMOVED = 64
    SHCNE_DRIVEREMOVED = 128
    SHCNE_DRIVEADD = 256
    SHCNE_NETSHARE = 512
    SHCNE_NETUNSHARE = 1024
    SHCNE_ATTRIBUTES = 2048
    SHCNE_UPDATEDIR = 4096
    SHCNE_UPDATEITEM = 8192
    SHCNE_SERVERDISCONNECT = 16384
    SHCNE_UPDATEIMAGE = 32768
    SHCNE_DRIVEADDGUI = 65536
    SHCNE_RENAMEFOLDER = 131072
    SHCNE_FREESPACE = 262144
    SHCNE_EXTENDED_EVENT = 67108864
    SHCNE_ASSOCCHANGED = 134217728
    ''' <summary>
    ''' 145439 is RENAMEFOLDER, UPDATEITEM, UPDATEDIR, ATTRIBUTES, RMDIR, MKDIR, DELETE, CREATE and
    ''' RENAMEITEM Or-ed together: 131072+8192+4096+2048+16+8+4+2+1.
    ''' </summary>
    SHCNE_DISKEVENTS = 145439
    ''' <summary>
    ''' 201687520 is ASSOCCHANGED, EXTENDED_EVENT, FREESPACE, DRIVEADDGUI, UPDATEIMAGE, DRIVEADD,
    ''' DRIVEREMOVED, MEDIAREMOVED and MEDIAINSERTED Or-ed together, and it shares no bit with
    ''' SHCNE_DISKEVENTS.
    ''' </summary>
    SHCNE_GLOBALEVENTS = 201687520
    SHCNE_ALLEVENTS = 2147483647
    SHCNE_INTERRUPT = &H80000000
End Enum

Public Enum YesNo As Integer
    No = 0
    Yes = 1
End Enum

<Flags()>
Public Enum AccessFlags As Integer
    Read = 1
    Write = 2
    Execute = 4
    Share = 8
End Enum

Public Enum ResultCode As Integer
    Success = 1
    Failure = 2
    Pending = 3
    Warning = 16384
    Fatal = 32768
End Enum

Public Enum TreeViewMessage As Integer
    ''' <summary>
    ''' First equals InsertItemA at 4352, the base of the range. The values skip 4355, 4387 and
    ''' 4388, and the later W forms start at 4402.
    ''' </summary>
    First = 4352
    InsertItemA = 4352
    DeleteItem = 4353
    Expand = 4354
    GetItemRect = 4356
    GetCount = 4357
    GetIndent = 4358
    SetIndent = 4359
    GetImageList = 4360
    SetImageList = 4361
    GetNextItem = 4362
    SelectItem = 4363
    GetItemA = 4364
    SetItemA = 4365
    EditLabelA = 4366
    GetEditControl = 4367
    GetVisibleCount = 4368
    HitTest = 4369
    CreateDragImage = 4370
    SortChildren = 4371
    EnsureVisible = 4372
    SortChildrenCB = 4373
    EndEditLabelNow = 4374
    GetISearchStringA = 4375
    SetToolTips = 4376
    GetToolTips = 4377
    SetInsertMark = 4378
    SetItemHeight = 4379
    GetItemHeight = 4380
    SetBkColor = 4381
    SetTextColor = 4382
    GetBkColor = 4383
    GetTextColor = 4384
    SetScrollTime = 4385
    GetScrollTime = 4386
    SetInsertMarkColor = 4389
    GetInsertMarkColor = 4390
    GetItemState = 4391
    SetLineColor = 4392
    GetLineColor = 4393
    MapAccIdToHTreeItem = 4394
    MapHTreeItemToAccId = 4395
    InsertItemW = 4402
    GetItemW = 4414
    SetItemW = 4415
    GetISearchStringW = 4416
    EditLabelW = 4417
End Enum

<Flags()>
Public Enum ItemFlags As Integer
    [String] = 0
    MenuBarBreak = 32
    MenuBreak = 64
    Hilite = 128
    OwnerDraw = 256
    UseCheckBitmaps = 512
    ByPosition = 1024
    Separator = 2048
End Enum

''' <summary>
''' This enum is not marked Flags, but PopupMenu.TrackPopupEx Ors NoNotify and ReturnCmd onto the
''' caller's value. Default, Horizontal, LeftAlign, LeftButton and TopAlign are all 0, so each one
''' means that the opposite bit is absent.
''' </summary>
Public Enum TrackPopupFlags As Integer
    [Default] = 0
    BottomAlign = 32
    CenterAlign = 4
    Horizontal = 0
    HorNegAnimation = 2048
    HorPosAnimation = 1024
    LeftAlign = 0
    LeftButton = 0
    NoAnimation = 16384
    Recurse = 1
    NoNotify = 128
    ReturnCmd = 256
    RightAlign = 8
    RightButton = 2
    TopAlign = 0
    VCenterAlign = 16
    VerNegAnimation = 8192
    VerPosAnimation = 4096
    Vertical = 64
End Enum

''' <summary>
''' Two naming sets share the values 0, 1 and 2: Details, List, Icons and Bitmap, Icon, Cursor. A
''' stored value doesn't tell which set it came from.
''' </summary>
Public Enum ViewMode As Integer
    Details = 0
    List = 1
    Icons = 2
    Bitmap = 0
    Icon = 1
    Cursor = 2
End Enum

Public Enum Priority As UInteger
    Lowest = 1UI
    BelowNormal = 2UI
    Normal = 3UI
    AboveNormal = 4UI
    Highest = 5UI
    ''' <summary>
    ''' OpenExisting is 3, the same value as Normal.
    ''' </summary>
    OpenExisting = 3UI
End Enum

Public Enum Quality As Integer
    Low = 0
    Normal = 1
    High = 2
    Best = 3
End Enum

<Flags()>
Public Enum MenuFlags As Integer
    RadioCheck = 512
    [Default] = 4096
    OwnerDraw = 256
    Disabled = 2
    Popup = 16
    Separator = 2048
    Bitmap = 4
    Checked = 8
    Grayed = 1
End Enum
