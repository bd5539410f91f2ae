' Builds the Power Sources single-grid editor over the iPowerSources table, with ExtendFinalColumn
' turned off.
Namespace Screens
Friend Module PowerSources

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim view As New DBEntityUI.TableEntityView(dataSet.Tables("iPowerSources"))
        view.ExtendFinalColumn = False
        Dim form As New frmSingleEntityGrid(view)
        form.Text = "Power Sources"
        Return form
    End Function

End Module
End Namespace
