' Presents a grid where each row is an entity from a row table, the first column is that entity's
' Name, and every further column is one value column repeated under each group of a group table.
' Column definitions are built once from the group table's lookup keys, then added, removed or
' renamed as group rows change. Cell reads and writes find the active value-table row that matches
' both the row key and the cell's group, then use the value column's index within it. Edits are
' wrapped in undo groupings on all three datasets, and row events from the three tables are
' relayed as entity, column or cell notifications.
Imports DBEngine

Namespace DBEntityUI
    ''' <summary>
    ''' This view handles values indexed by one row-entity x one grouping-entity x one or more value columns.
    ''' This is not the same as the GroupedColumnXDView, which handles one-to-many-relationshiped columns.
    ''' In this table, both the row-entity and group-entity are assumed to be many-to-many relationshiped 
    ''' to the value-columns.
    ''' </summary>
    Public Class GroupedColumn2DView
        Inherits AbstractEntityView

        Public Sub New(rowEntityColumn As DBColumn, valueColumns As DBColumn(), groupColumn As DBColumn, Optional filterValueColumnDataMaps As Boolean = True)
            ' The column definitions must be passed to the base constructor before any field is
            ' set, so they are built by a shared function that takes the constructor arguments
            ' directly.
            MyBase.New(GroupedColumn2DView.GenerateColumnDefs(rowEntityColumn, valueColumns, groupColumn, filterValueColumnDataMaps))
            _filterColumnDataMaps = filterValueColumnDataMaps
            _rowColumn = rowEntityColumn
            _groupColumn = groupColumn
            _valueColumns = valueColumns
            ' The row and group columns are foreign keys, and the tables they reference become the
            ' row and group tables. The value table is taken from the first value column, so
            ' valueColumns must not be empty.
            _rowTable = _rowColumn.ForeignKeyColumn.Table
            _valueTable = valueColumns.First.Table
            _groupTable = groupColumn.ForeignKeyColumn.Table
        End Sub

        Public Overrides Sub BeginModificationSet()
            ' Opens an undo grouping on each table's dataset so that one edit spanning several
            ' tables can be undone as a unit. Every call must be paired with EndModificationSet.
            _rowTable.DataSet.BeginUndoGrouping()
            _groupTable.DataSet.BeginUndoGrouping()
            _valueTable.DataSet.BeginUndoGrouping()
        End Sub

        Public Overrides Sub EndModificationSet()
            _rowTable.DataSet.EndUndoGrouping()
            _groupTable.DataSet.EndUndoGrouping()
            _valueTable.DataSet.EndUndoGrouping()
        End Sub

        ''' <summary>
        ''' Adds only a row-table row and creates no value rows. Until value rows exist, the new
        ''' entity's value cells read Nothing and SetCellValue returns False for them.
        ''' </summary>
        Public Overrides Function AddNewEntity() As Object
            Dim new_row As DBRow = _rowTable.NewRow
            _rowTable.AddRow(new_row)
            Return new_row("ID")
        End Function

        ''' <summary>
        ''' Keys not found in the row table are ignored. Dependent value rows are deleted before the
        ''' entity row, and both deletions fall inside one modification set so they are undone
        ''' together.
        ''' </summary>
        Public Overrides Sub DeleteEntity(rkey As Object)
            If _rowTable.Lookups.ContainsKey(rkey) Then
                BeginModificationSet()

                For Each row As DBRow In _valueTable.Rows.Where(Function(row2 As DBRow) row2(_rowColumn.Index) = rkey)
                    row.DeleteRow()
                Next
                _rowTable.Lookups(rkey).DeleteRow()
                EndModificationSet()
            End If
        End Sub

        Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
            Get
                ' Exposes only active row-table rows, keyed by their ID.
                Return DbUtilities.ActiveRows(_rowTable).Select(Function(row As DBRow) row("ID"))
            End Get
        End Property

        ''' <summary>
        ''' Identifies a value cell's column by pairing a group key with a value column index.
        ''' GetCellRow uses Group to choose the value row, and GetCellValue and SetCellValue use
        ''' Column to choose the field.
        ''' </summary>
        Private Structure ColumnKey
            Public Group As Object
            Public Column As Object
            Public Sub New(group_key As Object, column_key As Object)
                Me.Group = group_key
                Me.Column = column_key
            End Sub
        End Structure

        Protected Shared Iterator Function GenerateColumnDefs(rowEntityColumn As DBColumn, valueColumns As DBColumn(), groupColumn As DBColumn, filterDataMaps As Boolean) As IEnumerable(Of IEntityView.Column)
            ' The name column always comes first. It is keyed by the NAME_COL_KEY sentinel and
            ' given a blank group heading.
            Yield New ColumnDefBase() With {
                .Key = NAME_COL_KEY,
                .Caption = rowEntityColumn.Caption,
                .GroupName = " ",
                .DataType = GetType(String),
                .AllowEditing = True
               }

            Dim par_table As DBTable = rowEntityColumn.ForeignKeyColumn.Table
            Dim grp_table As DBTable = groupColumn.ForeignKeyColumn.Table
            Dim val_table As DBTable = valueColumns.First.Table

            ' Yields one column per value column for each group key. With 3 groups and 2 value
            ' columns, the total is 1 + 3 × 2 = 7 columns.
            For Each grp_key As Integer In grp_table.Lookups.Keys
                For Each colX As DBColumn In valueColumns
                    Yield CreateColumnDef(grp_key, groupColumn, colX, filterDataMaps)
                Next
            Next
        End Function

        Private Shared Function CreateColumnDef(grp_key As Object, groupColumn As DBColumn, valueColumn As DBColumn, filterDataMaps As Boolean) As ColumnDefBase
            Dim valueColumnDef As ColumnDefBase = New ColumnDefBase() With {
                .Key = New ColumnKey(grp_key, valueColumn.Index),
                .Caption = valueColumn.Caption,
                .Description = valueColumn.Description,
                .GroupName = groupColumn.ForeignKeyColumn.Table.Lookups(grp_key)("Name")
            }
            ' A value column that is a foreign key gets a DataMap so its cells display and choose
            ' names of referenced rows.
            If valueColumn.ForeignKeyColumn IsNot Nothing Then
                Dim f_table As DBTable = valueColumn.ForeignKeyColumn.Table
                Dim grp_table As DBTable = groupColumn.ForeignKeyColumn.Table
                ' Looks for a column in the referenced table that itself points to the group
                ' table, which lets the options be narrowed to one group.
                Dim f_group_col As DBColumn = f_table.Columns.Where(Function(c As DBColumn) c.ForeignKeyColumn IsNot Nothing AndAlso c.ForeignKeyColumn.Table Is grp_table).FirstOrDefault
                ' When filtering applies, the map holds only referenced rows whose group column
                ' equals this group key, mapping ID to Name. For example, columns under group 5
                ' list only options tied to group 5. The dictionary is built once, so referenced
                ' rows added later do not appear in it.
                If filterDataMaps AndAlso f_group_col IsNot Nothing Then
                    valueColumnDef.DataMap = f_table.Rows.Where(Function(r As DBRow) r(f_group_col.Index) = grp_key).ToDictionary(Of Object, Object)(Function(r As DBRow) As Object
                                                                                                                                           Return r("ID")
                                                                                                                                       End Function, Function(r As DBRow) As Object
                                                                                                                                                         Return r("Name")
                                                                                                                                                     End Function)
                Else
                    ' Without filtering or a group link, the map covers the whole referenced
                    ' table.
                    valueColumnDef.DataMap = New RowToColStringMap(valueColumn.ForeignKeyColumn.Table, valueColumn.Table)
                End If
            End If
            Return valueColumnDef
        End Function

        Private Function GetCellRow(rkey As Object, ckey As Object) As DBRow
            ' The name column has no value row behind it.
            If ckey Is NAME_COL_KEY Then
                Return Nothing
            End If
            Dim cellKey As ColumnKey = CType(ckey, ColumnKey)
            ' Scans the active value rows for the first one matching both the row key and the
            ' cell's group. Returns Nothing when that pair has no row.
            Return DbUtilities.ActiveRows(_valueTable).Where(Function(row As DBRow) row(_rowColumn.Index) = rkey AndAlso row(_groupColumn.Index) = cellKey.Group).FirstOrDefault()
        End Function

        Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
            If ckey Is NAME_COL_KEY Then
                ' A Nothing row key yields Nothing rather than a lookup.
                If rkey IsNot Nothing Then
                    Return _rowTable.Lookups(CInt(rkey))("Name")
                End If
                Return Nothing
            End If
            Dim r As DBRow = GetCellRow(rkey, ckey)
            Dim col_key As ColumnKey = CType(ckey, ColumnKey)
            If r IsNot Nothing Then
                Return r.Item(col_key.Column)
            End If
            Return Nothing
        End Function


        Public Overrides Function SetCellValue(r As Object, c As Object, value As Object) As Boolean
            If c Is NAME_COL_KEY Then
                Dim row As DBRow = _rowTable.Lookups(CInt(r))
                If row Is Nothing Then
                    Return False
                End If
                DbUtilities.Update(row, _rowTable.Columns("Name").Index, value)
                Return True
            End If
            Dim master_row As DBRow = GetCellRow(r, c)
            ' Value cells are updated only in an existing value row. A missing row/group pair
            ' returns False, and no row is created for it.
            If master_row Is Nothing Then
                Return False
            End If
            Dim ckey As ColumnKey = CType(c, ColumnKey)

            DbUtilities.Update(master_row, ckey.Column, value)
            Return True
        End Function

        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below attach once the constructor assigns the
        ''' tables.
        ''' </summary>
        Private WithEvents _rowTable As DBEngine.DBTable
        Private WithEvents _groupTable As DBEngine.DBTable
        Private WithEvents _valueTable As DBEngine.DBTable
        Private _rowColumn, _groupColumn As DBEngine.DBColumn
        Private _valueColumns As DBEngine.DBColumn()

        ''' <summary>
        ''' Shared sentinel compared by reference, which separates the name column from ColumnKey
        ''' keys.
        ''' </summary>
        Private Shared NAME_COL_KEY As Object = New Object
        Private _filterColumnDataMaps As Boolean = True

        ''' <summary>
        ''' Row additions and deletions become entity notifications. Any update is reported as a
        ''' change to that entity's name cell.
        ''' </summary>
        Private Sub OnRowTableModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _rowTable.RowUpdated
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    OnEntityAdded(e.Row("ID"))
                Case DBEngine.eRowAction.Delete
                    OnEntityDeleted(e.Row("ID"))
                Case DBEngine.eRowAction.Update
                    OnCellModified(e.Row("ID"), NAME_COL_KEY)
            End Select
        End Sub

        Private Sub OnGroupTableModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _groupTable.RowUpdated
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    For Each valueColumn As DBColumn In _valueColumns
                        ' The new group's key is read from the column the group foreign key
                        ' references, matching the keys GenerateColumnDefs used.
                        Dim newColumnDef As ColumnDefBase = CreateColumnDef(e.Row.Item(_groupColumn.ForeignKeyColumn.Index), _groupColumn, valueColumn, _filterColumnDataMaps)
                        AddColumnDef(newColumnDef)
                    Next
                Case DBEngine.eRowAction.Delete
                    For Each valueColumn As DBColumn In _valueColumns
                        For Each columnToRemove In Columns.Where(Function(col) col.Key IsNot NAME_COL_KEY AndAlso CType(col.Key, ColumnKey).Group = e.Row(_groupColumn.ForeignKeyColumn.Index))
                            RemoveColumnDef(columnToRemove)
                        Next
                    Next
                Case DBEngine.eRowAction.Update
                    ' A renamed group updates the heading of every column under it, and each
                    ' affected column is announced.
                    For Each cdef As ColumnDefBase In Columns.Where(Function(col) col.Key IsNot NAME_COL_KEY AndAlso CType(col.Key, ColumnKey).Group = e.Row(_groupColumn.ForeignKeyColumn.Index))
                        cdef.GroupName = e.Row("Name")
                        OnColumnModified(cdef.Key)
                    Next
            End Select
        End Sub

        Private Sub OnValueTableModified(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _valueTable.RowUpdated
            ' Only value-row updates are relayed. Because the event does not say which group or
            ' field changed, every non-name cell of the affected entity is reported as modified.
            If e.Action = eRowAction.Update Then
                Dim row_key As Object = e.Row(_rowColumn.Index)
                For Each col_key In Columns.Where(Function(col) Not col.Key Is NAME_COL_KEY).Select(Function(col) col.Key)
                    OnCellModified(row_key, col_key)
                Next
            End If
        End Sub
    End Class
End Namespace
