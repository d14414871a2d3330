''' <summary>
''' An object that TranslationManager translates through its own section of the translation file.
''' </summary>
Public Interface ITranslatable
    ''' <summary>
    ''' The name of the section that holds this object's texts.
    ''' </summary>
    Function TranslationKey() As String
    ''' <summary>
    ''' Called with the section before the object's child controls are translated.
    ''' </summary>
    Sub OnTranslating(ByVal section As ConfigNode)
    ''' <summary>
    ''' Called with the section after the object's child controls are translated.
    ''' </summary>
    Sub OnTranslated(ByVal section As ConfigNode)
End Interface
