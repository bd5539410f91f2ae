''' <summary>
''' Model building is bracketed: variables, constraints and removable constraints each go
''' between their own Begin and End calls.
''' </summary>
Public Interface ISolver

    Inherits IDisposable

    ''' <summary>
    ''' The meaning of value depends on report_type: a gap, an objective or a bound. The sender
    ''' is typed as ISolver, so one handler can tell several solvers apart.
    ''' </summary>
    Event ProgressUpdate(sender As ISolver, report_type As ISolver.StatusReportType, value As Double)

    Enum StatusReportType As Byte
        ReportingGapUpdate
        SolverGapUpdate
        ObjectiveUpdate
        BestBoundUpdate
    End Enum

    ''' <summary>Create the solver environment used for a series of optimizations</summary>
    Function InitializeOptimizationSeries(output_stream As System.IO.TextWriter) As Boolean

    Function InitializeRun(parameters As PhaseControlParameters) As Boolean

    Sub DecisionVariablesBegin(expectedVariableCount As Integer)

    Sub AddDecisionVariable(domain As DecisionDomain, name As String, lower_bound As Double, upper_bound As Double, start_value As Double)

    Sub DecisionVariablesEnd()

    Sub ConstraintsBegin()

    ''' <summary>
    ''' Both sides are linear expressions, so constants and variables may appear on either side
    ''' of the comparison.
    ''' </summary>
    Sub AddConstraint(left As ILinearExpression, sense As ComparisonSense, right As ILinearExpression)

    ''' <summary>Defines a variable that is a specified power of an existing variable.  Currently this only works for CPLEX and the MIQCP (which supports up to 2nd order) and MIDNLP (which supports up to 4th order).  The "options" field can contain a string to specify approximation type and error.  Do not use "options" to specify the power (use the 3rd parameter "power") for that since C2 translation requires this at run time.</summary>
    Sub AddPowerConstraint(resultVarIndex As Integer, powerVarIndex As Integer, power As Double, options As String)

    Sub ConstraintsEnd()

    Sub RemoveableConstraintsBegin()

    Sub AddRemoveableConstraint(left As ILinearExpression, sense As ComparisonSense, right As ILinearExpression)

    Sub RemoveableConstraintsEnd()

    Sub ClearRemoveableConstraints()

    Function SetObjective(objectiveExpr As ILinearExpression, sense As OptimizationSense) As Boolean

    Sub ClearModel()

    Function Solve() As SolverResult

    Sub ShutdownRun()

    Sub ShutdownOptimizationSeries()

    ReadOnly Property HasResults As Boolean

    ''' <summary>
    ''' Variables are referred to by Integer index here, in AddPowerConstraint and in the keys
    ''' of ILinearExpression.VariableCoefficients.
    ''' </summary>
    Function Evaluate(variableIndex As Integer) As Double

    Sub AbortSolve()

End Interface
