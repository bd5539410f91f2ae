Namespace FlagSets

''' <summary> A flag is set only where it is set in every added flag set (all set while none is added).
''' Follows the added sets and raises FlagStatesChanged for the flags whose combined state changed </summary>
Public Class CompositeFlagSet
    Inherits FlagSetReader

    Private ReadOnly _flagSets As New List(Of IFlagSetReader)

    Public Sub New(count As Integer)
        MyBase.New(count, True)
    End Sub

    Public Sub AddFlagSet(flagSet As IFlagSetReader)
        _flagSets.Add(flagSet)
        AddHandler flagSet.FlagStatesChanged, AddressOf OnFlagSetChanged
        Combine(Enumerable.Range(0, ItemCount))
    End Sub

    Private Sub OnFlagSetChanged(sender As IFlagSetReader, changedIndices As IEnumerable(Of Integer))
        Combine(changedIndices)
    End Sub

    Private Sub Combine(indices As IEnumerable(Of Integer))
        UpdateFlags(indices, Function(index) _flagSets.All(Function(flags) flags.GetFlagState(index)))
    End Sub
End Class
End Namespace
