' Gives each row inserted into the watched table a SortOrder one above the highest value assigned
' so far.
Imports Dravotix.ReNCAT.SolverInterface
Imports DBEngine

Public Class SortOrderManager
  Implements IDbMonitor

  Private WithEvents _observedTable As DBTable
  Private _maxSortOrder As Integer

  Public Sub New(table As DBTable)
    Me._observedTable = table
    ' The counter starts at the maximum among non-deleted rows, or 0 for an empty table, so the
    ' first insert gets 1.
    Me._maxSortOrder = If(table.ActiveRows.Any(), table.ActiveRows.Max(Function(r) CInt(r("SortOrder"))), 0)
  End Sub

  Private Sub OnRowModified(sender As Object, e As DBRowUpdateEventArgs) Handles _observedTable.RowUpdated

    If e.Row.Table.DataSet.IsProcessingUndoRedo Then Return  ' No need to update sort orders if an Undo/Redo is being processed.

    ' Only inserts are handled, so deletes never lower _maxSortOrder.
    Select Case e.Action
      Case eRowAction.Insert
        _maxSortOrder += 1
        e.Row("SortOrder") = _maxSortOrder
    End Select
  End Sub

  Public Sub Close() Implements IDbMonitor.Close
    Me._observedTable = Nothing
  End Sub
End Class
