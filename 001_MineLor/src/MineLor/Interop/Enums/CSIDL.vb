' Numbers shell special folders by integer id. The flag values from 2048 up all lie inside
' Flag_Mask (65280, bits 256 through 32768), so id And Not Flag_Mask recovers the bare folder. For
' example, Appdata Or Flag_Create is 26 + 32768 = 32794, and masking it gives back 26. The ids
' skip some numbers, such as 15, 50 to 52 and 60.
Namespace MineLor.Interop.Enums

    Public Enum CSIDL As Integer
        Desktop = 0
        Internet = 1
        Programs = 2
        Controls = 3
        Printers = 4
        Personal = 5
        Favorites = 6
        Startup = 7
        Recent = 8
        Sendto = 9
        Bitbucket = 10
        Startmenu = 11
        Mydocuments = 12
        Mymusic = 13
        Myvideo = 14
        Desktopdirectory = 16
        Drives = 17
        Network = 18
        Nethood = 19
        Fonts = 20
        Templates = 21
        Common_Startmenu = 22
        Common_Programs = 23
        Common_Startup = 24
        Common_Desktopdirectory = 25
        Appdata = 26
        Printhood = 27
        Local_Appdata = 28
        Altstartup = 29
        Common_Altstartup = 30
        Common_Favorites = 31
        Internet_Cache = 32
        Cookies = 33
        History = 34
        Common_Appdata = 35
        Windows = 36
        System = 37
        Program_Files = 38
        Mypictures = 39
        Profile = 40
        Systemx86 = 41
        Program_Filesx86 = 42
        Program_Files_Common = 43
        Program_Files_Commonx86 = 44
        Common_Templates = 45
        Common_Documents = 46
        Common_Admintools = 47
        Admintools = 48
        Connections = 49
        Common_Music = 53
        Common_Pictures = 54
        Common_Video = 55
        Resources = 56
        Resources_Localized = 57
        Common_Oem_Links = 58
        Cdburn_Area = 59
        Computersnearme = 61
        Flag_Per_User_Init = 2048
        Flag_No_Alias = 4096
        Flag_Dont_Verify = 16384
        Flag_Create = 32768
        Flag_Mask = 65280
    End Enum

End Namespace
