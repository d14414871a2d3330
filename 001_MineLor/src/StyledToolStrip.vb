''' <summary>
''' Both strip types draw through a FlatToolStripRenderer assigned when each instance is
''' constructed.
''' </summary>
Friend NotInheritable Class StyledToolStrip
    Inherits ToolStrip

    Public Sub New()
        MyBase.Renderer = New FlatToolStripRenderer()
    End Sub
End Class

Friend NotInheritable Class StyledToolStripDropDown
    Inherits ToolStripDropDown
    Public Sub New()
        MyBase.Renderer = New FlatToolStripRenderer()
    End Sub
End Class
