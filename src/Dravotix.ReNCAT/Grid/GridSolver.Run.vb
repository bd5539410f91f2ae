' Builds and solves an optimization in which each facility has a per-threat "enabled" decision
' variable, then turns the solver's variable values into result objects. RunSolver replaces the
' solver's removable constraints with lower bounds that force qualifying facilities on under each
' threat, then solves. ExtractPartialResults reads only the partial variable set into per-threat
' power-status dictionaries for evaluation. ExtractFullResults reads every variable and wraps the
' values in providers that the builder turns into a multi-grid design. All readers treat a
' variable as on when its value exceeds 0.5, and they share the threat list and variable lookups
' held by GridSolver.
Imports Dravotix.ANOMLE
Imports Dravotix.ANOMLE.SolverInterface
Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Model

Namespace Grid
Partial Public Class GridSolver
    Implements IDisposable

    ''' <summary>
    ''' InitializeRun comes first, and the removable constraints are then cleared, so bounds from an
    ''' earlier run on a reused solver do not build up; the run stops at a gap of 0.01 or at the
    ''' given time limit.
    ''' </summary>
    Private Function RunSolver(solver As ISolver, data As ICandidateDataProvider, timeLimitSeconds As Int32) As SolverResult
        'solver setup
        Dim controlParams As New PhaseControlParameters() With {
            .TargetGap = 0.01,
            .TimeLimitSeconds = timeLimitSeconds
        }
        solver.InitializeRun(controlParams)

        solver.ClearRemoveableConstraints()
        solver.RemoveableConstraintsBegin()

        'RHS expression
        Dim facActRHS As New SimpleLinearExpression() With {.NumericTerm = 1.0}
        'LHS expression
        'the variable index in its term is replaced for each facility
        Dim facActTerms As KeyValuePair(Of Int32, Double)() = {New KeyValuePair(Of Int32, Double)(1, 1.0)}
        ' One LHS with a single coefficient-1 term serves every constraint; only the variable
        ' index in facActTerms(0) changes, so each added row reads enabled(f,t) >= 1.
        Dim facActLHS As New SimpleLinearExpression(0.0, facActTerms)
        'set it
        For Each f In _rencatData.AllFacilities
            ' A facility is forced on when the provider reports it in service, or when it is free
            ' to activate and needs no grid.
            If data.IsFacilityInService(f) OrElse
                    (CDbl(f.ActivationCost) = 0.0 AndAlso Not f.Category.RequiresGrid) Then
                For Each t In _threats
                    ' No bound is added for a threat that disables the facility. For grid
                    ' facilities there is also no bound when the threat disables a line that
                    ' cannot be hardened; for example, such a line failing under threat t leaves
                    ' the solver free to switch the facility off for t.
                    If t.IsFacilityDisabled(f) = False AndAlso
                            (Not f.Category.RequiresGrid OrElse
                                CType(f, GridFacility).Line.CanBeHardened OrElse
                                Not t.IsLineDisabled(CType(f, GridFacility).Line)) Then
                        'update the variable index
                        facActTerms(0) = New KeyValuePair(Of Int32, Double)(_facToEnabledDVarIndex((f, t)), 1.0)
                        'add constraint
                        solver.AddRemoveableConstraint(facActLHS, ComparisonSense.GreaterEqual, facActRHS)
                    End If
                Next
            End If
        Next
        ' Ends the constraint block begun above, before Solve is called.
        solver.RemoveableConstraintsEnd()

        'GO
        Return solver.Solve()
    End Function

    Private Function ExtractPartialResults(solver As ISolver, optimizationResults As SolverResult) As GridEvaluationResults
        ' Returns Nothing when the solver produced no solution, so callers must check for it.
        If Not optimizationResults.HasResults Then Return Nothing

        'save just the d vars for the evaluation variant
        Dim evalVariant As New Dictionary(Of DecisionVariable, Double)(capacity:=_partialVariableIndices.Count)
        ' Only the partial indices are saved, so every facEnabled variable read below must be
        ' among them or the lookup throws.
        ResultsExtractor.SaveResultsToMap(solver, _partialVariableIndices, evalVariant)

        ' Values written below replace those from any earlier call that received the same
        ' instance.
        Dim evalRes As EvaluationCandidateResults = _threadEvalResults.Value
        'we have grid facility dvars (facEnabled), but what we really want is the per-threat power status
        For Each threat In _threats
            Dim threatStatus As Dictionary(Of Facility, Boolean) = evalRes.GetDictForThreat(threat)
            For Each fac In _rencatData.AllFacilities
                Dim dVar As DecisionVariable = facEnabled((fac, threat))
                Dim dVal As Double = evalVariant(dVar)
                ' The value is rounded to a boolean at 0.5, so a near-integer value such as 0.9999
                ' counts as in service and 1e-7 does not.
                Dim inSvc As Boolean = dVal > 0.5
                threatStatus(fac) = inSvc
            Next
        Next

        'set cost to actual power cost, to ignore slack item
        evalRes.SetTotalCost(optimizationResults.FinalObjectiveValue)

        Return evalRes
    End Function

    Private Function ExtractFullResults(solver As ISolver, optimizationResults As SolverResult) As IMultiGridDesign
        If Not optimizationResults.HasResults Then Return Nothing

        'extract results to map
        Dim allVals As New Dictionary(Of DecisionVariable, Double)()
        ResultsExtractor.SaveResultsToMap(solver, _allVariableIndices, allVals)

        ' FullGridResults keeps the value map and answers the builder's queries from it on demand.
        Dim res As New FullGridResults(Me, allVals, optimizationResults.FinalObjectiveValue)

        Return _builder.BuildMultiGridFromProviderData(res)
    End Function

#Region "Disposal"

    ''' <summary>
    ''' Managed parts are released only when disposing is True. Each thread solver ends its
    ''' optimization series before it is disposed, and the _disposed flag makes repeated calls do
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                For Each s In _threadSolvers.Values
                    s.ShutdownOptimizationSeries()
                    CType(s, IDisposable).Dispose()
                Next
                _threadSolvers.Dispose()
                _threadEvalResults.Dispose()

                _partialVariableIndices.Clear()
                _facToEnabledDVarIndex.Clear()
            End If
            _allVariableIndices = Nothing
            _disposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Holds one facility-to-status dictionary per threat and exposes each one, paired with its
    ''' threat's weight, as a power context. Because each wrapper holds the same dictionary that
    ''' GetDictForThreat returns, filling that dictionary also updates WeightedPowerContexts.
    ''' </summary>
    Private Class EvaluationCandidateResults
        Inherits GridEvaluationResults

        Private ReadOnly _threatDictionaries As New Dictionary(Of IThreatProfile, Dictionary(Of Facility, Boolean))()

        Public Sub New(threats As IEnumerable(Of IThreatProfile))
            For Each t In threats
                _threatDictionaries(t) = New Dictionary(Of Facility, Boolean)()
            Next
            ' The contexts follow the order in which threats is enumerated, and threats is
            ' enumerated twice, so it must give the same sequence both times.
            Dim wtContexts As New List(Of (weight As Double, powerSystem As IFacilityServiceContext))(capacity:=_threatDictionaries.Count)
            For Each t In threats
                wtContexts.Add((t.Weight, New PowerDictWrapper(_threatDictionaries(t))))
            Next
            Me.WeightedPowerContexts = wtContexts
        End Sub

        Public Sub SetTotalCost(newCost As Double)
            Me.TotalCost = newCost
        End Sub

        Public Function GetDictForThreat(threat As IThreatProfile) As Dictionary(Of Facility, Boolean)
            Return _threatDictionaries(threat)
        End Function

        Private Class PowerDictWrapper
            Implements IFacilityServiceContext

            Private ReadOnly _facToPower As Dictionary(Of Facility, Boolean)

            Public Sub New(facToPower As Dictionary(Of Facility, Boolean))
                _facToPower = facToPower
            End Sub

            Public Function IsFacilityInService(facility As Facility) As Boolean Implements IFacilityServiceContext.IsFacilityInService
                ' A facility that was never written for this threat throws instead of reporting
                ' False.
                Return _facToPower(facility)
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Combines one base-grid view with one variant view per threat, and all of them read the same
    ''' decision-variable values.
    ''' </summary>
    Private Class FullGridResults
        Implements IMultiGridDataProvider

        Private _baseGrid As BaseGridResults
        Private _variants As IReadOnlyDictionary(Of IThreatProfile, IGridVariantDataProvider)

        Public Sub New(gs As GridSolver, dVarVals As IReadOnlyDictionary(Of DecisionVariable, Double), totalCost As Double)
            _baseGrid = New BaseGridResults(gs, dVarVals, totalCost)

            _variants = gs._threats.ToDictionary(Function(t As IThreatProfile) t,
                                Function(t As IThreatProfile) CType(New VariantGridResults(gs, dVarVals, t), IGridVariantDataProvider))
        End Sub

        Public ReadOnly Property BaseGridData As IGridDataProvider Implements IMultiGridDataProvider.BaseGridData
            Get
                Return _baseGrid
            End Get
        End Property

        Public ReadOnly Property Variations As IReadOnlyDictionary(Of IThreatProfile, IGridVariantDataProvider) Implements IMultiGridDataProvider.Variations
            Get
                Return _variants
            End Get
        End Property

    End Class

    Partial Private Class BaseGridResults
        Implements IGridDataProvider

        Private ReadOnly _parent As GridSolver
        Private ReadOnly _dvarVals As IReadOnlyDictionary(Of DecisionVariable, Double)
        Private ReadOnly _totalCost As Double

        Public Sub New(gs As GridSolver, dvals As IReadOnlyDictionary(Of DecisionVariable, Double), totalCost As Double)
            _parent = gs
            _dvarVals = dvals
            _totalCost = totalCost
        End Sub

        Public ReadOnly Property TotalCost As Decimal? Implements IGridDataProvider.TotalCost
            Get
                Return CDec(_totalCost)
            End Get
        End Property

        Public Function IsFacilityInService(facility As Facility) As Boolean Implements IGridDataProvider.IsFacilityInService
            ' In the base grid, a facility is in service if it is enabled under at least one
            ' threat; for example, enabled under threat A but not B gives True.
            Return _parent._threats.Any(Function(t) _dvarVals(_parent.facEnabled((facility, t))) > 0.5)
        End Function

        ''' <summary>Checks if a facility is activated.
        ''' This does NOT check if the facility is in service.
        ''' </summary>
        Public Shared Function IsFacilityActivated(facility As Facility, dvarVals As IReadOnlyDictionary(Of DecisionVariable, Double), gs As GridSolver) As Boolean
            ' A facility with a positive activation cost is judged by its activation-cost
            ' variable. A free facility that needs a grid is never reported as activated, and any
            ' other free facility counts as activated when it is enabled under some threat. This
            ' shared version takes the solver and values as arguments.
            If facility.ActivationCost <= 0D Then
                'a facility with no activation cost - we rely on GridFacility
                'to not create facilities with zero cost unless necessary
                If facility.Category.RequiresGrid Then
                    Return False
                End If
                ' This matches IsFacilityInService in the instance version below, so the two
                ' overloads agree.
                Return gs._threats.Any(Function(t) dvarVals(gs.facEnabled((facility, t))) > 0.5)
            Else
                Return dvarVals(gs.incurFacActivationCost(facility)) > 0.5
            End If
        End Function

        ''' <summary>Checks if a facility is activated.
        ''' This does NOT check if the facility is in service.
        ''' </summary>
        Public Function IsFacilityActivated(facility As Facility) As Boolean Implements IGridDataProvider.IsFacilityActivated
            ' Same logic as the shared overload, but it reads this instance's values and parent.
            If facility.ActivationCost <= 0D Then
                'a facility with no activation cost - we rely on GridFacility
                'to not create facilities with zero cost unless necessary
                If facility.Category.RequiresGrid Then
                    Return False
                End If
                Return Me.IsFacilityInService(facility)
            Else
                Return _dvarVals(_parent.incurFacActivationCost(facility)) > 0.5
            End If
        End Function

        Public Function IsLineNonCriticalLoadDisconnected(line As PowerLine) As Boolean Implements IGridDataProvider.IsLineNonCriticalLoadDisconnected
            ' The disconnect variable is read only for eligible lines that have a positive
            ' non-critical load; any other line reports False.
            Return line.NonCriticalDisconnectEligible AndAlso
                line.NonCriticalLoad_kW > 0.0 AndAlso
                _dvarVals(_parent.incurLineDiscCost(line)) > 0.5
        End Function

        Public Function IsLineHardened(line As PowerLine) As Boolean Implements IGridDataProvider.IsLineHardened
            ' Lines that cannot be hardened report False without reading the hardening variable.
            Return line.CanBeHardened AndAlso
                _dvarVals(_parent.lineIsHardened(line)) > 0.5
        End Function
    End Class

End Class
End Namespace
