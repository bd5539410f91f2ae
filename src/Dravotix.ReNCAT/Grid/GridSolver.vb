Imports System.Threading
Imports Dravotix.ANOMLE
Imports Dravotix.ANOMLE.SolverInterface
Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Model

Namespace Grid
    ''' <summary>
    ''' The main component that is used to obtain results regarding the optimal or a quick go/no-go.
    ''' </summary>
    Partial Public Class GridSolver
        Implements IDisposable

#Region "Constraint declarations"
        Private facEnabled As IndexedSet(Of (Facility, IThreatProfile), DecisionVariable)
        Private isSwitchClosed As IndexedSet(Of SimpleSwitch, DecisionVariable)
#End Region

#Region "Optimization decision variable declarations"
        Private genPurchases As IndexedSet(Of (PowerLine, GeneratorOption), DecisionVariable)
        Private lineDisconnected As IndexedSet(Of (PowerLine, IThreatProfile), DecisionVariable)
        Private incurLineDiscCost As IndexedSet(Of PowerLine, DecisionVariable)
        Private isFacDisconnected As IndexedSet(Of (GridFacility, IThreatProfile), DecisionVariable)
        Private incurFacDiscCost As IndexedSet(Of GridFacility, DecisionVariable)
        Private incurFacActivationCost As IndexedSet(Of Facility, DecisionVariable)
        Private lineHasPower As IndexedSet(Of (PowerLine, IThreatProfile), DecisionVariable)
        Private lineIsHardened As IndexedSet(Of PowerLine, DecisionVariable)
        Private lineHasCapacity As IndexedSet(Of LineUpgradeOption, DecisionVariable)
        Private flowAcross As IndexedSet(Of (SimpleSwitch, IThreatProfile), DecisionVariable)
        Private outFlow As IndexedSet(Of (PowerLine, SimpleSwitch, IThreatProfile), DecisionVariable)
#End Region

        ''' <summary>
        ''' This contains the solvers that are ready for use on the current thread. When a solver is needed, the code will first check for
        ''' a thread-local instance. If not found, one will be initialized.
        ''' </summary>
        Private ReadOnly _threadSolvers As New ThreadLocal(Of ISolver)(True)

        Private ReadOnly _rencatData As Domain
        Private ReadOnly _threats As IEnumerable(Of IThreatProfile)
        Private ReadOnly _solverFactory As Func(Of ISolver)
        Private ReadOnly _builder As GridBuilder

        ''' <summary>
        ''' This is the Anomle model that will be used as the base to generate the variables for all threads.
        ''' </summary>
        Private ReadOnly _solverModel As ANOMLE.Model

        ''' <summary>
        ''' The variable indexes returned when the first solver was populated. It is set once, by the first thread that initializes a solver.
        ''' </summary>
        Private _allVariableIndices As Dictionary(Of DecisionVariable, Integer)

        ''' <summary>
        ''' The variable indexes needed for the partial (evaluation) results.
        ''' </summary>
        Private ReadOnly _partialVariableIndices As New Dictionary(Of DecisionVariable, Integer)

        ''' <summary>
        ''' The index of the enabled variable of each facility and threat, gathered ahead of time so it need not be looked up on every run.
        ''' </summary>
        Private ReadOnly _facToEnabledDVarIndex As New Dictionary(Of (Facility, IThreatProfile), Integer)

        ''' <summary>
        ''' Each thread gets its own results object, built from _threats the first time that thread
        ''' uses it.
        ''' </summary>
        Private ReadOnly _threadEvalResults As New ThreadLocal(Of EvaluationCandidateResults)(Function() New EvaluationCandidateResults(_threats))

        Private _disposed As Boolean

        Public Sub New(domain As Domain, genPurchaseOptions As IGenerationOptionProvider, lineUpgrades As ILineUpgradeOptionProvider, threats As IEnumerable(Of IThreatProfile), solverFactory As Func(Of ISolver))
            _rencatData = domain
            _solverFactory = solverFactory
            _threats = threats
            _builder = New GridBuilder(domain, genPurchaseOptions)
            ' The model is built once here, and every thread's solver is populated from it.
            _solverModel = BuildBaseSolverModel(domain, genPurchaseOptions, lineUpgrades, threats)
        End Sub

        ''' <summary>
        ''' Determines only the base results for the provided candidate scenario and threats.
        ''' </summary>
        ''' <param name="data">The candidate mandated facilities and how they relate to the generators.</param>
        ''' <remarks>This is the method to call if only faced with a go-no-go decision.</remarks>
        Public Function SolveForEvaluation(data As ICandidateDataProvider) As GridEvaluationResults
            Dim solver = GetCurrentThreadSolver()

            Dim solution = RunSolver(solver, data, 90)

            Dim result = ExtractPartialResults(solver, solution)

            ' The run is shut down only after its results are extracted from the solver.
            solver.ShutdownRun()

            Return result
        End Function

        ''' <summary>
        ''' Represents the most common, expected use of GridSolver. It solves the set of supplied facilities and returns the full grid design.
        ''' </summary>
        ''' <param name="data">The candidate mandated facilities and how they relate to the generators.</param>
        Public Function SolveForGrid(data As ICandidateDataProvider) As IMultiGridDesign
            Dim solver = GetCurrentThreadSolver()

            Dim solution = RunSolver(solver, data, 180)

            Dim result = ExtractFullResults(solver, solution)

            solver.ShutdownRun()

            Return result
        End Function

        ''' <summary>
        ''' Gets a usable solver for the current thread. If a solver for this thread hasn't yet been created, one is created.
        ''' </summary>
        Private Function GetCurrentThreadSolver() As ISolver
            ' The ThreadLocal has no value factory, so reading Value first would yield Nothing and
            ' mark it created. This check stops that.
            If Not _threadSolvers.IsValueCreated Then
                _threadSolvers.Value = InitializeNewSolver()
            End If

            Return _threadSolvers.Value
        End Function

        Private Function InitializeNewSolver() As ISolver
            Dim solver = _solverFactory.Invoke()

            If Not solver.InitializeOptimizationSeries(Console.Out) Then
                ' The failed solver is never stored in the thread-local, so it is disposed here. A
                ' later call on this thread will try to create a new one.
                DirectCast(solver, IDisposable).Dispose()

                Throw New Exception("Unable to initialize solver")
            End If

            Dim _varIdxs = SolverPopulator.PopulateSolver(_solverModel, solver)

            ' The lock is taken only while the shared index maps are unset. After that, each new
            ' thread populates its own solver without waiting.
            If _allVariableIndices Is Nothing Then
                SyncLock _facToEnabledDVarIndex
                    ' This is checked again inside the lock so that only one thread fills the
                    ' shared maps, even if several threads passed the first check together.
                    If _allVariableIndices Is Nothing Then
                        For Each fac In _rencatData.AllFacilities
                            For Each threat In _threats
                                Dim dVar = facEnabled((fac, threat))
                                ' Only the first solver's indices are kept. Solvers populated
                                ' later on other threads are read with these same indices.
                                Dim idx = _varIdxs(dVar)

                                _facToEnabledDVarIndex((fac, threat)) = idx
                                _partialVariableIndices(dVar) = idx
                            Next
                        Next

                        ' This is assigned only after both dictionaries are filled, so a non-null
                        ' value means they are complete. Keep this assignment last. The cast needs
                        ' PopulateSolver to return an actual Dictionary.
                        _allVariableIndices = DirectCast(_varIdxs, Dictionary(Of DecisionVariable, Integer))
                    End If
                End SyncLock
            End If

            Return solver
        End Function

    End Class
End Namespace
