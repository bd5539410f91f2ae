' Builds the Switches single-grid editor over the iSimpleSwitches table, with ExtendFinalColumn
' turned off.
Namespace Screens
Friend Module Switches

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim view As New DBEntityUI.TableEntityView(dataSet.Tables("iSimpleSwitches"))
        view.ExtendFinalColumn = False
        Dim form As New frmSingleEntityGrid(view)
        form.Text = "Switches"
        Return form
    End Function

End Module
End Namespace
