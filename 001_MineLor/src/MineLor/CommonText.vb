Namespace MineLor

    ''' <summary>
    ''' Numbers run without gaps from 0 (None) to 68. Adding members at the end keeps existing
    ''' numbers; inserting in the middle shifts them. Bracketed names are escaped VB keywords.
    ''' </summary>
    Public Enum CommonText As Integer
        ''' <summary>
        ''' None is 0, so a CommonText field or variable that is never assigned holds None by
        ''' default.
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Each explicit value equals the member's position after None, so CType of an Integer from
        ''' 1 to 68 gives a named member; any other Integer converts without error to an unnamed
        ''' value.
        ''' </summary>
        Add = 1
        Advanced = 2
        All = 3
        Apply = 4
        Back = 5
        Browse = 6
        Cancel = 7
        Change = 8
        Check = 9
        Command = 10
        Custom = 11
        ''' <summary>
        ''' The brackets only escape the keyword, so ToString returns "Default" and Enum.Parse
        ''' accepts "Default".
        ''' </summary>
        [Default] = 12
        Delete = 13
        Description = 14
        Destination = 15
        DeselectAll = 16
        Down = 17
        [Exit] = 18
        Explore = 19
        Extension = 20
        File = 21
        Finish = 22
        Folder = 23
        General = 24
        GoToFile = 25
        GoToKey = 26
        Help = 27
        Hotkey = 28
        Icon = 29
        IsDirectory = 30
        Information = 31
        Left = 32
        Load = 33
        Name = 34
        [Next] = 35
        OpenFolder = 36
        OK = 37
        Open = 38
        Options = 39
        Others = 40
        Path = 41
        Play = 42
        Preview = 43
        Properties = 44
        Recommended = 45
        Redo = 46
        Refresh = 47
        Remove = 48
        Rename = 49
        Reset = 50
        Restore = 51
        Right = 52
        Run = 53
        Save = 54
        Search = 55
        SelectAll = 56
        Simple = 57
        Size = 58
        Start = 59
        [Stop] = 60
        Success = 61
        Tip = 62
        [Type] = 63
        Undo = 64
        Up = 65
        View = 66
        Wizard = 67
        ''' <summary>
        ''' Warning is the highest value, so a table indexed by CommonText, None included, needs 69
        ''' slots.
        ''' </summary>
        Warning = 68
    End Enum

End Namespace
