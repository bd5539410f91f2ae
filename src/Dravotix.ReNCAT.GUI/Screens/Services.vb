' Builds an untitled single-grid editor over the iFacilityServices table with default view
' settings.
Imports Dravotix.ReNCAT.GUI.DBEntityUI

Namespace Screens
Friend Module Services

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim view As New TableEntityView(dataSet.Tables("iFacilityServices"))
        Return New frmSingleEntityGrid(view)
    End Function

End Module
End Namespace
