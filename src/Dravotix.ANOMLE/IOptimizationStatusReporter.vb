' Declares a progress event whose arguments carry the current OptimizationStatus stage and a
' numeric Value for that update.
Imports System

Public Interface IOptimizationStatusReporter
	Class ProgressUpdateEventArgs
		Inherits EventArgs
		Public Property ReportType As OptimizationStatus
		Public Property Value As Double
	End Class

	Event ProgressUpdate(ByVal sender As IOptimizationStatusReporter, ByVal e As ProgressUpdateEventArgs)
End Interface

Public Enum OptimizationStatus
	Preparing
	RunStarting
	UpdatingReportingGap
	UpdatingSolverGap
	UpdatingObjective
	RunComplete
	SavingResults
	PostProcessing
	OptimizationSeriesComplete
End Enum
