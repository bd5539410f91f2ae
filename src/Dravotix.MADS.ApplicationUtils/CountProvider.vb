' Counts, for one option, how many eligible items use it and how many of those are also active. It
' reads two flag sets indexed by item and asks the indicator whether each item uses the option. A
' change in either flag set is forwarded as an event to listeners of the counter interface. The
' two flag-set fields are WithEvents, so replacing one through its property moves the handlers
' from the old set to the new one.
Imports Dravotix.MADS.ApplicationUtils.FlagSets
Imports Dravotix.MADS.ApplicationUtils.OptionGroups

Public Class CountProvider
    Implements IOptionCounter
    Public Event ActiveCountsChanged As IOptionCounter.ActiveCountsChangedEventHandler Implements IOptionCounter.ActiveCountsChanged
    ''' <summary>
    ''' Declared Private, so it can only be subscribed to through the interface's CountsChanged
    ''' member.
    ''' </summary>
    Private Event TotalCountsChanged As IOptionCounter.CountsChangedEventHandler Implements IOptionCounter.CountsChanged
    Public Sub New(usageIndicator As IOptionUseIndicator, activeFlags As IFlagSetReader, totalFlags As IFlagSetReader)
        _activeFlags = activeFlags
        Me.Indicator = usageIndicator
        _totalFlags = totalFlags
    End Sub
    Public Property ActiveFlags As IFlagSetReader
        Get
            Return _activeFlags
        End Get
        Set(value As IFlagSetReader)
            _activeFlags = value
        End Set
    End Property
    Public Property EligibleFlags As IFlagSetReader
        Get
            Return _totalFlags
        End Get
        Set(value As IFlagSetReader)
            _totalFlags = value
        End Set
    End Property
    Public Property Indicator As IOptionUseIndicator
    ''' <summary>
    ''' Walks the active indices and keeps only those also flagged eligible, so an item that is
    ''' active but not eligible is never counted.
    ''' </summary>
    Public Function GetActiveCount(opt As IOption) As Integer Implements IOptionCounter.GetActiveCount
        Return _activeFlags.FlaggedIndices.Where(Function(i) _totalFlags(i) AndAlso Indicator.ItemUsesOption(i, opt)).Count
    End Function

    Public Function GetTotalCount(opt As IOption) As Integer Implements IOptionCounter.GetTotalCount
        ' It's possible that the indicator will prevent items from being counted, even tho they are eligible
        Return _totalFlags.FlaggedIndices.Where(Function(i) Indicator.ItemUsesOption(i, opt)).Count
    End Function

    ''' <summary>
    ''' Computes both numbers in one pass over the eligible indices and returns them as (active,
    ''' total). Example: eligible {1,2,3}, active {2,5}, and the option used by items 1 and 2 gives
    ''' (1, 2); index 5 is ignored because it is not eligible.
    ''' </summary>
    Public Function GetCounts(opt As IOption) As Tuple(Of Integer, Integer) Implements IOptionCounter.GetCounts
        ' Without eligible flags or an indicator there is nothing to count; a missing active set
        ' only keeps the active count at zero.
        If _totalFlags Is Nothing OrElse Indicator Is Nothing Then
            Return Tuple.Create(0, 0)
        End If
        Dim totalCount = 0
        Dim activeCount = 0
        For Each idx In _totalFlags.FlaggedIndices
            If Indicator.ItemUsesOption(idx, opt) Then
                totalCount += 1
                If _activeFlags IsNot Nothing AndAlso _activeFlags(idx) Then
                    activeCount += 1
                End If
            End If
        Next
        Return Tuple.Create(activeCount, totalCount)
    End Function

    ''' <summary>
    ''' The changed indices are not passed on, so listeners must recompute the counts themselves.
    ''' </summary>
    Private Sub OnActiveCountsChanged(sender As IFlagSetReader, changedIndices As IEnumerable(Of Integer)) Handles _activeFlags.FlagStatesChanged
        RaiseEvent ActiveCountsChanged(Me)
    End Sub
    Private Sub OnTotalCountsChanged(sender As IFlagSetReader, changedIndices As IEnumerable(Of Integer)) Handles _totalFlags.FlagStatesChanged
        RaiseEvent TotalCountsChanged(Me)
    End Sub

    Private WithEvents _activeFlags As IFlagSetReader
    Private WithEvents _totalFlags As IFlagSetReader
End Class
