' Stand-in for the Krypton Toolkit: palettes. A palette answers the colours of backgrounds and text
' for a style and a state; each palette mode has its own colours.

Namespace ComponentFactory.Krypton.Toolkit

    ''' <summary>Colours for backgrounds and text.</summary>
    Public Interface IPalette
        ''' <summary>
        ''' The real Krypton IPalette declares many more members, such as borders, fonts, images and
        ''' metrics; this stub keeps only these three colour queries, so a palette here answers
        ''' nothing else.
        ''' </summary>
        Function GetBackColor1(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color
        Function GetBackColor2(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color
        Function GetContentShortTextColor1(ByVal style As PaletteContentStyle, ByVal state As PaletteState) As Color
    End Interface

    ''' <summary>Passes every request on to another palette.</summary>
    Public Class PaletteRedirect
        Implements IPalette

        Private ReadOnly m_target As IPalette

        Public Sub New(ByVal target As IPalette)
            If target Is Nothing Then Throw New ArgumentNullException("target")
            m_target = target
        End Sub

        Public Function GetBackColor1(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color Implements IPalette.GetBackColor1
            Return m_target.GetBackColor1(style, state)
        End Function

        Public Function GetBackColor2(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color Implements IPalette.GetBackColor2
            Return m_target.GetBackColor2(style, state)
        End Function

        Public Function GetContentShortTextColor1(ByVal style As PaletteContentStyle, ByVal state As PaletteState) As Color Implements IPalette.GetContentShortTextColor1
            Return m_target.GetContentShortTextColor1(style, state)
        End Function
    End Class

    ''' <summary>Background colours of one chosen style, asked of a redirect.</summary>
    Public Class PaletteBackInheritRedirect

        Private ReadOnly m_redirect As PaletteRedirect
        Private m_style As PaletteBackStyle = PaletteBackStyle.PanelClient

        Public Sub New(ByVal redirect As PaletteRedirect)
            If redirect Is Nothing Then Throw New ArgumentNullException("redirect")
            m_redirect = redirect
        End Sub

        Public Property Style() As PaletteBackStyle
            Get
                Return m_style
            End Get
            Set(ByVal value As PaletteBackStyle)
                m_style = value
            End Set
        End Property

        Public Function GetBackColor1(ByVal state As PaletteState) As Color
            Return m_redirect.GetBackColor1(m_style, state)
        End Function
    End Class

    ''' <summary>Light and dark blues.</summary>
    Public Class PaletteOffice2007Blue
        Inherits Component
        Implements IPalette

        Public Function GetBackColor1(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color Implements IPalette.GetBackColor1
            Dim c As Color
            Select Case style
                Case PaletteBackStyle.HeaderPrimary : c = Color.FromArgb(88, 134, 213)
                Case PaletteBackStyle.HeaderBanner : c = Color.FromArgb(233, 241, 253)
                Case Else : c = Color.FromArgb(199, 219, 247)
            End Select
            Return PaletteColors.ForState(c, state)
        End Function

        Public Function GetBackColor2(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color Implements IPalette.GetBackColor2
            Dim c As Color
            Select Case style
                Case PaletteBackStyle.HeaderPrimary : c = Color.FromArgb(5, 58, 148)
                Case PaletteBackStyle.HeaderBanner : c = Color.FromArgb(199, 219, 247)
                Case Else : c = Color.FromArgb(227, 239, 255)
            End Select
            Return PaletteColors.ForState(c, state)
        End Function

        Public Function GetContentShortTextColor1(ByVal style As PaletteContentStyle, ByVal state As PaletteState) As Color Implements IPalette.GetContentShortTextColor1
            If state = PaletteState.Disabled Then Return SystemColors.GrayText
            If style = PaletteContentStyle.HeaderPrimary Then Return Color.White
            Return Color.FromArgb(21, 66, 139)
        End Function
    End Class

    ''' <summary>The system colours.</summary>
    Friend NotInheritable Class PaletteProfessionalSystem
        Inherits Component
        Implements IPalette

        Public Function GetBackColor1(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color Implements IPalette.GetBackColor1
            Dim c As Color
            Select Case style
                Case PaletteBackStyle.HeaderPrimary : c = SystemColors.ActiveCaption
                Case PaletteBackStyle.HeaderBanner : c = SystemColors.Window
                Case Else : c = SystemColors.Control
            End Select
            Return PaletteColors.ForState(c, state)
        End Function

        Public Function GetBackColor2(ByVal style As PaletteBackStyle, ByVal state As PaletteState) As Color Implements IPalette.GetBackColor2
            Dim c As Color
            Select Case style
                Case PaletteBackStyle.HeaderPrimary : c = SystemColors.GradientActiveCaption
                Case Else : c = SystemColors.ControlLight
            End Select
            Return PaletteColors.ForState(c, state)
        End Function

        Public Function GetContentShortTextColor1(ByVal style As PaletteContentStyle, ByVal state As PaletteState) As Color Implements IPalette.GetContentShortTextColor1
            If state = PaletteState.Disabled Then Return SystemColors.GrayText
            Select Case style
                Case PaletteContentStyle.HeaderPrimary : Return SystemColors.ActiveCaptionText
                Case PaletteContentStyle.HeaderBanner : Return SystemColors.WindowText
                Case Else : Return SystemColors.ControlText
            End Select
        End Function
    End Class

    Friend Module PaletteColors

        ''' <summary>A disabled background is the grey of the same brightness.</summary>
        Friend Function ForState(ByVal c As Color, ByVal state As PaletteState) As Color
            If state <> PaletteState.Disabled Then Return c
            Dim grey As Integer = CInt(Math.Round(c.R * 0.3 + c.G * 0.59 + c.B * 0.11))
            Return Color.FromArgb(c.A, grey, grey, grey)
        End Function

        ''' <summary>The state a control's colours are asked for.</summary>
        Friend Function StateOf(ByVal control As Control) As PaletteState
            Return If(control.Enabled, PaletteState.Normal, PaletteState.Disabled)
        End Function

        ''' <summary>Fills a rectangle with a vertical gradient, or with one colour when both match.</summary>
        Friend Sub FillGradient(ByVal g As Graphics, ByVal rect As Rectangle, ByVal color1 As Color, ByVal color2 As Color)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            If color1 = color2 Then
                Using b As New SolidBrush(color1)
                    g.FillRectangle(b, rect)
                End Using
            Else
                Using b As New LinearGradientBrush(rect, color1, color2, LinearGradientMode.Vertical)
                    g.FillRectangle(b, rect)
                End Using
            End If
        End Sub

    End Module

End Namespace
