' Walks an ItemCollection by position for For Each, yielding each AtomBase from index 0 and
' throwing if the collection's IFHuEnesH value changes mid-walk.
Namespace CollectionEnumerators
Friend Class ItemEnumerator
    Implements IEnumerator

    Private _collection As ZlDZITIKVH46dOQ5svL.ItemCollection
    Private _count As Integer
    ''' <summary>
    ''' Starts at -1 so the first MoveNext reads index 0.
    ''' </summary>
    Private _index As Integer
    Private _current As kESlchICxCCMeqL0PpH.AtomBase

    Public Sub New(ByVal col As ZlDZITIKVH46dOQ5svL.ItemCollection)
        _collection = col
        _index = -1
        _count = _collection.IFHuEnesH
        _current = Nothing
    End Sub

    Private Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        _index += 1
        _current = Nothing
        ' Compared with the constructor's snapshot, so a changed IFHuEnesH throws instead of
        ' skipping items.
        If _count <> _collection.IFHuEnesH Then
            Throw New InvalidOperationException()
        End If
        If _index >= 0 AndAlso _index < _count Then
            _current = _collection(_index)
            Return True
        End If
        Return False
    End Function

    Private Sub Reset() Implements IEnumerator.Reset
        _index = -1
        _current = Nothing
    End Sub

    Private ReadOnly Property Current As Object Implements IEnumerator.Current
        Get
            ' Cleared by MoveNext, so reading before the first or after the last item throws.
            If _current Is Nothing Then
                Throw New InvalidOperationException()
            End If
            Return _current
        End Get
    End Property
End Class
End Namespace
