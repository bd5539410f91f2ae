' An ordered list of lines that wraps a KeyedCollection keyed by each Line itself. The public Add,
' Insert and Remove methods go through the owner's OnInsertLine and OnRemoveLine and return
' Nothing when the owner gives no line. The range methods and Clear stop at the first Nothing, and
' the range methods return how many steps succeeded. SimpleInsert and SimpleRemove change the
' inner list directly, without going through the owner.
Imports System.Collections.ObjectModel

Public Class LineCollection
    Implements System.Collections.Generic.IEnumerable(Of Line)
    Private _guts As KeyedCollection(Of Line, Line)
    ''' <summary>
    ''' With the line as its own key, Contains is a key lookup, and adding the same line twice
    ''' throws ArgumentException.
    ''' </summary>
    Private Class InnerCol
        Inherits KeyedCollection(Of Line, Line)
        Protected Overrides Function GetKeyForItem(item As Line) As Line
            Return item
        End Function
    End Class

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Line) Implements System.Collections.Generic.IEnumerable(Of Line).GetEnumerator
        Return _guts.GetEnumerator
    End Function

#Region "Constructor"
    Private _pcc As ParallelCoordinateControl
#End Region

    Public ReadOnly Property Owner As ParallelCoordinateControl
        Get
            Return _pcc
        End Get
    End Property


    Default Public ReadOnly Property Item(index As Integer) As Line
        Get
            Return _guts(index)
        End Get
    End Property


    Public Property Count() As Integer
        Get
            Return _guts.Count
        End Get
        Set(value As Integer)
        End Set
    End Property


    Public Function Add() As Line
        ' Appending means inserting at the current count.
        Return _pcc.OnInsertLine(_guts.Count, True)
    End Function

    Public Function Contains(l As Line) As Boolean
        Return _guts.Contains(l)
    End Function

    Public Function IndexOf(l As Line) As Integer
        Return _guts.IndexOf(l)
    End Function


    Public Function Insert(index As Integer) As Line
        Return _pcc.OnInsertLine(index, True)
    End Function


    Public Function InsertRange(index As Integer, count As Integer) As Integer
        Dim inserted = 0
        For i As Integer = 0 To count - 1
            ' New lines go at consecutive positions: index 2 with count 3 asks for lines at 2, 3
            ' and 4.
            If Insert(index + i) Is Nothing Then Return inserted
            inserted += 1
        Next
        Return inserted
    End Function

    Public Function Remove(l As Line) As Line
        ' Uses the line's stored Index, not its position found in the list.
        Return Remove(l.Index)
    End Function

    Public Function Remove(index As Integer) As Line
        Return _pcc.OnRemoveLine(index)
    End Function

    Public Function RemoveRange(index As Integer, count As Integer) As Integer
        Dim removed = 0
        For i As Integer = 0 To count - 1
            ' The same index is removed each time because later items shift down: index 2 with
            ' count 3 removes the items that were at 2, 3 and 4.
            If Remove(index) Is Nothing Then Return removed
            removed += 1
        Next
        Return removed
    End Function

    Public Sub Clear()
        ' Going from last to first means no removal shifts an index that is still to be visited; a
        ' Nothing result stops the loop and may leave lines behind.
        For j As Integer = _guts.Count - 1 To 0 Step -1
            If Remove(j) Is Nothing Then Exit For
        Next
    End Sub

    Friend Function SimpleInsert(index As Integer) As Line
        ' The new line takes the given index; the indices of the lines after it are not changed
        ' here.
        Dim l As New Line(_pcc, index)
        _guts.Insert(index, l)
        Return l
    End Function

    Friend Function SimpleRemove(index As Integer) As Line
        Dim l = _guts(index)
        _guts.RemoveAt(index)
        Return l
    End Function

    Private Function IEnumerableGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Friend Sub New(pcc As ParallelCoordinateControl)
        _pcc = pcc
        _guts = New InnerCol
    End Sub

End Class
