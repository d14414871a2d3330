' Draws a tree view entirely by hand so that each node can show a check box, a radio button or a
' small image in a 16-pixel column before its text, and it handles clicks on that column itself.
' Each node's appearance lives in a NodeStyle kept in a dictionary keyed by TreeNode. OnDrawNode
' and the two click handlers read those styles through GetNodeStyle, and node.Checked holds the
' check state for both the check-box and radio kinds. Radio nodes form a group with their siblings
' at the same level. Selection, hover and focus highlights come from a ButtonSkin, and disabled
' styles paint gray text.
Imports System.Windows.Forms.VisualStyles

Public NotInheritable Class CheckableTreeView
    Inherits TreeView

    ''' <summary>
    ''' Used only to paint the highlight behind selected, hot or focused node text.
    ''' </summary>
    Private _skin As ButtonSkin
    ''' <summary>
    ''' Holds the styles set through SetNodeStyle. A node missing here draws and clicks as an
    ''' enabled NodeKind.None node with no image.
    ''' </summary>
    Private _styles As Dictionary(Of TreeNode, CheckableTreeView.NodeStyle)

    Public Sub New()
        Me._styles = New Dictionary(Of TreeNode, CheckableTreeView.NodeStyle)
        ' OwnerDrawAll sends every node through OnDrawNode. Native check boxes are off because
        ' this class draws its own glyphs from node.Checked.
        MyBase.DrawMode = TreeViewDrawMode.OwnerDrawAll
        MyBase.CheckBoxes = False
        MyBase.ShowRootLines = False
        MyBase.ShowPlusMinus = False
        MyBase.ShowLines = False
        MyBase.FullRowSelect = True
        Me._skin = ButtonSkin.Preloaded(ButtonSkin.SkinPreset.Blue)
    End Sub

    ''' <summary>
    ''' Returns the stored style, or else a new default style (enabled, NodeKind.None) that is not
    ''' stored. Changes to that returned object are lost unless it is passed to SetNodeStyle.
    ''' </summary>
    Public Function GetNodeStyle(ByVal node As TreeNode) As CheckableTreeView.NodeStyle
        If Me._styles.ContainsKey(node) Then
            Return Me._styles.Item(node)
        End If
        Return New CheckableTreeView.NodeStyle
    End Function

    ''' <summary>
    ''' Adds or replaces the style for a node. The dictionary keeps the reference, so one NodeStyle
    ''' given to several nodes changes all of them at the next repaint.
    ''' </summary>
    Public Sub SetNodeStyle(ByVal node As TreeNode, ByVal style As CheckableTreeView.NodeStyle)
        If Me._styles.ContainsKey(node) Then
            Me._styles.Item(node) = style
        Else
            Me._styles.Add(node, style)
        End If
    End Sub

    ''' <summary>
    ''' Paints the glyph or image at node.Bounds.X, centred vertically in the row, then paints the
    ''' text 16 + 5 pixels further right.
    ''' </summary>
    Protected Overrides Sub OnDrawNode(ByVal e As DrawTreeNodeEventArgs)
        Dim g As Graphics
        Dim nodeHeight As Integer
        Dim style As CheckableTreeView.NodeStyle
        Dim textSize As SizeF
        Dim node As TreeNode = e.Node
        Dim x, y As Integer
        Dim checkState As CheckBoxState
        Dim checkSize, radioSize As Size
        Dim radioState As RadioButtonState
        x = node.Bounds.X
        y = node.Bounds.Y
        nodeHeight = node.Bounds.Height
        g = e.Graphics
        style = Me.GetNodeStyle(node)
        Select Case style.Kind
            Case NodeKind.None
                If (style.Image IsNot Nothing) Then
                    ' Images are always drawn at 16x16. In a 20-pixel row the top sits at y + (20
                    ' - 16) \ 2 = y + 2. For a disabled style, Image returns the generated grayed
                    ' copy.
                    g.DrawImage(style.Image, x, (y + ((nodeHeight - 16) \ 2)), 16, 16)
                End If
            Case NodeKind.CheckBox
                ' The checked state and the hot state choose among six glyph states. A disabled
                ' style ignores hot, so it never lights up under the mouse.
                If node.Checked Then
                    If style.Enabled Then
                        If ((e.State And TreeNodeStates.Hot) <> 0) Then
                            checkState = CheckBoxState.CheckedHot
                        Else
                            checkState = CheckBoxState.CheckedNormal
                        End If
                    Else
                        checkState = CheckBoxState.CheckedDisabled
                    End If
                ElseIf style.Enabled Then
                    If ((e.State And TreeNodeStates.Hot) <> 0) Then
                        checkState = CheckBoxState.UncheckedHot
                    Else
                        checkState = CheckBoxState.UncheckedNormal
                    End If
                Else
                    checkState = CheckBoxState.UncheckedDisabled
                End If
                checkSize = CheckBoxRenderer.GetGlyphSize(g, checkState)
                ' The glyph is centred using the renderer's size for that state. A glyph 13 pixels
                ' high in a 20-pixel row would sit at y + 3.
                CheckBoxRenderer.DrawCheckBox(g, New Point(x, (y + ((nodeHeight - checkSize.Height) \ 2))), checkState)
            Case NodeKind.RadioButton
                If node.Checked Then
                    If style.Enabled Then
                        If ((e.State And TreeNodeStates.Hot) <> 0) Then
                            radioState = RadioButtonState.CheckedHot
                        Else
                            radioState = RadioButtonState.CheckedNormal
                        End If
                    Else
                        radioState = RadioButtonState.CheckedDisabled
                    End If
                ElseIf style.Enabled Then
                    If ((e.State And TreeNodeStates.Hot) <> 0) Then
                        radioState = RadioButtonState.UncheckedHot
                    Else
                        radioState = RadioButtonState.UncheckedNormal
                    End If
                Else
                    radioState = RadioButtonState.UncheckedDisabled
                End If
                radioSize = RadioButtonRenderer.GetGlyphSize(g, radioState)
                ' Uses the same centring as the check-box glyph.
                RadioButtonRenderer.DrawRadioButton(g, New Point(x, (y + ((nodeHeight - radioSize.Height) \ 2))), radioState)
        End Select

        ' The 16-pixel glyph column is skipped for every kind, so text lines up even on nodes with
        ' no image.
        x += 16
        textSize = g.MeasureString(node.Text, MyBase.Font)
        ' Grayed or disabled nodes get gray text only, with no highlight and no background fill,
        ' whatever their selection state.
        If ((e.State And TreeNodeStates.Grayed) <> 0) OrElse (Not style.Enabled) Then
            g.DrawString(node.Text, MyBase.Font, SystemBrushes.GrayText, CSng(x + 5), CSng(y + CLng(nodeHeight - textSize.Height) \ 2L))
        Else
            ' Highlight precedence is selected, then hot, then focused. Each uses a different skin
            ' part, stretched over the measured text width starting at the text column.
            If ((e.State And TreeNodeStates.Selected) <> 0) Then
                Me._skin.DrawStretched(g, New Rectangle(x, y, CInt(textSize.Width), nodeHeight), ButtonSkin.SkinPart.Right)
            ElseIf ((e.State And TreeNodeStates.Hot) <> 0) Then
                Me._skin.DrawStretched(g, New Rectangle(x, y, CInt(textSize.Width), nodeHeight), ButtonSkin.SkinPart.Left)
            ElseIf ((e.State And TreeNodeStates.Focused) <> 0) Then
                Me._skin.DrawStretched(g, New Rectangle(x, y, CInt(textSize.Width), nodeHeight), ButtonSkin.SkinPart.Bottom)
            Else
                ' Plain nodes are cleared from the text column across the width of e.Bounds, which
                ' erases any highlight painted earlier.
                Using backBrush As New SolidBrush(MyBase.BackColor)
                    g.FillRectangle(backBrush, x, y, e.Bounds.Width, e.Bounds.Height)
                End Using
            End If
            Using textBrush As New SolidBrush(MyBase.ForeColor)
                g.DrawString(node.Text, MyBase.Font, textBrush, CSng(x + 5), CSng(y + CLng(nodeHeight - textSize.Height) \ 2L))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Splits a click by its X position. From node.Bounds.X to X + 16 is the glyph column, and a
    ''' click there changes the check state. From there to Right + 16 a click only selects the node.
    ''' Farther right, or left of X, nothing happens and NodeMouseClick is not raised. With Bounds.X
    ''' = 20, a click at 30 toggles a check box and a click at 50 just selects.
    ''' </summary>
    Protected Overrides Sub OnNodeMouseClick(ByVal e As TreeNodeMouseClickEventArgs)
        Dim style As CheckableTreeView.NodeStyle
        Dim kind As NodeKind
        Dim nodeBounds As Rectangle
        Dim node As TreeNode = e.Node
        style = Me.GetNodeStyle(node)
        ' Disabled nodes ignore clicks entirely: no check change, no selection and no event.
        If Not style.Enabled Then
            Return
        End If

        nodeBounds = e.Node.Bounds
        Dim clickX As Integer = e.Location.X
        Dim siblings As TreeNodeCollection
        If (clickX >= nodeBounds.X) Then
            If (clickX > (nodeBounds.Right + 16)) Then
                Return
            End If
            kind = style.Kind
            If (clickX <= (nodeBounds.X + 16)) Then
                If (kind = NodeKind.CheckBox) Then
                    node.Checked = Not node.Checked
                ElseIf (kind = NodeKind.RadioButton) Then
                    ' A radio click always leaves this node checked, even if it already was, so
                    ' clicking it again never empties the group.
                    node.Checked = True
                    ' Top-level nodes have no Parent, so their group is the tree's root
                    ' collection.
                    If (node.Level = 0) Then
                        siblings = node.TreeView.Nodes
                    Else
                        siblings = node.Parent.Nodes
                    End If
                    For Each sibling As TreeNode In siblings
                        ' Only radio-kind siblings are cleared. Check-box siblings at the same
                        ' level keep their state.
                        If (sibling IsNot node) AndAlso (Me.GetNodeStyle(sibling).Kind = NodeKind.RadioButton) AndAlso sibling.Checked Then
                            sibling.Checked = False
                        End If
                    Next
                End If
            End If
            ' Selection is set before the base handler runs, so NodeMouseClick listeners see the
            ' clicked node as SelectedNode.
            MyBase.SelectedNode = node
            MyBase.OnNodeMouseClick(e)
        End If
    End Sub

    ''' <summary>
    ''' Double clicks act on the text area instead. From X + 16 to Right + 16 they toggle a check
    ''' box or check a radio node. Double clicks over the glyph column do nothing, and SelectedNode
    ''' is not changed here.
    ''' </summary>
    Protected Overrides Sub OnNodeMouseDoubleClick(ByVal e As TreeNodeMouseClickEventArgs)
        Dim style As CheckableTreeView.NodeStyle
        Dim kind As NodeKind
        Dim nodeBounds As Rectangle
        Dim node As TreeNode = e.Node
        style = Me.GetNodeStyle(node)
        If Not style.Enabled Then
            Return
        End If

        nodeBounds = e.Node.Bounds
        Dim clickX As Integer = e.Location.X
        Dim siblings As TreeNodeCollection
        If (clickX >= (nodeBounds.X + 16)) Then
            If (clickX > (nodeBounds.Right + 16)) Then
                Return
            End If
            kind = style.Kind
            If (kind = NodeKind.CheckBox) Then
                node.Checked = Not node.Checked
            ElseIf (kind = NodeKind.RadioButton) Then
                node.Checked = True
                If (node.Level = 0) Then
                    siblings = node.TreeView.Nodes
                Else
                    siblings = node.Parent.Nodes
                End If
                For Each sibling As TreeNode In siblings
                    If (sibling IsNot node) AndAlso (Me.GetNodeStyle(sibling).Kind = NodeKind.RadioButton) AndAlso sibling.Checked Then
                        sibling.Checked = False
                    End If
                Next
            End If
            MyBase.OnNodeMouseDoubleClick(e)
        End If
    End Sub

    ''' <summary>
    ''' Holds the appearance and enabled state for one node. A new instance is enabled, has
    ''' NodeKind.None and has no image.
    ''' </summary>
    Public NotInheritable Class NodeStyle
        Private _kind As CheckableTreeView.NodeKind
        Private _image As Image
        Private _disabledImage As Image
        Private _enabled As Boolean

        Public Sub New()
            Me._enabled = True
        End Sub

        ''' <summary>
        ''' Gets or sets the bitmap used for this node.
        ''' </summary>
        ''' <remarks>
        ''' Returns the disabled bitmap when the node is not enabled.
        ''' Setting this value generates the disabled bitmap automatically.
        ''' </remarks>
        Public Property Image() As Image
            Get
                If Me.Enabled Then
                    Return Me._image
                End If
                Return Me._disabledImage
            End Get
            Set(ByVal value As Image)
                ' Assigning the same image object again skips regenerating the grayed copy.
                If Object.ReferenceEquals(Me._image, value) Then
                    Return
                End If

                Me._image = value

                'Generate disabled bitmap
                If Me._image Is Nothing Then
                    Me._disabledImage = Nothing
                Else
                    ' The grayed copy is made once per assignment, so Image has a ready bitmap for
                    ' either Enabled state without extra work at paint time.
                    Me._disabledImage = ToolStripRenderer.CreateDisabledImage(Me._image)
                End If
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return Me._enabled
            End Get
            Set(ByVal value As Boolean)
                If Me._enabled <> value Then
                    Me._enabled = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the appearance type for a tree node.
        ''' </summary>
        Public Property Kind() As CheckableTreeView.NodeKind
            Get
                Return Me._kind
            End Get
            Set(ByVal value As CheckableTreeView.NodeKind)
                If Me._kind <> value Then
                    Me._kind = value
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Determines what type of "appearance" is used when setting
    ''' node.Checked to true/false
    ''' </summary>
    Public Enum NodeKind As Integer
        None = 0
        CheckBox = 1
        RadioButton = 2
    End Enum

End Class
