' Presents a table whose rows are identified by two to four integer foreign-key columns as a dense
' grid. The visible row keys are every combination of key-table IDs that passes the view's column
' filters and any foreign-column filters, whether or not a stored row exists for that combination.
' A nested KeyManager, chosen by key count, turns stored rows into Tuple keys, splits keys back
' into their integer parts and enumerates the combinations, while _rowMap links each key to its
' stored row, if any. Cells of missing rows read as the key part or the column default. Writing a
' non-default value creates the row, and writing a default that leaves only default data deletes
' it. The constructor must build the key manager before filling _rowMap, and the entity-event
' overrides keep _rowMap in step with later adds and deletes.
Imports DBEngine

Namespace DBEntityUI
  Public Class SparseTableView
    Inherits TableEntityView

    ''' <summary>
    ''' The names in key_column_names must number 2, 3 or 4, or CreateKeyManager throws, and each
    ''' column's ForeignKeyColumn leads to the key table at the same position.
    ''' </summary>
    Sub New(data_table As DBTable, ParamArray key_column_names() As String)
      MyBase.New(data_table)

      ' Key columns are resolved by name in the order given, and that order fixes the position of
      ' each part in the row key Tuple.
      _keyColumns =
        (From col_name In key_column_names Select DataTable.Columns(col_name)).ToList()

      ' _keyTables is parallel to _keyColumns: position i holds the table referenced by key column
      ' i, and the KeyManager classes and OnKeyTableModified rely on this index pairing.
      _keyTables = (From key_col In _keyColumns Select key_col.ForeignKeyColumn.Table).ToList()

      For Each col_name In key_column_names
        ' The row key identifies the grid row, so key cells are locked against editing.
        GetColumn(col_name).AllowEditing = False
      Next

      ' Rows come from combinations of key-table IDs, not from user additions or reordering, so
      ' both operations are turned off.
      CanChangeEntityOrder = False
      CanAddRemoveEntities = False

      ' Initialize the compressed structures for managing row keys
      _keyManager = CreateKeyManager(_keyColumns.Count)

      ' Pre-cache references to every row in the data table
      For Each data_row In DataTable.Rows.Where(Function(r) r.RowState <> eRowState.Deleted)
        ' _keyManager must exist before this loop because RowToKey delegates to it; Dictionary.Add
        ' throws if two non-deleted rows share one key combination, so the table may hold at most
        ' one row per combination.
        _rowMap.Add(Me.RowToKey(data_row), data_row)
      Next

      ' Subscribe to change events from underlying tables for the key columns
      ' External code can change the data in the primary table which can affect
      ' this view
      For Each key_tbl In _keyTables
        ' Only non-null key tables get a handler, so only those tables' changes reach
        ' OnKeyTableModified.
        If key_tbl IsNot Nothing Then
          AddHandler key_tbl.RowUpdated, AddressOf OnKeyTableModified
        End If
      Next

      Me.FixedColumnCount = _keyColumns.Count
    End Sub

    Private _keyTables As List(Of DBTable)
    Private _keyColumns As List(Of DBColumn)
    ''' <summary>
    ''' Holds only stored, non-deleted rows, keyed by the Tuple from RowToKey; Tuple compares by
    ''' value, so a freshly built key finds the same entry, and combinations without a row are
    ''' simply absent.
    ''' </summary>
    Private _rowMap As New Dictionary(Of Object, DBRow)
    Private _keyManager As KeyManager

    ''' <summary>
    ''' Picks the KeyManager subclass whose Tuple arity matches key_count; any other count throws
    ''' ArgumentException, so a one-key or five-key view cannot be built.
    ''' </summary>
    Private Function CreateKeyManager(key_count As Integer) As KeyManager
      Select Case key_count
        Case 2
          Return New KeyManager2(Me)

        Case 3
          Return New KeyManager3(Me)

        Case 4
          Return New KeyManager4(Me)

        Case Else
          Throw New ArgumentException(String.Format("Unsupported number of key columns ({0}) " _
                                                    & "requested for a sparse table view",
                                                    _keyColumns.Count))
      End Select
    End Function

    ''' <summary>
    ''' The base Table under another name; the constructor and cell methods reach the stored data
    ''' through it.
    ''' </summary>
    Protected ReadOnly Property DataTable As DBTable
      Get
        Return Me.Table
      End Get
    End Property

    Public ReadOnly Property KeyTables As IReadOnlyList(Of DBTable)
      Get
        Return _keyTables
      End Get
    End Property

    Protected ReadOnly Property KeyColumns As IReadOnlyList(Of DBColumn)
      Get
        Return _keyColumns
      End Get
    End Property

    Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
      Get
        Return _keyManager.RowKeys
      End Get
    End Property

    Protected Function RowToKey(row As DBRow) As Object
      Return _keyManager.RowToKey(row)
    End Function

    ''' <summary>
    ''' Returns Nothing when no stored row exists for the combination, which GetCellValue and
    ''' SetCellValue treat as a virtual all-default row.
    ''' </summary>
    Protected Function KeyToRow(rkey As Object) As DBRow
      Dim row As DBRow = Nothing
      _rowMap.TryGetValue(rkey, row)
      Return row
    End Function

    ''' <summary>
    ''' index is the key position in constructor order; for key (3, 7), index 1 gives 7, and an
    ''' index past the last key gives 0.
    ''' </summary>
    Public Function GetRowKeyElement(rkey As Object, index As Integer) As Integer
      Return _keyManager.GetRowKeyElement(rkey, index)
    End Function

    ''' <summary>
    ''' ckey is a column index into DataTable; for a missing row a key column reads as its part of
    ''' the key and every other column as its default, so with key (3, 7) the second key column
    ''' shows 7.
    ''' </summary>
    Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
      Dim data_row = KeyToRow(rkey)
      Dim data_col = DataTable.Columns(CInt(ckey))

      If data_row Is Nothing Then
        Dim key_index = _keyColumns.IndexOf(data_col)

        If key_index >= 0 Then
          Return Me.GetRowKeyElement(rkey, key_index)
        Else
          Return data_col.DefaultValue
        End If
      End If

      Return data_row(CInt(ckey))
    End Function

    ''' <summary>
    ''' Always returns True; the write creates, updates or deletes the stored row depending on
    ''' whether a row exists and whether value equals the column default.
    ''' </summary>
    Public Overrides Function SetCellValue(rkey As Object, ckey As Object, value As Object) _
                                           As Boolean
      Dim data_row = KeyToRow(rkey)
      Dim data_col = DataTable.Columns(CInt(ckey))
      Dim new_value_is_default = Object.Equals(value, data_col.DefaultValue)

      If data_row Is Nothing Then
        If new_value_is_default Then
          'Skip because the user is just trying to set a cell to the
          'default value of a row that doesn't currently exist
          Return True
        End If

        data_row = DataTable.NewRow()

        ' Filter values are written first and key parts second, so the key parts win for any
        ' column both set and the key columns match rkey.
        ApplyFilterValuesToRow(data_row)
        ApplyKeyValuesToRow(rkey, data_row)

        DataTable.AddRow(data_row)
      End If

      ' For a row created just above, this compares against whatever NewRow and the filter and key
      ' values left in that cell.
      If Object.Equals(data_row(CInt(ckey)), value) Then
        'Skip because the user is trying to change a cell in a real row to its
        'current value which is a no-op
        Return True
      End If

      If new_value_is_default Then
        'HACK: Look for any data in the row that is explicitly set and shares
        'identity with this row other than the deliberately changed cell and
        'the relevant keys.  If the value is at the default, keys are
        'identical, and all else is default, this is actually asking to delete
        'the existing data row.
        Dim can_delete = True

        ' The row is deleted only if every column other than the edited one, the "ID" column and
        ' the key columns holds its default; if another column still holds 5 against a default of
        ' 0, the loop stops early and the cell is updated instead.
        For Each col As DBColumn In DataTable.Columns
          If col IsNot data_col AndAlso col.Name <> "ID" _
             AndAlso Not KeyColumns.Contains(col) Then

            If Not Object.Equals(data_row(col.Index), col.DefaultValue) Then
              can_delete = False
              Exit For
            End If
          End If
        Next

        If can_delete Then
          data_row.DeleteRow()
          Return True
        End If
      End If

      ' Only the edited column is sent, so the row's other columns keep their values.
      Dim update = New DBColumnValues
      update.Add(CInt(ckey), value)
      data_row.UpdateRow(update)

      Return True
    End Function

    Protected Sub ApplyKeyValuesToRow(rkey As Object, row As DBRow)
      'Pre-condition: row is a valid, connected row from DataTable
      For key_index = 0 To _keyColumns.Count - 1
        ' Writes key part i into the column of key position i, so key (3, 7) sets the first key
        ' column to 3 and the second to 7.
        row(KeyColumns(key_index).Index) = GetRowKeyElement(rkey, key_index)
      Next
    End Sub

    ''' <summary>
    ''' local_column_name picks the key position and foreign_column_name is resolved in that
    ''' position's key table; filters take effect on later enumerations of RowKeys, and nothing here
    ''' signals a visible change.
    ''' </summary>
    Public Sub AddKeyFilter(local_column_name As String, foreign_column_name As String,
                            required_value As Object)
      Dim local_col = DataTable.Columns(local_column_name)
      Dim key_index = _keyColumns.IndexOf(local_col)

      If key_index < 0 Then
        Throw New ArgumentException(String.Format("Requested keys be filtered based on " _
                                                  & "non-key column '{0}'",
                                                  local_column_name))
      End If

      _keyManager.AddKeyFilter(key_index, foreign_column_name, required_value)
    End Sub

    ''' <summary>
    ''' The key is computed from the row's own key columns; adding a second row with an existing
    ''' combination makes Dictionary.Add throw.
    ''' </summary>
    Protected Overrides Sub OnEntityAdded(row As DBRow)
      Dim rkey = RowToKey(row)
      _rowMap.Add(rkey, row)
      OnEntityModified(rkey)
    End Sub

    Protected Overrides Sub OnEntityDeleted(row As DBRow)
      Dim rkey = RowToKey(row)
      ' Remove on an absent key returns False, so deleting an untracked row leaves _rowMap
      ' unchanged.
      _rowMap.Remove(rkey)
      OnEntityModified(rkey)
    End Sub

    ''' <summary>
    ''' Forwards to the key-based OnEntityModified overload, so row and key notifications use the
    ''' same key shape.
    ''' </summary>
    Protected Overrides Sub OnEntityModified(row As DBRow)
      OnEntityModified(RowToKey(row))
    End Sub

    ''' <summary>
    ''' Only adds and deletes in a key table can change which combinations RowKeys yields; row
    ''' updates fall to Case Else and have no effect here.
    ''' </summary>
    Private Sub OnKeyTableModified(sender As Object, e As DBRowUpdateEventArgs)
      Select Case e.Action
        Case eRowAction.Add, eRowAction.Delete
          ' Rows are being added or deleted, which may affect view membership
          ' Need to check that this table still satisfies the foreign key filters on the view
          Dim key_value As Integer = CInt(e.Row("ID"))
          Dim key_table As DBTable = DirectCast(sender, DBTable)

          ' One table may back several key positions, so positions are checked until one both
          ' belongs to the sender and passes its column filter; one visible-entities change is
          ' then raised.
          For key_index = 0 To _keyTables.Count - 1
            If _keyTables(key_index) Is key_table _
               AndAlso ValuePassesColumnFilter(_keyColumns(key_index).Index, key_value) Then

              ' This was found to be an active table, and the participating ID
              ' passes the column criteria
              OnVisibleEntitiesChanged()
              Return
            End If
          Next

        Case Else
          ' Just a normal cell value change, doesn't affect membership in this table
      End Select
    End Sub

    ''' <summary>
    ''' The default order sorts by the key columns in constructor order, first key first.
    ''' </summary>
    Protected Overrides Function CreateDefaultSorter() As System.Collections.IComparer
      Return New MultiColumnEntityComparer(Me,
                                           From col In _keyColumns Select col.Name)
    End Function

    ''' <summary>
    ''' Holds the per-position foreign-column filters, and each subclass supplies the Tuple layout
    ''' and the combination enumeration for one arity.
    ''' </summary>
    Private MustInherit Class KeyManager
      Public MustOverride ReadOnly Property RowKeys As IEnumerable(Of Object)
      Public MustOverride Function RowToKey(row As DBRow) As Object
      Public MustOverride Function GetRowKeyElement(rkey As Object, index As Integer) _
        As Integer

      Protected Structure KeyColumnFilter
        Public ForeignColumnIndex As Integer
        Public RequiredValue As Object
      End Structure

      Sub New(view As SparseTableView, key_count As Integer)
        Me.View = view
        ' One slot per key position; each slot stays Nothing until AddKeyFilter adds a filter
        ' there, and KeyPassesForeignFilters reads Nothing as no restriction.
        _keyFilters = New List(Of KeyColumnFilter)(key_count - 1) {}
      End Sub

      Public Sub AddKeyFilter(key_index As Integer, foreign_col_name As String,
                              required_value As Object)
        If _keyFilters(key_index) Is Nothing Then _
          _keyFilters(key_index) = New List(Of KeyColumnFilter)

        ' The foreign column name is resolved once here, so each stored filter holds a column
        ' index instead of a name.
        Dim foreign_col_index = View._keyTables(key_index).Columns(foreign_col_name).Index

        _keyFilters(key_index).Add(New KeyColumnFilter() With _
                                   {.ForeignColumnIndex = foreign_col_index,
                                    .RequiredValue = required_value})
      End Sub

      Protected Function KeyPassesForeignFilters(key_index As Integer, key_value As Integer) _
        As Boolean
        ' Look up the key_value in the appropriate key table and return whether
        ' its row in the key table satisfies all relevant key filters

        If _keyFilters(key_index) Is Nothing Then
          Return True
        End If

        ' Filters on one position are all required: with filters on column 2 = 5 and column 4 = 1,
        ' a key row holding 5 and 0 fails.
        Dim foreign_row = View._keyTables(key_index).Lookups(key_value)

        ' Get the row in the key table for this key value
        ' For each filter on the key, check that this row meets the criteria
        Return _keyFilters(key_index).All(Function(filter) _
                                        foreign_row(filter.ForeignColumnIndex) = _
                                            filter.RequiredValue)
      End Function

      Public View As SparseTableView
      Private _keyFilters() As List(Of KeyColumnFilter)
    End Class 'KeyManager

    Private Class KeyManager2
      Inherits KeyManager
      Sub New(view As SparseTableView)
        MyBase.New(view, 2)
      End Sub

      ''' <summary>
      ''' Reads the key columns in constructor order into a Tuple, the same shape RowKeys yields and
      ''' GetRowKeyElement decodes.
      ''' </summary>
      Public Overrides Function RowToKey(row As DBRow) As Object
        Return Tuple.Create(CInt(row(View.KeyColumns(0).Index)),
                            CInt(row(View.KeyColumns(1).Index)))
      End Function

      Private Function KeyToTypedKey(rkey As Object) As Tuple(Of Integer, Integer)
        ' DirectCast throws InvalidCastException if rkey is not a two-integer Tuple, such as a key
        ' built for another arity.
        Return DirectCast(rkey, Tuple(Of Integer, Integer))
      End Function

      Public Overrides Function GetRowKeyElement(rkey As Object, index As Integer) As Integer
        Dim typed_key = KeyToTypedKey(rkey)

        Select Case index
          Case 0
            Return typed_key.Item1

          Case 1
            Return typed_key.Item2

          Case Else
            Return 0
        End Select
      End Function

      ''' <summary>
      ''' Lazily yields every passing (a, b) pair with a in the outer loop, re-reading the key
      ''' tables on each enumeration; 10 passing IDs and 20 passing IDs give 200 keys however many
      ''' rows are stored, and an outer ID that fails skips the inner loop.
      ''' </summary>
      Public Overrides ReadOnly Iterator Property RowKeys As IEnumerable(Of Object)
        Get
          Dim a As Integer
          Dim b As Integer

          For Each a In View.KeyTables(0).Lookups.Keys
            If View.ValuePassesColumnFilter(View.KeyColumns(0).Index, a) _
               AndAlso KeyPassesForeignFilters(0, a) Then
              For Each b In View.KeyTables(1).Lookups.Keys
                If View.ValuePassesColumnFilter(View.KeyColumns(1).Index, b) _
                   AndAlso KeyPassesForeignFilters(1, b) Then

                  Yield Tuple.Create(a, b)
                End If
              Next
            End If
          Next
        End Get
      End Property
    End Class 'KeyManager2

    Private Class KeyManager3
      Inherits KeyManager
      Sub New(view As SparseTableView)
        MyBase.New(view, 3)
      End Sub

      ''' <summary>
      ''' Same layout as KeyManager2 with a third key column, giving a three-integer Tuple.
      ''' </summary>
      Public Overrides Function RowToKey(row As DBRow) As Object
        Return Tuple.Create(CInt(row(View.KeyColumns(0).Index)),
                            CInt(row(View.KeyColumns(1).Index)),
                            CInt(row(View.KeyColumns(2).Index)))
      End Function

      Private Function KeyToTypedKey(rkey As Object) As Tuple(Of Integer, Integer, Integer)
        Return DirectCast(rkey, Tuple(Of Integer, Integer, Integer))
      End Function

      Public Overrides Function GetRowKeyElement(rkey As Object, index As Integer) As Integer
        Dim typed_key = KeyToTypedKey(rkey)

        Select Case index
          Case 0
            Return typed_key.Item1

          Case 1
            Return typed_key.Item2

          Case 2
            Return typed_key.Item3

          Case Else
            Return 0
        End Select
      End Function

      ''' <summary>
      ''' Adds a third nested level; the innermost check order differs, but AndAlso short-circuits
      ''' either way, so the same keys result.
      ''' </summary>
      Public Overrides ReadOnly Iterator Property RowKeys As IEnumerable(Of Object)
        Get
          Dim a As Integer
          Dim b As Integer
          Dim c As Integer

          For Each a In View.KeyTables(0).Lookups.Keys
            If View.ValuePassesColumnFilter(View.KeyColumns(0).Index, a) _
               AndAlso KeyPassesForeignFilters(0, a) Then
              For Each b In View.KeyTables(1).Lookups.Keys
                If View.ValuePassesColumnFilter(View.KeyColumns(1).Index, b) _
                   AndAlso KeyPassesForeignFilters(1, b) Then

                  For Each c In View.KeyTables(2).Lookups.Keys
                    If KeyPassesForeignFilters(2, c) AndAlso _
                       View.ValuePassesColumnFilter(View.KeyColumns(2).Index, c) Then

                      Yield Tuple.Create(a, b, c)
                    End If
                  Next
                End If
              Next
            End If
          Next
        End Get
      End Property
    End Class 'KeyManager3

    Private Class KeyManager4
      Inherits KeyManager
      Sub New(view As SparseTableView)
        MyBase.New(view, 4)
      End Sub

      ''' <summary>
      ''' Same layout with a fourth key column, giving a four-integer Tuple.
      ''' </summary>
      Public Overrides Function RowToKey(row As DBRow) As Object
        Return Tuple.Create(CInt(row(View.KeyColumns(0).Index)),
                            CInt(row(View.KeyColumns(1).Index)),
                            CInt(row(View.KeyColumns(2).Index)),
                            CInt(row(View.KeyColumns(3).Index)))
      End Function

      Private Function KeyToTypedKey(rkey As Object) As Tuple(Of Integer, Integer, Integer,
                                                                Integer)
        Return DirectCast(rkey, Tuple(Of Integer, Integer, Integer, Integer))
      End Function

      Public Overrides Function GetRowKeyElement(rkey As Object, index As Integer) As Integer
        Dim typed_key = KeyToTypedKey(rkey)

        Select Case index
          Case 0
            Return typed_key.Item1

          Case 1
            Return typed_key.Item2

          Case 2
            Return typed_key.Item3

          Case 3
            Return typed_key.Item4

          Case Else
            Return 0
        End Select
      End Function

      ''' <summary>
      ''' Four nested levels: 4, 5, 6 and 7 passing IDs per table yield 840 keys, and each inner
      ''' table is re-scanned once per passing outer combination.
      ''' </summary>
      Public Overrides ReadOnly Iterator Property RowKeys As IEnumerable(Of Object)
        Get
          Dim a As Integer
          Dim b As Integer
          Dim c As Integer
          Dim d As Integer

          For Each a In View.KeyTables(0).Lookups.Keys
            If View.ValuePassesColumnFilter(View.KeyColumns(0).Index, a) _
               AndAlso KeyPassesForeignFilters(0, a) Then
              For Each b In View.KeyTables(1).Lookups.Keys
                If View.ValuePassesColumnFilter(View.KeyColumns(1).Index, b) _
                   AndAlso KeyPassesForeignFilters(1, b) Then

                  For Each c In View.KeyTables(2).Lookups.Keys
                    If KeyPassesForeignFilters(2, c) AndAlso _
                       View.ValuePassesColumnFilter(View.KeyColumns(2).Index, c) Then

                      For Each d In View.KeyTables(3).Lookups.Keys
                        If KeyPassesForeignFilters(3, d) AndAlso _
                           View.ValuePassesColumnFilter(View.KeyColumns(3).Index, d) Then

                          Yield Tuple.Create(a, b, c, d)
                        End If
                      Next
                    End If
                  Next
                End If
              Next
            End If
          Next
        End Get
      End Property
    End Class 'KeyManager4
  End Class 'SparseTableView
End Namespace
