Imports Dravotix.ReNCAT.SolverInterface
Imports DBEngine

Public Class TableSynchronizer
  Implements IDbMonitor


  Private WithEvents _observedTable As DBTable

  Private _colsToClear As New List(Of DBColumn)
  Private _colsToDelete As New List(Of DBColumn)
  ''' <summary>
  ''' Key is the column in a synchronized table that holds the observed row's ID; value lists that
  ''' table's other index columns.
  ''' </summary>
  Private _synchronizedTables As New Dictionary(Of DBColumn, IReadOnlyList(Of DBColumn))


  'Synchronizer can watch a table and write synchronized copies to multiple secondary tables and can auto-delete specified foreign-key arrays.
  'Synchronizer synchronizes tables after the observed table, up to the next direct foreign key of the observed table.


  Public Sub New(observedTable As DBTable)
    Me._observedTable = observedTable
  End Sub

  'Specify any columns (solution coordinates) which should be set to null whenever a row is deleted from the observed table
  Public Sub AddAutoClearColumn(autoClearColumn As DBColumn)
    _colsToClear.Add(autoClearColumn)
  End Sub

  'Specify any columns (tables of values for x#) whose rows should be automatically deleted whenever a row is deleted from the observed table
  Public Sub AddAutoDeleteColumn(autoDeleteColumn As DBColumn)
    _colsToDelete.Add(autoDeleteColumn)
  End Sub

  Public Sub AddSynchronizedTable(table As DBTable)


    '1. Track down the foreign key column that links this table to the observed table.
    '2. Add any intermediate table to a list of secondary index columns.

    Dim indexColumn = table.Columns.First(Function(c) (Not c.ForeignKeyColumn Is Nothing AndAlso c.ForeignKeyColumn.Table Is Me._observedTable))  'SolVars.FK_SolutionID -> Solutions.ID
    ' The secondary index columns are the unbroken run of foreign-key columns starting at the
    ' first one, minus the link column. Columns ID, FK_SolutionID, FK_VarID, Value give
    ' [FK_VarID].
    Dim secondaryIndexColumns As List(Of DBColumn) = table.Columns.SkipWhile(Function(c) c.ForeignKeyColumn Is Nothing).TakeWhile(Function(c) Not c.ForeignKeyColumn Is Nothing).Where(Function(c) Not c Is indexColumn).ToList()
    ' Adding a table whose link column is already registered throws, because the dictionary key
    ' must be unique.
    Me._synchronizedTables.Add(indexColumn, secondaryIndexColumns)

  End Sub

  Public Sub AddSynchronizedTable(table As DBTable, observerColumnName As String, otherIndexColumnNames As IEnumerable(Of String))


    Dim otherIndexColumns = otherIndexColumnNames.Select(Function(cname) table.Columns(cname)).ToList()
    Me._synchronizedTables.Add(table.Columns(observerColumnName), otherIndexColumns)

  End Sub


  Private Sub OnRowChanged(sender As Object, e As DBRowUpdateEventArgs) Handles _observedTable.RowUpdated

    If e.Row.Table.DataSet.IsProcessingUndoRedo Then Return  ' No need to synchronize tables if an Undo/Redo is being processed.

    With e.Row.Table
      Select Case e.Action

        Case eRowAction.Insert

          Dim newEntityID = CInt(e.Row("ID"))

          For Each kvp In Me._synchronizedTables

            CreateMultiEntityRows(newEntityID, kvp.Key, kvp.Value)

          Next kvp

        Case eRowAction.Delete

          Dim deletedEntityID = CInt(e.Row("ID"))

          'Delete any synchronized copies
          For Each kvp In Me._synchronizedTables

            'Delete all rows in synchronized tables
            For Each row In ActiveRows(kvp.Key.Table).Where(Function(r) r(kvp.Key.Index).Equals(deletedEntityID))
              row.DeleteRow()
            Next row

          Next kvp


          'Delete all rows in specified FK arrays and NULL out specified columns
          For Each col In Me._colsToDelete
            For Each row As DBRow In ActiveRows(col.Table).Where(Function(r) r(col.Index).Equals(deletedEntityID))
              row.DeleteRow()
            Next row
          Next col

          Dim updatedValues As New DBColumnValues()
          For Each col In Me._colsToClear
            ' One value set is reused, so it is cleared to update only the current column.
            updatedValues.Clear()
            updatedValues(col.Index) = Nothing

            ' The null check comes first because cells already cleared hold Nothing, and calling
            ' Equals on them would throw.
            For Each row As DBRow In ActiveRows(col.Table).Where(Function(r) Not (r(col.Index) Is Nothing) AndAlso r(col.Index).Equals(deletedEntityID))
              row.UpdateRow(updatedValues)
            Next row
          Next col

      End Select
    End With
  End Sub

  ''' <summary>
  ''' Creates one row per combination of active IDs in the tables the other index columns reference.
  ''' Tables with 3 and 4 active rows give 12 rows. With no other index columns, one row is created.
  ''' If any referenced table is empty, none are.
  ''' </summary>
  Private Sub CreateMultiEntityRows(newEntityID As Integer, entityColumn As DBColumn, otherIndexedColumns As IReadOnlyList(Of DBColumn))

    Dim template = entityColumn.Table.NewRow()
    template(entityColumn.Index) = newEntityID
    FillAndCreateRows(template, otherIndexedColumns, otherIndexedColumns.Count)

  End Sub

  Private Sub FillAndCreateRows(templateRow As DBRow, fkColsToFill As IReadOnlyList(Of DBColumn), remainingColumnCount As Integer)

    If remainingColumnCount = 0 Then

      ' The template is overwritten on every iteration, so a row built from it is added here and
      ' the template itself is never added.
      Dim newRow = templateRow.Table.NewRow(templateRow)

      newRow.Table.AddRow(newRow)

      Return

    End If

    ' Columns are filled from last to first, one recursion level each.
    Dim currentColumn = fkColsToFill(remainingColumnCount - 1)

    For Each otherID In ActiveRows(currentColumn.ForeignKeyColumn.Table).Select(Function(r) r("ID"))

      templateRow(currentColumn.Index) = otherID

      FillAndCreateRows(templateRow, fkColsToFill, remainingColumnCount - 1)

    Next otherID

  End Sub

  Public Sub Close() Implements IDbMonitor.Close

    Me._observedTable = Nothing
    Me._colsToClear = Nothing
    Me._colsToDelete = Nothing
    Me._synchronizedTables = Nothing

  End Sub
End Class
