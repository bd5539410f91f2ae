' Implements the solver interface on top of Gurobi by translating variables, linear constraints,
' power constraints and objectives into a Gurobi model and mapping Gurobi results and statuses
' back. InitializeOptimizationSeries creates the environment, model and temp directory once; each
' run then goes through InitializeRun, variable and constraint building, SetObjective, Solve and
' ShutdownRun, with ClearModel swapping in a fresh model. Variables are addressed everywhere by
' their position in _varList, so expressions, power constraints and Evaluate all depend on the
' order of AddDecisionVariable calls. A shared callback object streams solver log text, raises
' progress events and records why a solve was aborted.
Imports Dravotix.ANOMLE.SolverInterface
Imports Gurobi
Imports System.IO
Imports Dravotix.BELVITRA.GurobiBridge

Partial Public Class GurobiSolver : Implements ISolver
    ''' <summary>
    ''' Raised only through RaiseProgressUpdate, which forwards every progress event from the
    ''' callback with this solver as sender.
    ''' </summary>
    Public Event ProgressUpdate As ISolver.ProgressUpdateEventHandler Implements ISolver.ProgressUpdate

    'The gurobi environment and model
    Private _grbEnv As GRBEnv
    Private _gModel As GRBModel

    'Variable to hold the temporary directory path on disk
    Private _tempDir As DirectoryInfo

    ''' <summary>
    ''' Position in this list is the variable index used by expression coefficients,
    ''' AddPowerConstraint and Evaluate; it grows across calls until ClearModel or
    ''' ShutdownOptimizationSeries empties it.
    ''' </summary>
    Private ReadOnly _varList As List(Of GRBVar) = New List(Of GRBVar)
    ''' <summary>
    ''' Kept so ClearRemoveableConstraints can take these constraints out of the model again without
    ''' touching the regular ones.
    ''' </summary>
    Private ReadOnly _removeableConstraints As List(Of GRBConstr) = New List(Of GRBConstr)
    'Gurobi Optimization Callback
    Private WithEvents _callback As GurobiOptimizationCallback = New GurobiOptimizationCallback()

    ''' <summary>
    ''' Counts only regular and power constraints that Gurobi accepted; it is reset by
    ''' ConstraintsBegin and printed by ConstraintsEnd.
    ''' </summary>
    Private _constraintCount As UInteger
    ''' <summary>
    ''' Shared by all instances; whichever instance is disposed first disposes it and sets it to
    ''' Nothing, so later disposals skip it.
    ''' </summary>
    Private Shared _gurobiLoader As GurobiAssemblyResolver = New GurobiAssemblyResolver()

    Public Function InitializeOptimizationSeries(output_stream As TextWriter) As Boolean Implements ISolver.InitializeOptimizationSeries
        _callback.OutputStream = output_stream
        _tempDir = SolverUtilities.CreateTempDirectory()
        ' If no environment can be created, False is returned before any model exists, so later
        ' calls that use _gModel would fail; the temp directory has already been created at this
        ' point.
        Try 'This can throw exceptions if gurobi can't get a license.
            _grbEnv = New GRBEnv()
            _grbEnv.LogToConsole = 0
        Catch
            Return False
        End Try
        _gModel = New GRBModel(_grbEnv)
        _gModel.SetCallback(_callback)
        Return True
    End Function

    Public Function InitializeRun(parameters As PhaseControlParameters) As Boolean Implements ISolver.InitializeRun
        _gModel.Parameters.LogToConsole = 0
        ' Uses the objective sense from the most recent SetObjective (the callback starts out as
        ' Maximize), so the reporting bound sentinels are flipped for that sense.
        _callback.PrepareForRun(parameters.StartingReportingBound, parameters.TargetGap)

        If parameters.TimeLimitSeconds > 0 Then
            _gModel.Parameters.TimeLimit = parameters.TimeLimitSeconds
        Else
            ' A limit of zero or less means no limit, expressed as the largest Double.
            _gModel.Parameters.TimeLimit = Double.MaxValue
        End If

        _gModel.Parameters.MIPGap = parameters.TargetGap

        Select Case (parameters.MipVariableSelectionStrategy)
            Case MipVariableSelectionStrategy.Automatic
                _gModel.Parameters.VarBranch = -1
            Case MipVariableSelectionStrategy.PseudoreducedCosts
                _gModel.Parameters.VarBranch = 0
            Case MipVariableSelectionStrategy.MinimumInfeasibility
                _gModel.Parameters.VarBranch = 1
            Case MipVariableSelectionStrategy.StrongBranching
                _gModel.Parameters.VarBranch = 3
            Case MipVariableSelectionStrategy.PseudoCosts
                _gModel.Parameters.VarBranch = 0
            Case Else
                _gModel.GetEnv().VarBranch = -1
        End Select


        _gModel.Parameters.Threads = parameters.NumOfCores

        If parameters.MipStrategy = MipStrategy.Automatic Then
            _gModel.Parameters.MIPFocus = 0
        Else
            _gModel.Parameters.MIPFocus = parameters.MipStrategy
        End If

        _gModel.Parameters.NodefileDir = _tempDir.FullName
        ' Gurobi's NodefileStart is in gigabytes, so the value is divided by 1024; for example
        ' 2048 becomes 2.0.
        _gModel.Parameters.NodefileStart = parameters.NodeFileStart / 1024.0
        ' Enum values are passed through as their numeric values, so their numbering must match
        ' the Gurobi parameter's range.
        _gModel.Parameters.NumericFocus = CInt(parameters.NumericalEmphasis)
        _gModel.Parameters.FeasibilityTol = parameters.FeasibilityTolerance
        _gModel.Parameters.BranchDir = CInt(parameters.MipBranchingDirection)
        _gModel.Parameters.Seed = parameters.RandomSeed


        Return True
    End Function

    Public Sub DecisionVariablesBegin(expectedVariableCount As Integer) Implements ISolver.DecisionVariablesBegin
        'Expand the list if necessary
        Dim totalTarget As Integer = _varList.Count + expectedVariableCount
        ' Only grows capacity to hold existing plus expected variables; e.g. 10 present and 5
        ' expected gives capacity 15. It never shrinks.
        If totalTarget > _varList.Capacity Then _varList.Capacity = totalTarget
    End Sub

    Public Sub AddDecisionVariable(domain As DecisionDomain, name As String, lower_bound As Double, upper_bound As Double, start_value As Double) Implements ISolver.AddDecisionVariable
        Try
            Dim v As GRBVar = _gModel.AddVar(lower_bound, upper_bound, 0.0, DomainToGrbVarType(domain), name)
            _varList.Add(v)
            ' Double.MaxValue is the marker for no start value, so such variables get no MIP
            ' start.
            If start_value <> Double.MaxValue Then
                v.Start = start_value
            End If
        Catch e As Exception
            _callback.OutputStream.WriteLine("Exception: " & e.Message)
        End Try
    End Sub

    Public Sub DecisionVariablesEnd() Implements ISolver.DecisionVariablesEnd
        ' Flushes the pending variable additions so the model is up to date before constraints are
        ' built from them.
        _gModel.Update()
    End Sub

    Public Sub ConstraintsBegin() Implements ISolver.ConstraintsBegin
        _constraintCount = 0
    End Sub

    Private Function CreateGrbConstraint(left As ILinearExpression, sense As ComparisonSense, right As ILinearExpression) As GRBConstr
        Try
            Dim left_expr As GRBLinExpr = ExpressionToGrbExpression(left)
            Dim right_expr As GRBLinExpr = ExpressionToGrbExpression(right)
            ' Both sides are passed whole, constants included; the constraint is unnamed. Nothing
            ' is returned on failure so callers can tell whether it was added.
            Return _gModel.AddConstr(left_expr, ConstraintSenseToGrbSense(sense), right_expr, "")
        Catch e As Exception
            _callback.OutputStream.WriteLine("Exception: " & e.Message)
            Return Nothing
        End Try
    End Function

    Public Sub AddConstraint(left As ILinearExpression, sense As ComparisonSense, right As ILinearExpression) Implements ISolver.AddConstraint
        Dim cnstr As GRBConstr = CreateGrbConstraint(left, sense, right)
        If cnstr IsNot Nothing Then _constraintCount += 1
    End Sub


    Public Sub AddPowerConstraint(resultVarIndex As Integer, powerVarIndex As Integer, power As Double, options As String) Implements ISolver.AddPowerConstraint
        Try
            Dim resultVar = _varList(resultVarIndex)
            Dim powerVar = _varList(powerVarIndex)
            ' Builds the Gurobi constraint resultVar = powerVar ^ power, with an empty name and
            ' the options string passed through.
            _gModel.AddGenConstrPow(powerVar, resultVar, power, String.Empty, options)
            _constraintCount += 1
        Catch e As Exception
            _callback.OutputStream.WriteLine("Exception: " & e.Message)
        End Try
    End Sub

    Public Sub ConstraintsEnd() Implements ISolver.ConstraintsEnd
        _callback.OutputStream.WriteLine("Added " & _constraintCount & " constraints")
    End Sub


    Public Sub RemoveableConstraintsBegin() Implements ISolver.RemoveableConstraintsBegin
        'Nothing here (or too early for adding removeable constraints)
    End Sub

    Public Sub AddRemoveableConstraint(left As ILinearExpression, sense As ComparisonSense, right As ILinearExpression) Implements ISolver.AddRemoveableConstraint
        Dim cnstr As GRBConstr = CreateGrbConstraint(left, sense, right)
        If cnstr IsNot Nothing Then _removeableConstraints.Add(cnstr)
    End Sub

    Public Sub RemoveableConstraintsEnd() Implements ISolver.RemoveableConstraintsEnd

    End Sub

    Public Sub ClearRemoveableConstraints() Implements ISolver.ClearRemoveableConstraints
        ' Removal is applied by Gurobi on its next update or optimize, after which the list is
        ' emptied so no constraint is removed twice.
        For Each c In _removeableConstraints
            _gModel.Remove(c)
        Next
        _removeableConstraints.Clear()
    End Sub

    Public Function SetObjective(objective_expr As ILinearExpression, sense As OptimizationSense) As Boolean Implements ISolver.SetObjective
        _gModel.SetObjective(ExpressionToGrbExpression(objective_expr), OptimizationSenseToGrbSense(sense))
        ' Setting the sense also resets the callback's best objective and flips its reporting
        ' bound sentinel when it still holds the other sense's extreme.
        _callback.ObjectiveSense = sense
        Return True
    End Function

    'BaseSolver relies on this method for cleaning up the solver after each run, whether it completes successfully
    'or is aborted.
    Public Sub ClearModel() Implements ISolver.ClearModel
        _varList.Clear()
        _removeableConstraints.Clear()
        If _gModel IsNot Nothing Then
            ' Detaches the callback before disposing so the same callback object can be attached
            ' to the replacement model.
            _gModel.SetCallback(Nothing)
            _gModel.Dispose()
        End If

        ' The new model reuses the existing environment, so no new license check happens between
        ' runs.
        _gModel = New GRBModel(_grbEnv)
        _gModel.SetCallback(_callback)

    End Sub

    Public Function Solve() As SolverResult Implements ISolver.Solve
        _gModel.Optimize()
        Dim result As SolverResult = Nothing
        result.TerminationStatus = TranslateTerminationStatus(_gModel.Status)
        result.HasResults = HasResults
        If result.HasResults Then
            result.FinalObjectiveValue = _gModel.ObjVal
            result.FinalBestBound = _gModel.ObjBound
            result.FinalGap = _gModel.MIPGap
            ' Copies each solution value into the variable's start so a later Solve on the same
            ' model begins from this incumbent.
            For idx As Integer = 0 To _varList.Count - 1
                _varList(idx).Start = _varList(idx).X
            Next
        End If
        Return result
    End Function

    Public Sub AbortSolve() Implements ISolver.AbortSolve
        ' Stores ManualInterrupt before stopping Gurobi, so the INTERRUPTED status that Solve then
        ' sees is translated to this reason.
        _callback.TriggerAbort(RunTerminationStatus.ManualInterrupt)
    End Sub

    Public Sub ShutdownRun() Implements ISolver.ShutdownRun
        ' Clears Gurobi's solution state for the model while keeping its variables and
        ' constraints.
        _gModel.Reset()
    End Sub

    Public Sub ShutdownOptimizationSeries() Implements ISolver.ShutdownOptimizationSeries
        _varList.Clear()
        _removeableConstraints.Clear()

        Try
            If _gModel IsNot Nothing Then
                _gModel.SetCallback(Nothing)
                _gModel.Dispose()
            End If

            If _grbEnv IsNot Nothing Then
                ' Release frees the environment's license before disposal.
                _grbEnv.Release()
                _grbEnv.Dispose()
            End If
        Finally
            ' Cleared in Finally so a failure while disposing still leaves no stale model or
            ' environment, and the temp node-file directory is still deleted.
            _gModel = Nothing
            _grbEnv = Nothing

            If _tempDir IsNot Nothing Then
                ' Deletes recursively, including any node files Gurobi wrote there.
                _tempDir.Delete(True)
                _tempDir = Nothing
            End If
        End Try
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Makes repeated Dispose calls do nothing after the first.
        If disposedValue Then
            Exit Sub
        End If
        If disposing Then
            If _gurobiLoader IsNot Nothing Then
                _gurobiLoader.Dispose()
                _gurobiLoader = Nothing
            End If
            ShutdownOptimizationSeries()
        End If
        disposedValue = True
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Function DomainToGrbVarType(domain As DecisionDomain) As Char
        Select Case (domain)
            Case DecisionDomain.Integer
                Return GRB.INTEGER
            Case DecisionDomain.Binary
                Return GRB.BINARY
            Case DecisionDomain.Continuous
                Return GRB.CONTINUOUS
            Case Else
                ' Thrown for any domain other than the three known ones; AddDecisionVariable
                ' catches and logs it.
                Throw New ArgumentException("Unrecognized decision variable type: " & domain.ToString)
        End Select
    End Function

    Private Shared Function ConstraintSenseToGrbSense(sense As ComparisonSense) As Char
        Select Case (sense)
            Case ComparisonSense.LessEqual
                Return GRB.LESS_EQUAL
            Case ComparisonSense.Equal
                Return GRB.EQUAL
            Case ComparisonSense.GreaterEqual
                Return GRB.GREATER_EQUAL
            Case Else
                ' Any unrecognized comparison falls back to an equality constraint.
                Return GRB.EQUAL
        End Select
    End Function

    Private Function OptimizationSenseToGrbSense(sense As OptimizationSense) As Integer
        Select Case (sense)
            Case OptimizationSense.Minimize
                Return GRB.MINIMIZE
            Case OptimizationSense.Maximize
                Return GRB.MAXIMIZE
            Case Else
                ' Any unrecognized sense falls back to minimization.
                Return GRB.MINIMIZE
        End Select
    End Function

    Private Function ExpressionToGrbExpression(expr As ILinearExpression) As GRBLinExpr
        Dim grbExpr As GRBLinExpr = New GRBLinExpr()

        grbExpr.AddConstant(expr.NumericTerm)
        ' Each key is an index into _varList and each value its coefficient; zero coefficients are
        ' skipped, so the Gurobi expression holds only nonzero terms plus the constant.
        For Each kvp As KeyValuePair(Of Integer, Double) In expr.VariableCoefficients
            If kvp.Value <> 0.0 Then
                grbExpr.AddTerm(kvp.Value, _varList(kvp.Key))
            End If
        Next

        Return grbExpr
    End Function


    Public ReadOnly Property HasResults As Boolean Implements ISolver.HasResults
        Get
            ' True only once Gurobi has found at least one feasible solution; False when there is
            ' no model.
            Return (_gModel IsNot Nothing) AndAlso (_gModel.SolCount > 0)
        End Get
    End Property

    Public Function Evaluate(variableIndex As Integer) As Double Implements ISolver.Evaluate
        ' Reads the value from the latest solution, so it needs HasResults to be True.
        Return _varList(variableIndex).X
    End Function

    Public Function ObjectiveFunctionValue() As Double
        Return _gModel.ObjVal
    End Function

    Private Function TranslateTerminationStatus(gurobi_status As Integer) As RunTerminationStatus
        Select Case (gurobi_status)
            Case GRB.Status.OPTIMAL
                Return RunTerminationStatus.Optimal
            Case GRB.Status.TIME_LIMIT
                Return RunTerminationStatus.TimeLimit
            Case GRB.Status.INTERRUPTED
                'The callback records why it told gurobi to abort (target gap reached or an external abort request)
                Return _callback.ReasonAborted
            Case GRB.Status.INF_OR_UNBD, GRB.Status.INFEASIBLE, GRB.Status.UNBOUNDED
                Return RunTerminationStatus.Infeasible
            Case Else
                'Other limits and numeric trouble prove no optimum
                Return If(HasResults, RunTerminationStatus.ErrorWithResults, RunTerminationStatus.SolverSetupError)
        End Select
    End Function


    ''' <summary>
    ''' Handles marshals the callback's event to this class's public event with this solver as the
    ''' sender.
    ''' </summary>
    Private Sub RaiseProgressUpdate(status As ISolver.StatusReportType, value As Double) Handles _callback.ProgressUpdate
        RaiseEvent ProgressUpdate(Me, status, value)
    End Sub
End Class 'class GurobiSolver
