''' <summary>
''' A control whose value SettingsBinder reads and writes as a whole (a computed binding).
''' </summary>
Public Interface IValueControl
    ''' <summary>
    ''' The type of the value the control holds.
    ''' </summary>
    ReadOnly Property Type() As Type

    ''' <summary>
    ''' Returns the value the control shows now.
    ''' </summary>
    Function GetValue(ByVal ParamArray args As Object()) As Object

    ''' <summary>
    ''' Shows the value given as the first argument.
    ''' </summary>
    Sub SetValue(ByVal ParamArray args As Object())
End Interface
