''' <summary>
''' Lets the rows of a ListView be reordered by dragging them with the left mouse button. OnItemDrag
''' starts a move drag that carries the ListViewItem itself. OnDragEnter accepts only that kind of
''' data, and OnDragDrop works out the drop point and hands the move to UtilityHelper. No state is
''' kept, so one set of shared handlers serves any number of lists.
''' </summary>
Public NotInheritable Class ListViewDragReorder

    ''' <summary>
    ''' The list's AllowDrop must be True for DragEnter and DragDrop to be raised, and this method
    ''' doesn't set it. Calling it twice subscribes each handler twice.
    ''' </summary>
    Public Shared Sub AttachDragHandlers(ByVal listView As ListView)

        AddHandler listView.DragDrop, AddressOf OnDragDrop
        AddHandler listView.DragEnter, AddressOf OnDragEnter
        AddHandler listView.ItemDrag, AddressOf OnItemDrag

    End Sub


    Public Shared Sub DetachDragHandlers(ByVal listView As ListView)

        RemoveHandler listView.DragDrop, AddressOf OnDragDrop
        RemoveHandler listView.DragEnter, AddressOf OnDragEnter
        RemoveHandler listView.ItemDrag, AddressOf OnItemDrag

    End Sub


    Private Shared Sub OnDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

        If Not e.Data.GetDataPresent(GetType(ListViewItem)) Then Exit Sub


        Dim listView As ListView = DirectCast(sender, ListView)

        Dim insertedItem As ListViewItem = DirectCast(e.Data.GetData(GetType(ListViewItem)), ListViewItem)

        ' e.X and e.Y are screen coordinates, so they are converted to client coordinates before
        ' GetItemAt and the Bounds tests use them.
        Dim mousePosition As Point = listView.PointToClient(New Point(e.X, e.Y))

        Dim destinationItem As ListViewItem = listView.GetItemAt(mousePosition.X, mousePosition.Y)

        Dim wasSelected As Boolean = insertedItem.Selected


        ' With no row under the pointer, a point above the client area passes index 0 to
        ' MoveItemTo and any other point passes -1.
        If destinationItem Is Nothing Then
            If mousePosition.Y < 0 Then
                UtilityHelper.MoveItemTo(insertedItem, 0)
            Else
                UtilityHelper.MoveItemTo(insertedItem, -1)
            End If
        Else

            Dim destinationBounds As Rectangle = destinationItem.Bounds

            Dim destinationHeight As Integer = destinationBounds.Height

            ' The row is split around its middle. For a row at Y 0 with height 17, h\2 is 8 and
            ' Bottom is 17, so Y below 8 drops before and Y above 9 drops after. Y of 8 or 9 fails
            ' both tests, and the item is not moved.
            If mousePosition.Y < destinationBounds.Y + (destinationHeight \ 2) Then
                UtilityHelper.MoveItemRelative(insertedItem, destinationItem, DropPosition.Before)

            ElseIf mousePosition.Y > destinationBounds.Bottom - destinationHeight \ 2 Then
                UtilityHelper.MoveItemRelative(insertedItem, destinationItem, DropPosition.After)

            End If

        End If


        ' Selected is read before the move and written back after it, so the moved item keeps its
        ' selection state.
        insertedItem.Selected = wasSelected

    End Sub


    Private Shared Sub OnDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)

        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub


    Private Shared Sub OnItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs)

        Dim listView As ListView = DirectCast(sender, ListView)

        If e.Button = MouseButtons.Left Then
            ' e.Item is the dragged ListViewItem, which is the type the GetDataPresent checks look
            ' for.
            listView.DoDragDrop(e.Item, DragDropEffects.Move)
        End If

    End Sub

End Class
