using System;
using System.Linq;

namespace MineLor.Interop.Enum
{
    public enum CSIDL : int
    {
        /// <summary>
        /// CSIDL_DESKTOP (0x0000)
        /// Desktop
        /// </summary>
        Desktop = 0x0000,

        /// <summary>
        /// CSIDL_INTERNET (0x0001)
        /// Internet Explorer (icon on desktop)
        /// </summary>
        Internet = 0x0001,

        /// <summary>
        /// CSIDL_PROGRAMS (0x0002)
        /// Start Menu\Programs
        /// </summary>
        Programs = 0x0002,

        /// <summary>
        /// CSIDL_CONTROLS (0x0003)
        /// My Computer\Control Panel
        /// </summary>
        Controls = 0x0003,

        /// <summary>
        /// CSIDL_PRINTERS (0x0004)
        /// My Computer\Printers
        /// </summary>
        Printers = 0x0004,

        /// <summary>
        /// CSIDL_PERSONAL (0x0005)
        /// My Documents
        /// </summary>
        Personal = 0x0005,

        /// <summary>
        /// CSIDL_FAVORITES (0x0006)
        /// <user name>\Favorites
        /// </summary>
        Favorites = 0x0006,

        /// <summary>
        /// CSIDL_STARTUP (0x0007)
        /// Start Menu\Programs\Startup
        /// </summary>
        Startup = 0x0007,

        /// <summary>
        /// CSIDL_RECENT (0x0008)
        /// <user name>\Recent
        /// </summary>
        Recent = 0x0008,

        /// <summary>
        /// CSIDL_SENDTO (0x0009)
        /// <user name>\SendTo
        /// </summary>
        Sendto = 0x0009,

        /// <summary>
        /// CSIDL_BITBUCKET (0x000a)
        /// <desktop>\Recycle Bin
        /// </summary>
        Bitbucket = 0x000a,

        /// <summary>
        /// CSIDL_STARTMENU (0x000b)
        /// <user name>\Start Menu
        /// </summary>
        Startmenu = 0x000b,

        /// <summary>
        /// CSIDL_MYDOCUMENTS (0x000c)
        /// logical "My Documents" desktop icon
        /// </summary>
        Mydocuments = 0x000c,

        /// <summary>
        /// CSIDL_MYMUSIC (0x000d)
        /// "My Music" folder
        /// </summary>
        Mymusic = 0x000d,

        /// <summary>
        /// CSIDL_MYVIDEO (0x000e)
        /// "My Videos" folder
        /// </summary>
        Myvideo = 0x000e,

        /// <summary>
        /// CSIDL_DESKTOPDIRECTORY (0x0010)
        /// <user name>\Desktop
        /// </summary>
        Desktopdirectory = 0x0010,

        /// <summary>
        /// CSIDL_DRIVES (0x0011)
        /// My Computer
        /// </summary>
        Drives = 0x0011,

        /// <summary>
        /// CSIDL_NETWORK (0x0012)
        /// Network Neighborhood (My Network Places)
        /// </summary>
        Network = 0x0012,

        /// <summary>
        /// CSIDL_NETHOOD (0x0013)
        /// <user name>\nethood
        /// </summary>
        Nethood = 0x0013,

        /// <summary>
        /// CSIDL_FONTS (0x0014)
        /// windows\fonts
        /// </summary>
        Fonts = 0x0014,

        /// <summary>
        /// CSIDL_TEMPLATES (0x0015)
        /// </summary>
        Templates = 0x0015,

        /// <summary>
        /// CSIDL_COMMON_STARTMENU (0x0016)
        /// All Users\Start Menu
        /// </summary>
        Common_Startmenu = 0x0016,

        /// <summary>
        /// CSIDL_COMMON_PROGRAMS (0x0017)
        /// All Users\Start Menu\Programs
        /// </summary>
        Common_Programs = 0X0017,

        /// <summary>
        /// CSIDL_COMMON_STARTUP (0x0018)
        /// All Users\Startup
        /// </summary>
        Common_Startup = 0x0018,

        /// <summary>
        /// CSIDL_COMMON_DESKTOPDIRECTORY (0x0019)
        /// All Users\Desktop
        /// </summary>
        Common_Desktopdirectory = 0x0019,

        /// <summary>
        /// CSIDL_APPDATA (0x001a)
        /// <user name>\Application Data
        /// </summary>
        Appdata = 0x001a,

        /// <summary>
        /// CSIDL_PRINTHOOD (0x001b)
        /// <user name>\PrintHood
        /// </summary>
        Printhood = 0x001b,

        /// <summary>
        /// CSIDL_LOCAL_APPDATA (0x001c)
        /// <user name>\Local Settings\Application Data (non roaming)
        /// </summary>
        Local_Appdata = 0x001c,

        /// <summary>
        /// CSIDL_ALTSTARTUP (0x001d)
        /// non localized startup
        /// </summary>
        Altstartup = 0x001d,

        /// <summary>
        /// CSIDL_COMMON_ALTSTARTUP (0x001e)
        /// non localized common startup
        /// </summary>
        Common_Altstartup = 0x001e,

        /// <summary>
        /// CSIDL_COMMON_FAVORITES (0x001f)
        /// </summary>
        Common_Favorites = 0x001f,

        /// <summary>
        /// CSIDL_INTERNET_CACHE (0x0020)
        /// </summary>
        Internet_Cache = 0x0020,

        /// <summary>
        /// CSIDL_COOKIES (0x0021)
        /// </summary>
        Cookies = 0x0021,

        /// <summary>
        /// CSIDL_HISTORY (0x0022)
        /// </summary>
        History = 0x0022,

        /// <summary>
        /// CSIDL_COMMON_APPDATA (0x0023)
        /// All Users\Application Data
        /// </summary>
        Common_Appdata = 0x0023,

        /// <summary>
        /// CSIDL_WINDOWS (0x0024)
        /// GetWindowsDirectory()
        /// </summary>
        Windows = 0x0024,

        /// <summary>
        /// CSIDL_SYSTEM (0x0025)
        /// GetSystemDirectory()
        /// </summary>
        System = 0x0025,

        /// <summary>
        /// CSIDL_PROGRAM_FILES (0x0026)
        /// C:\Program Files
        /// </summary>
        Program_Files = 0x0026,

        /// <summary>
        /// CSIDL_MYPICTURES (0x0027)
        /// C:\Program Files\My Pictures
        /// </summary>
        Mypictures = 0x0027,

        /// <summary>
        /// CSIDL_PROFILE (0x0028)
        /// USERPROFILE
        /// </summary>
        Profile = 0x0028,

        /// <summary>
        /// CSIDL_SYSTEMX86 (0x0029)
        /// x86 system directory on RISC
        /// </summary>
        Systemx86 = 0x0029,

        /// <summary>
        /// CSIDL_PROGRAM_FILESX86 (0x002a)
        /// x86 C:\Program Files on RISC
        /// </summary>
        Program_Filesx86 = 0x002a,

        /// <summary>
        /// CSIDL_PROGRAM_FILES_COMMON (0x002b)
        /// C:\Program Files\Common
        /// </summary>
        Program_Files_Common = 0x002b,

        /// <summary>
        /// CSIDL_PROGRAM_FILES_COMMONX86 (0x002c)
        /// x86 Program Files\Common on RISC
        /// </summary>
        Program_Files_Commonx86 = 0x002c,

        /// <summary>
        /// CSIDL_COMMON_TEMPLATES (0x002d)
        /// All Users\Templates
        /// </summary>
        Common_Templates = 0x002d,

        /// <summary>
        /// CSIDL_COMMON_DOCUMENTS (0x002e)
        /// All Users\Documents
        /// </summary>
        Common_Documents = 0x002e,

        /// <summary>
        /// CSIDL_COMMON_ADMINTOOLS (0x002f)
        /// All Users\Start Menu\Programs\Administrative Tools
        /// </summary>
        Common_Admintools = 0x002f,

        /// <summary>
        /// CSIDL_ADMINTOOLS (0x0030)
        /// <user name>\Start Menu\Programs\Administrative Tools
        /// </summary>
        Admintools = 0x0030,

        /// <summary>
        /// CSIDL_CONNECTIONS (0x0031)
        /// Network and Dial-up Connections
        /// </summary>
        Connections = 0x0031,

        /// <summary>
        /// CSIDL_COMMON_MUSIC (0x0035)
        /// All Users\My Music
        /// </summary>
        Common_Music = 0x0035,

        /// <summary>
        /// CSIDL_COMMON_PICTURES (0x0036)
        /// All Users\My Pictures
        /// </summary>
        Common_Pictures = 0x0036,

        /// <summary>
        /// CSIDL_COMMON_VIDEO (0x0037)
        /// All Users\My Video
        /// </summary>
        Common_Video = 0x0037,

        /// <summary>
        /// CSIDL_RESOURCES (0x0038)
        /// Resource Direcotry
        /// </summary>
        Resources = 0x0038,

        /// <summary>
        /// CSIDL_RESOURCES_LOCALIZED (0x0039)
        /// Localized Resource Direcotry
        /// </summary>
        Resources_Localized = 0x0039,

        /// <summary>
        /// CSIDL_COMMON_OEM_LINKS (0x003a)
        /// Links to All Users OEM specific apps
        /// </summary>
        Common_Oem_Links = 0x003a,

        /// <summary>
        /// CSIDL_CDBURN_AREA (0x003b)
        /// USERPROFILE\Local Settings\Application Data\Microsoft\CD Burning
        /// </summary>
        Cdburn_Area = 0x003b,

        /// <summary>
        /// CSIDL_COMPUTERSNEARME (0x003d)
        /// Computers Near Me (computered from Entire Network)
        /// </summary>
        Computersnearme = 0x003d,

        /// <summary>
        /// CSIDL_FLAG_PER_USER_INIT (0x0800)
        /// combine with CSIDL_ value to force folder creation in SHGetFolderPath()
        /// </summary>
        Flag_Per_User_Init = 0x0800,

        /// <summary>
        /// CSIDL_FLAG_NO_ALIAS (0x1000)
        /// combine with CSIDL_ value to insure non-alias versions of the pidl
        /// </summary>
        Flag_No_Alias = 0x1000,

        /// <summary>
        /// CSIDL_FLAG_DONT_VERIFY (0x4000)
        /// combine with CSIDL_ value to return an unverified folder path
        /// </summary>
        Flag_Dont_Verify = 0x4000,

        /// <summary>
        /// CSIDL_FLAG_CREATE (0x8000)
        /// combine with CSIDL_ value for force folder creation in SHGetFolderPath()
        /// </summary>
        Flag_Create = 0x8000,

        /// <summary>
        /// CSIDL_FLAG_MASK (0xFF00)
        /// mask for all possible flag values
        /// </summary>
        Flag_Mask = 0xFF00
    }


}
