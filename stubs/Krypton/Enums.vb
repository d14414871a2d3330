' Stand-in for the Krypton Toolkit: the enumerations the project's files name. Where a caller casts a
' number (CType(49, PaletteBackStyle), CType(34, PaletteContentStyle), CType(44, PaletteColorStyle),
' CType(2, HeaderStyle)), that number is a member here.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>Which set of colours the global palette uses.</summary>
    Public Enum PaletteModeManager
        ''' <summary>The system colours (SystemColors).</summary>
        ProfessionalSystem = 0
        ''' <summary>Light and dark blues.</summary>
        Office2007Blue = 1
    End Enum

    ''' <summary>The state a colour is asked for.</summary>
    Public Enum PaletteState
        Normal = 0
        Disabled = 1
    End Enum

    ''' <summary>Background kinds a palette gives colours for.</summary>
    Public Enum PaletteBackStyle
        HeaderPrimary = 20
        HeaderBanner = 22
        ''' <summary>Client area of forms and panels.</summary>
        PanelClient = 49
    End Enum

    ''' <summary>Text kinds a palette gives colours for.</summary>
    Public Enum PaletteContentStyle
        HeaderPrimary = 20
        HeaderBanner = 22
        ''' <summary>Ordinary text on a form or panel.</summary>
        LabelNormal = 34
    End Enum

    ''' <summary>How a background is filled from the palette's two colours.</summary>
    Public Enum PaletteColorStyle
        ''' <summary>The control's own BackColor.</summary>
        Solid = 0
        ''' <summary>A vertical gradient from the first colour to the second.</summary>
        Linear = 44
    End Enum

    ''' <summary>Placement of text along one axis.</summary>
    Public Enum PaletteRelativeAlign
        Near = 0
        Center = 1
        Far = 2
    End Enum

    ''' <summary>The look of a button spec.</summary>
    Public Enum PaletteButtonSpecStyle
        ''' <summary>Shows its Image only.</summary>
        Generic = 0
        ''' <summary>Shows a drop-down arrow when it has no Image.</summary>
        Context = 1
    End Enum

    ''' <summary>The look of a KryptonHeader.</summary>
    Public Enum HeaderStyle
        ''' <summary>Dark band, bold heading.</summary>
        Primary = 0
        ''' <summary>Light band, wrapped heading text, for introductions.</summary>
        Banner = 2
    End Enum

End Namespace
