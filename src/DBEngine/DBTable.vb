Imports System.Data.Common

''' <summary>
''' A table of the data set: its columns from the schema, its rows (deleted ones included until saved) and
''' the active rows by primary key.
''' </summary>
Public Class DBTable
    Private ReadOnly _rows As New List(Of DBRow)
    Private ReadOnly _lookups As New Dictionary(Of Integer, DBRow)
    ''' <summary>Highest ID seen since the schema was loaded; new rows get the next one.</summary>
    Private _maxId As Integer

    Public Event RowUpdated(sender As Object, e As DBRowUpdateEventArgs)

    Friend Sub New(dataSet As DBDataSet, definition As DSTable)
        Me.DataSet = dataSet
        Name = definition.Name
        Caption = definition.Caption
        TableType = definition.TableType
        For Each column In definition.Columns
            Dim c As New DBColumn(Me, Columns.Count, column)
            Columns.Add(c)
            If c.IsPrimaryKey Then PrimaryKeyIndex = c.Index
        Next
    End Sub

    Public ReadOnly Property DataSet As DBDataSet
    Public ReadOnly Property Name As String
    Public ReadOnly Property Caption As String
    Public ReadOnly Property TableType As eTableType
    Public ReadOnly Property Columns As New DBColumnCollection()
    Public ReadOnly Property PrimaryKeyIndex As Integer

    ''' <summary>All rows in load/insert order, deleted ones included until the data set is saved.</summary>
    Public ReadOnly Property Rows As List(Of DBRow)
        Get
            Return _rows
        End Get
    End Property

    ''' <summary>Active rows by primary key.</summary>
    Public ReadOnly Property Lookups As Dictionary(Of Integer, DBRow)
        Get
            Return _lookups
        End Get
    End Property

    ''' <summary>A detached row holding the column defaults.</summary>
    Public Function NewRow() As DBRow
        Dim row As New DBRow(Me)
        For Each column In Columns
            row.Values(column.Index) = column.DefaultValue
        Next
        Return row
    End Function

    ''' <summary>A detached copy of the template's values, without its primary key.</summary>
    Public Function NewRow(template As DBRow) As DBRow
        Dim row As New DBRow(Me)
        template.Values.CopyTo(row.Values, 0)
        row.Values(PrimaryKeyIndex) = Nothing
        Return row
    End Function

    ''' <summary>Adds the row as one undoable step, then raises RowUpdated(Insert) with its ID set.</summary>
    Public Sub AddRow(row As DBRow)
        DataSet.BeginUndoGrouping()
        Try
            Attach(row, _rows.Count)
            DataSet.Log(New UndoEntry(eRowAction.Insert, row))
            OnRowUpdated(row, eRowAction.Insert)
        Finally
            DataSet.EndUndoGrouping()
        End Try
    End Sub

    ''' <summary>Inserts the row at index in Rows without an undo record (static and default rows).</summary>
    Public Sub AddRow(row As DBRow, index As Integer)
        Attach(row, index)
        OnRowUpdated(row, eRowAction.Insert)
    End Sub

    ''' <summary>Removes every row without tracking it: the file keeps its rows until the caller deletes them.</summary>
    Public Sub ClearData()
        For Each row In _rows
            row.InRows = False
        Next
        _rows.Clear()
        _lookups.Clear()
    End Sub

    Friend Sub OnRowUpdated(row As DBRow, action As eRowAction)
        RaiseEvent RowUpdated(Me, New DBRowUpdateEventArgs(row, action))
    End Sub

    ''' <summary>Makes the row active: gives it an ID if it has none, puts it in Rows and Lookups.</summary>
    Friend Sub Attach(row As DBRow, index As Integer)
        If row.Table IsNot Me Then Throw New ArgumentException($"The row does not belong to table '{Name}'.", NameOf(row))
        If row.PrimaryKey Is Nothing Then row.Values(PrimaryKeyIndex) = Columns(PrimaryKeyIndex).Coerce(_maxId + 1)
        If Not row.InRows Then
            _rows.Insert(Math.Min(index, _rows.Count), row)
            row.InRows = True
        End If
        row.State = If(row.InFile, eRowState.Modified, eRowState.Added)
        Dim id = CInt(row.PrimaryKey)
        _lookups(id) = row
        _maxId = Math.Max(_maxId, id)
    End Sub

    ''' <summary>Marks the row deleted; it stays in Rows until saved.</summary>
    Friend Sub Detach(row As DBRow)
        row.State = eRowState.Deleted
        Dim id = CInt(row.PrimaryKey)
        If _lookups.ContainsKey(id) AndAlso _lookups(id) Is row Then _lookups.Remove(id)
    End Sub

    Friend Sub DeleteRow(row As DBRow)
        If Not row.IsActive Then Return
        DataSet.BeginUndoGrouping()
        Try
            Detach(row)
            DataSet.Log(New UndoEntry(eRowAction.Delete, row))
            OnRowUpdated(row, eRowAction.Delete)
        Finally
            DataSet.EndUndoGrouping()
        End Try
    End Sub

    Friend Sub UpdateRow(row As DBRow, values As DBColumnValues)
        Dim oldValues As New DBColumnValues(), newValues As New DBColumnValues()
        For Each value In values
            oldValues(value.Key) = row.Values(value.Key)
            newValues(value.Key) = Columns(value.Key).Coerce(value.Value)
        Next
        If Not row.IsActive Then
            ApplyValues(row, newValues)
            Return
        End If
        DataSet.BeginUndoGrouping()
        Try
            ApplyValues(row, newValues)
            DataSet.Log(New UndoEntry(eRowAction.Update, row, oldValues, newValues))
            OnRowUpdated(row, eRowAction.Update)
        Finally
            DataSet.EndUndoGrouping()
        End Try
    End Sub

    ''' <summary>A single cell written directly: logged (in the current undo step) but raises no event.</summary>
    Friend Sub SetValue(row As DBRow, index As Integer, value As Object)
        Dim newValues As New DBColumnValues From {{index, Columns(index).Coerce(value)}}
        If row.IsActive Then DataSet.Log(New UndoEntry(eRowAction.Update, row, New DBColumnValues From {{index, row.Values(index)}}, newValues))
        ApplyValues(row, newValues)
    End Sub

    Friend Sub ApplyValues(row As DBRow, values As DBColumnValues)
        Dim active = row.IsActive
        If active AndAlso values.ContainsKey(PrimaryKeyIndex) Then Detach(row)
        For Each value In values
            row.Values(value.Key) = value.Value
        Next
        If active Then
            If values.ContainsKey(PrimaryKeyIndex) Then Attach(row, _rows.Count)
            If row.State = eRowState.Unchanged Then row.State = eRowState.Modified
        End If
    End Sub

    ''' <summary>Replaces the rows with the file's; a column the file lacks stays NULL.</summary>
    Friend Sub Load(connection As DbConnection)
        ClearData()
        _maxId = 0
        Using command = connection.CreateCommand()
            command.CommandText = $"SELECT * FROM [{Name}]"
            Using reader = command.ExecuteReader()
                Dim ordinals = Enumerable.Range(0, reader.FieldCount).ToDictionary(Function(i) reader.GetName(i), Function(i) i, StringComparer.OrdinalIgnoreCase)
                While reader.Read()
                    Dim row As New DBRow(Me) With {.InFile = True}
                    For Each column In Columns
                        If ordinals.ContainsKey(column.Name) Then row.Values(column.Index) = column.Coerce(reader.GetValue(ordinals(column.Name)))
                    Next
                    Attach(row, _rows.Count)
                    row.State = eRowState.Unchanged
                End While
            End Using
        End Using
    End Sub

    ''' <summary>Writes the pending inserts, updates and deletes, with the IDs as assigned.</summary>
    Friend Sub Save(connection As DbConnection, transaction As DbTransaction)
        Dim names = Columns.Select(Function(c) $"[{c.Name}]").ToList()
        Dim key = names(PrimaryKeyIndex)
        Dim update = $"UPDATE [{Name}] SET {String.Join(", ", names.Select(Function(n) n & " = ?"))} WHERE {key} = ?"
        Dim insert = $"INSERT INTO [{Name}] ({String.Join(", ", names)}) VALUES ({String.Join(", ", names.Select(Function(n) "?"))})"
        For Each row In _rows
            Select Case row.State
                Case eRowState.Deleted
                    If row.InFile Then Execute(connection, transaction, $"DELETE FROM [{Name}] WHERE {key} = ?", {row.PrimaryKey})
                Case eRowState.Added, eRowState.Modified
                    ' An added row may take the ID of a row the file still holds (ClearData is not tracked).
                    If Execute(connection, transaction, update, row.Values.Concat({row.PrimaryKey})) = 0 Then
                        Execute(connection, transaction, insert, row.Values)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>After a save: deleted rows leave Rows, the others are unchanged and in the file.</summary>
    Friend Sub AcceptChanges()
        For Each row In _rows.Where(Function(r) r.State = eRowState.Deleted)
            row.InRows = False
            row.InFile = False
        Next
        _rows.RemoveAll(Function(r) Not r.InRows)
        For Each row In _rows
            row.State = eRowState.Unchanged
            row.InFile = True
        Next
    End Sub

    Private Shared Function Execute(connection As DbConnection, transaction As DbTransaction, sql As String, values As IEnumerable(Of Object)) As Integer
        Using command = connection.CreateCommand()
            command.Transaction = transaction
            command.CommandText = sql
            For Each value In values
                Dim parameter = command.CreateParameter()
                parameter.Value = If(value, DBNull.Value)
                command.Parameters.Add(parameter)
            Next
            Return command.ExecuteNonQuery()
        End Using
    End Function
End Class
