Public Class NodeSettings
    Inherits SettingsBinder
    Private RootNode As ConfigNode
    Sub New(ByVal RootNode As ConfigNode)
        Me.RootNode = RootNode
    End Sub
    Public Overrides Function OpenSection(ByVal name As String) As SettingsBinder
        ' The returned binder wraps the child node, found or added, and starts with no bindings of its own.
        Return New NodeSettings(RootNode.Nodes.GetOrAddChild(name))
    End Function

    Public Overrides Function GetValue(Of T)(ByVal name As String, ByVal defaultValue As T) As T
        Return RootNode.GetTypedValueOrDefault(Of T)(name, defaultValue)
    End Function

    Public Overrides Sub SetValue(ByVal name As String, ByVal value As Object)
        ' Writes the value under name on RootNode.
        RootNode.SetValue(name, value)
    End Sub
End Class
