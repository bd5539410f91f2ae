' Builds the Population Blocks single-grid editor over the iPopulationBlocks table, with
' ExtendFinalColumn turned off.
Namespace Screens
Public Module PopulationBlocks

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim view As New DBEntityUI.TableEntityView(dataSet.Tables("iPopulationBlocks"))
        view.ExtendFinalColumn = False
        Dim form As New frmSingleEntityGrid(view)
        form.Text = "Population Blocks"
        Return form
    End Function

End Module
End Namespace
