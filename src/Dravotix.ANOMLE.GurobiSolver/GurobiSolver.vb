Imports System.IO
Imports Gurobi
Imports Dravotix.ANOMLE.SolverInterface
Partial Public Class GurobiSolver
    ''' <summary>
    ''' One instance of this callback serves every run of the solver, so any new per-run field must
    ''' also be reset in PrepareForRun.
    ''' </summary>
    Private Class GurobiOptimizationCallback
        Inherits GRBCallback

        'Invoked on status update
        'value: for OptimalityGap: the gap; for other status types, the value reported by the solver
        Public Event ProgressUpdate(status As ISolver.StatusReportType, value As Double)

        'Previous reported values.  Gurobi reports each new solution multiple times, giving the same incumbent and bound values
        'so we only report on a new status if we are changing it.
        Private currentGap As Double = 1
        Dim mTargetGap As Double = 0
        Dim currentGurobiGap As Double = 1
        Dim mReportingBound As Double = Double.MaxValue
        Dim mBestObjective As Double = Double.MinValue

        Private mAbortReason As RunTerminationStatus = 0

        'Solver reporting
        Private mOutputStream As TextWriter

        'Suppress reporting when we are looking for an improved <=0 (lower for minimization) bound
        Dim mObjectiveSense As OptimizationSense = OptimizationSense.Maximize

        Public Sub New()
        End Sub

        Public Property OutputStream As TextWriter
            Get
                ' This getter never returns Nothing. Until a writer is assigned, output goes to
                ' the console.
                Return If(mOutputStream, Console.Out)
            End Get
            Set(value As TextWriter)
                ' Assigning Nothing stores TextWriter.Null, which silences output instead of
                ' falling back to the console.
                mOutputStream = If(value, TextWriter.Null)
            End Set
        End Property

        Public WriteOnly Property TargetGap As Double
            Set(value As Double)
                mTargetGap = value
            End Set
        End Property

        'Optimization sense - need this to calculate the gap (Gurobi doesn't give us the best bound w/respect to gap suppression)
        Public WriteOnly Property ObjectiveSense As OptimizationSense
            Set(value As OptimizationSense)
                mObjectiveSense = value
                ' A sentinel is only swapped while it still holds the other sense's starting
                ' value, so a bound that was already reported survives a change of sense.
                If (value = OptimizationSense.Minimize) AndAlso (mReportingBound = Double.MaxValue) Then
                    mReportingBound = Double.MinValue
                ElseIf (value = OptimizationSense.Maximize) AndAlso (mReportingBound = Double.MinValue) Then
                    mReportingBound = Double.MaxValue
                End If
                mBestObjective = If(value = OptimizationSense.Minimize, Double.MaxValue, Double.MinValue)
            End Set
        End Property

        'Main callback function: gets called by the solver multiple times during the solve
        Protected Overrides Sub Callback()
            ' [where] is escaped because Where is a Visual Basic keyword.
            Select Case [where]
                Case GRB.Callback.MIPSOL
                    'We have a new incumbent
                    Dim solver_best_obj As Double = GetDoubleInfo(GRB.Callback.MIPSOL_OBJBST)
                    Dim solver_bound As Double = GetDoubleInfo(GRB.Callback.MIPSOL_OBJBND)
                    HandleGapAndBounds(solver_bound, solver_best_obj)
                Case GRB.Callback.MIP, GRB.Callback.MIPSOL
                    ' General MIP node
                    Dim solver_best_obj As Double = GetDoubleInfo(GRB.Callback.MIP_OBJBST)
                    Dim solver_bound As Double = GetDoubleInfo(GRB.Callback.MIP_OBJBND)

                    HandleGapAndBounds(solver_bound, solver_best_obj)

                Case GRB.Callback.MESSAGE
                    'We have a new progress log from the solver
                    If OutputStream IsNot Nothing Then
                        OutputStream.Write(GetStringInfo(GRB.Callback.MSG_STRING))
                    End If
            End Select
        End Sub
        ' solver_bound: the solver's current objective bound
        ' solver_best_obj: the objective value of the current incumbent solution
        Private Sub HandleGapAndBounds(solver_bound As Double, solver_best_obj As Double)
            Dim currentRunGap As Double

            'Incumbent value
            If solver_best_obj <> mBestObjective Then
                mBestObjective = solver_best_obj
                RaiseEvent ProgressUpdate(ISolver.StatusReportType.ObjectiveUpdate, solver_best_obj) 'I am assuming gurobi's objectives match the sign of the problem(i.e. it doesn't normalize to minimization)
            End If

            'Solver current bound
            currentRunGap = SolverUtilities.CalculateGap(solver_bound, solver_best_obj)
            ' The comparison is strict, so repeated reports of the same incumbent and bound raise
            ' no further events.
            If currentRunGap < currentGurobiGap Then
                currentGurobiGap = currentRunGap
                RaiseEvent ProgressUpdate(ISolver.StatusReportType.SolverGapUpdate, currentRunGap)
            End If

            'Reporting bound - we will only report values less than 0 (we want to see improvements)
            If ((mObjectiveSense = OptimizationSense.Minimize) AndAlso (solver_bound > mReportingBound)) OrElse
               ((mObjectiveSense = OptimizationSense.Maximize) AndAlso (solver_bound < mReportingBound)) Then
                ' The reporting bound only ever moves the way the condition above allows. It can
                ' carry over between runs through PrepareForRun's starting bound.
                mReportingBound = solver_bound
                RaiseEvent ProgressUpdate(ISolver.StatusReportType.BestBoundUpdate, mReportingBound)
            End If

            'Reporting gap
            currentRunGap = SolverUtilities.CalculateGap(mReportingBound, solver_best_obj)

            ' With <=, an unchanged gap is reported again and the abort test runs again.
            If currentRunGap <= Me.currentGap Then
                Me.currentGap = currentRunGap
                ' When the reporting bound is within 1e-10 of zero, the gap is sent negated, so
                ' listeners can tell this case by its sign.
                If Math.Abs(mReportingBound) < 0.0000000001 Then
                    RaiseEvent ProgressUpdate(ISolver.StatusReportType.ReportingGapUpdate, -currentGap)
                Else
                    RaiseEvent ProgressUpdate(ISolver.StatusReportType.ReportingGapUpdate, currentGap)
                End If


                'Should we stop solving?
                If (Me.currentGap < mTargetGap) AndAlso (mReportingBound <> solver_bound) Then  'If the gurobi bound is the same as our reporting bound we still need to keep going because our bound isn't tight yet
                    ' Abort makes Optimize return with status INTERRUPTED.
                    ' TranslateTerminationStatus then returns the reason recorded here.
                    TriggerAbort(RunTerminationStatus.Optimal)
                End If
            End If
        End Sub

        Public Sub TriggerAbort(reason As RunTerminationStatus)
            ' The reason is stored before Abort, so it is already set when Optimize returns.
            mAbortReason = reason
            Me.Abort()
        End Sub

        Public ReadOnly Property ReasonAborted As RunTerminationStatus
            Get
                Return mAbortReason
            End Get
        End Property

        'Used to initialize the callback function before a run (includes initializing the objective sense)
        'I wish this could be in a constructor!
        Public Sub PrepareForRun(starting_reporting_bound As Double, target_gap As Double)
            'Always ignore the starting bound if we haven't reported one since the objective sense was set
            If (starting_reporting_bound = Double.MaxValue) AndAlso (mObjectiveSense = OptimizationSense.Minimize) Then
                starting_reporting_bound = Double.MinValue
            ElseIf (starting_reporting_bound = Double.MinValue) AndAlso (mObjectiveSense = OptimizationSense.Maximize) Then
                starting_reporting_bound = Double.MaxValue
            End If
            ' The gaps restart at 1 each run, so the first gap computed in the run at or below 1
            ' is reported.
            mReportingBound = starting_reporting_bound
            currentGap = 1
            currentGurobiGap = 1
            TargetGap = target_gap
            ' The incumbent sentinel starts at the worst value for the sense, so the first
            ' incumbent always differs from it and is reported.
            mBestObjective = If(mObjectiveSense = OptimizationSense.Minimize, Double.MaxValue, Double.MinValue)
        End Sub

    End Class 'class GurobiOptimizationCallback
End Class 'class GurobiSolver
