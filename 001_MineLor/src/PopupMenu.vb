''' <summary>
''' Represents a shortcut menu.
''' </summary>
Public Class PopupMenu
    Implements IDisposable, IEnumerable(Of MenuItem)

#Region "Private Fields"

    ''' <summary>
    ''' The list of menu items in the context menu.
    ''' </summary>
    Dim _menuItems As New List(Of MenuItem)

    ''' <summary>
    ''' Handle to the context menu.
    ''' </summary>
    Dim _handle As IntPtr

    ''' <summary>
    ''' Whether the menu has been disposed.
    ''' </summary>
    Dim _disposed As Boolean = False

    ''' <summary>
    ''' Whether the native context menu has been created in the OS.
    ''' </summary>
    Dim _nmHasBeenCreated As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PopupMenu"/> class.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PopupMenu"/> class from a handle to an existing 
    ''' native context menu.
    ''' </summary>
    ''' <param name="handle">Handle to an existing menu.</param>
    Public Sub New(ByVal handle As IntPtr)
        ' With MenuOptions.None no item text is read, so each MenuItem is built from an empty
        ' NativeMenuItemInfo.
        Me.New(handle, MenuOptions.None)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PopupMenu"/> class from a handle to an existing 
    ''' native context menu with the MenuOptions specified.
    ''' </summary>
    ''' <param name="handle">Handle to an existing menu.</param>
    ''' <param name="options">The options used to create this menu.</param>
    ''' <exception cref="System.ArgumentException"></exception>
    Public Sub New(ByVal handle As IntPtr, ByVal options As MenuOptions)

        ' Only this constructor rejects a zero handle. The parameterless one leaves _handle zero
        ' until GetHandle creates a menu.
        If handle = IntPtr.Zero Then
            Throw New ArgumentException("Menu handle can not be zero")
        End If

        Me._handle = handle

        Dim i As Integer

        ' GetMenuItemCount returns -1 on failure, so the loop then runs zero times.
        For i = 0 To NativeMethods2.GetMenuItemCount(Me._handle) - 1

            Dim info As New NativeMenuItemInfo()

            ' Try and grab data

            If (options And MenuOptions.RetrieveText) <> 0 Then
                info.fMask = MIIM.MIIM_STATE Or MIIM.MIIM_ID Or MIIM.MIIM_SUBMENU Or MIIM.MIIM_CHECKMARKS Or MIIM.MIIM_TYPE Or MIIM.MIIM_DATA Or MIIM.MIIM_BITMAP

                ' The first call has no text buffer, so it only reports the text length in cch,
                ' without the terminator.
                NativeMethods2.GetMenuItemInfo(Me._handle, i, True, info)

                ' A cch of 0 means the item has no text, so the second call is skipped.
                If info.cch > 0 Then
                    ' For example, "Open" reports cch 4, so a 5-character buffer is allocated.
                    info.cch += 1

                    ' Leave room for null terminator
                    info.dwTypeData = New [String](ControlChars.NullChar, info.cch)

                    ' Refill structure
                    NativeMethods2.GetMenuItemInfo(Me._handle, i, True, info)
                End If
            End If

            Dim item As New MenuItem(info, options)
            ' Items read from an existing native menu are marked created, so CreateNativeMenu is
            ' not run for them again.
            item._nmHasBeenCreated = True
            item.Parent = Me
            Me._menuItems.Add(item)
        Next

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Inserts a new menuitem into the menu at the given index.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <param name="index"></param>
    Public Sub InsertItem(ByVal item As MenuItem, ByVal index As Integer)

        item.Parent = Me
        Me._menuItems.Insert(index, item)

    End Sub

    ''' <summary>
    ''' Appends a new menuitem to the menu
    ''' </summary>
    ''' <param name="item"></param>
    Public Sub AddItem(ByVal item As MenuItem)

        item.Parent = Me
        Me._menuItems.Add(item)
        ' After Show, a new item is created in the native menu at once. Before Show it waits for
        ' Show to create all items together.
        If _nmHasBeenCreated Then
            item.CreateNativeMenu()
        End If

    End Sub

    ''' <summary>
    ''' Populates a menu with menuitems.
    ''' </summary>
    ''' <param name="items">The items to add to the menu.</param>
    Public Sub AddItems(ByVal items As IEnumerable(Of MenuItem))

        ' Items are added in enumeration order. A Nothing item throws when its Parent is set.
        For Each _item As MenuItem In items

            Me.AddItem(_item)

        Next

    End Sub

    ''' <summary>
    ''' Creates a native context menu. This allocates the native resources.
    ''' </summary>
    Public Sub Show()

        ' Show only creates the native items; TrackPopup or TrackPopupEx displays the menu.
        ' Repeated calls do nothing until Detach clears the flag.
        If Not _nmHasBeenCreated Then
            For Each item As MenuItem In _menuItems
                item.CreateNativeMenu()
            Next
            _nmHasBeenCreated = True
        End If

    End Sub

    ''' <summary>
    ''' Finds the item specified by position in the zero-based menu items array.
    ''' </summary>
    ''' <param name="position">The zero-based index of the menuitem in the top-level menu items array.</param>
    ''' <returns>The item which is found.</returns>
    Public Function GetItemByPosition(ByVal position As Integer) As MenuItem

        ' GetMenuItemID returns -1 for a position that opens a submenu or does not exist. The
        ' search then looks for ID -1.
        Return Me.FindItemById(NativeMethods2.GetMenuItemID(Me._handle, position))

    End Function

    ''' <summary>
    ''' Searches through the item list and its sub lists for one with 
    ''' the given id property. Returns it if found. 
    ''' </summary>
    ''' <param name="id">The id value to look for.</param>
    ''' <returns>The item which is found.</returns>
    Public Function FindItemById(ByVal id As Integer) As MenuItem

        For Each item As MenuItem In Me._menuItems
            ' The search is depth-first: an item is checked before its submenu, and the first
            ' match in list order wins when IDs repeat. _nextMenu must not be Nothing.
            If item.ID = id Then
                Return item
            End If
            Dim foundItem As MenuItem = item._nextMenu.FindItemById(id)
            If foundItem IsNot Nothing Then
                Return foundItem
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Searches through the item list and its sub lists for one with the given handle.
    ''' </summary>
    ''' <param name="handle">The handle to look for.</param>
    ''' <returns>The menu item which is found.</returns>
    Public Function FindItemByHandle(ByVal handle As IntPtr) As MenuItem

        For i As Integer = 0 To Me._menuItems.Count - 1
            Dim item As MenuItem = Me._menuItems(i)
            ' GetHandle creates a native popup for any submenu that has items but no handle yet,
            ' so this search can allocate menus.
            If item._nextMenu.GetHandle() = handle Then
                Return item
            End If
            item = item._nextMenu.FindItemByHandle(handle)
            If item IsNot Nothing Then
                Return item
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Examines the list of menuitems and its children, searching for the MenuItem passed in.
    ''' </summary>
    ''' <param name="item">The MenuItem to search for.</param>
    ''' <returns>True if found, false otherwise.</returns>
    Public Function ContainsItem(ByVal item As MenuItem) As Boolean

        For Each fndItem As MenuItem In _menuItems
            If fndItem Is item Then
                Return True
            End If
            If fndItem._nextMenu.ContainsItem(item) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Erases the member variables (_handle) which represent the native context's resources.
    ''' </summary>
    Public Sub Detach()

        ' The native menu is not destroyed here; only the reference is dropped. The next GetHandle
        ' creates a new menu if there are items.
        _nmHasBeenCreated = False
        Me._handle = IntPtr.Zero

    End Sub

    ''' <summary>
    ''' Destroys a MenuItem at a given position.
    ''' </summary>
    ''' <param name="item">The MenuItem to destroy.</param>
    Public Sub RemoveItem(ByVal item As MenuItem)

        ' The list entry is removed only when the native delete succeeds, keeping both in the same
        ' order. With a zero handle nothing is removed.
        If NativeMethods2.DeleteMenu(Me._handle, item.Index, DeleteMenuFlags.ByPosition) Then
            Me._menuItems.Remove(item)
        End If

    End Sub

    ''' <summary>
    ''' Destroys a MenuItem at a given position.
    ''' </summary>
    ''' <param name="position">The position of the MenuItem to destroy.</param>
    Public Sub RemoveItemAt(ByVal position As Integer)

        If NativeMethods2.DeleteMenu(Me._handle, position, DeleteMenuFlags.ByPosition) Then
            ' position must refer to the same item in the native menu and in _menuItems.
            Me._menuItems.Remove(Me._menuItems(position))
        End If

    End Sub

    ''' <summary>
    ''' Shows the menu.
    ''' </summary>
    ''' <param name="hwndOwner">The handle to the owner window.</param>
    ''' <param name="pt">The point at which to show the menu.</param>
    ''' <returns>True if the menu call succeeded, false otherwise.</returns>
    Public Function TrackPopup(ByVal hwndOwner As IntPtr, ByVal pt As Point) As Boolean

        ' Without ReturnCmd, TrackPopupMenuEx returns nonzero on success and sends the chosen
        ' command to hwndOwner as WM_COMMAND.
        Return NativeMethods2.TrackPopupMenuEx(Me.GetHandle, TrackPopupFlags.Default, pt.X, pt.Y, hwndOwner, Nothing) <> 0

    End Function

    ''' <summary>
    ''' Shows the menu.
    ''' </summary>
    ''' <param name="hwnd">The handle to the owner window.</param>
    ''' <param name="flags">The flags used for tracking menu items.</param>
    ''' <param name="pt">The point at which to show the menu.</param>
    ''' <returns>The identifier of the selected item, or zero if none was selected.</returns>
    Public Function TrackPopupEx(ByVal hwnd As IntPtr, ByVal flags As TrackPopupFlags, ByVal pt As Point) As Integer

        ' The caller's flags are kept. ReturnCmd makes the result the chosen item ID, or 0 if the
        ' menu was dismissed. NoNotify suppresses the notification messages to hwnd.
        Return NativeMethods2.TrackPopupMenuEx(Me.GetHandle, flags Or TrackPopupFlags.NoNotify Or TrackPopupFlags.ReturnCmd, pt.X, pt.Y, hwnd, Nothing)

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the handle to the context menu.
    ''' </summary>
    Public ReadOnly Property GetHandle() As IntPtr
        Get
            ' An empty popup is created lazily only when items exist; items are not inserted here.
            ' With no items this returns IntPtr.Zero.
            If (Me._handle = IntPtr.Zero) AndAlso _menuItems.Count > 0 Then
                Me._handle = NativeMethods2.CreatePopupMenu()
            End If

            Return Me._handle
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of menu items in the context menu.
    ''' </summary>
    Public ReadOnly Property GetMenuItemList() As List(Of MenuItem)
        Get
            ' This returns the live list. Changes made through it skip setting Parent and skip
            ' native creation.
            Return Me._menuItems
        End Get
    End Property

#End Region

#Region "Public IDisposable Implementations"

    ''' <summary>
    ''' Only items are disposed; _handle is not destroyed here. _disposed is set even when disposing
    ''' is False.
    ''' </summary>
    Protected Sub DisposeItems(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                For i As Integer = Me._menuItems.Count - 1 To 0 Step -1
                    If Me._menuItems(i) IsNot Nothing Then
                        Me._menuItems(i).Dispose()
                    End If
                Next
            End If
        End If
        Me._disposed = True
    End Sub

    ''' <summary>
    ''' Disposes of resources used by the <see cref="PopupMenu"/> class.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeItems(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Private Interface Implementations"

    Private Function IEnumerable_GetEnumerator() As IEnumerator(Of MenuItem) Implements IEnumerable(Of MenuItem).GetEnumerator
        ' The List enumerator throws InvalidOperationException if items are added or removed while
        ' enumerating.
        Return Me._menuItems.GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me._menuItems.GetEnumerator()
    End Function

#End Region

End Class
