' Lets a designer give any Control a group number and an order value, then keeps controls of one
' group laid out in a row or column. Both values live in one dictionary keyed by control, and a
' nonzero group hooks the control's SizeChanged event. When a hooked control resizes, the controls
' of its group with an order at least its own are sorted by order and placed one after another.
' BeginInit and EndInit mark a stretch in which resizes move nothing.
Imports System.ComponentModel

''' <summary>
''' Class extend phương thức sắp xếp theo group
''' </summary>
<ProvideProperty("ArrangeGroupIndex", GetType(Control)), _
 ProvideProperty("ArrangeGroup", GetType(Control))> _
Public Class ControlArranger
    Inherits Component
    Implements IExtenderProvider
    Implements ISupportInitialize

#Region "Extend Property Functions"
    ''' <summary>
    ''' GroupIndex backs the ArrangeGroupIndex property and Order backs ArrangeGroup; both getters
    ''' read zero as unset.
    ''' </summary>
    Private Structure ArrangeEntry
        Dim GroupIndex As Integer
        Dim Order As Integer

        Sub New(ByVal indexValue As Integer, ByVal orderValue As Integer)
            GroupIndex = indexValue
            Order = orderValue
        End Sub
    End Structure

    ''' <summary>
    ''' A control missing here reads as zero for both properties.
    ''' </summary>
    Private entries As New Dictionary(Of Control, ArrangeEntry)
    ''' <summary>
    ''' Raised on each set, and rescanned only when the entry holding the maximum is cleared.
    ''' </summary>
    Private highestIndex As Integer
    Private verticalLayout As Boolean
    ''' <summary>
    ''' While True, Control_SizeChanged returns at once.
    ''' </summary>
    Public IsInitializing As Boolean

    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
        Return TypeOf (extendee) Is Control
    End Function

    <DefaultValue(0)> _
    Public Function GetArrangeGroupIndex(ByVal target As System.Windows.Forms.Control) As Integer
        If entries.ContainsKey(target) Then
            Return entries(target).GroupIndex
        End If

        Return 0
    End Function

    Public Sub SetArrangeGroupIndex(ByVal target As Control, ByVal value As Integer)
        ' Zero clears the whole entry, including any order set through SetArrangeGroup, and
        ' unhooks the resize handler.
        If value = 0 Then
            If entries.ContainsKey(target) Then
                Dim removedIndex = entries(target).GroupIndex
                entries.Remove(target)
                RemoveHandler target.SizeChanged, AddressOf Control_SizeChanged

                ' With groups 1, 3 and 3, clearing one 3 rescans and finds the other 3 again.
                If removedIndex = highestIndex Then
                    highestIndex = 0

                    For Each item As ArrangeEntry In entries.Values
                        If item.GroupIndex > highestIndex Then
                            highestIndex = item.GroupIndex
                        End If
                    Next
                End If
            End If
        Else
            If entries.ContainsKey(target) Then
                Dim oldIndex As Integer = entries(target).GroupIndex
                Dim entry As ArrangeEntry = New ArrangeEntry(value, entries(target).Order)
                entries(target) = entry

                ' An entry made by SetArrangeGroup starts at group 0 with no handler, so hooking
                ' only on the first move away from 0 keeps the handler from being added twice.
                If oldIndex = 0 Then
                    AddHandler target.SizeChanged, AddressOf Control_SizeChanged
                End If

                If highestIndex < value Then
                    highestIndex = value
                End If
            Else
                Dim entry As ArrangeEntry = New ArrangeEntry(value, 0)
                entries.Add(target, entry)
                AddHandler target.SizeChanged, AddressOf Control_SizeChanged

                If highestIndex < value Then
                    highestIndex = value
                End If
            End If
        End If
    End Sub

    <DefaultValue(0)> _
    Public Function GetArrangeGroup(ByVal target As Control) As Integer
        If entries.ContainsKey(target) Then
            Return entries(target).Order
        End If

        Return 0
    End Function

    Public Sub SetArrangeGroup(ByVal target As Control, ByVal value As Integer)
        Dim entry As ArrangeEntry
        If entries.ContainsKey(target) Then
            Dim existing As ArrangeEntry = entries(target)
            entry = New ArrangeEntry(existing.GroupIndex, value)
            entries(target) = entry
        Else
            entry = New ArrangeEntry(0, value)
            entries.Add(target, entry)
        End If
    End Sub
#End Region

    Private Sub Control_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        If IsInitializing Then
            Exit Sub
        End If

        ' Only controls in the dictionary have this handler, so the lookup finds the sender.
        Dim entry As ArrangeEntry = entries(CType(sender, Control))
        Dim ordered As Control() = Me.GetOrderedControls(entry)

        For i As Integer = 0 To ordered.Length - 2
            Dim previous As Control = ordered(i)
            Dim current As Control = ordered(i + 1)
            Dim previousEntry As ArrangeEntry = entries(previous)
            Dim currentEntry As ArrangeEntry = entries(current)

            ' Equal orders share a slot: vertically the control takes the previous Top,
            ' horizontally its Left, so they line up across the flow.
            If currentEntry.Order = previousEntry.Order Then
                If verticalLayout Then
                    current.Location = New Point(current.Left, previous.Top)
                Else
                    current.Location = New Point(previous.Left, current.Top)
                End If
            ElseIf verticalLayout Then
                ' The control goes past the previous edge plus both margins, e.g. previous Bottom
                ' 50, Margin.Bottom 3 and current Margin.Top 5 give Y 58.
                current.Location = New Point(current.Location.X, previous.Bottom + previous.Margin.Bottom + current.Margin.Top)
            Else
                current.Location = New Point(previous.Right + previous.Margin.Right + current.Margin.Left, current.Location.Y)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sắp xếp các Control tùy theo thứ tự sắp xếp
    ''' </summary>
    ''' <param name="reference">Thông tin sắp xếp</param>
    ''' <returns>Danh sách thứ tự</returns>
    Private Function GetOrderedControls(ByVal reference As ArrangeEntry) As Control()
        ' Controls in other groups, or with an order below the reference, are skipped, so nothing
        ' ahead of the resized control moves.
        Dim controls As New List(Of Control)
        Dim orders As New List(Of Integer)

        For Each item As KeyValuePair(Of Control, ArrangeEntry) In entries
            If item.Value.GroupIndex <> reference.GroupIndex Then
                Continue For
            End If
            If item.Value.Order < reference.Order Then
                Continue For
            End If
            Dim position As Integer = 0

            While position < orders.Count
                ' A new item goes ahead of equal orders, e.g. orders 1, 3 plus a new 3 give 1, new
                ' 3, 3.
                If item.Value.Order <= orders(position) Then
                    Exit While
                End If
                position += 1
            End While

            controls.Insert(position, item.Key)
            orders.Insert(position, item.Value.Order)
        Next

        Return controls.ToArray()
    End Function

    Public Property ArrangeVertically() As Boolean
        Get
            Return verticalLayout
        End Get
        Set(ByVal value As Boolean)
            verticalLayout = value
        End Set
    End Property

    Public ReadOnly Property MaxGroupIndex() As Integer
        Get
            Return highestIndex
        End Get
    End Property

#Region "ISupportInitialize"
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        IsInitializing = True
    End Sub

    ''' <summary>
    ''' Ending initialization does not rearrange; positions update at the next size change.
    ''' </summary>
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        IsInitializing = False
    End Sub
#End Region
End Class
