''' <summary>
''' Stand-in for the library's missing image resources: the art itself is not in the source, so
''' each image here is a blank (fully transparent) placeholder of the size the callers expect,
''' created once on first use and shared afterwards, as resource images are.
''' </summary>
Friend Module Resources2
    ''' <summary>
    ''' Size of a command icon (CommonTextProvider, InfoIcon).
    ''' </summary>
    Private ReadOnly IconSize As New Size(16, 16)
    ''' <summary>
    ''' Size of a button skin strip: five stacked 24 x 24 bands, as ButtonSkin cuts it.
    ''' </summary>
    Private ReadOnly SkinSize As New Size(24, 5 * 24)

    ''' <summary>
    ''' Cache keyed by property name: each bitmap is created at most once and the same instance is
    ''' returned to every later caller, so disposing or drawing on a returned image changes it for
    ''' all other users too.
    ''' </summary>
    Private ReadOnly _images As New Dictionary(Of String, Bitmap)

    ''' <summary>
    ''' Returns the cached bitmap for name, or on a miss creates one of the given size and stores
    ''' it. The size matters only on the first call for a name, and a later request with another
    ''' size still gets the first bitmap.
    ''' </summary>
    Private Function GetImage(ByVal name As String, ByVal size As Size) As Bitmap
        ' The lock lets two threads reading the same property for the first time share one bitmap.
        ' Without it both could miss and both Add, and the second Add would throw on the duplicate
        ' key.
        SyncLock _images
            Dim image As Bitmap = Nothing
            ' On a hit, TryGetValue fills image with the stored bitmap. On a miss it leaves image
            ' as Nothing, and the branch then replaces it.
            If Not _images.TryGetValue(name, image) Then
                ' A new 32-bit ARGB bitmap is all zeros, that is fully transparent.
                image = New Bitmap(size.Width, size.Height, Imaging.PixelFormat.Format32bppArgb)
                ' Add, rather than the indexer, is used because under the lock a name reaching
                ' here is never present yet.
                _images.Add(name, image)
            End If
            ' Returning from inside SyncLock still releases the lock as control leaves the block.
            Return image
        End SyncLock
    End Function

    ''' <summary>
    ''' A skin strip is 24 wide and 120 high (5 × 24), so band k covers rows 24k to 24k + 23. For
    ''' example, band 2 covers rows 48 to 71. At 4 bytes per ARGB pixel, each strip takes 24 × 120 ×
    ''' 4 = 11,520 bytes.
    ''' </summary>
    Friend ReadOnly Property ButtonBlueImage() As Bitmap
        Get
            ' Each key string matches its property name. Two properties given the same key would
            ' share one bitmap, whatever sizes they pass.
            Return GetImage("ButtonBlueImage", SkinSize)
        End Get
    End Property

    Friend ReadOnly Property ButtonGreenImage() As Bitmap
        Get
            ' Uses the same SkinSize as the blue strip, so all three skins can be cut with the
            ' same band arithmetic.
            Return GetImage("ButtonGreenImage", SkinSize)
        End Get
    End Property

    Friend ReadOnly Property ButtonOfficeImage() As Bitmap
        Get
            Return GetImage("ButtonOfficeImage", SkinSize)
        End Get
    End Property

    ''' <summary>
    ''' The icon properties from here on all pass IconSize. Each 16 × 16 ARGB icon takes 16 × 16 × 4
    ''' = 1,024 bytes once created.
    ''' </summary>
    Friend ReadOnly Property AddImage() As Bitmap
        Get
            ' The bitmap is created on this first read, not when the module loads. Icons that are
            ' never read cost nothing.
            Return GetImage("AddImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property BackImage() As Bitmap
        Get
            Return GetImage("BackImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property DeleteImage() As Bitmap
        Get
            Return GetImage("DeleteImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property DeselectAllImage() As Bitmap
        Get
            Return GetImage("DeselectAllImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property DownArrowImage() As Bitmap
        Get
            Return GetImage("DownArrowImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property ExitImage() As Bitmap
        Get
            Return GetImage("ExitImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property ExplorerImage() As Bitmap
        Get
            Return GetImage("ExplorerImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property FileImage() As Bitmap
        Get
            Return GetImage("FileImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property FolderImage() As Bitmap
        Get
            Return GetImage("FolderImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property HelpImage() As Bitmap
        Get
            Return GetImage("HelpImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property InformationImage() As Bitmap
        Get
            Return GetImage("InformationImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property LeftArrowImage() As Bitmap
        Get
            Return GetImage("LeftArrowImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property NextImage() As Bitmap
        Get
            Return GetImage("NextImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property OkImage() As Bitmap
        Get
            Return GetImage("OkImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property OpenImage() As Bitmap
        Get
            Return GetImage("OpenImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property OptionsImage() As Bitmap
        Get
            Return GetImage("OptionsImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property PlayImage() As Bitmap
        Get
            Return GetImage("PlayImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property PropertiesImage() As Bitmap
        Get
            Return GetImage("PropertiesImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property RedoImage() As Bitmap
        Get
            Return GetImage("RedoImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property RefreshImage() As Bitmap
        Get
            Return GetImage("RefreshImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property RegJumpImage() As Bitmap
        Get
            Return GetImage("RegJumpImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property RenameImage() As Bitmap
        Get
            Return GetImage("RenameImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property ResetImage() As Bitmap
        Get
            Return GetImage("ResetImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property RestoreImage() As Bitmap
        Get
            Return GetImage("RestoreImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property RightArrowImage() As Bitmap
        Get
            Return GetImage("RightArrowImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property RunImage() As Bitmap
        Get
            Return GetImage("RunImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property SaveImage() As Bitmap
        Get
            Return GetImage("SaveImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property SearchImage() As Bitmap
        Get
            Return GetImage("SearchImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property SelectAllImage() As Bitmap
        Get
            Return GetImage("SelectAllImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property StopImage() As Bitmap
        Get
            Return GetImage("StopImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property UndoImage() As Bitmap
        Get
            Return GetImage("UndoImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property UpArrowImage() As Bitmap
        Get
            Return GetImage("UpArrowImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property WarningImage() As Bitmap
        Get
            Return GetImage("WarningImage", IconSize)
        End Get
    End Property

    Friend ReadOnly Property WizardImage() As Bitmap
        Get
            ' A new image property follows this pattern: a key used by no other property, and
            ' IconSize or SkinSize to match how the callers slice it.
            Return GetImage("WizardImage", IconSize)
        End Get
    End Property
End Module
