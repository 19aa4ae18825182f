' Walks a FieldCollection by position, yielding each FormField in turn and throwing if the
' collection's count changes during the walk.
Option Strict On
Option Explicit On
Imports System.Collections
Namespace App.Collections
Friend Class ItemEnumerator
	Implements System.Collections.IEnumerator
	Public Sub New(ByVal col As FieldCollection)
		_col = col
		' Starting at -1 makes the first MoveNext land on index 0.
		index = -1
		count = _col.Count
		CurrentElement = Nothing
	End Sub
	
	Private Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
		index += 1
		CurrentElement = Nothing
		' The count taken at construction is compared on every step, so adding or removing items
		' mid-walk throws.
		If count <> _col.Count Then
			Throw New InvalidOperationException()
		End If
		If index < 0 OrElse index >= count Then
			Return False
		End If
		CurrentElement = _col(index)
		Return True
	End Function
	
	Private Sub Reset() Implements System.Collections.IEnumerator.Reset
		index = -1
		CurrentElement = Nothing
	End Sub
	
	Private ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
		Get
			' Current throws before the first MoveNext and after the end, since both leave
			' CurrentElement Nothing.
			If CurrentElement Is Nothing Then
				Throw New InvalidOperationException()
			Else
				Return CurrentElement
			End If
		End Get
	End Property
	
	Private _col As FieldCollection
	Private count As Integer
	Private index As Integer
	Private CurrentElement As FormField
End Class
End Namespace
