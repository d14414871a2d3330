' Node of a named configuration tree, holding its settings and child nodes in two name-matched
' collections. The child collection sets Parent when a node is added, and Level and NodePath climb
' those links. The value getters look up a setting by name and fall back to a default when nothing
' usable is found.
Partial Public NotInheritable Class ConfigNode
    Public Property Name As String
    Public ReadOnly Property Nodes As New ChildNodeCollection(Me)
    Private m_Parent As ConfigNode
    Public ReadOnly Property Parent As ConfigNode
        Get
            Return Me.m_Parent
        End Get
    End Property
    Public ReadOnly Property Level As Integer
        Get
            Dim currentNode As ConfigNode = Me
            Dim result As Integer = 0

            Do While currentNode.Parent IsNot Nothing
                currentNode = currentNode.Parent

                result += 1
            Loop

            Return result
        End Get
    End Property
    ''' <summary>
    ''' Lists names from the root down to this node, root included: for root "cfg" &gt; "a" &gt;
    ''' "b", b gives {"cfg","a","b"}. FindPath on the root expects the path without the root's own
    ''' name.
    ''' </summary>
    Public ReadOnly Property NodePath As String()
        Get
            Dim list As New MineLor.SimpleCollection.List(Of String)(Me.Level)
            Dim currentNode As ConfigNode = Me

            Do
                list.Add(currentNode.Name)
                currentNode = currentNode.Parent
            Loop While currentNode IsNot Nothing

            Dim arr As String() = list.ToArray
            Array.Reverse(arr)
            Return arr
        End Get
    End Property
    Public ReadOnly Property Settings As New SettingCollection

    Public Function GetChild(ByVal nodeName As String) As ConfigNode
        Return Me.Nodes.Find(nodeName)
    End Function
    Public Function FindPath(ByVal ParamArray nodePath As String()) As ConfigNode
        Return Me.Nodes.FindChildByPath(nodePath)
    End Function

    Public Function GetRawValue(ByVal name As String) As Object
        Return Me.GetValue(name, Nothing)
    End Function
    ''' <summary>
    ''' defaultValue is returned only when no setting has that name; a setting that exists with a
    ''' Nothing Value returns Nothing.
    ''' </summary>
    Public Function GetValue(ByVal name As String, ByVal defaultValue As Object) As Object
        Dim node As Setting = Me.Settings.FindSetting(name)
        If node IsNot Nothing Then
            Return node.Value
        End If

        Return defaultValue
    End Function
    Public Function GetTypedValue(Of T)(ByVal name As String) As T
        Return Me.GetTypedValueOrDefault(Of T)(name, Nothing)
    End Function
    ''' <summary>
    ''' Returns defaultValue when the setting is missing, when its Value is Nothing, or when CType
    ''' fails with InvalidCastException.
    ''' </summary>
    Public Function GetTypedValueOrDefault(Of T)(ByVal name As String, ByVal defaultValue As T) As T
        Dim node As Setting = Me.Settings.FindSetting(name)
        If node IsNot Nothing Then
            If node.Value IsNot Nothing Then
                If TypeOf (node.Value) Is T Then
                    Return DirectCast(node.Value, T)
                Else
                    Try
                        Return CType(node.Value, T)
                    Catch ex As InvalidCastException
                    End Try
                End If
            End If
        End If

        Return defaultValue
    End Function
    Public Function HasSetting(ByVal name As String) As Boolean
        Return (Me.Settings.FindSetting(name) IsNot Nothing)
    End Function
    ''' <summary>
    ''' Checks the stored type only, without conversion, so a value parsed from INI text, which is
    ''' always a String, is never an Integer here.
    ''' </summary>
    Public Function HasTypedValue(Of T)(ByVal name As String) As Boolean
        Dim node As Setting = Me.Settings.FindSetting(name)
        If node IsNot Nothing Then
            If node.Value IsNot Nothing Then
                Return TypeOf (node.Value) Is T
            End If
        End If

        Return False
    End Function

    Public Sub SetValue(ByVal name As String, ByVal value As Object)
        Me.Settings.GetOrAddSetting(name).Value = value
    End Sub

    ''' <summary>
    ''' Each TreeNode's Tag holds its ConfigNode, so a selected TreeNode leads back to the tree.
    ''' </summary>
    Public Function ToTreeNode() As TreeNode
        Dim node As New TreeNode(Me.Name)
        For Each child As ConfigNode In Me.Nodes
            node.Nodes.Add(child.ToTreeNode)
        Next child
        node.Tag = Me

        Return node
    End Function

End Class
