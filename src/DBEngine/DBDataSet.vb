Imports System.Data.Common

''' <summary>One change of a row, kept for undo and redo.</summary>
Friend Class UndoEntry
    Public Sub New(action As eRowAction, row As DBRow, Optional oldValues As DBColumnValues = Nothing, Optional newValues As DBColumnValues = Nothing)
        Me.Action = action
        Me.Row = row
        Me.OldValues = oldValues
        Me.NewValues = newValues
    End Sub

    Public ReadOnly Property Action As eRowAction
    Public ReadOnly Property Row As DBRow
    Public ReadOnly Property OldValues As DBColumnValues
    Public ReadOnly Property NewValues As DBColumnValues
End Class

''' <summary>
''' The in-memory data of a project: the schema's tables, undo/redo of grouped changes, and loading from and
''' saving to a DBProvider.
''' </summary>
Public Class DBDataSet
    Private _schema As DSSchema
    Private _provider As DBProvider
    Private ReadOnly _undo As New List(Of List(Of UndoEntry))
    Private ReadOnly _redo As New List(Of List(Of UndoEntry))
    Private _group As List(Of UndoEntry)
    Private _groupDepth As Integer
    ''' <summary>The undo step on top when the data was last loaded or saved.</summary>
    Private _savedStep As List(Of UndoEntry)

    Public Event ProgressUpdate(sender As Object, e As DBProgressEventArgs)

    Public ReadOnly Property Tables As New Dictionary(Of String, DBTable)(StringComparer.OrdinalIgnoreCase)
    Public Property EnableUndoRedo As Boolean
    Public ReadOnly Property IsProcessingUndoRedo As Boolean
    Public ReadOnly Property IsReadOnly As Boolean
    Public ReadOnly Property ErrorMessage As String = ""

    Public ReadOnly Property Schema As DSSchema
        Get
            Return _schema
        End Get
    End Property

    Public ReadOnly Property Provider As DBProvider
        Get
            Return _provider
        End Get
    End Property

    ''' <summary>Builds empty tables from the schema file, dropping any data and provider.</summary>
    Public Sub LoadSchema(path As String)
        Clear()
        _schema = DSSchema.Load(path)
        _provider = Nothing
        Tables.Clear()
        For Each definition In _schema.Tables
            Tables.Add(definition.Name, New DBTable(Me, definition))
        Next
        For Each definition In _schema.Tables
            For Each column In definition.Columns.Where(Function(c) c.ForeignKey IsNot Nothing)
                Dim target = Tables(column.ForeignKey)
                Tables(definition.Name).Columns(column.Name).SetForeignKeyColumn(target.Columns(target.PrimaryKeyIndex))
            Next
        Next
    End Sub

    ''' <summary>Reads every table from the provider (opened here if needed), which becomes the data set's provider.</summary>
    Public Sub LoadData(provider As DBProvider)
        If provider.Connection Is Nothing OrElse provider.Connection.State <> ConnectionState.Open Then provider.Open()
        _provider = provider
        _ErrorMessage = ""
        _IsReadOnly = New IO.FileInfo(provider.FilePath).IsReadOnly
        If _IsReadOnly Then _ErrorMessage = $"'{provider.FilePath}' is read-only."
        Dim done = 0
        For Each table In Tables.Values
            OnProgress($"Loading {table.Caption}...", done / Tables.Count)
            Try
                table.Load(provider.Connection)
            Catch ex As DbException
                ' A table the file lacks stays empty.
                _ErrorMessage = ex.Message
            End Try
            done += 1
        Next
        OnProgress("Loading done", 1)
        ClearUndoRedo()
    End Sub

    ''' <summary>Writes the pending changes to the current provider.</summary>
    Public Function SaveDataSet() As Boolean
        If _provider Is Nothing Then Return False
        Return Save(_provider)
    End Function

    ''' <summary>Writes the pending changes to the given (open) provider, which holds the last-saved data, and adopts it.</summary>
    Public Sub SaveDataAs(provider As DBProvider)
        Save(provider)
        _provider = provider
    End Sub

    Private Function Save(provider As DBProvider) As Boolean
        Try
            Using transaction = provider.Connection.BeginTransaction()
                Dim done = 0
                For Each table In Tables.Values
                    OnProgress($"Saving {table.Caption}...", done / Tables.Count)
                    table.Save(provider.Connection, transaction)
                    done += 1
                Next
                transaction.Commit()
            End Using
        Catch ex As DbException
            _ErrorMessage = ex.Message
            Return False
        End Try
        For Each table In Tables.Values
            table.AcceptChanges()
        Next
        OnProgress("Saving done", 1)
        _savedStep = TopStep()
        Return True
    End Function

    ''' <summary>Drops all data and the undo history; undo tracking is off until re-enabled.</summary>
    Public Sub Clear()
        For Each table In Tables.Values
            table.ClearData()
        Next
        ClearUndoRedo()
        EnableUndoRedo = False
    End Sub

    Public Sub CloseDatabase()
        If _provider IsNot Nothing Then _provider.Close()
        _provider = Nothing
    End Sub

    ''' <summary>True when changes were made (or undone/redone) since the last load or save.</summary>
    Public Function IsDirty() As Boolean
        Return TopStep() IsNot _savedStep
    End Function

    Public ReadOnly Property UndoLevel As Integer
        Get
            Return _undo.Count
        End Get
    End Property

    Public ReadOnly Property RedoLevel As Integer
        Get
            Return _redo.Count
        End Get
    End Property

    ''' <summary>Starts an undo step; nested calls join the outermost one.</summary>
    Public Sub BeginUndoGrouping()
        If _groupDepth = 0 Then _group = New List(Of UndoEntry)
        _groupDepth += 1
    End Sub

    Public Sub EndUndoGrouping()
        If _groupDepth = 0 Then Return
        _groupDepth -= 1
        If _groupDepth = 0 AndAlso _group.Count > 0 Then
            _undo.Add(_group)
            _redo.Clear()
        End If
    End Sub

    Friend Sub Log(entry As UndoEntry)
        If EnableUndoRedo AndAlso Not IsProcessingUndoRedo AndAlso _groupDepth > 0 Then _group.Add(entry)
    End Sub

    Public Sub UndoLastChange()
        If _undo.Count = 0 Then Return
        Dim [step] = _undo(_undo.Count - 1)
        _undo.RemoveAt(_undo.Count - 1)
        Replay(Enumerable.Reverse([step]), True)
        _redo.Add([step])
    End Sub

    Public Sub RedoLastEvent()
        If _redo.Count = 0 Then Return
        Dim [step] = _redo(_redo.Count - 1)
        _redo.RemoveAt(_redo.Count - 1)
        Replay([step], False)
        _undo.Add([step])
    End Sub

    ''' <summary>Applies the entries (inverted when undoing), raising RowUpdated for each.</summary>
    Private Sub Replay(entries As IEnumerable(Of UndoEntry), undo As Boolean)
        _IsProcessingUndoRedo = True
        Try
            For Each entry In entries
                Dim table = entry.Row.Table
                Select Case entry.Action
                    Case eRowAction.Update
                        table.ApplyValues(entry.Row, If(undo, entry.OldValues, entry.NewValues))
                        table.OnRowUpdated(entry.Row, eRowAction.Update)
                    Case Else
                        If (entry.Action = eRowAction.Insert) = undo Then
                            table.Detach(entry.Row)
                            table.OnRowUpdated(entry.Row, eRowAction.Delete)
                        Else
                            ' The row comes back with the values the step gives it later (its sort order), so it shows where they put it.
                            For Each later In entries.SkipWhile(Function(x) x IsNot entry).Where(Function(x) x.Row Is entry.Row AndAlso x.Action = eRowAction.Update)
                                table.ApplyValues(entry.Row, If(undo, later.OldValues, later.NewValues))
                            Next
                            table.Attach(entry.Row, table.Rows.Count)
                            table.OnRowUpdated(entry.Row, eRowAction.Insert)
                        End If
                End Select
            Next
        Finally
            _IsProcessingUndoRedo = False
        End Try
    End Sub

    Private Function TopStep() As List(Of UndoEntry)
        Return If(_undo.Count = 0, Nothing, _undo(_undo.Count - 1))
    End Function

    Private Sub ClearUndoRedo()
        _undo.Clear()
        _redo.Clear()
        _groupDepth = 0
        _savedStep = Nothing
    End Sub

    Private Sub OnProgress(message As String, percent As Double)
        RaiseEvent ProgressUpdate(Me, New DBProgressEventArgs(message, percent))
    End Sub
End Class
