' Presents a DBTable as an entity view: rows are identified by their "ID" value and columns by the
' DBColumn index stored as each DBColumnDef's Key. Cell reads and writes find the row with
' Lookups(CInt(key)), and the table's RowUpdated event is turned into entity added, deleted or
' modified notifications carrying the row's ID. Value-equals filters do two jobs: they limit which
' rows RowKeys returns, and they are written onto new rows before insertion so those rows stay
' visible. The comparer classes order row keys by one numeric field, or by several columns where
' foreign keys sort by the referenced table's SortOrder.
Imports DBEngine
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace DBEntityUI
    Public Class TableEntityView
        Inherits AbstractEntityView

        Private WithEvents _table As DBEngine.DBTable

        Public Sub New(table As DBEngine.DBTable)
            ' Default column defs leave out primary-key columns and hide any SortOrder column.
            Me.New(table, GenerateDefaultColumnDefs(table))
        End Sub

        Protected Sub New(table As DBEngine.DBTable, initialColumns As IEnumerable(Of IEntityView.Column))
            MyBase.New(initialColumns)
            _table = table
            Me.Caption = _table.Caption

            ' Reordering is offered only when a SortOrder column exists; CreateDefaultSorter makes
            ' the same check, so the sort matches the order users can edit.
            Me.CanChangeEntityOrder = _table.Columns.ContainsName("SortOrder")
        End Sub

        Protected ReadOnly Property Table As DBEngine.DBTable
            Get
                Return _table
            End Get
        End Property

        ''' <summary>
        ''' Matches by DBColumn reference, not by name, and returns Nothing when no def wraps that
        ''' column, for example the primary key, which the default defs leave out.
        ''' </summary>
        Public Function GetColumn(name As String) As DBColumnDef
            Dim db_col = _table.Columns(name)
            Return Columns.Cast(Of DBColumnDef)().FirstOrDefault(
                Function(def) def.Column Is db_col)
        End Function

        Public Overrides ReadOnly Property RowKeys As System.Collections.Generic.IEnumerable(Of Object)
            Get
                ' Only active rows that pass every equals filter are returned, and each is keyed
                ' by its ID, which the other methods convert back with CInt.
                Return DbUtilities.ActiveRows(_table).
                    Where(Function(r) PassesAllFilters(r)).
                    Select(Function(r) r("ID"))
            End Get
        End Property

        Public Overrides Function GetCellValue(ByVal rkey As Object, ByVal ckey As Object) As Object
            ' ckey is a column index, because DBColumnDef sets Key to the column's Index.
            Return _table.Lookups(CInt(rkey))(CInt(ckey))
        End Function

        Public Overrides Function SetCellValue(ByVal rkey As Object, ByVal ckey As Object, ByVal value As Object) As Boolean
            Dim row = _table.Lookups(CInt(rkey))
            ' The single value is wrapped in a one-entry DBColumnValues so the row's own UpdateRow
            ' path applies it; success is reported in every case.
            Dim vals As New DBColumnValues()
            vals.Add(CInt(ckey), value)
            row.UpdateRow(vals)
            Return True
        End Function


        Protected Overrides Function CreateDefaultSorter() As System.Collections.IComparer
            ' With no SortOrder column the rows fall back to ID order; FieldRowComparer compares
            ' either field as a Double.
            Dim col_name = If(_table.Columns.ContainsName("SortOrder"),
                "SortOrder",
                "ID")
            Return New FieldRowComparer(_table, col_name)
        End Function

        Protected Overrides Function CalculateDependencyCount(rkeys As IEnumerable(Of Object)) As Integer
            Dim total_deps = 0
            ' The list is cleared for each row, so totals are per-row sums; a dependent shared by
            ' two selected rows is counted twice.
            Dim deps As New List(Of DBRow)
            For Each rkey In rkeys
                deps.Clear()
                _table.Lookups(CInt(rkey)).CanRowBeDeleted(deps, 0)
                total_deps += deps.Count
            Next
            Return total_deps
        End Function


        Public Overrides Function AddNewEntity() As Object
            Dim row = _table.NewRow()
            ' Filter values are copied in before AddRow so the new row passes PassesAllFilters and
            ' shows up in RowKeys; its ID is read only after the row is added.
            ApplyFilterValuesToRow(row)
            _table.AddRow(row)
            Return row("ID")
        End Function

        Public Overrides Sub DeleteEntity(ByVal rkey As Object)
            _table.Lookups(CInt(rkey)).DeleteRow()
        End Sub

        Private Sub OnTableRowChanged(sender As Object, e As DBRowUpdateEventArgs) Handles _table.RowUpdated
            ' Any action other than Inserted, Deleted or Updated is ignored.
            Select Case e.Action
                Case DBEngine.eRowAction.Inserted
                    OnEntityAdded(e.Row)
                Case DBEngine.eRowAction.Deleted
                    OnEntityDeleted(e.Row)
                Case DBEngine.eRowAction.Updated
                    OnEntityModified(e.Row)
            End Select
        End Sub

        ''' <summary>
        ''' These overloads give subclasses the whole row, then forward only its ID to the base
        ''' notifications.
        ''' </summary>
        Protected Overridable Overloads Sub OnEntityAdded(row As DBRow)
            MyBase.OnEntityAdded(row("ID"))
        End Sub
        Protected Overridable Overloads Sub OnEntityDeleted(row As DBRow)
            MyBase.OnEntityDeleted(row("ID"))
        End Sub
        Protected Overridable Overloads Sub OnEntityModified(row As DBRow)
            MyBase.OnEntityModified(row("ID"))
        End Sub

        ''' <summary>
        ''' Meant to be paired with EndModificationSet so that edits made between the two calls form
        ''' one undo group in the data set.
        ''' </summary>
        Public Overrides Sub BeginModificationSet()
            _table.DataSet.BeginUndoGrouping()
        End Sub

        Public Overrides Sub EndModificationSet()
            _table.DataSet.EndUndoGrouping()
        End Sub

        Public Overloads Function AddColumnDef(colName As String) As DBColumnDef
            Dim def As New DBColumnDef(Table.Columns(colName))
            MyBase.AddColumnDef(def)
            Return def
        End Function

        Public Function InsertColumnDef(colName As String, insertBeforeCol As DBColumnDef) As DBColumnDef
            Dim def As New DBColumnDef(Table.Columns(colName))
            MyBase.InsertColumnDef(def, insertBeforeCol)
            Return def
        End Function

        Public Overloads Sub SetValueEqualsFilter(column_name As String, value As Object)
            ' Converting the name to an index keeps filter keys as column indexes, the form that
            ' PassesAllFilters and ApplyFilterValuesToRow use to index rows.
            SetValueEqualsFilter(_table.Columns(column_name).Index, value)
        End Sub

        Private Function PassesAllFilters(row As DBEngine.DBRow) As Boolean
            For Each filter As KeyValuePair(Of Object, Object) In ValueEqualsFilters
                ' Object.Equals treats two Nothing values as equal, but boxed values of different
                ' types differ: an Integer 5 filter does not match a Long 5 cell.
                If Not Object.Equals(row(filter.Key), filter.Value) Then
                    Return False
                End If
            Next
            Return True
        End Function


        Protected Sub ApplyFilterValuesToRow(row As DBEngine.DBRow)
            For Each filter As KeyValuePair(Of Object, Object) In ValueEqualsFilters
                row(filter.Key) = filter.Value
            Next
        End Sub

        ''' <summary>
        ''' Column definition bound to one DBColumn, with its display defaults derived from that
        ''' column's metadata.
        ''' </summary>
        Public Class DBColumnDef
            Inherits ColumnDefBase

            Public Sub New(col As DBColumn)
                _col = col

                ' The key is the column index, which GetCellValue and SetCellValue take as ckey.
                Key = _col.Index
                DataType = GetDefaultDataType()
                DataMap = GetDefaultDataMap()
                DropDownList = GetDefaultDropDownList()
                Format = GetDefaultFormat()
                Caption = GetDefaultCaption()
                GroupName = GetDefaultGroupName()
                Description = _col.Description

                IsSortOrder = (_col.Name = "SortOrder")
            End Sub

            Private _col As DBColumn
            Public ReadOnly Property Column As DBColumn
                Get
                    Return _col
                End Get
            End Property


            Public Function GetDefaultCaption() As String
                ' A "|" in the caption marks a line break, so "Unit|Cost" shows on two lines.
                Return _col.Caption.Replace("|", vbCrLf)
            End Function

            Private Function GetDefaultDataMap() As System.Collections.IDictionary
                'If the column is a foreign key, we want to use a RowToColStringMap
                'on the foreign key table
                If _col.ForeignKeyColumn IsNot Nothing Then
                    ' For foreign-key columns, values are shown through a map built from the
                    ' referenced table and this column's table.
                    Return New RowToColStringMap(_col.ForeignKeyColumn.Table, _col.Table)
                End If

                Return Nothing
            End Function


            Private Function GetDefaultDropDownList() As System.Collections.Generic.IReadOnlyList(Of String)
                Return Nothing
            End Function


            Public Function GetDefaultDataType() As System.Type
                ' Any DB type not listed maps to Object.
                Select Case _col.DataType
                    Case DBEngine.eDBType.kdecimal : Return GetType(System.Decimal)
                    Case DBEngine.eDBType.kboolean : Return GetType(System.Boolean)
                    Case DBEngine.eDBType.kbyte : Return GetType(System.Byte)
                    Case DBEngine.eDBType.kshort : Return GetType(System.Int16)
                    Case DBEngine.eDBType.kinteger : Return GetType(System.Int32)
                    Case DBEngine.eDBType.ksingle : Return GetType(System.Single)
                    Case DBEngine.eDBType.kdouble : Return GetType(System.Double)
                    Case DBEngine.eDBType.kstring : Return GetType(System.String)
                    Case DBEngine.eDBType.kdatetime : Return GetType(System.DateTime)
                    Case Else : Return GetType(System.Object)
                End Select
            End Function

            Private Function GetDefaultFormat() As String
                Select Case _col.DataType
                    ' "c" is the .NET currency format string, so decimal columns display as money.
                    Case DBEngine.eDBType.kdecimal : Return "c"
                    Case Else : Return Nothing
                End Select
            End Function

            Public Function GetDefaultGroupName() As String
                ' A column with no group keeps a Nothing group name instead of throwing on
                ' Replace.
                If _col.Group Is Nothing Then Return Nothing
                Return _col.Group.Replace("|", vbNewLine)
            End Function
        End Class

        ''' <summary>
        ''' Being an iterator, each enumeration builds fresh DBColumnDef instances.
        ''' </summary>
        Protected Shared Iterator Function GenerateDefaultColumnDefs(table As DBTable) As IEnumerable(Of DBColumnDef)
            For Each col In table.Columns
                If col.IsPrimaryKey Then Continue For

                Dim result As New DBColumnDef(col)

                'Default the SortOrder Column to be invisible
                If col.Name = "SortOrder" Then
                    result.Visible = False
                End If

                Yield result
            Next
        End Function
    End Class

    Public Class FieldRowComparer
        Implements System.Collections.IComparer

        Private _table As DBTable
        Private _columnName As String

        Public Sub New(table As DBTable, column_name As String)
            _table = table
            _columnName = column_name
        End Sub

        Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim xrow = _table.Lookups(CInt(x))
            Dim yrow = _table.Lookups(CInt(y))
            ' Values compare as numbers, so 2 sorts before 10, which a text comparison would
            ' reverse.
            Return CDbl(xrow(_columnName)).CompareTo(CDbl(yrow(_columnName)))
        End Function
    End Class

    ''' <summary>
    ''' Columns are compared in the order given, and the first difference decides; a foreign-key
    ''' column whose target table has SortOrder is ranked by the referenced row's SortOrder instead
    ''' of by its raw key.
    ''' </summary>
    Public Class MultiColumnRowComparer
        Implements System.Collections.IComparer

        Private _table As DBTable
        Private _sortingCols As New List(Of System.Tuple(Of Integer, DBTable))
        Public Sub New(table As DBTable, col_names As IEnumerable(Of String))
            _table = table

            For Each col_name In col_names
                Dim col = table.Columns(col_name)
                If col Is Nothing Then
                    Throw New ArgumentException("Tried to set a sort column that doesn't exist")
                End If

                Dim lookup_table As DbEngine.DBTable = If(col.ForeignKeyColumn IsNot Nothing AndAlso col.ForeignKeyColumn.Table.Columns.ContainsName("SortOrder"),
                    col.ForeignKeyColumn.Table,
                    Nothing)

                _sortingCols.Add(System.Tuple.Create(col.Index, lookup_table))
            Next
        End Sub

        Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim xrow = _table.Lookups(CInt(x))
            Dim yrow = _table.Lookups(CInt(y))
            For Each t In _sortingCols
                Dim idx As Integer = t.Item1
                Dim lookup_table As DBTable = t.Item2

                Dim diff As Integer

                If lookup_table Is Nothing Then
                    ' The raw difference is returned as the result, so its sign alone gives the
                    ' order: 3 against 7 gives -4, meaning x comes first.
                    diff = CInt(xrow(idx) - yrow(idx))
                Else
                    diff = CInt(lookup_table.Lookups(CInt(xrow(idx)))("SortOrder") - lookup_table.Lookups(CInt(yrow(idx)))("SortOrder"))
                End If

                If diff <> 0 Then Return diff
            Next
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' Works like MultiColumnRowComparer but reads values through the view's column defs and
    ''' GetCellValue, converting each value with CInt.
    ''' </summary>
    Public Class MultiColumnEntityComparer
        Implements System.Collections.IComparer

        Private _view As TableEntityView
        Private _sortingCols As New List(Of System.Tuple(Of Object, DBTable))
        Public Sub New(view As TableEntityView, col_names As IEnumerable(Of String))

            _view = view

            For Each col_name In col_names
                ' Unknown names and columns without a def, such as the primary key, both raise
                ' ArgumentException.
                Dim col = view.GetColumn(col_name)
                If col Is Nothing Then
                    Throw New ArgumentException("Tried to set a sort column that doesn't exist")
                End If

                Dim db_col = col.Column
                Dim lookup_table As DbEngine.DBTable = If(db_col IsNot Nothing AndAlso db_col.ForeignKeyColumn IsNot Nothing AndAlso db_col.ForeignKeyColumn.Table.Columns.ContainsName("SortOrder"),
                    db_col.ForeignKeyColumn.Table,
                    Nothing)

                ' The def's Key is the column index that GetCellValue expects.
                _sortingCols.Add(System.Tuple.Create(col.Key, lookup_table))
            Next
        End Sub

        Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
            For Each t In _sortingCols
                Dim colkey As Object = t.Item1
                Dim lookup_table As DBTable = t.Item2

                Dim xval = CInt(_view.GetCellValue(x, colkey))
                Dim yval = CInt(_view.GetCellValue(y, colkey))

                Dim diff As Integer

                If lookup_table Is Nothing Then
                    diff = xval - yval
                Else
                    diff = CInt(lookup_table.Lookups(xval)("SortOrder") - lookup_table.Lookups(yval)("SortOrder"))
                End If

                If diff <> 0 Then Return diff
            Next
            Return 0
        End Function
    End Class
End Namespace
