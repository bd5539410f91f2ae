Namespace Screens
''' <summary>
''' Methods for setting up UI editing of the discrete gen option table
''' </summary>
Friend Module DiscreteGenerators

    ''' <summary>
    ''' Creates and returns a form for this entry type
    ''' </summary>
    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim entitryView As New DBEntityUI.TableEntityView(dataSet.Tables("iDiscreteGenerators"))
        ' Adding and removing rows is not disabled here, unlike the continuous generator screen,
        ' so purchase options can be created.
        entitryView.ExtendFinalColumn = False
        Dim frm As New frmSingleEntityGrid(entitryView)
        frm.Text = "Discrete Generator Purchase Options"
        Return frm
    End Function

End Module
End Namespace
