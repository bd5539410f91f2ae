' Holds the control's selected lines in a KeyedCollection keyed by the line itself, which gives
' both access by index and fast Contains. The public Add, Remove and Clear never touch the store;
' they call the owning control's OnSelectLine, OnDeselectLine and OnClearSelection. Only the
' Simple methods change the inner collection.
Imports System.Collections.ObjectModel


Public Class SelectedLineCollection
    Implements IEnumerable(Of Line)
    Private _guts As KeyedCollection(Of Line, Line)
    ''' <summary>
    ''' Each line is its own key, so adding the same line twice throws an ArgumentException.
    ''' </summary>
    Private Class InnerCol
        Inherits KeyedCollection(Of Line, Line)

        Protected Overrides Function GetKeyForItem(ByVal item As Line) As Line
            Return item
        End Function
    End Class
    Private _pcc As ParallelCoordinateControl
    Public Function GetEnumerator() As IEnumerator(Of Line) Implements IEnumerable(Of Line).GetEnumerator
        Return _guts.GetEnumerator
    End Function
    Public ReadOnly Property Owner() As ParallelCoordinateControl
        Get
            Return Me._pcc
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal index As Integer) As Line
        Get
            Return Me._guts.Item(index)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._guts.Count
        End Get
    End Property
    Public Sub Clear()
        Me._pcc.OnClearSelection(True)
    End Sub
    Public Sub Add(ByVal l As Line)
        Me._pcc.OnSelectLine(l, True)
    End Sub
    Public Function Contains(ByVal l As Line) As Boolean
        Return Me._guts.Contains(l)
    End Function
    Public Sub Remove(ByVal l As Line)
        Me._pcc.OnDeselectLine(l, True)
    End Sub
    ''' <summary>
    ''' The index is resolved to a line before the owner is called. An out-of-range index throws
    ''' from the inner collection.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        Me._pcc.OnDeselectLine(Me.Item(index), True)
    End Sub

#Region "Simple methods"
    Friend Sub SimpleInsert(ByVal l As Line)
        Me._guts.Add(l)
    End Sub
    Friend Function SimpleRemove(ByVal l As Line) As Boolean
        Return Me._guts.Remove(l)
    End Function
    Public Sub SimpleClear()
        Me._guts.Clear()
    End Sub
#End Region

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Friend Sub New(ByVal pcc As ParallelCoordinateControl)
        Me._pcc = pcc
        Me._guts = New InnerCol
    End Sub
End Class
