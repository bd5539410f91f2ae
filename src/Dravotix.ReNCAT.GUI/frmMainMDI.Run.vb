' Runs the project's optimization simulation from the run and warm-run commands. Both click
' handlers clear super user mode and then await SimulationRunAsync, which moves the application
' run state from Editing to Running. It initializes the run, awaits the trial, reports the outcome
' through OnSimulationEnd and refreshes the menu and toolbar.
Imports ANOMLE.SolverInterface
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

Imports Dravotix.ReNCAT.GUI.PostProcess
Imports Dravotix.ReNCAT.DataGridUtilities
Imports Dravotix.ReNCAT.GUI.StringUtilities

Partial Public Class frmMainMDI
	Inherits System.Windows.Forms.Form

#Region "Member Variables"

	Private Enum MenuPanelIndex
		Input = 0
		Results = 1
	End Enum

	Private Enum NavColumn
		Name = 0
		FormType = 1
		FormFactory = 2
		FormObject = 3
		FlatViewFactory = 4
	End Enum

	Private Enum eFormType
		eHeader
		eFactoryBuilt
	End Enum

#End Region  ' Member Variables

	Private WithEvents tsbViewChartToolbar As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbViewChartClustered As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbEditAddRow As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbProjectRunDiagnostics As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbViewAutoSizeColumn As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbPopulate As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbClearResults As System.Windows.Forms.ToolStripButton
	Private WithEvents tsbViewOption As System.Windows.Forms.ToolStripSplitButton

	Private Async Sub tsRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsProjectRun.Click, tsbProjectRun.Click

		' Reset super user mode.
		ApplicationState.IsInSuperUserMode = False

		' Execute simulation.
		Await Me.SimulationRunAsync(do_warm_start:=False)

	End Sub

	''' <summary>
	''' This differs from a normal run only in passing True for do_warm_start, which reaches
	''' SimulationInitRun only when the state is Editing.
	''' </summary>
	Private Async Sub tsWarmRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbProjectWarmRun.Click, tsProjectWarmRun.Click

		' Reset super user mode.
		ApplicationState.IsInSuperUserMode = False

		' Execute simulation.
		Await Me.SimulationRunAsync(do_warm_start:=True)

	End Sub

	Private Async Function SimulationRunAsync(do_warm_start As Boolean) As Task
		' Set the cursor to the wait state.
		Me.Cursor = Cursors.WaitCursor

		' Initialization happens only from Editing, so in any other run state the trial starts
		' directly without calling SimulationInitRun.
		If ApplicationState.RunState = ApplicationState.eRunState.Editing Then
			ApplicationState.RunState = ApplicationState.eRunState.Running
			UpdateMainMenu(True)

			' If initialization fails, the state goes back to Editing and the cursor to normal,
			' and the method returns before any trial runs.
			If Not SimulationInitRun(do_warm_start) Then
				' Return the cursor to normal.
				Me.Cursor = Cursors.Default
				ApplicationState.RunState = ApplicationState.eRunState.Editing
				UpdateMainMenu(True)
				Return
			End If
		End If

		Me.sbMain.Text = "Executing optimization run..."

		Me.Cursor = Cursors.WaitCursor
		Dim bCorrectlyExecuted = Await SimulationRunTrialAsync()

		' The trial's Boolean result is passed on even when it is False, so OnSimulationEnd sees
		' both successful and failed runs.
		OnSimulationEnd(bCorrectlyExecuted)

		' Update the menu and toolbar.
		UpdateMainMenu(True)

		' Return the cursor to normal.
		Me.Cursor = Cursors.Default
	End Function

End Class
