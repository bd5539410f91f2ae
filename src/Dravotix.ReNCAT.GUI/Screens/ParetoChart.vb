' Opens the solution Pareto chart for a results set wrapped in RencatResults. Without results it
' shows a message and returns Nothing, so no form opens.
Imports Dravotix.ReNCAT.GUI.Legacy
Namespace Screens
    Friend Module ParetoChart
        Public Function CreateForm(dataset As DBEngine.DBDataSet, results As Results.ResultsSet) As UIForm
            If Not results.HasResults Then
                MessageBox.Show("This screen can't be viewed until results have been generated.", "Solution Pareto Chart", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            End If
            Return New frmParetoChart(New RencatResults(results))
        End Function
    End Module
End Namespace
