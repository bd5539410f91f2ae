Namespace Screens
''' <summary>
''' Methods for setting up UI editing of the continuous gen table
''' </summary>
Public Module ContinuousGeneration
    ''' <summary>
    ''' Creates and returns a form for this entry type
    ''' </summary>
    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim leftView As New DBEntityUI.TableEntityView(dataSet.Tables("iContinuousGenerators"))
        ' Users may edit the continuous generator rows but cannot add or remove them on this
        ' screen.
        leftView.ExtendFinalColumn = False
        leftView.CanAddRemoveEntities = False

        Return New frmSingleEntityGrid(leftView)
    End Function

End Module
End Namespace
