' Builds the Service Levels screen as a two-dimensional grid over iBenefitMap, with
' FacilityCategoryID and ServiceID as the axes and BenefitLevel in each cell.
Namespace Screens
Friend Module ServiceMapping

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim table As DBEngine.DBTable = dataSet.Tables("iBenefitMap")
        Dim view As New DBEntityUI.EntityGrid2DView(table.Columns("FacilityCategoryID"),
                                                    table.Columns("ServiceID"),
                                                    table.Columns("BenefitLevel"))
        view.ExtendFinalColumn = False
        ' Rows with IsNonGrid False sort before rows with IsNonGrid True, since
        ' False.CompareTo(True) is -1; within a group SortOrder decides, so 2 comes before 5.
        view.RowSorter =
            Collections.Generic.Comparer(Of DBEngine.DBRow).Create(
            Function(r1, r2)
                If CBool(r1("IsNonGrid")) = CBool(r2("IsNonGrid")) Then
                    Return CInt(r1("SortOrder")).CompareTo(CInt(r2("SortOrder")))
                Else
                    Return CBool(r1("IsNonGrid")).CompareTo(CBool(r2("IsNonGrid")))
                End If
            End Function)
        Dim form As New frmSingleEntityGrid(view)
        form.Text = "Service Levels"
        Return form
    End Function

End Module
End Namespace
