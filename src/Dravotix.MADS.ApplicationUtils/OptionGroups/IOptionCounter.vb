' Declares per-option active and total counts, read one at a time or as a pair, with a separate
' event for changes in each kind.
Namespace OptionGroups

Public Interface IOptionCounter

    Event CountsChanged(sender As IOptionCounter)
    Event ActiveCountsChanged(sender As IOptionCounter)

    Function GetActiveCount(opt As IOption) As Integer
    Function GetTotalCount(opt As IOption) As Integer
    Function GetCounts(opt As IOption) As Tuple(Of Integer, Integer)

End Interface
End Namespace
