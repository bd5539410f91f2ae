' Opens the burden detail screen. When the results set has results, it builds frmBurdenDetail and
' fills its solution grid with a SolutionListView over those results. Otherwise it shows an
' information message and returns Nothing.
Imports Dravotix.ReNCAT.Optimization
Imports Dravotix.ReNCAT.GUI.Legacy

Namespace Screens
    Public Module BurdenDetail
        Public Function CreateForm(results As Results.ResultsSet) As UIForm
            If Not results.HasResults Then
                MessageBox.Show("This screen can't be viewed until results have been generated.", "Burden Detail", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            End If
            ' set up initial sub-forms
            Dim solutionList = New SolutionListView(results)

            ' now construct the parent view
            Dim form = New frmBurdenDetail(results)
            form.SolutionGrid.View = solutionList

            Return form
        End Function
    End Module

End Namespace
