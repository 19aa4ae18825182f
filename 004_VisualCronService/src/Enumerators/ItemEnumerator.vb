' Walks an ItemCollection by index as a non-generic IEnumerator. The constructor records xq6eoM8W2
' as the item count. Each MoveNext throws InvalidOperationException once that value differs from
' the recorded count. Current throws when no element is loaded: before the first MoveNext, after
' the end, or after Reset.
Namespace Enumerators
Friend Class ItemEnumerator
    Implements System.Collections.IEnumerator

    Public Sub New(ByVal col As jha5U8IxM2ZBnSxCmno.ItemCollection)
        _collection = col
        _index = -1
        _initialCount = _collection.xq6eoM8W2
        _current = Nothing
    End Sub

    Private _collection As jha5U8IxM2ZBnSxCmno.ItemCollection
    Private _initialCount As Int32
    Private _index As Int32
    Private _current As jha5U8IxM2ZBnSxCmno.ItemCollection

    Private Function System_Collections_IEnumerator_MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        _index = _index + 1

        _current = Nothing

        ' Only a change in xq6eoM8W2 is noticed, so replacing an element in place does not stop
        ' the walk.
        If _initialCount <> _collection.xq6eoM8W2 Then
            Throw New InvalidOperationException()
        End If

        If _index >= 0 AndAlso _index < _initialCount Then
            _current = _collection(_index)
            Return True
        End If

        Return False
    End Function

    Private Sub System_Collections_IEnumerator_Reset() Implements System.Collections.IEnumerator.Reset
        _index = -1
        _current = Nothing
    End Sub

    Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            ' An element that is itself Nothing also makes Current throw, even though MoveNext
            ' returned True for it.
            If _current Is Nothing Then Throw New InvalidOperationException()
            Return _current
        End Get
    End Property
End Class
End Namespace
