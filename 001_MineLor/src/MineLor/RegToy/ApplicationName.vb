' Gives each named application a fixed integer from 0 to 22 in declaration order. A stored or
' passed number maps to exactly one name, so renumbering members changes what existing numbers
' mean.
Namespace MineLor.RegToy

    Public Enum ApplicationName As Integer
        DiskCleaner = 0
        FileEncryptor = 1
        FileSplitter = 2
        IconManager = 3
        MemoryCleaner = 4
        MiscTools = 5
        Options = 6
        RandomScreenSaver = 7
        RegistryBackup = 8
        RegistryCleaner = 9
        RegToy = 10
        FileRenamer = 11
        RenewRegistry = 12
        ScreenCapture = 13
        SecureDelete = 14
        ServiceManager = 15
        ShellExtension = 16
        ShutdownScheduler = 17
        StartCenter = 18
        StartUpManager = 19
        UninstallManager = 20
        WallpaperChanger = 21
        WindowManager = 22
    End Enum

End Namespace
