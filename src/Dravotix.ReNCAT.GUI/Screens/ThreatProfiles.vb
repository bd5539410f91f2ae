' Provides a plain editor for the threat profile table and a checkbox grid of facilities against
' profiles. The grid's SparseInclusionView stores only exclusions: a facility is included in a
' profile unless an exclusion row pairs them, so ticking a box deletes that row and clearing the
' box adds one. Its columns are two fixed ones with negative keys, plus one per active profile
' keyed by profile ID. It follows RowUpdated on all three tables to add, rename or drop columns
' and to refresh rows and cells.
Imports Dravotix.ReNCAT.GUI.DBEntityUI

Namespace Screens
Friend Module ThreatProfiles

    Public Function CreateThreatProfileForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim profileTable As DBEngine.DBTable
        profileTable = dataSet.Tables("iThreatProfiles")
        Dim view As New TableEntityView(profileTable)
        view.ExtendFinalColumn = False
        Return New frmSingleEntityGrid(view)
    End Function

    ''' <summary>
    ''' Selecting a category on the left filters the right grid through the hidden category column;
    ''' GetCellValue fills that column from each facility's FacilityCategoryID.
    ''' </summary>
    Public Function CreateFacilityInclusionForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim categoryView As New NameOnlyView(dataSet.Tables("iFacilityCategories"))
        Dim inclusionView As New SparseInclusionView(dataSet.Tables("iFacilities"),
                                                     dataSet.Tables("iThreatProfiles"),
                                                     dataSet.Tables("iThreatFacilityExclusions"),
                                                     "Facility Included in Threat Profile")
        Dim categoryForm As New frmDoubleEntityGrid(categoryView, inclusionView)
        categoryForm.AddLeftSelectionFilter(inclusionView, inclusionView.FacilityCategoryColumnKey)
        categoryForm.Text = "Facilities Included in Threat Profile"
        Return categoryForm
    End Function

    ''' <summary>
    ''' Shows facilities as rows and threat profiles as Boolean columns, and reads and writes
    ''' inclusion through the exclusion table.
    ''' </summary>
    Private Class SparseInclusionView
        Inherits AbstractEntityView

        ''' <summary>
        ''' WithEvents lets the Handles clauses below attach to each table's RowUpdated event once
        ''' the field is assigned in the constructor.
        ''' </summary>
        Private WithEvents _facilityTable As DBEngine.DBTable
        Private WithEvents _profileTable As DBEngine.DBTable
        Private WithEvents _exclusionTable As DBEngine.DBTable
        ''' <summary>
        ''' Negative keys keep the fixed columns apart from profile columns, whose keys are profile
        ''' IDs; GetCellValue branches on these values.
        ''' </summary>
        Private Const NameColumnKey As Integer = -1
        Private Const CategoryColumnKey As Integer = -2
        Private ReadOnly _columns As New List(Of IEntityView.Column)

        Public Sub New(facilityTable As DBEngine.DBTable,
                       profileTable As DBEngine.DBTable,
                       exclusionTable As DBEngine.DBTable,
                       caption As String)
            ' The columns come from a Shared function because the base constructor runs before any
            ' field here is assigned.
            MyBase.New(ColumnsFromProfiles(profileTable))
            _facilityTable = facilityTable
            _profileTable = profileTable
            ' The third table holds the exclusion rows.
            _exclusionTable = exclusionTable
            Me.Caption = caption

            ' Only cell edits are allowed, so adding, removing and reordering facilities are
            ' turned off.
            Me.CanAddRemoveEntities = False
            Me.CanChangeEntityOrder = False
            Me.CanEditWithResults = False
            Me.CanModifyEntities = True
            Me.ExtendFinalColumn = False
        End Sub

        Private Shared Function ColumnsFromProfiles(profileTable As DBEngine.DBTable) As List(Of IEntityView.Column)
            Dim columns As New List(Of IEntityView.Column)

            Dim c1 As New ColumnDefBase
            c1.AllowEditing = False
            c1.Caption = "FacilityCategoryID"
            c1.DataType = GetType(Integer)
            c1.Description = "Facility Category"
            c1.Key = CategoryColumnKey
            c1.Visible = False
            columns.Add(c1)

            Dim c2 As New ColumnDefBase()
            c2.AllowEditing = False
            c2.Caption = "Facility"
            c2.DataType = GetType(String)
            c2.Description = "Facility Name"
            c2.Key = NameColumnKey
            columns.Add(c2)

            Dim sortedRows As IOrderedEnumerable(Of DBEngine.DBRow)
            sortedRows = From row As DBEngine.DBRow In DbUtilities.ActiveRows(profileTable)
                         Order By CInt(row("SortOrder"))

            ' Profile columns follow the fixed ones in SortOrder, so profiles at SortOrder 1 and 3
            ' appear in that order.
            For Each row In sortedRows
                Dim col As IEntityView.Column = CreateProfileColumn(row)
                columns.Add(col)
            Next

            Return columns
        End Function

        Private Shared Function CreateProfileColumn(profile_row As DBEngine.DBRow) As IEntityView.Column
            ' The key is the profile's ID, and it is later compared with ThreatProfileID in the
            ' exclusion table.
            Return New ColumnDefBase() With {
                .GroupName = "Threat Profile",
                .Caption = CStr(profile_row("Name")),
                .DataType = GetType(Boolean),
                .Description = "Facilities Included in Threat Profile: " & profile_row("Name"),
                .Key = profile_row("ID")
            }
        End Function

        Public ReadOnly Property FacilityCategoryColumnKey As Object
            Get
                Return CategoryColumnKey
            End Get
        End Property

        ''' <summary>
        ''' Yields the IDs of active facilities that pass the current filters, such as the left-grid
        ''' category selection, ordered by SortOrder.
        ''' </summary>
        Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
            Get
                Dim rowsSortedByOrder As IOrderedEnumerable(Of DBEngine.DBRow) =
                    From row As DBEngine.DBRow In
                        DbUtilities.ActiveRows(_facilityTable)
                    Where PassesAllFilters(row("ID"))
                    Order By CInt(row("SortOrder"))

                Return From row As DBEngine.DBRow In rowsSortedByOrder
                       Select row("ID")
            End Get
        End Property


        ''' <summary>
        ''' Rows can't be deleted here, in line with CanAddRemoveEntities being False.
        ''' </summary>
        Public Overrides Sub DeleteEntity(rkey As Object)
            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' This pair brackets a batch of cell edits as one undo group on the facility table's data
        ''' set, so every Begin call needs a matching End.
        ''' </summary>
        Public Overrides Sub BeginModificationSet()
            _facilityTable.DataSet.BeginUndoGrouping()
        End Sub
        Public Overrides Sub EndModificationSet()
            _facilityTable.DataSet.EndUndoGrouping()
        End Sub

        ''' <summary>
        ''' Row keys are facility IDs. A profile cell is True when no active exclusion row holds
        ''' this facility and profile, so a facility with no exclusions shows every box ticked.
        ''' </summary>
        Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
            Dim r As Integer = CInt(rkey)
            Dim c As Integer = CInt(ckey)

            If c = NameColumnKey Then
                Return _facilityTable.Lookups(r)("Name")
            ElseIf c = CategoryColumnKey Then
                Return _facilityTable.Lookups(r)("FacilityCategoryID")
            Else
                Return Not (From row In DbUtilities.ActiveRows(_exclusionTable)
                            Where CInt(row("FacilityID")) = r AndAlso CInt(row("ThreatProfileID")) = c).Any()
            End If
        End Function

        Public Overrides Function SetCellValue(r As Object, c As Object, value As Object) As Boolean
            Dim facilityID As Integer = CInt(r)
            Dim profileID As Integer = CInt(c)

            ' A column key of 0 is refused, and the edit is reported as not applied.
            If profileID = 0 Then
                Return False
            End If

            Dim inclusionValue = CBool(value)
            ' Looking up the pair first keeps duplicates out: ticking deletes the row only if it
            ' is present, and clearing adds one only if it is absent, so repeating an edit changes
            ' nothing.
            Dim exclusionRow = (From row In DbUtilities.ActiveRows(_exclusionTable)
                                Where CInt(row("FacilityID")) = facilityID AndAlso CInt(row("ThreatProfileID")) = profileID).FirstOrDefault

            If inclusionValue Then
                If exclusionRow IsNot Nothing Then
                    exclusionRow.DeleteRow()
                End If
            Else
                If exclusionRow Is Nothing Then
                    Dim newRow = _exclusionTable.NewRow
                    newRow("FacilityID") = facilityID
                    newRow("ThreatProfileID") = profileID
                    _exclusionTable.AddRow(newRow)
                End If
            End If

            Return True
        End Function

        Public Overrides Function AddNewEntity() As Object
            Throw New NotImplementedException
        End Function

        ''' <summary>
        ''' Keeps profile columns in step with the profile table: a new profile adds a column, a
        ''' rename updates the caption, and a deletion drops the column.
        ''' </summary>
        Private Sub OnProfileRowModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _profileTable.RowUpdated
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    Dim profile_column As IEntityView.Column = CreateProfileColumn(e.Row)
                    AddColumnDef(profile_column)

                Case DBEngine.eRowAction.Modify
                    Dim column As ColumnDefBase = DirectCast(GetColumn(e.Row("ID")), ColumnDefBase)
                    If CStr(e.Row("Name")) <> column.Caption Then
                        column.Caption = CStr(e.Row("Name"))
                    End If
                    ' This is raised even when the name is unchanged, so other edits to the
                    ' profile row also refresh the column.
                    OnColumnModified(e.Row("ID"))

                Case DBEngine.eRowAction.Delete
                    Dim column As IEntityView.Column = GetColumn(e.Row("ID"))
                    RemoveColumnDef(column)
            End Select
        End Sub

        ''' <summary>
        ''' A new facility is shown only if it passes the current filters, and any modification
        ''' refreshes only the name cell.
        ''' </summary>
        Private Sub OnFacilityModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _facilityTable.RowUpdated
            Dim rkey As Object = e.Row("ID")
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    If PassesAllFilters(rkey) Then
                        OnEntityAdded(rkey)
                    End If
                Case DBEngine.eRowAction.Modify
                    OnCellModified(rkey, NameColumnKey)
                Case DBEngine.eRowAction.Delete
                    OnEntityDeleted(rkey)
            End Select
        End Sub

        Private Sub OnExclusionModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _exclusionTable.RowUpdated
            ' Any change to an exclusion row refreshes the checkbox cell it pairs.
            OnCellModified(e.Row("FacilityID"), e.Row("ThreatProfileID"))
        End Sub
    End Class

End Module
End Namespace
