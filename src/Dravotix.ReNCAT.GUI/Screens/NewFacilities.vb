' Builds the Facilities screen, a two-grid form with facility categories on the left and, on the
' right, the facilities of the selected category. While the form is open, it listens to the
' flooding scenario table, and each scenario row added becomes a new Double column in the facility
' view. The listener is attached here and detached when the form closes, so the table stops
' updating a view that is no longer shown.
Namespace Screens
Public Module NewFacilities

    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim categoryView As New DBEntityUI.TableEntityView(dataSet.Tables("iFacilityCategories"))

        Dim view As New DBEntityUI.TableEntityView(dataSet.Tables("iFacilities"))
        view.GetColumn("FacilityCategoryID").Visible = False
        view.AddNonStandardOperation("Add Flooding Level Set",
                                     "Add a new set of flooding levels",
                                     AddressOf AddNewFloodingScenario)
        view.AddNonStandardOperation("Remove Flooding Level Set",
                                     "Remove a new set of flooding levels",
                                     AddressOf RemoveFloodingLevelSet)
        ' The lambda is kept in a variable because RemoveHandler must receive this same delegate
        ' instance; a new lambda written at removal time would not match, and the handler would
        ' stay attached.
        Dim onScenarioRowUpdated As DBEngine.DBTable.RowUpdatedEventHandler =
            Sub(sender, e) OnFloodScenarioRowChanged(sender, e, view)
        AddHandler dataSet.Tables("iFloodingScenarios").RowUpdated, onScenarioRowUpdated

        Dim form As New frmDoubleEntityGrid(categoryView, view)
        ' Filters the right grid on FacilityCategoryID, which is hidden above because the left
        ' selection already shows it.
        form.AddLeftSelectionFilter(view, view.GetColumn("FacilityCategoryID").Key)
        form.Text = "Facilities"
        AddHandler form.FormClosed, AddressOf OnFormClosed
        AddHandler form.FormClosed,
            Sub(s, e) RemoveHandler dataSet.Tables("iFloodingScenarios").RowUpdated, onScenarioRowUpdated
        Return form
    End Function

    Private Sub AddNewFloodingScenario()

    End Sub

    Private Sub RemoveFloodingLevelSet()

    End Sub

    Private Sub OnFloodScenarioRowChanged(sender As Object, e As DBEngine.DBRowUpdateEventArgs, view As DBEntityUI.TableEntityView)
        Select Case e.Action
            Case DBEngine.eRowAction.Add
                Dim col As New ColumnDefBase()
                ' A scenario with ID 7 gets column key -7.
                col.Key = -CInt(e.Row("ID")) 'In table - use columns with negative ID's.

                col.Caption = CStr(e.Row("Name"))
                col.Description = "Expected flooding levels under this scenario"
                col.DataType = GetType(Double)
                view.AddColumnDef(col)

        End Select

    End Sub

    Private Sub OnFormClosed(sender As Object, e As FormClosedEventArgs)
        ' This detaches only the FormClosed handler. The RowUpdated handler is detached by the
        ' separate FormClosed handler added in CreateForm.
        RemoveHandler DirectCast(sender, Form).FormClosed, AddressOf OnFormClosed
    End Sub
End Module
End Namespace
