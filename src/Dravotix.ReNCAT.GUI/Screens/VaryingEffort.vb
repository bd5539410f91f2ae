' Builds a two-grid screen with facility categories on the left and, on the right, the
' iCountVaryingEffort rows for the selected category. The rows are matched through the hidden
' FacilityCategoryID column and sorted with a FieldRowComparer on FacilityCount.
Imports Dravotix.ReNCAT.GUI.DBEntityUI

Namespace Screens
Friend Module VaryingEffort

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim categoryView As New NameOnlyView(dataSet.Tables("iFacilityCategories"))

        Dim view As New TableEntityView(dataSet.Tables("iCountVaryingEffort"))
        With view
            .GetColumn("FacilityCategoryID").Visible = False
            .ExtendFinalColumn = False

            .SortingComparer = New FieldRowComparer(dataSet.Tables("iCountVaryingEffort"), "FacilityCount")
        End With
        Dim form As New frmDoubleEntityGrid(categoryView, view)
        form.AddLeftSelectionFilter(view, view.GetColumn("FacilityCategoryID").Key)
        form.Text = "Effort That Varies With Powered Facility Count"
        Return form
    End Function

End Module
End Namespace
