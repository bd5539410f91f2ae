Namespace Screens
''' <summary>
''' Methods for setting up UI editing of the facility tables
''' </summary>
Friend Module Facilities

    ''' <summary>
    ''' Creates and returns a form for this entry type
    ''' </summary>
    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim cats As New DBEntityUI.TableEntityView(dataSet.Tables("iFacilityCategories"))
        cats.EntityName = "Facility Category"
        ' The category table is shared with the non-grid screen; this screen shows only categories
        ' whose IsNonGrid is False.
        cats.GetColumn("IsNonGrid").Visible = False
        cats.SetValueEqualsFilter("IsNonGrid", False)

        Dim facs As New DBEntityUI.TableEntityView(dataSet.Tables("iFacilities"))
        With facs
            ' Hidden because the left-hand selection supplies the category.
            .GetColumn("FacilityCategoryID").Visible = False
            .ExtendFinalColumn = False
            .EntityName = "Facility"
        End With

        Dim frm As New frmDoubleEntityGrid(cats, facs)
        ' The right grid shows only facilities whose FacilityCategoryID matches the selected
        ' category.
        frm.AddLeftSelectionFilter(facs, facs.GetColumn("FacilityCategoryID").Key)

        frm.Text = "Facilities"

        Return frm
    End Function
End Module
End Namespace
