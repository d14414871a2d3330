''' <summary>
''' List view helpers used by the settings form: reading the checked rows and moving the selected
''' rows up or down.
''' </summary>
Friend NotInheritable Class ListHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Which rows CheckedItemsAsStrings reads.
    ''' </summary>
    Friend Enum ListFormat
        Checked
    End Enum

    ''' <summary>
    ''' Returns the text of sub-item <paramref name="column"/> of each checked row, in list order.
    ''' </summary>
    Friend Shared Function CheckedItemsAsStrings(ByVal list As ListView, ByVal format As ListFormat, ByVal column As Integer) As String()
        Dim texts As New List(Of String)
        For Each item As ListViewItem In list.Items
            If item.Checked Then texts.Add(item.SubItems(column).Text)
        Next
        Return texts.ToArray
    End Function

    ''' <summary>
    ''' Moves each selected row one place up or down; a row already at that end stays.
    ''' </summary>
    Friend Shared Sub Move(ByVal list As ListView, ByVal action As CheckAction)
        Dim selected As New List(Of ListViewItem)
        For Each item As ListViewItem In list.SelectedItems
            selected.Add(item)
        Next
        selected.Sort(Function(x, y) x.Index.CompareTo(y.Index))
        If action = CheckAction.Down Then selected.Reverse()
        For Each item As ListViewItem In selected
            Dim target As Integer = If(action = CheckAction.Up, item.Index - 1, item.Index + 1)
            If target < 0 OrElse target >= list.Items.Count Then Continue For
            If list.Items(target).Selected Then Continue For
            UtilityHelper.MoveItemTo(item, target)
            item.Selected = True
        Next
    End Sub
End Class

''' <summary>
''' Direction for ListHelper.Move.
''' </summary>
Friend Enum CheckAction
    Up
    Down
End Enum
