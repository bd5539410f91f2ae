Imports Dravotix.MADS.ApplicationUtils.FlagSets

Public Class FlagSetTests

    ''' <summary>
    ''' The returned list is live and grows as events arrive; each event is stored as its indices
    ''' joined by commas.
    ''' </summary>
    Private Shared Function Record(flags As IFlagSetReader) As List(Of String)
        Dim events As New List(Of String)
        AddHandler flags.FlagStatesChanged, Sub(s, indices) events.Add(String.Join(",", indices))
        Return events
    End Function

    <Fact>
    Public Sub FlagSet_ReportsOnlyTheFlagsThatChange()
        Dim flags As New FlagSet(4, False)
        Dim events = Record(flags)
        flags.SetFlagState(1, True)
        ' Only index 2 changes here, so the event lists only "2"; setting flag 1 again on the next
        ' line raises no event.
        flags.SetFlagState({1, 2}, True)
        flags.SetFlagState(1, True)
        ' This makes {1, 3} the set of true flags, so 2 is cleared and 3 is set in one event,
        ' "2,3".
        flags.SetTrueFlags(flags.FlaggedIndices.Take(1).Concat({3}))
        Assert.Equal({"1", "2", "2,3"}, events)
        Assert.Equal({1, 3}, flags.FlaggedIndices)
        Assert.Equal({False, True, False, True}, flags.ToArray())
        Assert.True(flags(3))
        ' Starting from {1, 3}, only flags 0 and 2 change.
        flags.SetStateForAll(True)
        Assert.Equal({"1", "2", "2,3", "0,2"}, events)
    End Sub

    <Fact>
    Public Sub FlagSet_NewFlagsFromALongerLengthTakeTheInitialState()
        Dim flags As New FlagSet(2, True)
        flags.Length = 4
        ' AfterLengthChanged gets the old length 2, so the added flags 2 and 3 take the initial
        ' state True.
        flags.AfterLengthChanged(2)
        Assert.Equal(4, flags.ItemCount)
        Assert.Equal({0, 1, 2, 3}, flags.FlaggedIndices)
    End Sub

    <Fact>
    Public Sub CompositeFlagSet_IsSetWhereEveryAddedSetIs()
        Dim manual As New FlagSet(3, True)
        Dim unfiltered As New FlagSet(3, True)
        unfiltered.SetFlagState(2, False)
        Dim visible As New CompositeFlagSet(3)
        Dim events = Record(visible)
        ' A composite with no sets added reports every flag as set.
        Assert.Equal({0, 1, 2}, visible.FlaggedIndices)

        visible.AddFlagSet(manual)
        ' Adding unfiltered clears flag 2 and raises "2"; adding manual raised nothing, since all
        ' its flags were set.
        visible.AddFlagSet(unfiltered)
        ' Only flag 0 changes in the composite, because flag 2 is already clear.
        manual.SetFlagState({0, 2}, False)
        ' Flag 2 stays clear while manual still clears it.
        unfiltered.SetFlagState(2, True)
        ' Flags 0 and 2 become set together, giving the final event "0,2".
        manual.SetStateForAll(True)

        Assert.Equal({"2", "0", "0,2"}, events)
        Assert.Equal({True, True, True}, visible.ToArray())
    End Sub
End Class
