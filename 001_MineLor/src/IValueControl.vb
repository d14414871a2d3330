''' <summary>
''' A control whose value SettingsBinder reads and writes as one object.
''' </summary>
Public Interface IValueControl
    Property Value As Object
End Interface
