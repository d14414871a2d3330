Public Class NodeSettings
    Inherits SettingsBinder
    Private RootProperty As ConfigNode
    Sub New(ByVal RootProperty As ConfigNode)
        Me.RootProperty = RootProperty
    End Sub
    Public Overrides Function OpenSection(ByVal name As String) As SettingsBinder
        ' The returned binder wraps the child node, found or added, and starts with no bindings of its own.
        Return New NodeSettings(RootProperty.Nodes.GetOrAddChild(name))
    End Function

    Public Overrides Function GetValue(Of T)(ByVal name As String, ByVal defaultValue As T) As T
        Return RootProperty.GetTypedValueOrDefault(Of T)(name, defaultValue)
    End Function

    Public Overrides Sub GetValue(ByVal name As String, ByVal value As Object)
        ' Writes the value under name on RootProperty.
        RootProperty.SetValue(name, value)
    End Sub
End Class
