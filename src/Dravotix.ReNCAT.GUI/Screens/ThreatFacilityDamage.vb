' Builds a two-pane editor: facility categories are listed on the left, and the facilities of the
' selected category are listed on the right, with one checkbox column per threat profile. A
' checked cell means a row exists in the damage table that links that facility to that profile.
' Unchecking the cell deletes that row. Selecting a category sets a filter on a hidden category
' column. RowKeys reads that filter to switch between the grid and non-grid facility and damage
' tables. Row events from the profile, active facility and active damage tables become column and
' cell change notifications.
Imports EntityView = Dravotix.ReNCAT.GUI.IEntityView
Namespace Screens
Module ThreatFacilityDamage
    Public Function CreateFacilityDamageForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim categoryTable = dataSet.Tables("iFacilityCategories")
        Dim facilityCategoryView As New Dravotix.ReNCAT.GUI.DBEntityUI.NameOnlyView(categoryTable)
        ' Categories sort by group first, then by SortOrder. Grid categories (IsNonGrid False)
        ' come before non-grid ones, because False.CompareTo(True) is negative. For example, a
        ' grid category with SortOrder 5 sorts ahead of a non-grid one with SortOrder 1.
        facilityCategoryView.SortingComparer = Comparer(Of Integer).Create(
            Function(id1 As Integer, id2 As Integer)
                Dim fc1 = categoryTable.Lookups(id1)
                Dim fc2 = categoryTable.Lookups(id2)
                If CBool(fc1("IsNonGrid")) = CBool(fc2("IsNonGrid")) Then
                    Return CInt(fc1("SortOrder")).CompareTo(CInt(fc2("SortOrder")))
                Else
                    Return CBool(fc1("IsNonGrid")).CompareTo(CBool(fc2("IsNonGrid")))
                End If
            End Function)

        Dim damageView As New SparseFacilityDamageView(dataSet)

        Dim grid = New frmDoubleEntityGrid(facilityCategoryView, damageView)
        ' Selecting a category on the left sets a value filter on the hidden category column.
        ' RowKeys reads that filter to decide which facilities to show.
        grid.AddLeftSelectionFilter(damageView, damageView.FacilityCategoryColumnKey)
        grid.Text = "Facilities Damaged in Threat Profile"
        Return grid
    End Function

    Private Class SparseFacilityDamageView
        Inherits AbstractEntityView

        ''' <summary>
        ''' These keys are negative so they stay apart from the profile columns, whose keys are
        ''' profile IDs, as long as those IDs are not negative.
        ''' </summary>
        Private Enum ColKeys
            FacilityName = -1
            FacilityCategory = -2
        End Enum

        ''' <summary>
        ''' Column order is the hidden category column, then the name column, then one Boolean
        ''' column per active profile in SortOrder.
        ''' </summary>
        Private Shared Iterator Function CreateInitialColumns(profileTable As DBEngine.DBTable) As IEnumerable(Of EntityView.Column)
            Yield New ColumnDefBase() With {
                .AllowEditing = False,
                .Caption = "FacilityCategoryID",
                .DataType = GetType(Integer),
                .Description = "Facility Category",
                .Key = ColKeys.FacilityCategory,
                .Visible = False
            }

            Yield New ColumnDefBase() With {
                .AllowEditing = False,
                .Caption = "Name",
                .DataType = GetType(String),
                .Description = "Facility Name",
                .Key = ColKeys.FacilityName
            }

            For Each prow As DBEngine.DBRow In DbUtilities.ActiveRows(profileTable).OrderBy(Function(row) CInt(row("SortOrder")))
                Yield CreateProfileColumn(prow)
            Next
        End Function

        ''' <summary>
        ''' The column key is the profile ID, so GetCellValue and SetCellValue treat any non-fixed
        ''' column key as a ThreatProfileID.
        ''' </summary>
        Private Shared Function CreateProfileColumn(profile_row As DBEngine.DBRow) As EntityView.Column
            Return New ColumnDefBase() With {
                .GroupName = "Threat Profile",
                .Caption = CStr(profile_row("Name")),
                .DataType = GetType(Boolean),
                .Description = "Facilities Included in Threat Profile: " & profile_row("Name"),
                .Key = profile_row("ID")
            }
        End Function

        Public Sub New(dataSet As DBEngine.DBDataSet)
            ' The columns must exist before the base constructor runs, so they are built by a
            ' shared function straight from the profile table.
            MyBase.New(CreateInitialColumns(dataSet.Tables("iThreatProfiles")))
            _profileTable = dataSet.Tables("iThreatProfiles")
            _categoryTable = dataSet.Tables("iFacilityCategories")
            _gridFacilityTable = dataSet.Tables("iFacilities")
            _nonGridFacilityTable = dataSet.Tables("iNonGridFacilities")
            _gridDamageTable = dataSet.Tables("iThreatFacilityExclusions")
            _nonGridDamageTable = dataSet.Tables("iThreatNonGridFacilityExclusions")
            ' Starts on the grid tables until a selected category says otherwise.
            _activeFacilityTable = _gridFacilityTable
            _activeDamageTable = _gridDamageTable

            Caption = "Facilities Damaged in Threat Profile"
            CanAddRemoveEntities = False
            CanChangeEntityOrder = False
            CanEditWithResults = False
            CanModifyEntities = True
            ExtendFinalColumn = False
            FixedColumnCount = 1
            SortingComparer = New Dravotix.ReNCAT.GUI.DBEntityUI.FieldRowComparer(_activeFacilityTable, "SortOrder")
        End Sub

        ''' <summary>
        ''' Because these fields are WithEvents, assigning another table to an active field moves
        ''' the Handles subscription to it. Only the currently active facility and damage tables
        ''' then raise notifications.
        ''' </summary>
        Private WithEvents _profileTable As DBEngine.DBTable
        Private _categoryTable As DBEngine.DBTable
        Private ReadOnly _gridFacilityTable As DBEngine.DBTable
        Private ReadOnly _nonGridFacilityTable As DBEngine.DBTable
        Private WithEvents _activeFacilityTable As DBEngine.DBTable
        Private ReadOnly _gridDamageTable As DBEngine.DBTable
        Private ReadOnly _nonGridDamageTable As DBEngine.DBTable
        Private WithEvents _activeDamageTable As DBEngine.DBTable

        Public ReadOnly Property FacilityCategoryColumnKey As Object
            Get
                Return ColKeys.FacilityCategory
            End Get
        End Property

        Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
            Get
                Dim activeCatID As Object = Nothing
                ' Before a category is selected (or when there is none) no facility is shown.
                If Not ValueEqualsFilters.TryGetValue(ColKeys.FacilityCategory, activeCatID) OrElse activeCatID Is Nothing Then Return Enumerable.Empty(Of Object)()
                ' Switching tables happens each time RowKeys is read. GetCellValue, SetCellValue
                ' and the undo grouping use whichever pair was chosen on the last read. RowKeys
                ' must therefore be read after a category change before any cells are accessed.
                If DirectCast(_categoryTable.Lookups(DirectCast(activeCatID, Integer))("IsNonGrid"), Boolean) Then
                    _activeFacilityTable = _nonGridFacilityTable
                    _activeDamageTable = _nonGridDamageTable
                Else
                    _activeFacilityTable = _gridFacilityTable
                    _activeDamageTable = _gridDamageTable
                End If
                SortingComparer = New Dravotix.ReNCAT.GUI.DBEntityUI.FieldRowComparer(_activeFacilityTable, "SortOrder")

                ' Yields the IDs of active rows in the chosen facility table that pass every
                ' filter set on the base view.
                Return DbUtilities.ActiveRows(_activeFacilityTable) _
                    .Where(Function(row) PassesAllFilters(row("ID"))) _
                    .Select(Function(row) row("ID"))
            End Get
        End Property

        Public Overrides Sub DeleteEntity(rkey As Object)
            Throw New NotImplementedException
        End Sub

        Public Overrides Sub BeginModificationSet()
            ' Groups a batch of cell edits into one undo step on the dataset. Each call must be
            ' paired with EndModificationSet.
            _activeFacilityTable.DataSet.BeginUndoGrouping()
        End Sub

        Public Overrides Sub EndModificationSet()
            _activeFacilityTable.DataSet.EndUndoGrouping()
        End Sub


        Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
            Dim facilityID = CInt(rkey)
            Dim profileID = CInt(ckey)

            Dim rv As Object

            ' Each column key is cast to Integer, so the enum keys -1 and -2 match these cases,
            ' and every other key is read as a profile ID.
            Select Case profileID
                Case ColKeys.FacilityCategory
                    rv = _activeFacilityTable.Lookups(facilityID)("FacilityCategoryID")

                Case ColKeys.FacilityName
                    rv = _activeFacilityTable.Lookups(facilityID)("Name")

                Case Else
                    ' A cell is checked when any active damage row has both this facility and this
                    ' profile. Every cell does a full scan of the table.
                    rv = DbUtilities.ActiveRows(_activeDamageTable) _
                        .Any(Function(r) CInt(r("FacilityID")) = facilityID AndAlso
                             CInt(r("ThreatProfileID")) = profileID)
            End Select

            Return rv
        End Function

        Public Overrides Function SetCellValue(r As Object, c As Object, value As Object) As Boolean
            Dim facilityID = CInt(r)
            Dim profileID = CInt(c)

            ' A key of 0 is rejected. The negative fixed columns are marked not editable, so they
            ' are not expected here.
            If profileID = 0 Then Return False

            Dim damaged = CBool(value)
            Dim damage_row = DbUtilities.ActiveRows(_activeDamageTable) _
                .FirstOrDefault(Function(row) CInt(row("FacilityID")) = facilityID AndAlso
                                              CInt(row("ThreatProfileID")) = profileID)

            ' Nothing changes when the cell is already in the requested state, which keeps
            ' duplicate rows from being added. For example, checking an already-checked cell
            ' returns True without adding a row.
            If damaged = (damage_row IsNot Nothing) Then Return True

            If damaged Then
                Dim row = _activeDamageTable.NewRow()
                row("FacilityID") = facilityID
                row("ThreatProfileID") = profileID
                ' The added row raises RowUpdated on the active damage table, and
                ' OnDamageRowModified turns that into a refresh of this cell.
                _activeDamageTable.AddRow(row)
            Else
                damage_row.DeleteRow()
            End If

            Return True
        End Function

        Public Overrides Function AddNewEntity() As Object
            Throw New NotImplementedException
        End Function

        ''' <summary>
        ''' Keeps the profile columns in step with the profile table. An added profile appends a
        ''' column, a modified profile updates the caption and signals the column change, and a
        ''' deleted profile removes its column.
        ''' </summary>
        Private Sub OnProfileRowModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _profileTable.RowUpdated
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    Dim col = CreateProfileColumn(e.Row)
                    AddColumnDef(col)

                Case DBEngine.eRowAction.Modify
                    Dim col = CType(GetColumn(e.Row("ID")), ColumnDefBase)
                    If CStr(e.Row("Name")) <> col.Caption Then
                        col.Caption = CStr(e.Row("Name"))
                    End If

                    OnColumnModified(e.Row("ID"))

                Case DBEngine.eRowAction.Delete
                    Dim col = GetColumn(e.Row("ID"))
                    RemoveColumnDef(col)
            End Select
        End Sub

        Private Sub OnFacilityRowModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _activeFacilityTable.RowUpdated
            Dim facID = e.Row("ID")
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    If PassesAllFilters(facID) Then OnEntityAdded(facID)

                Case DBEngine.eRowAction.Modify
                    ' Any facility modification refreshes only its name cell.
                    OnCellModified(facID, ColKeys.FacilityName)

                Case DBEngine.eRowAction.Delete
                    OnEntityDeleted(facID)
            End Select
        End Sub

        ''' <summary>
        ''' Any added, changed or deleted damage row refreshes the single cell identified by its
        ''' FacilityID and ThreatProfileID.
        ''' </summary>
        Private Sub OnDamageRowModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _activeDamageTable.RowUpdated
            Dim facID = e.Row("FacilityID")
            Dim profID = e.Row("ThreatProfileID")

            OnCellModified(facID, profID)
        End Sub

    End Class
End Module
End Namespace
