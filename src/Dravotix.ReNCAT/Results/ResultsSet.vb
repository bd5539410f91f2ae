' Collects solutions for a single model and raises events when the set first fills, grows or is
' cleared. AddSolutions asks an ISolutionProvider for solutions under the model's threats, drops
' any whose burden is infinite or NaN, and appends the rest. ClearAll empties the list and forgets
' the model, so another model can be used afterwards.
Imports System.Collections.Immutable
Imports Dravotix.ReNCAT.Model

Namespace Results
    Public Class ResultsSet
        Public Event ResultsGenerated(ByVal sender As ResultsSet)
        Public Event ResultsAdded(ByVal sender As ResultsSet)
        Public Event ResultsCleared(ByVal sender As ResultsSet)

        Private _allSolutions As List(Of Solution) = New List(Of Solution)()

        Public ReadOnly Property HasResults As Boolean
            Get
                Return AllDesigns.Count > 0
            End Get
        End Property

        Public ReadOnly Property AllDesigns As IReadOnlyCollection(Of Solution)
            Get
                Return _allSolutions
            End Get
        End Property

        Private _Model As Model.Model
        Public ReadOnly Property Model As Model.Model
            Get
                Return _Model
            End Get
        End Property

        Public Sub AddSolutions(solutions As ISolutionProvider, ByVal model As Model.Model)
            Dim currentCount As Integer = _allSolutions.Count()

            ' Models are compared by reference, so a non-empty set only accepts the very same
            ' Model instance. The check uses the count, so a call that adds nothing still replaces
            ' the model, and the next call may bring a different one.
            If (currentCount > 0 AndAlso Me.Model IsNot model) Then
                Throw New Exception("When adding solutions to a non-empty results set, model must match the existing solution's model")
            End If

            _Model = model

            _allSolutions.AddRange(From solution In solutions.GetSolutions(model.AssessmentModel.Threats)
                                   Where Not Double.IsInfinity(solution.Burden) AndAlso Not Double.IsNaN(solution.Burden))

            ' ResultsGenerated fires only on the step from empty to non-empty, and ResultsAdded
            ' always follows it. If filtering kept nothing new, neither event fires.
            If (_allSolutions.Count > currentCount) Then
                If (currentCount = 0) Then
                    RaiseEvent ResultsGenerated(Me)
                End If

                RaiseEvent ResultsAdded(Me)
            End If

        End Sub

        Public Sub ClearAll()
            If (_allSolutions.Any()) Then
                _allSolutions.Clear()
                RaiseEvent ResultsCleared(Me)
            End If

            ' The model is reset even when the list was already empty, but ResultsCleared fires
            ' only when something was removed.
            _Model = Nothing
        End Sub

        ''' <summary>
        ''' The index is zero-based in insertion order, and an out-of-range index throws from the
        ''' List indexer.
        ''' </summary>
        Public Function GetSolution(solution_index As Integer) As Solution
            Return _allSolutions(solution_index)
        End Function

    End Class
End Namespace
