''' <summary>
''' Names of the registry values that hold the random saver settings.
''' </summary>
Friend Enum Setting
    ScreenSavers
    SelectedScreenSavers
    NextScreenSavers
    Interval
    Random
End Enum
