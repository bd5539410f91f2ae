' Builds a grid form with one row for each active population block and one column for each service
' flagged HasPerBlockWeights, where each cell shows the weight stored in a sparse weight table
' keyed by block and service. Reading a cell finds the matching weight row. Writing a cell adds,
' updates or deletes that row. Handlers on the block, service and weight tables keep the grid's
' rows, columns and cells in step with changes. A one-entry cache of the last block/service pair
' and its row is shared by reads, writes and the weight-table handler, so repeated access to one
' cell skips the table scan.
Imports DBEngine

Namespace Screens
Friend Module PerBlockServiceWeights
    Public Function CreateForm(dataSet As DBDataSet) As UIForm
        Dim view As New SparseWeightView(dataSet)
        Dim form As New frmSingleEntityGrid(view)
        form.Text = "Per-Block Service Weights"
        Return form
    End Function

    Private Class SparseWeightView
        Inherits AbstractEntityView

        ''' <summary>
        ''' These are declared WithEvents so the Handles clauses below subscribe to each table's
        ''' RowUpdated event once the constructor assigns them.
        ''' </summary>
        Private WithEvents _serviceTable As DBTable
        Private WithEvents _blockTable As DBTable
        Private WithEvents _weightTable As DBTable

        ''' <summary>
        ''' Column positions are resolved once here, so the scan in GetWeightRow can index each row
        ''' by position instead of by name.
        ''' </summary>
        Private ReadOnly _svcColIndex As Integer
        Private ReadOnly _blockColIndex As Integer

        ''' <summary>
        ''' A key pair of -1 means the cache is empty. A matching pair whose row is Nothing makes
        ''' GetWeightRow report no row without scanning.
        ''' </summary>
        Private _cachedBlockID As Integer = -1
        Private _cachedServiceID As Integer = -1
        Private _cachedRow As DBRow = Nothing

        ''' <summary>
        ''' The name column's key is a unique object compared with Is, so it can never collide with
        ''' an integer service ID used as a column key.
        ''' </summary>
        Private Shared NAME_COL_KEY As New Object

        Public Sub New(dataSet As DBDataSet)
            ' GenerateInitialColumns is Shared because it runs before any fields are set, so it
            ' reads the services table straight from dataSet.
            MyBase.New(GenerateInitialColumns(dataSet))

            _serviceTable = dataSet.Tables("iFacilityServices")
            _blockTable = dataSet.Tables("iPopulationBlocks")
            _weightTable = dataSet.Tables("iBlockServiceWeights")

            _svcColIndex = _weightTable.Columns("ServiceID").Index
            _blockColIndex = _weightTable.Columns("BlockID").Index

            ' The block-name column is the first one GenerateInitialColumns yields, so one fixed
            ' column pins it.
            FixedColumnCount = 1 ' Block name
            ExtendFinalColumn = False
            ' Rows come only from the block table, which is why DeleteEntity and AddNewEntity
            ' below do nothing.
            CanAddRemoveEntities = False
            DeleteabilityType = RowDeletabilityType.NotDeletable
            Caption = "Per-Block Service Weights"
            EntityName = "Weight"
        End Sub

        Private Shared Function CreateColumnForServiceRow(serviceRow As DBRow) As ColumnDefBase
            ' The key is the service ID as read from the row. GetCellValue, SetCellValue and
            ' GetServiceGridColumn convert it back with CInt.
            Return New ColumnDefBase() With {
                .Key = serviceRow("ID"),
                .Caption = CStr(serviceRow("Name")),
                .Description = $"Weights for {serviceRow("Name")}",
                .GroupName = Nothing,
                .DataType = GetType(Double)
                }
        End Function

        Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
            Get
                ' Row keys are block IDs, which the cell accessors convert back with CInt.
                Return DbUtilities.ActiveRows(_blockTable).Select(Function(blockRow) blockRow("ID"))
            End Get
        End Property

        Public Overrides Sub DeleteEntity(rkey As Object)
        End Sub

        Public Overrides Sub BeginModificationSet()
            ' Grouping lets a multi-cell edit undo as one step, so every Begin must be matched by
            ' EndModificationSet.
            _weightTable.DataSet.BeginUndoGrouping()
        End Sub

        Public Overrides Sub EndModificationSet()
            _weightTable.DataSet.EndUndoGrouping()
        End Sub

        Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
            Dim blockID As Integer = CInt(rkey)
            If ckey Is NAME_COL_KEY Then
                Return _blockTable.Lookups.Item(blockID)("Name")
            Else
                Dim serviceID As Integer = CInt(ckey)
                Dim row As DBRow = GetWeightRow(blockID, serviceID)
                ' A block/service pair with no weight row shows as an empty cell rather than zero.
                Return If(row Is Nothing, Nothing, row("Weight"))
            End If
        End Function

        Public Overrides Function SetCellValue(rkey As Object, ckey As Object, value As Object) As Boolean
            If ckey Is NAME_COL_KEY Then Return False

            Dim blockID As Integer = CInt(rkey)
            Dim serviceID As Integer = CInt(ckey)
            Dim weightRow As DBRow = GetWeightRow(blockID, serviceID)
            ' Setting Nothing deletes the weight row, which keeps the table sparse. Clearing a
            ' cell that is already empty changes nothing but still returns True.
            If value Is Nothing Then
                If weightRow IsNot Nothing Then
                    weightRow.DeleteRow()
                    ' The cached keys are cleared too, so a later lookup of this cell scans the
                    ' table and finds a row that undo has restored.
                    If weightRow Is _cachedRow Then
                        _cachedRow = Nothing
                        _cachedBlockID = -1
                        _cachedServiceID = -1
                    End If
                End If
            Else
                If weightRow Is Nothing Then
                    ' The cache is filled before AddRow. For example, a first edit of block 3
                    ' under service 7 makes (3,7) the cache entry, and the RowAdded handler then
                    ' re-stores the same row and refreshes that cell.
                    weightRow = _weightTable.NewRow()
                    _cachedRow = weightRow
                    _cachedBlockID = blockID
                    _cachedServiceID = serviceID
                    weightRow("BlockID") = blockID
                    weightRow("ServiceID") = serviceID
                    weightRow("Weight") = value
                    _weightTable.AddRow(weightRow)
                Else
                    DbUtilities.Update(weightRow, "Weight", value)
                End If
            End If
            Return True
        End Function

        Public Overrides Function AddNewEntity() As Object
            Return Nothing
        End Function

        Private Function GetWeightRow(blockID As Integer, serviceID As Integer) As DBRow
            ' A hit needs both IDs to match the last pair. If that cached row has since been
            ' deleted, Nothing is returned while the keys stay set, so no scan happens.
            If blockID = _cachedBlockID AndAlso serviceID = _cachedServiceID Then
                If _cachedRow?.RowState = eRowState.Deleted Then _cachedRow = Nothing
                Return _cachedRow
            End If
            ' On a miss, the active weight rows are scanned linearly and the first match is
            ' returned. The scan result is not stored in the cache.
            Return DbUtilities.ActiveRows(_weightTable).FirstOrDefault(Function(row) CInt(row(_blockColIndex)) = blockID AndAlso CInt(row(_svcColIndex)) = serviceID)
        End Function

        Private Function GetServiceGridColumn(serviceID As Integer) As IEntityView.Column
            ' The name column is excluded first, so CInt is never applied to its object key.
            Return Columns.FirstOrDefault(Function(c) c.Key IsNot NAME_COL_KEY AndAlso CInt(c.Key) = serviceID)
        End Function

        ''' <summary>
        ''' Adding or deleting a block adds or removes a grid row. Any other cell change in a block
        ''' row refreshes only that block's name cell.
        ''' </summary>
        Private Sub OnBlockTableModified(sender As Object, e As DBRowUpdateEventArgs) Handles _blockTable.RowUpdated
            Select Case e.Action
                Case eRowAction.RowAdded
                    OnEntityAdded(e.Row("ID"))
                Case eRowAction.RowDeleted
                    OnEntityDeleted(e.Row("ID"))
                Case eRowAction.CellModified
                    OnCellModified(e.Row("ID"), NAME_COL_KEY)
            End Select
        End Sub

        Private Sub OnServiceTableModified(sender As Object, e As DBRowUpdateEventArgs) Handles _serviceTable.RowUpdated
            ' Column changes are skipped while undo or redo is running.
            If e.Row.Table.DataSet.IsProcessingUndoRedo Then Return

            Select Case e.Action
                Case eRowAction.RowAdded
                    ' Only services flagged for per-block weights get a column. An unflagged new
                    ' service gets none until its flag is set.
                    If CBool(e.Row("HasPerBlockWeights")) Then
                        Dim column As ColumnDefBase = CreateColumnForServiceRow(e.Row)
                        AddColumnDef(column)
                    End If
                Case eRowAction.RowDeleted
                    If GetServiceGridColumn(CInt(e.Row("ID"))) IsNot Nothing Then
                        RemoveColumnDef(GetColumn(e.Row("ID")))
                    End If
                ' There are three outcomes. If no column exists and the flag is set, a column is
                ' added. If a column exists and the flag is still set, it is renamed. If a column
                ' exists and the flag was cleared, the column is removed.
                Case eRowAction.CellModified
                    Dim serviceID As Integer = CInt(e.Row("ID"))
                    Dim column As IEntityView.Column = GetServiceGridColumn(CInt(e.Row("ID")))
                    Dim hasPerBlockWeights As Boolean = CBool(e.Row("HasPerBlockWeights"))
                    If column Is Nothing Then
                        If hasPerBlockWeights Then
                            Dim newCol As ColumnDefBase = CreateColumnForServiceRow(e.Row)
                            AddColumnDef(newCol)
                        End If
                    Else
                        If hasPerBlockWeights Then
                            ' The column definition is changed in place, so OnColumnModified must
                            ' follow for the grid to pick up the new caption.
                            With DirectCast(column, ColumnDefBase)
                                .Caption = CStr(e.Row("Name"))
                                .Description = $"Weights for {e.Row("Name")}"
                            End With
                            OnColumnModified(e.Row("ID"))
                        Else
                            RemoveColumnDef(column)
                        End If
                    End If
            End Select
        End Sub

        Private Sub OnWeightTableModified(sender As Object, e As DBRowUpdateEventArgs) Handles _weightTable.RowUpdated
            If e.Row.Table.DataSet.IsProcessingUndoRedo Then Return

            Select Case e.Action
                Case eRowAction.RowAdded, eRowAction.RowDeleted, eRowAction.CellModified
                    Dim blockID As Object = e.Row("BlockID")
                    Dim serviceID As Object = e.Row("ServiceID")
                    ' The changed row becomes the cache entry, so the GetCellValue triggered by
                    ' OnCellModified finds it without scanning. After a RowDeleted, that row is in
                    ' the Deleted state and the cell reads as empty.
                    _cachedBlockID = CInt(blockID)
                    _cachedServiceID = CInt(serviceID)
                    _cachedRow = e.Row
                    OnCellModified(blockID, serviceID)
            End Select
        End Sub

        Private Shared Iterator Function GenerateInitialColumns(dataSet As DBDataSet) As IEnumerable(Of IEntityView.Column)
            Yield New ColumnDefBase() With {
                .Key = NAME_COL_KEY,
                .Caption = "Population Block",
                .Description = "Population Block",
                .GroupName = Nothing,
                .DataType = GetType(String),
                .AllowEditing = False
                }

            ' At startup, columns are made only for active flagged services, ordered by their
            ' SortOrder values.
            For Each serviceRow As DBRow In DbUtilities.ActiveRows(dataSet.Tables("iFacilityServices")).Where(Function(row) CBool(row("HasPerBlockWeights"))).OrderBy(Function(row) CInt(row("SortOrder")))
                Yield CreateColumnForServiceRow(serviceRow)
            Next
        End Function

    End Class
End Module
End Namespace
