Imports MultiObjectiveVisualization.ParallelCoordinates
Imports Dravotix.MADS.ApplicationUtils.FlagSets

''' <summary>
''' Flags the solutions whose lines pass every axis filter of the parallel coordinate control (a
''' solution without a line yet passes). After each filter, FlagStatesChanged names the flags that
''' changed since the one before.
''' </summary>
Friend Class FilterStateIndicator
    Implements IFlagSetReader

    Private WithEvents _pcc As ParallelCoordinateControl
    Private _reported As New List(Of Boolean)

    Public Event FlagStatesChanged(sender As IFlagSetReader, changedIndices As IEnumerable(Of Integer)) Implements IFlagSetReader.FlagStatesChanged

    Public Sub New(pcc As ParallelCoordinateControl)
        _pcc = pcc
    End Sub

    ''' <summary> The number of solutions; at least the number of lines </summary>
    Public Property Length As Integer

    Public ReadOnly Property ItemCount As Integer Implements IFlagSetReader.ItemCount
        Get
            Return Math.Max(Length, _pcc.Lines.Count)
        End Get
    End Property

    Public Function GetFlagState(index As Integer) As Boolean Implements IFlagSetReader.GetFlagState
        Return index >= _pcc.Lines.Count OrElse _pcc.IsInVisibleRange(_pcc.Lines(index))
    End Function

    Default Public ReadOnly Property FlagState(index As Integer) As Boolean Implements IFlagSetReader.FlagState
        Get
            Return GetFlagState(index)
        End Get
    End Property

    Public ReadOnly Property FlaggedIndices As IEnumerable(Of Integer) Implements IFlagSetReader.FlaggedIndices
        Get
            Return Enumerable.Range(0, ItemCount).Where(AddressOf GetFlagState).ToList()
        End Get
    End Property

    Public Sub OnFilterChanged()
        Dim states = Enumerable.Range(0, ItemCount).Select(AddressOf GetFlagState).ToList()
        Dim changed = Enumerable.Range(0, states.Count).Where(Function(i) i >= _reported.Count OrElse _reported(i) <> states(i)).ToList()
        _reported = states
        If changed.Count > 0 Then RaiseEvent FlagStatesChanged(Me, changed)
    End Sub

    Private Sub _pcc_AfterFilter(sender As Object, e As AxisFilterEventArgs) Handles _pcc.AfterFilter
        OnFilterChanged()
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Boolean) Implements IEnumerable(Of Boolean).GetEnumerator
        Return Enumerable.Range(0, ItemCount).Select(AddressOf GetFlagState).GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
