' Builds the editing screen for the algorithm options table as a single-entity grid, with six text
' columns given dropdown choices. The solver list is written out here, while the crosser, fitness,
' mutation, log level and niching lists come from OptionNames, so changing that module changes the
' choices shown.
Imports DBEngine
Imports Dravotix.ReNCAT.JEGA

Namespace Screens

    Public Module AlgorithmOptions

        Public Function CreateForm(dataSet As DBDataSet) As UIForm
            Dim tableView As New DBEntityUI.TableEntityView(dataSet.Tables("iAlgorithmOptions"))
            tableView.ExtendFinalColumn = False
            ' Rows can't be added or removed, so the screen only edits option rows that already
            ' exist in the dataset.
            tableView.CanAddRemoveEntities = False

            Dim solverColumn As DBEntityUI.TableEntityView.DBColumnDef = tableView.GetColumn("SolverName")
            solverColumn.DropDownList = {
                "HiGHS",
                "Gurobi",
                "CBC"
            }

            Dim crosserColumn As DBEntityUI.TableEntityView.DBColumnDef = tableView.GetColumn("CrosserName")
            crosserColumn.DropDownList = OptionNames.Crossers

            Dim fitnessAssessorColumn As DBEntityUI.TableEntityView.DBColumnDef = tableView.GetColumn("FitnessAssessor")
            fitnessAssessorColumn.DropDownList = OptionNames.FitnessAssessors

            Dim mutatorColumn As DBEntityUI.TableEntityView.DBColumnDef = tableView.GetColumn("MutationMethod")
            mutatorColumn.DropDownList = OptionNames.Mutators

            Dim logLevelColumn As DBEntityUI.TableEntityView.DBColumnDef = tableView.GetColumn("LogLevel")
            logLevelColumn.DropDownList = OptionNames.LogLevels

            Dim nichingMethodColumn As DBEntityUI.TableEntityView.DBColumnDef = tableView.GetColumn("NichingMethod")
            nichingMethodColumn.DropDownList = OptionNames.Nichers

            Return New frmSingleEntityGrid(tableView)
        End Function

    End Module

End Namespace
