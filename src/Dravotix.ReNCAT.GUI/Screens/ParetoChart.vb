Imports Dravotix.ReNCAT.GUI.Legacy
Namespace Screens
    Friend Module ParetoChart
        Public Function CreateForm(dataset As DBEngine.DBDataSet, results As Results.ResultsSet) As UIForm
            ' Returns Nothing when there are no results, so callers must check before showing the
            ' form.
            If Not results.HasResults Then
                MessageBox.Show("This screen can't be viewed until results have been generated.", "Solution Pareto Chart", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            End If
            Dim rres As New RencatResults(results)
            Return New frmParetoChart(rres)
        End Function
    End Module
End Namespace
