Imports System

Public Class SolverUtilities
	''' <summary>
	''' Calculate the optimality gap.
	''' </summary>
	''' <param name="best_bound">
	''' Lowest bound for minimization, highest bound for maximization
	''' </param>
	''' <param name="current_obj_val">
	''' Objective evaluated on the current solution
	''' </param>
	Public Shared Function CalculateGap(ByVal best_bound As Double, ByVal current_obj_val As Double) As Double
		' This is the relative gap |bound - obj| / max(1e-10, |obj|). Bound 90 and objective 100
		' give 0.1. An infinite difference is capped at Double.MaxValue.
		Return Math.Min(Math.Abs(best_bound - current_obj_val) / Math.Max(1E-10, Math.Abs(current_obj_val)), Double.MaxValue)
	End Function

	''' <summary>
	''' Create a new temporary directory or throw an exception.
	''' </summary>
	''' <returns>
	''' A handle to an existing temporary directory
	''' </returns>
	Public Shared Function CreateTempDirectory() As System.IO.DirectoryInfo
		Dim path As String
		'Retry until success
		Do
			path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())
		Loop While System.IO.File.Exists(path) OrElse System.IO.Directory.Exists(path)

		Dim di As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(path)
		' The Temporary flag is added and the existing attributes are kept.
		di.Attributes = di.Attributes Or System.IO.FileAttributes.Temporary

		Return di
	End Function
End Class
