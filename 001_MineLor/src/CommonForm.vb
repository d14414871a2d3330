' Base form that applies the user's saved palette and window-chrome choice, read from the
' registry, and can add a context button whose menu watches for theme changes. The shared
' constructor loads the settings once, before any instance exists. Each instance adds the button
' before InitializeComponent and applies the palette afterwards. On ThemeChanged, the form rereads
' the settings, reapplies the palette, then calls the OnThemeChanged hook.
Imports ComponentFactory.Krypton.Toolkit
Imports System.Media
Imports System.Reflection

Partial Public Class CommonForm

  ''' <summary>
  ''' A single manager serves every form, so setting GlobalPaletteMode in LoadSettings changes the
  ''' palette for all of them.
  ''' </summary>
  Protected Shared SharedManager As KryptonManager = _
    New KryptonManager
  ''' <summary>
  ''' Supplies each options button's UniqueName, so the first form gets "0" and the next "1".
  ''' </summary>
  Private Shared ButtonSpecCounter As Integer

  Private OptionsButtonSpec As ButtonSpecAny
  Private WithEvents ThemeWatcher As FormThemeWatcher
  Protected SuppressNextShow As Boolean
  Protected ThemeApplied As Boolean

  Public Sub New()
    MyBase.New()
    ' This overridable property is read inside the base constructor, so an override runs before
    ' the derived class's constructor has set its fields.
    If ShowOptionsButton Then
      ThemeWatcher = New FormThemeWatcher
      ThemeWatcher.Attach(Me)
      OptionsButtonSpec = New ButtonSpecAny
      OptionsButtonSpec.ContextMenuStrip = ThemeWatcher
      OptionsButtonSpec.Type = PaletteButtonSpecStyle.Context
      OptionsButtonSpec.UniqueName = ButtonSpecCounter.ToString()
      Threading.Interlocked.Increment(ButtonSpecCounter)
      Me.ButtonSpecs.Add(OptionsButtonSpec)
    End If
    'This call is required by the Windows Form Designer.
    InitializeComponent()

    If Not Me.DesignMode Then
      Dim entryAssembly As Assembly = Assembly.GetEntryAssembly()
      If Not entryAssembly Is Nothing Then
        Icon = Icon.ExtractAssociatedIcon(entryAssembly.Location)
      End If
    End If
    Me.ApplyPalette()
  End Sub

  Shared Sub New()
    LoadSettings()
  End Sub

  ''' <summary>
  ''' If the registry has no value, form chrome stays allowed and the palette mode falls back to
  ''' Office 2007 blue.
  ''' </summary>
  Protected Shared Sub LoadSettings()
    KryptonManager.AllowFormChrome = _
      RegistryHelper2.GetValue(Of Boolean)(AppRegistry.GetUserGlobalKey(), _
      CommonFormSetting.AllowFormChrome.ToString(), True)
    SharedManager.GlobalPaletteMode = RegistryHelper2.GetValue(Of PaletteModeManager)(AppRegistry.GetUserGlobalKey(), _
      CommonFormSetting.Pallete.ToString(), _
      PaletteModeManager.Office2007Blue)
  End Sub

  Protected Overridable Sub ApplyPalette()
    Me.Palette = KryptonManager.CurrentGlobalPalette
    Dim backRedirect As New _
      PaletteBackInheritRedirect(New PaletteRedirect(Me.Palette))

    backRedirect.Style = CType(49, PaletteBackStyle)

    ' Only the Office 2007 blue palette gets the lightened background; other palettes leave
    ' BackColor unchanged.
    If TypeOf Me.Palette Is PaletteOffice2007Blue Then
      BackColor = ControlPaint.Light(backRedirect.GetBackColor1(PaletteState.Normal), 1.5F)
    End If

    Me.ForeColor = Me.Palette.GetContentShortTextColor1( _
      CType(34, PaletteContentStyle), PaletteState.Normal)
  End Sub

  Protected Overridable Sub OnThemeChanged()

  End Sub

  Private Sub ThemeWatcher_ThemeChanged(ByVal sender As Object, ByVal e As EventArgs) _
  Handles ThemeWatcher.ThemeChanged
    LoadSettings()
    Me.ApplyPalette()
    Me.OnThemeChanged()
  End Sub

  Protected Overridable ReadOnly Property ShowOptionsButton() As Boolean
    Get
      Return True
    End Get
  End Property

  Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
    ' Skips exactly one visibility change, whether show or hide, then clears the flag so later
    ' calls pass through.
    If SuppressNextShow Then
      SuppressNextShow = False
    Else
      MyBase.SetVisibleCore(value)
    End If
  End Sub

  Protected Enum CommonFormSetting As Integer
    Pallete = 0
    AllowFormChrome = 1
  End Enum

  Protected Enum FormOption As Integer
    Option1 = 0
    Option2 = 1
    Option3 = 2
    Option4 = 3
    Option5 = 4
    Option6 = 5
    Option7 = 6
    Option8 = 7
  End Enum

End Class
