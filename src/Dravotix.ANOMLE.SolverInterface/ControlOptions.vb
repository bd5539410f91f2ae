''' <summary>
''' Per-run solver settings go into ISolver.InitializeRun, with strategy options left on Automatic,
''' no practical time limit and a 1e-6 feasibility tolerance unless set; Solve reports back through
''' SolverResult and RunTerminationStatus.
''' </summary>
Public Class PhaseControlParameters
    ''' <summary>
    ''' Integer.MaxValue seconds is about 68 years, so an unset limit never stops a run in practice.
    ''' </summary>
    Public TimeLimitSeconds As Integer = Integer.MaxValue
    Public TargetGap As Double
    Public MipVariableSelectionStrategy As MipVariableSelectionStrategy = MipVariableSelectionStrategy.Automatic
    Public MipBranchingDirection As MipBranchingDirection = MipBranchingDirection.Automatic
    Public StartingReportingBound As Double = Double.MaxValue
    Public NumOfCores As Integer
    Public TempFileFolderPath As String
    Public MipStrategy As MipStrategy = MipStrategy.Automatic
    Public NodeFileStart As Double
    Public NumericalEmphasis As NumericalEmphasis = SolverInterface.NumericalEmphasis.Automatic
    Public RandomSeed As Integer
    Public FeasibilityTolerance As Double = 0.000001
End Class

Public Enum RunTerminationStatus As Byte
    Optimal
    TimeLimit
    ManualInterrupt
    Infeasible
    ErrorWithResults
    PreProcessingError
    PostProcessingError
    DidNotAttempt
    SolverSetupError
End Enum

''' <summary>
''' As a structure, a default SolverResult has HasResults False and TerminationStatus Optimal,
''' because Optimal is 0.
''' </summary>
Public Structure SolverResult

    Public HasResults As Boolean

    Public TerminationStatus As RunTerminationStatus

    Public FinalObjectiveValue As Double

    Public FinalGap As Double

    Public FinalBestBound As Double

    ''' <summary>Error/Warning message</summary>
    Public Message As String

End Structure
