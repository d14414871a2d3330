Namespace MineLor.SimpleCollection

    ''' <summary>
    ''' An ordered list whose Add can be overridden, so a derived collection can check or link each
    ''' item it receives (ConfigNode.ChildNodeCollection, ConfigNode.SettingCollection). Adding
    ''' through the ICollection(Of T) interface goes through the same overridable Add.
    ''' </summary>
    Public Class List(Of T)
        Implements ICollection(Of T)

        Private ReadOnly _items As System.Collections.Generic.List(Of T)

        Public Sub New()
            _items = New System.Collections.Generic.List(Of T)
        End Sub

        ''' <summary>
        ''' capacity only reserves room; the list starts empty.
        ''' </summary>
        Public Sub New(ByVal capacity As Integer)
            _items = New System.Collections.Generic.List(Of T)(capacity)
        End Sub

        Public Overridable Sub Add(ByVal item As T) Implements ICollection(Of T).Add
            _items.Add(item)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return _items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count
            Get
                Return _items.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Sub RemoveAt(ByVal index As Integer)
            _items.RemoveAt(index)
        End Sub

        Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
            Return _items.Remove(item)
        End Function

        Public Sub Clear() Implements ICollection(Of T).Clear
            _items.Clear()
        End Sub

        Public Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
            Return _items.Contains(item)
        End Function

        Public Sub CopyTo(ByVal array As T(), ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
            _items.CopyTo(array, arrayIndex)
        End Sub

        ''' <summary>
        ''' Sorts in place; the sort is not stable, so equal items may change places.
        ''' </summary>
        Public Sub Sort(ByVal comparer As IComparer(Of T))
            _items.Sort(comparer)
        End Sub

        Public Function ToArray() As T()
            Return _items.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetObjectEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

End Namespace
