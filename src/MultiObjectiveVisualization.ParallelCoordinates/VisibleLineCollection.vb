''' <summary>
''' Tracks the visible lines in a HashSet, so there is no order or index access and duplicates are
''' ignored. The public Add, Remove, Clear and Reset hand off to the owning control's On... methods,
''' and only the Friend Simple methods change the set itself.
''' </summary>
Public Class VisibleLineCollection
    Implements System.Collections.Generic.IEnumerable(Of Line)

    Private _guts As System.Collections.Generic.HashSet(Of Line)

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Line) Implements System.Collections.Generic.IEnumerable(Of Line).GetEnumerator
        Return _guts.GetEnumerator
    End Function
    Private _pcc As ParallelCoordinateControl
    Public ReadOnly Property Owner() As ParallelCoordinateControl
        Get
            Return _pcc
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._guts.Count
        End Get
    End Property
    Public Sub Clear()
        Me._pcc.OnClearVisible()
    End Sub
    Public Sub Reset()
        Me._pcc.OnResetVisible()
    End Sub
    Public Sub Add(ByVal l As Line)
        Me._pcc.OnMakeLineVisible(l)
    End Sub
    Public Function Contains(ByVal l As Line) As Boolean
        Return Me._guts.Contains(l)
    End Function
    Public Sub Remove(ByVal l As Line)
        Me._pcc.OnMakeLineInvisible(l)
    End Sub

#Region "Simple methods"
    Friend Sub SimpleInsert(ByVal l As Line)
        Me._guts.Add(l)
    End Sub
    Friend Function SimpleRemove(ByVal l As Line) As Boolean
        Return Me._guts.Remove(l)
    End Function
    Friend Sub SimpleClear()
        Me._guts.Clear()
    End Sub
    ''' <summary>
    ''' Adds every line whose WantVisible is True without clearing the set first. Call SimpleClear
    ''' beforehand if the set should end up holding exactly the wanted lines.
    ''' </summary>
    Friend Sub SimpleInsertAllWanted(ByVal from As IEnumerable(Of Line))
        For Each l As Line In from
            If l.WantVisible Then
                Me._guts.Add(l)
            End If
        Next

    End Sub
#End Region


    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
    Friend Sub New(ByVal pcc As ParallelCoordinateControl)
        Me._pcc = pcc
        Me._guts = New HashSet(Of Line)
    End Sub
End Class
