Namespace FlagSets

''' <summary> Flags held in a BitArray, shared by FlagSet and CompositeFlagSet </summary>
Public MustInherit Class FlagSetReader
    Implements IFlagSetReader

    Protected _flags As BitArray

    Public Event FlagStatesChanged As IFlagSetReader.FlagStatesChangedEventHandler Implements IFlagSetReader.FlagStatesChanged

    Protected Sub New(count As Integer, initialState As Boolean)
        _flags = New BitArray(count, initialState)
    End Sub

    Default Public ReadOnly Property FlagState(index As Integer) As Boolean Implements IFlagSetReader.FlagState
        Get
            Return _flags(index)
        End Get
    End Property

    Public Function GetFlagState(index As Integer) As Boolean Implements IFlagSetReader.GetFlagState
        Return _flags(index)
    End Function

    Public ReadOnly Property ItemCount As Integer Implements IFlagSetReader.ItemCount
        Get
            Return _flags.Length
        End Get
    End Property

    ''' <summary> A copy taken when read, so it may be passed back to a setter of the same set </summary>
    Public ReadOnly Property FlaggedIndices As IEnumerable(Of Integer) Implements IFlagSetReader.FlaggedIndices
        Get
            Return Enumerable.Range(0, _flags.Length).Where(Function(i) _flags(i)).ToList()
        End Get
    End Property

    ''' <summary> Gives each of indices the state newState(index), then raises FlagStatesChanged
    ''' once with the indices whose state changed, if any did </summary>
    Protected Sub UpdateFlags(indices As IEnumerable(Of Integer), newState As Func(Of Integer, Boolean))
        Dim changed As New List(Of Integer)
        For Each index In indices
            Dim state = newState(index)
            If _flags(index) <> state Then
                _flags(index) = state
                changed.Add(index)
            End If
        Next
        If changed.Count > 0 Then RaiseEvent FlagStatesChanged(Me, changed)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Boolean) Implements IEnumerable(Of Boolean).GetEnumerator
        Return _flags.Cast(Of Boolean)().GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
End Namespace
