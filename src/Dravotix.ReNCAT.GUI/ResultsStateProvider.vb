' Relays the results set's generated and cleared events as its own events for
' IResultsStateProvider listeners. The synchronization context current at construction is
' captured; when the results set raises an event on a different context, the event is posted to
' the captured one instead of being raised directly.
Imports System.Threading
Imports Dravotix.ReNCAT.Results

Public Class ResultsStateProvider
    Implements IResultsStateProvider

    Public Sub New(results As ResultsSet)
        _results = results
    End Sub

    Public ReadOnly Property ResultsExist As Boolean Implements IResultsStateProvider.ResultsExist
        Get
            Return _results.HasResults
        End Get
    End Property

    Private Sub _results_ResultsGenerated(sender As ResultsSet) Handles _results.ResultsGenerated
        ' Post queues the event and returns, so listeners on the captured context run it later,
        ' not during this call.
        If SynchronizationContext.Current IsNot _context Then
            _context.Post(Sub() RaiseEvent ResultsGenerated(Me, EventArgs.Empty), Nothing)
            Return
        End If
        RaiseEvent ResultsGenerated(Me, EventArgs.Empty)
    End Sub

    Private Sub _results_ResultsCleared(sender As ResultsSet) Handles _results.ResultsCleared
        If SynchronizationContext.Current IsNot _context Then
            _context.Post(Sub() RaiseEvent ResultsCleared(Me, EventArgs.Empty), Nothing)
            Return
        End If
        RaiseEvent ResultsCleared(Me, EventArgs.Empty)
    End Sub

    Public Event ResultsGenerated As IResultsStateProvider.ResultsGeneratedEventHandler Implements IResultsStateProvider.ResultsGenerated

    Public Event ResultsCleared As IResultsStateProvider.ResultsClearedEventHandler Implements IResultsStateProvider.ResultsCleared

    Private WithEvents _results As ResultsSet

    ''' <summary>
    ''' The initializer runs when the object is created, so the context is the one current for the
    ''' constructing thread.
    ''' </summary>
    Private ReadOnly _context As SynchronizationContext = SynchronizationContext.Current
End Class
