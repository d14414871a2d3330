' Stand-in for the Krypton Toolkit: the manager of the palette shared by every Krypton control and
' form of the process.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>
    ''' Holds the global palette mode and whether forms draw their own chrome. The state is shared by
    ''' all managers: setting it through any instance changes it for every form and control.
    ''' </summary>
    Public Class KryptonManager
        Inherits Component

        Private Shared ReadOnly s_lock As New Object
        Private Shared s_mode As PaletteModeManager = PaletteModeManager.Office2007Blue
        Private Shared s_palette As IPalette
        Private Shared s_allowFormChrome As Boolean = True

        ''' <summary>Raised after the global palette mode changed.</summary>
        Public Shared Event GlobalPaletteChanged As EventHandler

        ''' <summary>Raised after AllowFormChrome changed.</summary>
        Friend Shared Event FormChromeChanged As EventHandler

        Public Property GlobalPaletteMode() As PaletteModeManager
            Get
                Return s_mode
            End Get
            Set(ByVal value As PaletteModeManager)
                SyncLock s_lock
                    If value = s_mode AndAlso s_palette IsNot Nothing Then Return
                    s_mode = value
                    s_palette = CreatePalette(value)
                End SyncLock
                RaiseEvent GlobalPaletteChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Whether Krypton forms draw their caption strip in the palette's colours.</summary>
        Public Shared Property AllowFormChrome() As Boolean
            Get
                Return s_allowFormChrome
            End Get
            Set(ByVal value As Boolean)
                If value = s_allowFormChrome Then Return
                s_allowFormChrome = value
                RaiseEvent FormChromeChanged(Nothing, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The palette of the current global mode.</summary>
        Public Shared ReadOnly Property CurrentGlobalPalette() As IPalette
            Get
                SyncLock s_lock
                    If s_palette Is Nothing Then s_palette = CreatePalette(s_mode)
                    Return s_palette
                End SyncLock
            End Get
        End Property

        Private Shared Function CreatePalette(ByVal mode As PaletteModeManager) As IPalette
            Select Case mode
                Case PaletteModeManager.Office2007Blue
                    Return New PaletteOffice2007Blue
                Case Else
                    Return New PaletteProfessionalSystem
            End Select
        End Function

    End Class

End Namespace
