' Presents a two-dimensional grid over three tables. The rows are the entities referenced by one
' foreign key column, the columns are the entities referenced by another, and each cell is the
' value column of the value-table row that matches both keys. Column definitions are generated at
' construction: a fixed name column first, then one per active column-entity row. After that,
' handlers on each table's RowUpdated event keep the view in step. Entities cannot be added,
' removed or reordered through the view.
Imports DBEngine

Namespace DBEntityUI
  Public Class EntityGrid2DView
    Inherits AbstractEntityView

    Public Sub New(ByVal rowEntityColumn As DBColumn, ByVal colEntityColumn As DBColumn, ByVal valueColumn As DBColumn, Optional ByVal columnOrderComparer As IComparer(Of DBRow) = Nothing)

      ' GenerateColumnDefs is shared because it runs inside the base constructor call, before any
      ' of this instance's fields are assigned.
      MyBase.New(GenerateColumnDefs(valueColumn, colEntityColumn.ForeignKeyColumn.Table, columnOrderComparer))

      _rowColumn = rowEntityColumn
      _rowTable = _rowColumn.ForeignKeyColumn.Table

      _colColumn = colEntityColumn
      _colTable = _colColumn.ForeignKeyColumn.Table

      _valueColumn = valueColumn
      _valueTable = _valueColumn.Table

      CanAddRemoveEntities = False
      CanChangeEntityOrder = False

      ' Pins the name column, which GenerateColumnDefs always yields first, so it stays in place
      ' while the grid scrolls.
      Me.FixedColumnCount = 1
    End Sub

    Public Sub New(ByVal rowEntityColumn As DBColumn, ByVal colEntityColumn As DBColumn, ByVal valueColumn As DBColumn, ByVal columnCallback As ColumnAddingEventHandler, Optional ByVal columnOrderComparer As IComparer(Of DBRow) = Nothing)

      ' Starts with no columns and adds each definition separately, so that ColumnAdding fires
      ' once per column and the callback can act on it.
      MyBase.New(New IEntityView.Column() {})

      _rowColumn = rowEntityColumn
      _rowTable = _rowColumn.ForeignKeyColumn.Table

      _colColumn = colEntityColumn
      _colTable = _colColumn.ForeignKeyColumn.Table

      _valueColumn = valueColumn
      _valueTable = _valueColumn.Table

      CanAddRemoveEntities = False
      CanChangeEntityOrder = False

      'Build the column defs
      AddHandler ColumnAdding, columnCallback
      For Each c As IEntityView.Column In GenerateColumnDefs(valueColumn, colEntityColumn.ForeignKeyColumn.Table, columnOrderComparer)
        Me.AddColumnDef(c)
      Next
      ' Detaching here means the callback runs only during construction, not for columns added
      ' later by OnColumnTableModified.
      RemoveHandler ColumnAdding, columnCallback

    End Sub

    Public Property RowSorter As IComparer(Of DBRow) = Nothing

    Public Overrides Sub BeginModificationSet()
      ' Groups the edits into one undo step in the value table's data set, so it must be paired
      ' with EndModificationSet.
      _valueTable.DataSet.BeginUndoGrouping()
    End Sub

    Public Overrides Sub EndModificationSet()
      _valueTable.DataSet.EndUndoGrouping()
    End Sub

    Public Overrides Function AddNewEntity() As Object
      Throw New NotImplementedException
    End Function

    Public Overrides Sub DeleteEntity(ByVal rkey As Object)
      Throw New NotImplementedException
    End Sub

    Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
      Get

        If Me.RowSorter IsNot Nothing Then
          ' Row order is chosen in this order: RowSorter if set, then an integer SortOrder column,
          ' then the order ActiveRows returns. Keys are the rows' ID values.
          Return DbUtilities.ActiveRows(_rowTable).OrderBy(Function(r) r, Me.RowSorter).Select(Function(row) row("ID"))
        Else
          'Check if the rows have a sort order column
          If _rowTable.Columns.ContainsName("SortOrder") Then
            Return DbUtilities.ActiveRows(_rowTable).OrderBy(Function(row) CInt(row("SortOrder"))).Select(Function(row) row("ID"))
          Else
            'Just rely on the database to return rows in the order they were added
            Return DbUtilities.ActiveRows(_rowTable).Select(Function(row) row("ID"))
          End If
        End If
      End Get
    End Property

    ''' <summary>
    ''' A sentinel compared by reference with Is, so no ID value taken from a row can ever equal it.
    ''' </summary>
    Private Shared NAME_COL_KEY As New Object()

    Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object

      ' The name column reads the row entity's Name through its integer ID and yields Nothing for
      ' a null row key.
      If ckey Is NAME_COL_KEY Then
        'This is the same as the row header caption
        Return If(rkey Is Nothing, Nothing, _rowTable.Lookups(CInt(rkey))("Name"))
      End If

      Dim row = GetCellRow(rkey, ckey)
      ' Nothing when no value row exists for this row and column pair.
      Return If(row Is Nothing, Nothing, row(_valueColumn.Index))
    End Function

    Public Overrides Function SetCellValue(r As Object, c As Object, value As Object) As Boolean
      Dim row = GetCellRow(r, c)
      ' No value row is created for a missing pair. The name column also lands here, so names
      ' cannot be edited through the grid.
      If row Is Nothing Then Return False
      DbUtilities.Update(row, _valueColumn.Index, value)
      Return True
    End Function

    Dim _rowColumn As DBColumn
    Dim _colColumn As DBColumn
    Dim _valueColumn As DBColumn

    Private Function GetCellRow(rkey As Object, ckey As Object) As DBRow
      If ckey Is NAME_COL_KEY Then
        Return Nothing
      End If

      ' Scans all active value rows for every call. For example, rkey 3 and ckey 7 match the first
      ' row whose row column is 3 and whose column column is 7; any later duplicates are ignored.
      Return DbUtilities.ActiveRows(_valueTable).FirstOrDefault(Function(r) CInt(r(_rowColumn.Index)) = CInt(rkey) AndAlso CInt(r(_colColumn.Index)) = CInt(ckey))
    End Function

    Private Shared Function CreateColumnForEntity(ByVal columnEntityRow As DBRow, ByVal valColumn As DBColumn) As TableEntityView.DBColumnDef
      ' The Key is the ID, so GetColumn(e.Row("ID")) in OnColumnTableModified can find this
      ' definition again.
      Return New TableEntityView.DBColumnDef(valColumn) With {
        .Key = columnEntityRow("ID"),
        .Caption = CStr(columnEntityRow("Name")),
        .Description = CStr(columnEntityRow("Name")),
        .GroupName = Nothing}
    End Function

    'When the row table is modified, send an appropriate event
    Private Sub OnRowTableModified(ByVal sender As Object, ByVal e As DBEngine.DBRowUpdateEventArgs) Handles _rowTable.RowUpdated
      ' Any modification of an entity row is reported as a change to its name cell, because that
      ' is the only row-table value the grid shows.
      Select Case e.Action
        Case DBEngine.eRowAction.Added
          OnEntityAdded(e.Row("ID"))
        Case DBEngine.eRowAction.Deleted
          OnEntityDeleted(e.Row("ID"))
        Case DBEngine.eRowAction.Modified
          OnCellModified(e.Row("ID"), NAME_COL_KEY)
      End Select
    End Sub

    Private Sub OnColumnTableModified(ByVal sender As Object, ByVal e As DBEngine.DBRowUpdateEventArgs) Handles _colTable.RowUpdated
      Select Case e.Action
        Case DBEngine.eRowAction.Added
          AddColumnDef(CreateColumnForEntity(e.Row, _valueColumn))
        Case DBEngine.eRowAction.Deleted
          RemoveColumnDef(GetColumn(e.Row("ID")))
        Case DBEngine.eRowAction.Modified
          ' Updates the existing definition in place rather than replacing it, then raises the
          ' column-modified notification.
          With CType(GetColumn(e.Row("ID")), ColumnDefBase)
            .Caption = CStr(e.Row("Name"))
            .Description = CStr(e.Row("Name"))
          End With

          OnColumnModified(e.Row("ID"))
        Case Else
          'Do Nothing
      End Select
    End Sub

    'When a value row is modified, report its cell
    Private Sub OnValueTableModified(ByVal sender As Object, ByVal e As DBEngine.DBRowUpdateEventArgs) Handles _valueTable.RowUpdated
      ' Only edits are reported; adding or deleting a value row raises nothing here.
      If e.Action = DBEngine.eRowAction.Modified Then OnCellModified(e.Row(_rowColumn.Index), e.Row(_colColumn.Index))
    End Sub

    ''' <summary>
    ''' WithEvents makes the Handles clauses attach whenever the constructor assigns these fields.
    ''' </summary>
    Private WithEvents _rowTable As DBTable
    Private WithEvents _colTable As DBTable
    Private WithEvents _valueTable As DBTable

    ''' <summary>
    ''' An iterator, so ActiveRows is read only when the caller enumerates it, and the yield order
    ''' is the column order.
    ''' </summary>
    Protected Shared Iterator Function GenerateColumnDefs(ByVal valColumn As DBColumn, ByVal colTable As DBTable, ByVal columnOrderComparer As IComparer(Of DBRow)) As IEnumerable(Of IEntityView.Column)

      'First the name column
      Yield New ColumnDefBase() With {.Key = NAME_COL_KEY, .Caption = " ", .GroupName = " ", .DataType = GetType(String), .AllowEditing = False}

      'Next the normal columns
      Dim columnEntitiies
      If columnOrderComparer IsNot Nothing Then
        columnEntitiies = DbUtilities.ActiveRows(colTable).OrderBy(Function(r) r, columnOrderComparer)
      Else
        'Check if the colun table has sort order
        If colTable.Columns.ContainsName("SortOrder") Then
          columnEntitiies = DbUtilities.ActiveRows(colTable).OrderBy(Function(row) CInt(row("SortOrder")))
        Else
          'Just rely on sorting by ID
          columnEntitiies = DbUtilities.ActiveRows(colTable)
        End If
      End If

      For Each col In columnEntitiies
        Yield CreateColumnForEntity(col, valColumn)
      Next


    End Function
  End Class
End Namespace
