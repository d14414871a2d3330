''' <summary>
''' The settings form's help provider: each control gets a help topic (shown by F1 through the
''' help navigator) and a help section number.
''' </summary>
Friend NotInheritable Class HelpProvider
    Inherits System.Windows.Forms.HelpProvider

    Private ReadOnly _sections As New Dictionary(Of Control, Integer)

    Public Sub SetHelpTopic(ByVal control As Control, ByVal topic As Integer)
        SetHelpNavigator(control, HelpNavigator.TopicId)
        SetHelpKeyword(control, topic.ToString())
        SetShowHelp(control, True)
    End Sub

    Public Sub SetHelpSection(ByVal control As Control, ByVal section As Integer)
        _sections(control) = section
    End Sub
End Class
