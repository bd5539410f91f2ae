Imports System.Runtime.CompilerServices

''' <summary> Extensions on IReadOnlyList(Of T) that keep indexed access. </summary>
Public Module ReadOnlyListExtensions

    ''' <summary> Index of the first item that satisfies predicate, or -1 if none does. </summary>
    <Extension>
    Public Function IndexOf(Of T)(list As IReadOnlyList(Of T), predicate As Func(Of T, Boolean)) As Integer
        For i = 0 To list.Count - 1
            If predicate(list(i)) Then Return i
        Next
        Return -1
    End Function

    ''' <summary> A projected view: selector runs on each read of an item. </summary>
    <Extension>
    Public Function [Select](Of T, TResult)(list As IReadOnlyList(Of T), selector As Func(Of T, TResult)) As IReadOnlyList(Of TResult)
        Return New ProjectedList(Of T, TResult)(list, selector)
    End Function

    Private Class ProjectedList(Of T, TResult)
        Implements IReadOnlyList(Of TResult)
        Private ReadOnly _source As IReadOnlyList(Of T)
        Private ReadOnly _selector As Func(Of T, TResult)

        Public Sub New(source As IReadOnlyList(Of T), selector As Func(Of T, TResult))
            _source = source
            _selector = selector
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As TResult Implements IReadOnlyList(Of TResult).Item
            Get
                Return _selector(_source(index))
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of TResult).Count
            Get
                Return _source.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of TResult) Implements IEnumerable(Of TResult).GetEnumerator
            Return Enumerable.Select(_source, _selector).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Module
