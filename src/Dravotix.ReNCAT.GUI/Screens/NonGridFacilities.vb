' Builds a two-pane form of facility categories flagged as non-grid and, on the right, the
' non-grid facilities of the selected category.
Namespace Screens
Friend Module NonGridFacilities

    ''' <summary>
    ''' Creates and returns a form for this entry type
    ''' </summary>
    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim cats As New DBEntityUI.TableEntityView(dataSet.Tables("iFacilityCategories"))
        cats.GetColumn("IsNonGrid").Visible = False
        ' Only categories with IsNonGrid set to True are listed; the column itself is hidden
        ' because every listed value would be True.
        cats.SetValueEqualsFilter("IsNonGrid", True)
        cats.Caption = "Non-Grid Categories"

        Dim facs As New DBEntityUI.TableEntityView(dataSet.Tables("iNonGridFacilities"))
        With facs
            .GetColumn("FacilityCategoryID").Visible = False
            .ExtendFinalColumn = False
        End With

        Dim frm As New frmDoubleEntityGrid(cats, facs)
        frm.AddLeftSelectionFilter(facs, facs.GetColumn("FacilityCategoryID").Key)

        frm.Text = "Non-Grid Facilities"

        Return frm
    End Function
End Module
End Namespace
