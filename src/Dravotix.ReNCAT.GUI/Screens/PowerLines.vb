' Builds the Power Lines single-grid editor over iPowerLines, and drops the HardenCost and
' HardenedPowerSource columns from the view so this screen neither shows nor edits them.
Namespace Screens
Friend Module PowerLines

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim view As New DBEntityUI.TableEntityView(dataSet.Tables("iPowerLines"))
        view.ExtendFinalColumn = False
        view.RemoveColumnDef(view.GetColumn("HardenCost"))
        view.RemoveColumnDef(view.GetColumn("HardenedPowerSource"))
        Dim form As New frmSingleEntityGrid(view)
        form.Text = "Power Lines"
        Return form
    End Function

End Module
End Namespace
