Imports System.IO
Imports System.Text.RegularExpressions
Imports Dravotix.ANOMLE.SolverInterface

Public Class CbcSolver
    Implements ISolver, IDisposable

    Private ReadOnly _variables As New List(Of VariableData)
    Private ReadOnly _constraints As New List(Of ConstraintData)
    Private ReadOnly _removeableConstraints As New List(Of ConstraintData)
    Private _objective As New LinearExpression
    Private _objectiveSense As OptimizationSense

    Private _hasResults As Boolean = False
    Private _outputStream As TextWriter = TextWriter.Null
    Private _cbcProcess As Process

#Region "Progress event"
    Public Event ProgressUpdate As ISolver.ProgressUpdateEventHandler Implements ISolver.ProgressUpdate

    Public ReadOnly Property HasResults As Boolean Implements ISolver.HasResults
        Get
            Return _hasResults
        End Get
    End Property

#End Region

#Region "Model description phase"

    ''' <summary>
    ''' Start the decision variable phase.
    ''' </summary>
    ''' <param name="expectedVariableCount">The number of decision variables that will be created.</param>
    Public Sub DecisionVariablesBegin(expectedVariableCount As Integer) Implements ISolver.DecisionVariablesBegin
    End Sub

    ''' <summary>
    ''' Add a new decision variable to the model.
    ''' </summary>
    ''' <param name="domain">The domain of the variable: continuous, integer or binary.</param>
    ''' <param name="name">The name of the decision variable.</param>
    ''' <param name="lower_bound">The lower bound of the variable.</param>
    ''' <param name="upper_bound">The upper bound of the variable.</param>
    ''' <param name="start_value">The starting value of the variable. This value is ignored by most solvers.</param>
    ''' <remarks>Note that the caller has no way to determine the order in which variables are assigned indices,
    ''' so the start value will be very difficult to assign correctly in practice.</remarks>
    Public Sub AddDecisionVariable(domain As DecisionDomain, name As String,
                                   lower_bound As Double, upper_bound As Double, start_value As Double) _
        Implements ISolver.AddDecisionVariable
        ' The index of the new variable is its position in this list, which is the vN name
        ' used in the LP and in Evaluate.
        _variables.Add(New VariableData(domain, lower_bound, upper_bound, start_value))
    End Sub

    ''' <summary>
    ''' End the decision variable phase.
    ''' </summary>
    Public Sub DecisionVariablesEnd() Implements ISolver.DecisionVariablesEnd
    End Sub


    ''' <summary>
    ''' Start the constraint description phase.
    ''' </summary>
    Public Sub ConstraintsBegin() Implements ISolver.ConstraintsBegin
    End Sub

    ''' <summary>
    ''' Add a constraint to the model with the relationship (left sense right).
    ''' </summary>
    ''' <param name="left">The left-hand side of the constraint.</param>
    ''' <param name="sense">The relational sense for the constraint (=, &lt;=, or &gt;=).</param>
    ''' <param name="right">The right-hand side of the constraint.</param>
    Public Sub AddConstraint(left As ILinearExpression, sense As ComparisonSense, right As ILinearExpression) _
        Implements ISolver.AddConstraint
        _constraints.Add(New ConstraintData(left, sense, right))
    End Sub

    ''' <summary>
    ''' Only linear models are written, so this always throws.
    ''' </summary>
    Public Sub AddPowerConstraint(resultVarIndex As Integer, powerVarIndex As Integer, power As Double, options As String) Implements ISolver.AddPowerConstraint
        Throw New NotImplementedException("The CBC ANOMLE solver does not support power constraints.")
    End Sub

    ''' <summary>
    ''' End the constraint description phase.
    ''' </summary>
    Public Sub ConstraintsEnd() Implements ISolver.ConstraintsEnd
    End Sub

    ''' <summary>
    ''' Start the removeable constraint description phase.
    ''' </summary>
    Public Sub RemoveableConstraintsBegin() Implements ISolver.RemoveableConstraintsBegin
    End Sub

    ''' <summary>
    ''' Add a constraint as a removeable constraint: one that does not persist after ClearRemoveableConstraints() is called.
    ''' </summary>
    ''' <param name="left">The left-hand side of the constraint.</param>
    ''' <param name="sense">The relational sense for the constraint (=, &lt;=, or &gt;=).</param>
    ''' <param name="right">The right-hand side of the constraint.</param>
    Public Sub AddRemoveableConstraint(left As ILinearExpression, sense As ComparisonSense,
                                       right As ILinearExpression) Implements ISolver.AddRemoveableConstraint
        _removeableConstraints.Add(New ConstraintData(left, sense, right))
    End Sub

    ''' <summary>
    ''' End the removeable constraint phase.
    ''' </summary>
    Public Sub RemoveableConstraintsEnd() Implements ISolver.RemoveableConstraintsEnd
    End Sub

#End Region

#Region "Model modification phase"

    ''' <summary>
    ''' Clear all of the removeable constraints from the model.
    ''' </summary>
    Public Sub ClearRemoveableConstraints() Implements ISolver.ClearRemoveableConstraints
        _removeableConstraints.Clear()
    End Sub

    ''' <summary>
    ''' Remove all of the model variables, all of the constraints, and constraints from the model.
    ''' </summary>
    Public Sub ClearModel() Implements ISolver.ClearModel
        _variables.Clear()
        ' Setting Capacity to 0 releases the backing arrays, not just the items.
        _variables.Capacity = 0
        _constraints.Clear()
        _constraints.Capacity = 0
        _removeableConstraints.Clear()
        _removeableConstraints.Capacity = 0
        _hasResults = False
    End Sub

#End Region

#Region "Run phase"

    ''' <summary>
    ''' Shutdown the current run.
    ''' </summary>
    Public Sub ShutdownRun() Implements ISolver.ShutdownRun
    End Sub

    ''' <summary>
    ''' Shutdown the optimization series and remove any data about the model from the system.
    ''' </summary>
    Public Sub ShutdownOptimizationSeries() Implements ISolver.ShutdownOptimizationSeries
        ClearModel()
    End Sub

    ''' <summary>
    ''' Abort an active optimization run.
    ''' </summary>
    ''' <remarks>For the CbcSolver this method does nothing.</remarks>
    Public Sub AbortSolve() Implements ISolver.AbortSolve
    End Sub

#Region "Optimization Series calls"
    ''' <summary>
    ''' Initialize an optimization series that may include one or more separate solves of the model
    ''' with objective changes and constraint enable/disable changes.
    ''' </summary>
    ''' <param name="output_stream">The stream to which log output should be written.</param>
    ''' <returns>True if the optimization process can be started and progress, false if an error prevented initialization.</returns>
    Public Function InitializeOptimizationSeries(output_stream As TextWriter) _
        As Boolean Implements ISolver.InitializeOptimizationSeries
        ' A missing stream falls back to TextWriter.Null, so logging in ParseOutput needs no
        ' null checks.
        _outputStream = If(output_stream, TextWriter.Null)
        Return True
    End Function
#End Region

#Region "Optimization Run calls"

    ''' <summary>
    ''' Initialize the underlying solver for an optimization run.
    ''' </summary>
    ''' <param name="parameters">The core phase control parameters used for this run.</param>
    ''' <returns>True if the optimization process can be started and progress, false if an error prevented initialization.</returns>
    Public Function InitializeRun(parameters As PhaseControlParameters) As Boolean Implements ISolver.InitializeRun
        ' Only the process is prepared here. The LP is written from the current model when
        ' Solve runs, so changes made between InitializeRun and Solve are included.
        _cbcProcess = PrepareOptimizationProcess(parameters)
        Return True
    End Function

    Public Function SetObjective(objectiveExpr As ILinearExpression, sense As OptimizationSense) As Boolean Implements ISolver.SetObjective
        ' A copy is taken, keeping only nonzero coefficients, so later changes to the caller's
        ' expression do not reach the model.
        _objective = New LinearExpression(objectiveExpr)
        _objectiveSense = sense
        Return True
    End Function

    ''' <summary>
    ''' Perform the actual solve.
    ''' </summary>
    ''' <returns>The results of the solve operation.</returns>
    Public Function Solve() As SolverResult Implements ISolver.Solve
        ' Solve was called without a prepared process, so this run is reported as a user
        ' signal.
        If _cbcProcess Is Nothing Then
            Return New SolverResult With {.TerminationStatus = RunTerminationStatus.DidNotAttempt}
        End If

        Dim cbcOutput As String
        ' The process object serves one solve only. It is disposed here and cleared below, so
        ' InitializeRun must run again before the next Solve.
        Using cbcProc = _cbcProcess
            ' The whole model is written and stdin is closed before stdout is read. Closing
            ' stdin marks the end of the LP. Reading stdout to the end before WaitForExit
            ' keeps a full output pipe from blocking both processes.
            cbcProc.Start()
            Dim cbcinput = cbcProc.StandardInput
            WriteLpToStream(cbcinput)
            cbcinput.Close()

            cbcOutput = cbcProc.StandardOutput.ReadToEnd()
            cbcProc.WaitForExit()
        End Using
        _cbcProcess = Nothing

        If cbcOutput Is Nothing Then
            Return New SolverResult() With {.TerminationStatus = RunTerminationStatus.SolverSetupError}
        End If

        Dim r = ParseOutput(cbcOutput)
        ' HasResults follows the most recent parse, and ClearModel resets it.
        _hasResults = r.HasResults
        Return r

    End Function
#End Region

#Region "Decision variable values"
    ''' <summary>
    ''' Get the value of a decision variable from the last solve.
    ''' </summary>
    ''' <param name="variableIndex">The index of the decision variable.</param>
    ''' <returns>The current value of the decision variable.</returns>
    Public Function Evaluate(variableIndex As Integer) As Double Implements ISolver.Evaluate
        ' Before any solve this is the start value given to AddDecisionVariable. After a solve
        ' it is the parsed value, or 0 if the variable had no line in the listing.
        Return _variables(variableIndex).CurrentValue
    End Function
#End Region

#End Region

#Region "Destructor"

    ''' <summary>
    ''' Voodoo to properly dispose of the object.
    ''' </summary>
    ''' <param name="disposing">True to indicate the object is to be destroyed.</param>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If _disposedValue Then Return
        If disposing Then
            ClearModel()
            ' The process is set only between InitializeRun and Solve, so it needs disposing
            ' only when a run was prepared but never solved.
            If _cbcProcess IsNot Nothing Then _cbcProcess.Dispose()
        End If

        _outputStream = Nothing

        _disposedValue = True
    End Sub

    ''' <summary>
    ''' Dispose of this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Internals"

    ''' <summary>
    ''' Construct a process that invokes cbc using the indicated input/stdin.
    ''' </summary>
    ''' <param name="params">The phase control params indicating what type of solve operation should be peformed.</param>
    ''' <returns>The process object, ready to be run.</returns>
    Private Function PrepareOptimizationProcess(params As PhaseControlParameters) As Process
        ' A limit of zero or less, or the MaxValue marker, means no limit, and the argument
        ' becomes an empty string. For example, 60 gives "-sec 60".
        Dim timeLimit = If(params.TimeLimitSeconds > 0 AndAlso params.TimeLimitSeconds <> Integer.MaxValue, "-sec " & params.TimeLimitSeconds, "")
        Dim targetGap = If(params.TargetGap > 0 AndAlso params.TargetGap <> Double.MaxValue, "-ratioGap " & params.TargetGap, "")

        Dim cbcProc As New Process()
        With cbcProc.StartInfo
            .FileName = "cbc"
            ' The parser expects the objective line and then the solution listing on standard
            ' output.
            .Arguments = $"stdin_lp -log 0 {timeLimit} {targetGap} cuts off solve solu $"
            .UseShellExecute = False
            .RedirectStandardInput = True
            .RedirectStandardOutput = True
            .CreateNoWindow = True
        End With

        Return cbcProc
    End Function

    ''' <summary>
    ''' Converts a comparison sense value to a string.
    ''' </summary>
    ''' <param name="sense">The comparison sense value to be converted.</param>
    ''' <returns>The corresponding string value.</returns>
    Private Function SenseToString(sense As ComparisonSense) As String
        Select Case sense
            Case ComparisonSense.Equal : Return "="
            Case ComparisonSense.LessEqual : Return "<="
            ' Any sense other than Equal or Less_Equal is written as >=.
            Case Else : Return ">="
        End Select
    End Function

    ''' <summary>
    ''' Write the LP content for the solver to the indicated stream.
    ''' </summary>
    ''' <param name="stream">The stream to which output should be written.</param>
    Private Sub WriteLpToStream(stream As StreamWriter)
        ' Variables are named v0, v1, … by their position in _variables, and Evaluate uses the
        ' same index. The name passed to AddDecisionVariable is never written.
        stream.WriteLine(If(_objectiveSense = OptimizationSense.Minimize, "Minimize", "Maximize"))
        Dim firstTerm = True
        ' Only the variable terms are written; the objective's constant is added back in
        ' ParseOutput. Each term goes on its own line, joined by " + ".
        For Each pair In _objective.VariableCoefficients
            If firstTerm = False Then
                stream.Write(" + ")
            End If

            firstTerm = False
            stream.WriteLine($" {pair.Value} v{pair.Key}")
        Next

        stream.WriteLine("Subject To")
        For Each c In _constraints
            WriteConstraint(stream, c)
        Next
        ' Removeable constraints are written on every solve after the permanent ones, until
        ' ClearRemoveableConstraints empties them.
        For Each c In _removeableConstraints
            WriteConstraint(stream, c)
        Next

        ' LP bounds default to 0 and +inf, so a Bounds section is needed only when some
        ' non-binary variable differs from that. The scan stops early once all three sections
        ' are known to be needed.
        Dim NeedBinary = False
        Dim NeedGeneral = False
        Dim NeedBounds = False
        For Each v As VariableData In _variables
            If v.Domain = DecisionDomain.Binary Then
                NeedBinary = True
            Else
                If v.Domain = DecisionDomain.Integer Then
                    NeedGeneral = True
                End If

                If NeedBounds = False Then
                    ' Double.MaxValue stands for an unbounded upper limit, matching the +inf
                    ' mapping below.
                    If v.LowerBound <> 0 OrElse v.UpperBound <> Double.MaxValue Then
                        NeedBounds = True
                    End If
                End If
            End If

            If (NeedBinary AndAlso NeedGeneral AndAlso NeedBounds) Then
                Exit For
            End If
        Next

        If NeedBounds Then
            stream.WriteLine("Bounds")
            For idx = 0 To _variables.Count - 1
                Dim v = _variables(idx)
                ' Binary variables get no Bounds line; their range comes from the Binary
                ' section.
                If v.Domain <> DecisionDomain.Binary Then
                    If v.LowerBound <> 0 OrElse v.UpperBound <> Double.MaxValue Then
                        ' Double.MinValue and Double.MaxValue are the unbounded markers and
                        ' are written as -inf and +inf. Any other value is written as its
                        ' number.
                        Dim lower = If(v.LowerBound = Double.MinValue, "-inf", v.LowerBound.ToString())
                        Dim upper = If(v.UpperBound = Double.MaxValue, "+inf", v.UpperBound.ToString())
                        stream.WriteLine($" {lower} <= v{idx} <= {upper}")
                    End If
                End If
            Next
        End If

        If NeedBinary Then
            stream.WriteLine("Binary")
            For idx = 0 To _variables.Count - 1
                If _variables(idx).Domain = DecisionDomain.Binary Then
                    stream.WriteLine($" v{idx} ")
                End If
            Next
        End If

        If NeedGeneral Then
            stream.WriteLine("General")
            For idx = 0 To _variables.Count - 1
                If _variables(idx).Domain = DecisionDomain.Integer Then
                    stream.WriteLine($" v{idx} ")
                End If
            Next
        End If

        stream.WriteLine("End")
    End Sub

    ''' <summary>
    ''' Write the constraint `c` to the indicated output stream.
    ''' </summary>
    ''' <param name="stream">The output stream.</param>
    ''' <param name="c">The constraint to be written.</param>
    Private Sub WriteConstraint(stream As StreamWriter, c As ConstraintData)
        Dim firstTerm = True
        For Each pair In c.LinExpr.VariableCoefficients
            If Not firstTerm Then
                stream.Write(" +")
            End If

            stream.WriteLine($" {pair.Value} v{pair.Key} ")
            firstTerm = False
        Next

        ' The constraint is stored as (left - right) sense 0, so its constant moves to the
        ' right side with its sign flipped. For example, x + 3 <= y + 10 becomes 1 v0 + -1 v1
        ' <= 7.
        stream.WriteLine($" {SenseToString(c.Sense)} {-c.LinExpr.NumericTerm}")
    End Sub

    ''' <summary>
    ''' Parse the output from Cbc and store the variable values.
    ''' </summary>
    ''' <param name="output">The complete output from CBC.</param>
    ''' <returns>The results of the solver run.</returns>
    Private Function ParseOutput(output As String) As SolverResult
        ' Every value is reset to 0 first, so a variable with no line in the solution listing
        ' reads as 0. VariableData is a structure, so each element is copied, changed and
        ' stored back; changing the copy alone would leave the list untouched.
        For idx = 0 To _variables.Count - 1
            Dim v = _variables(idx)
            v.CurrentValue = 0
            _variables(idx) = v
        Next

        Dim result As SolverResult = Nothing
        Dim status As String = ""
        Dim reader = New StringReader(output)
        Dim line = reader.ReadLine()
        ' Lines before the objective line are echoed to the log stream without line breaks.
        ' Everything after that line is read as the variable listing.
        While line IsNot Nothing
            Dim m = Regex.Match(line, "(.*) - objective value (.+)")
            If Not m.Success Then
                _outputStream.Write(line)
                line = reader.ReadLine()
                Continue While
            End If

            ' This should be the last informational line, followed by the variable values
            status = m.Groups(1).Value
            Dim objectiveValue = Double.Parse(m.Groups(2).Value) + _objective.NumericTerm
            result.FinalObjectiveValue = objectiveValue
            result.FinalBestBound = objectiveValue
            result.FinalGap = 0
            Exit While
        End While

        line = reader.ReadLine()
        While line IsNot Nothing
            If Not String.IsNullOrWhiteSpace(line) Then
                ' Group 1 is the variable index taken from the vN name, and group 2 is the
                ' value in plain or exponent form. The pattern needs whitespace after the
                ' value.
                Dim m = Regex.Match(line, "\s*\d+\s+v(\d+)\s+([+-]?\d+(\.\d+)?([eE][+-]?\d+)?)\s")
                Dim idx = Integer.Parse(m.Groups(1).Value)
                ' This is the same copy-and-store pattern as above, because the list indexer
                ' returns a copy of the structure.
                Dim v = _variables(idx)
                v.CurrentValue = Double.Parse(m.Groups(2).Value)
                _variables(idx) = v
            End If

            line = reader.ReadLine()
        End While

        ' CBC lists values for infeasible ("Infeasible", "Integer infeasible") and unbounded
        ' models too: those are no results.
        If status.Contains("nfeasible") OrElse status.Contains("nbounded") Then
            Return New SolverResult With {.TerminationStatus = RunTerminationStatus.Infeasible}
        End If
        result.TerminationStatus = If(status.StartsWith("Stopped on time"), RunTerminationStatus.TimeLimit, RunTerminationStatus.Optimal)
        ' A run stopped before any integer solution lists only the continuous relaxation.
        result.HasResults = Not status.Contains("no integer solution")
        Return result
    End Function

    Private Class LinearExpression
        Public Sub New()
        End Sub

        Public Sub New(lexpr As ILinearExpression)
            For Each entry In lexpr.VariableCoefficients
                ' Zero coefficients are skipped, so they never appear as terms in the LP.
                If entry.Value <> 0 Then
                    VariableCoefficients.Add(entry.Key, entry.Value)
                End If
            Next

            NumericTerm = lexpr.NumericTerm
        End Sub

        Public Sub Subtract(lexpr As ILinearExpression)
            For Each entry In lexpr.VariableCoefficients
                If entry.Value <> 0 Then
                    If VariableCoefficients.ContainsKey(entry.Key) Then
                        VariableCoefficients(entry.Key) -= entry.Value
                        ' A coefficient that cancels to exactly zero is removed, so it is not
                        ' written as a 0 term.
                        If VariableCoefficients(entry.Key) = 0 Then
                            VariableCoefficients.Remove(entry.Key)
                        End If
                    Else
                        VariableCoefficients.Add(entry.Key, -entry.Value)
                    End If
                End If
            Next

            ' The constant of the subtracted side is subtracted too; WriteConstraint writes
            ' its negation as the right-hand side.
            NumericTerm -= lexpr.NumericTerm
        End Sub

        Public VariableCoefficients As New Dictionary(Of Integer, Double)
        Public NumericTerm As Double = 0
    End Class

    Private Structure ConstraintData
        ''' <summary>
        ''' Both sides are folded into one expression, so a variable that appears on both sides
        ''' keeps only its net coefficient. It is dropped if that coefficient is zero.
        ''' </summary>
        Public Sub New(lhs As ILinearExpression, comparison As ComparisonSense, rhs As ILinearExpression)
            LinExpr = New LinearExpression(lhs)
            LinExpr.Subtract(rhs)
            Me.Sense = comparison
        End Sub

        Public LinExpr As LinearExpression
        Public Sense As ComparisonSense
    End Structure

    Private Structure VariableData
        Public Sub New(variableDomain As DecisionDomain, lower_bound As Double, upper_bound As Double, start_value As Double)
            Me.Domain = variableDomain
            Me.LowerBound = lower_bound
            Me.UpperBound = upper_bound
            Me.CurrentValue = start_value
        End Sub

        Public Domain As DecisionDomain
        Public LowerBound As Double
        Public UpperBound As Double
        Public CurrentValue As Double
    End Structure

#End Region

    Private _disposedValue As Boolean
End Class
