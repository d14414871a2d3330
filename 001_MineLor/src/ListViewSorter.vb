' Sorts ListView rows by the text or check state of one column, and flips the direction when the
' same column is chosen again. When built with a list, it handles column clicks: it raises
' ColumnSorting, which can cancel, and then updates the column, direction and kind through
' SortByColumn. In virtual mode it sorts the collection that a VirtualCollectionRequest handler
' supplies; otherwise it installs itself as ListViewItemSorter. Then it raises ColumnSorted. The
' same comparison is exposed through both IComparer and IComparer(Of ListViewItem), and both read
' the shared _sortColumn, _sortDescending and CurrentSortKind fields.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows.Forms

''' <summary>
''' ListView のアイテムの比較を補助します
''' </summary>
''' <seealso cref="System.Collections.IComparer" />
Public NotInheritable Class ListViewSorter : Implements IComparer, IComparer(Of ListViewItem)
    ''' <summary>
    ''' _sortColumn is the active sort column and _previousSortColumn the previous one. -1 means no
    ''' column yet, and then every comparison returns 0.
    ''' </summary>
    Private _sortColumn As Integer = -1,
                _previousSortColumn As Integer = -1

    ''' <summary>
    ''' ソート順を逆にするかどうか
    ''' </summary>
    Public _sortDescending As Boolean = False

    ''' <summary>
    ''' <see cref="_sortColumn"/> がソートのキーとなる型を表します.
    ''' </summary>
    Public CurrentSortKind As SortKind = SortKind.Text

    ''' <summary>
    ''' 各列に対する型の配列
    ''' </summary>
    Public ColumnSortKinds As SortKind() = {}

    ''' <summary>
    ''' This is set only by the constructor that subscribes ColumnClick, so it is assigned whenever
    ''' ColumnClick runs. The parameterless constructor leaves it Nothing, and sorting is then
    ''' driven through SortByColumn and the comparers alone.
    ''' </summary>
    Private listView As ListView

    ''' <summary>
    ''' ソートが行われる前に発生します.
    ''' </summary>
    Public Event ColumnSorting As ColumnSortingHandler

    ''' <summary>
    ''' ソートが行われた後に発生します.
    ''' </summary>
    Public Event ColumnSorted As ColumnSortedHandler

    ''' <summary>
    ''' System.Windows.Forms.ListView.VirtualMode が True のときにソートが行われると発生します. ソートする <see cref="System.Collections.Generic.ICollection{System.Windows.Forms.ListViewItem}"/> を items に設定してください.
    ''' </summary>
    ''' <remarks>
    ''' System.Windows.Forms.ListView.VirtualMode が False のときは呼ばれません.
    ''' </remarks>
    Public Event VirtualCollectionRequest As VirtualCollectionHandler

    ''' <summary>
    ''' <see cref="ListViewSorter" /> の新しいインスタンスを初期化します.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' <see cref="ListViewSorter" /> の新しいインスタンスを初期化し, ListView の列クリックを処理します (ソート補助は最初のクリックで設定します).
    ''' </summary>
    Public Sub New(ByVal listView As ListView, ByVal ParamArray kinds As SortKind())
        Me.listView = listView
        AddHandler listView.ColumnClick, AddressOf ColumnClick
        Me.ColumnSortKinds = kinds
    End Sub

    ''' <summary>
    ''' Does the same as the two-argument constructor, including subscribing to ColumnClick.
    ''' </summary>
    Public Shared Function Create(ByVal listView As ListView, ByVal ParamArray kinds As SortKind()) As ListViewSorter
        Return New ListViewSorter(listView, kinds)
    End Function

    ''' <summary>
    ''' The direction flips only when the column equals the previous one. Clicking column 2 gives
    ''' ascending, clicking column 2 again gives descending, and then clicking column 3 keeps
    ''' descending, because switching columns does not reset the flag. column must not be negative,
    ''' since a negative value passes the length test and then fails to index the array.
    ''' </summary>
    Public Sub SortByColumn(ByVal column As Integer)
        Me._sortColumn = column
        If Me._sortColumn = _previousSortColumn Then
            _sortDescending = Not _sortDescending
        End If
        _previousSortColumn = _sortColumn
        ' Columns beyond the end of ColumnSortKinds fall back to Text.
        If ColumnSortKinds.Length > column Then
            CurrentSortKind = ColumnSortKinds(column)
        Else
            CurrentSortKind = SortKind.Text
        End If
    End Sub

    Public Sub SortByColumnAs(ByVal column As Integer, ByVal kind As SortKind)
        Me._sortColumn = column
        If Me._sortColumn = _previousSortColumn Then
            _sortDescending = Not _sortDescending
        End If
        _previousSortColumn = _sortColumn
        Me.CurrentSortKind = kind
    End Sub

#Region "Comparison System"
    Private Sub ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs)
        Dim kind As SortKind
        ' The kind is chosen before ColumnSorting is raised. A handler that changes
        ' sortingArgs.Kind has no effect, because the local kind is the one applied below.
        If ColumnSortKinds IsNot Nothing AndAlso ColumnSortKinds.Length > e.Column Then
            kind = ColumnSortKinds(e.Column)
        Else
            kind = SortKind.Text
        End If
        Dim sortingArgs = New ColumnSortingEventArgs(e.Column, kind)
        Dim items As ICollection(Of ListViewItem)
        RaiseEvent ColumnSorting(Me, sortingArgs)
        If sortingArgs.Cancel Then
            Exit Sub
        End If
        SortByColumn(e.Column)
        ' SortByColumn has already picked a kind from ColumnSortKinds, but it doesn't check for
        ' Nothing the way this method does. Assigning again keeps CurrentSortKind equal to what
        ' ColumnSorting was told.
        CurrentSortKind = kind
        If listView.VirtualMode Then
            items = Nothing
            ' items is passed ByRef, so a handler must assign the collection to it. If no handler
            ' assigns one, nothing is sorted or invalidated, but ColumnSorted is still raised.
            RaiseEvent VirtualCollectionRequest(Me, items)
            If items IsNot Nothing Then
                ' Only these two collection types are sorted. Any other ICollection is left in its
                ' order, yet the list is still invalidated.
                If TypeOf items Is List(Of ListViewItem) Then
                    DirectCast(items, List(Of ListViewItem)).Sort(Me)
                ElseIf TypeOf items Is MineLor.SimpleCollection.List(Of ListViewItem) Then
                    DirectCast(items, MineLor.SimpleCollection.List(Of ListViewItem)).Sort(Me)
                End If
                listView.Invalidate()
            End If
        Else
            ' ListView.Sort uses ListViewItemSorter. It is set at the first click, not before: a list
            ' sorts on every Add while it has a sorter, and with no column yet all rows compare equal,
            ' which an unstable sort (Mono's) would shuffle.
            listView.ListViewItemSorter = Me
            listView.Sort()
        End If
        RaiseEvent ColumnSorted(Me, New ColumnSortedEventArgs(e.Column, CurrentSortKind))
    End Sub

    ''' <summary>
    ''' Descending order is produced by swapping the two operands, not by negating the result. If
    ''' _sortColumn's subitem is missing on either row, the result is 0. A kind outside the enum
    ''' falls through both Select blocks, and the function returns its default of 0.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        If _sortColumn < 0 Then
            Return 0
        End If
        Dim itemX = DirectCast(x, ListViewItem)
        Dim itemY = DirectCast(y, ListViewItem)
        Select Case CurrentSortKind
            Case SortKind.Text, SortKind.Numeric, SortKind.Date, SortKind.Boolean
                Dim strX As String, strY As String
                Try
                    If (Not _sortDescending) Then
                        strX = itemX.SubItems(_sortColumn).Text
                        strY = itemY.SubItems(_sortColumn).Text
                    Else
                        strY = itemX.SubItems(_sortColumn).Text
                        strX = itemY.SubItems(_sortColumn).Text
                    End If
                Catch
                    ' A row with no subitem at _sortColumn compares equal to everything.
                    Return 0
                End Try
                Select Case CurrentSortKind
                    Case SortKind.Text
                        ' The comparison ignores case, so "apple" and "Apple" compare equal.
                        Return String.Compare(strX, strY, True)
                    Case SortKind.Numeric
                        ' The conversion runs outside the Try, so text that CULng cannot convert
                        ' raises an error from the comparison. Numeric order puts "9" before "12",
                        ' where Text order would put "12" first.
                        If CULng(strX) < CULng(strY) Then
                            Return -1
                        ElseIf CULng(strX) = CULng(strY) Then
                            Return 0
                        Else
                            Return 1
                        End If
                    Case SortKind.Date
                        ' CDate parses with the current culture, so the same text can order
                        ' differently on machines with different settings.
                        Return Date.Compare(CDate(strX), CDate(strY))
                    Case SortKind.Boolean
                        ' Equality is tested on the raw strings before any conversion. "True"
                        ' against "true" is therefore not equal, and the result is 1 because
                        ' CBool(strX) is True. In ascending order, False rows sort before True
                        ' rows.
                        If strX = strY Then
                            Return 0
                        ElseIf CBool(strX) Then
                            Return 1
                        Else
                            Return -1
                        End If
                End Select
            ' Ascending order puts unchecked rows before checked ones.
            Case SortKind.Checked
                Dim checkedX As Boolean
                Dim checkedY As Boolean

                If Not _sortDescending Then
                    checkedX = itemX.Checked
                    checkedY = itemY.Checked
                Else
                    checkedY = itemX.Checked
                    checkedX = itemY.Checked
                End If
                If checkedX = checkedY Then
                    Return 0
                ElseIf checkedX Then
                    Return 1
                Else
                    Return -1
                End If
        End Select
    End Function

    ''' <summary>
    ''' This repeats Compare with typed parameters and is what the generic comparer calls, so a
    ''' change to one copy must be made in the other.
    ''' </summary>
    Public Function CompareListViewItems(ByVal itemX As ListViewItem, ByVal itemY As ListViewItem) As Integer
        If _sortColumn < 0 Then
            Return 0
        End If
        Select Case CurrentSortKind
            Case SortKind.Text, SortKind.Numeric, SortKind.Date, SortKind.Boolean
                Dim strX As String, strY As String
                Try
                    If (Not _sortDescending) Then
                        strX = itemX.SubItems(_sortColumn).Text
                        strY = itemY.SubItems(_sortColumn).Text
                    Else
                        strY = itemX.SubItems(_sortColumn).Text
                        strX = itemY.SubItems(_sortColumn).Text
                    End If
                Catch
                    Return 0
                End Try
                Select Case CurrentSortKind
                    Case SortKind.Text
                        Return String.Compare(strX, strY, True)
                    Case SortKind.Numeric
                        If CULng(strX) < CULng(strY) Then
                            Return -1
                        ElseIf CULng(strX) = CULng(strY) Then
                            Return 0
                        Else
                            Return 1
                        End If
                    Case SortKind.Date
                        Return Date.Compare(CDate(strX), CDate(strY))
                    Case SortKind.Boolean
                        If strX = strY Then
                            Return 0
                        ElseIf CBool(strX) Then
                            Return 1
                        Else
                            Return -1
                        End If
                End Select
            Case SortKind.Checked
                Dim checkedX As Boolean
                Dim checkedY As Boolean
                If (Not _sortDescending) Then
                    checkedX = itemX.Checked
                    checkedY = itemY.Checked
                Else
                    checkedY = itemX.Checked
                    checkedX = itemY.Checked
                End If
                If checkedX = checkedY Then
                    Return 0
                ElseIf checkedX Then
                    Return 1
                Else
                    Return -1
                End If
        End Select
    End Function

    ''' <summary>
    ''' Being Private, this is reachable only through the IComparer(Of ListViewItem) interface,
    ''' which is what List(Of ListViewItem).Sort(Me) uses.
    ''' </summary>
    Private Function CompareItems(ByVal itemX As ListViewItem, ByVal itemY As ListViewItem) As Integer Implements IComparer(Of ListViewItem).Compare
        Return CompareListViewItems(itemX, itemY)
    End Function
#End Region

    Public NotInheritable Class ColumnSortingEventArgs
        Public Column As Integer
        Public Kind As SortKind
        ''' <summary>
        ''' ColumnClick reads this after raising ColumnSorting, and True stops the sort before any
        ''' state changes.
        ''' </summary>
        Public Cancel As Boolean = False
        Public Sub New(ByVal column As Integer, ByVal kind As SortKind)
            Me.Column = column
            Me.Kind = kind
        End Sub
    End Class

    Public NotInheritable Class ColumnSortedEventArgs
        Public Column As Integer
        Public Kind As SortKind
        Public Sub New(ByVal column As Integer, ByVal kind As SortKind)
            Me.Column = column
            Me.Kind = kind
        End Sub
    End Class

    Public Delegate Sub ColumnSortedHandler(ByVal sender As Object, ByVal e As ColumnSortedEventArgs)

    ''' <summary>
    ''' items is ByRef so the handler can hand back the collection that ColumnClick sorts.
    ''' </summary>
    Public Delegate Sub VirtualCollectionHandler(ByVal sender As Object, ByRef items As ICollection(Of ListViewItem))

    ''' <summary>
    ''' Entries of ColumnSortKinds are indexed by column number, and Text is the fallback for
    ''' unlisted columns.
    ''' </summary>
    Public Enum SortKind As Integer
        Text = 0
        Numeric = 1
        [Date] = 2
        [Boolean] = 3
        Checked = 4
    End Enum

    Public Delegate Sub ColumnSortingHandler(ByVal sender As Object, ByVal e As ColumnSortingEventArgs)

End Class
