Imports System.IO
Imports DBEngine

''' <summary>
''' Checks that a DBDataSet built from the schema file keeps its values, ids, undo and redo history
''' and dirty state through edits and saves to a new database file. xUnit makes one instance per
''' test, so the constructor gives each test its own temporary directory and Dispose deletes it with
''' everything inside. NewModel builds the starting dataset. SaveAsNew writes it to a new file in
''' that directory, and Reload reads the file back into a second dataset that uses the same schema.
''' </summary>
Public Class DataSetTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID for each instance keeps the files of different tests apart, even when the tests
    ''' run at the same time.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "dbengine-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The schema is read from the test output folder, so the build must copy it there.
    ''' </summary>
    Private ReadOnly _schemaPath As String = Path.Combine(AppContext.BaseDirectory, "ReNCAT Specific", "Schema.xml")

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    Private Function NewDataSet() As DBDataSet
        Dim ds As New DBDataSet()
        ds.LoadSchema(_schemaPath)
        Return ds
    End Function

    ''' <summary>A new model as DbModel.NewFile makes it: a version row, then undo switched on.</summary>
    Private Function NewModel() As DBDataSet
        Dim ds = NewDataSet()
        Dim info = ds.Tables("DatabaseVersionInfo").NewRow()
        info("CreatorName") = "ReNCAT"
        info("DatabaseMajorVersion") = 2S : info("DatabaseMinorVersion") = 2S : info("Build") = 3S
        info("CreatorMajorVersion") = 2 : info("CreatorMinorVersion") = 2 : info("PrivateBuild") = 3
        ds.Tables("DatabaseVersionInfo").AddRow(info)
        ds.EnableUndoRedo = True
        Return ds
    End Function

    ''' <summary>
    ''' The provider is opened before SaveDataAs writes into the new file, which is created from the
    ''' dataset's own schema.
    ''' </summary>
    Private Function SaveAsNew(ds As DBDataSet, name As String) As String
        Dim file = Path.Combine(_dir, name)
        Dim provider = DbProviderMdb64.CreateNewDatabase(file, ds.Schema)
        provider.Open()
        ds.SaveDataAs(provider)
        Return file
    End Function

    Private Function Reload(file As String) As DBDataSet
        Dim ds = NewDataSet()
        ds.LoadData(New DbProviderMdb64(file))
        Return ds
    End Function

    ''' <summary>
    ''' Returns a value of the column's type that varies with n. The callers pass the table's
    ''' current row count as n, so the first row gets 12.25 for a decimal, 7 for a short, 40 for an
    ''' integer and 0.5 for a double. Any other type gets text such as "Name 0".
    ''' </summary>
    Private Shared Function Sample(column As DBColumn, n As Integer) As Object
        Select Case column.DataType
            Case eDBType.kdecimal : Return 12.25D + n
            Case eDBType.kboolean : Return True
            Case eDBType.kshort : Return CShort(n + 7)
            Case eDBType.kinteger : Return n + 40
            Case eDBType.kdouble : Return 0.5 + n
            Case Else : Return $"{column.Name} {n}"
        End Select
    End Function

    <Fact>
    Public Sub EveryTableRoundTripsThroughTheFileWithTypedValuesAndNulls()
        Dim ds = NewModel()
        Assert.Equal(37, ds.Tables.Count)
        Assert.Equal(14, ds.Tables.Values.Where(Function(t) t.TableType = eTableType.Output).Count())
        Assert.Same(ds.Tables("iFacilityCategories"), ds.Tables("iBenefitMap").Columns("FacilityCategoryID").ForeignKeyColumn.Table)
        Assert.Same(ds.Tables("iPowerLines"), ds.Tables("iThreatLineDamage").Columns("PowerLineID").ForeignKeyColumn.Table)

        ' DatabaseVersionInfo is skipped because NewModel already added its one row. Every other
        ' table gets a full row and a row whose non-key columns are all null, so both typed values
        ' and nulls are compared after the reload.
        For Each table In ds.Tables.Values.Where(Function(t) t.Name <> "DatabaseVersionInfo")
            Dim full = table.NewRow(), empty = table.NewRow()
            For Each column In table.Columns.Where(Function(c) Not c.IsPrimaryKey)
                full(column.Index) = Sample(column, table.Rows.Count)
                empty(column.Index) = Nothing
            Next
            table.AddRow(full)
            table.AddRow(empty)
        Next
        Dim file = SaveAsNew(ds, "all.rencat")

        Dim loaded = Reload(file)
        For Each table In ds.Tables.Values
            Dim other = loaded.Tables(table.Name)
            Assert.Equal(table.Rows.Count, other.Rows.Count)
            For Each row In table.Rows
                ' Rows are matched by primary key through Lookups, so the comparison does not
                ' depend on the order of rows in the loaded table.
                Dim copy = other.Lookups(CInt(row.PrimaryKey))
                Assert.Equal(eRowState.Unchanged, copy.RowState)
                For Each column In table.Columns
                    Assert.Equal(row(column.Index), copy(column.Index))
                Next
            Next
        Next
        ' Row 0 of each table is the full row and row 1 is the row of nulls.
        Assert.IsType(Of Integer)(loaded.Tables("iFacilities").Rows(0)("FacilityCategoryID"))
        Assert.IsType(Of Decimal)(loaded.Tables("iFacilities").Rows(0)("DisconnectCost"))
        Assert.IsType(Of Boolean)(loaded.Tables("iFacilityCategories").Rows(0)("IsNonGrid"))
        Assert.Null(loaded.Tables("iPowerLines").Rows(1)("AdditionalLoad"))
        Assert.False(loaded.IsDirty())
    End Sub

    <Fact>
    Public Sub RowsGetIdsAndStayUntilSaved()
        Dim ds = NewModel()
        Dim levels = ds.Tables("sBenefitLevels")
        For i = 0 To 2
            Dim level = levels.NewRow()
            level("ID") = i
            ' The assertion below expects the keys of this table to come back as Short values 0, 1
            ' and 2.
            levels.AddRow(level, i)
        Next
        Assert.Equal(New Object() {0S, 1S, 2S}, levels.Rows.Select(Function(r) r.PrimaryKey).ToArray())

        Dim lines = ds.Tables("iPowerLines")
        Dim first = lines.NewRow(), second = lines.NewRow()
        lines.AddRow(first)
        lines.AddRow(second)
        Assert.Equal(1, first("ID"))
        Assert.Equal(2, second("ID"))
        ' A row made from second has no ID until it is added itself.
        Assert.Null(lines.NewRow(second)("ID"))

        ' Deleted rows stay in Rows, marked Deleted, but they leave Lookups. The next ID is 3, so
        ' the IDs 1 and 2 are not reused.
        For Each row In DbUtilities.ActiveRows(lines)
            row.DeleteRow()
        Next
        Assert.Equal(2, lines.Rows.Count)
        Assert.True(lines.Rows.All(Function(r) r.RowState = eRowState.Deleted))
        Assert.Empty(lines.Lookups)
        Dim third = lines.NewRow()
        lines.AddRow(third)
        Assert.Equal(3, third("ID"))

        SaveAsNew(ds, "ids.rencat")
        ' Saving drops the deleted rows, so only third remains.
        Assert.Equal({third}, lines.Rows)
    End Sub

    <Fact>
    Public Sub RowsThatAHandlerDeletesInACascadeUndoAndRedoWithTheirCause()
        Dim ds = NewModel()
        Dim lines = ds.Tables("iPowerLines"), switches = ds.Tables("iSimpleSwitches")
        ' A cascade as the GUI's TableSynchronizer makes it: deleting a line deletes its switches.
        AddHandler lines.RowUpdated,
            Sub(sender, e)
                ' During undo or redo the handler does nothing, so the log alone restores the
                ' switch and the cascade is not run a second time.
                If ds.IsProcessingUndoRedo OrElse e.Action <> eRowAction.Delete Then Return
                For Each s In DbUtilities.ActiveRows(switches).Where(Function(r) e.Row("ID").Equals(r("PowerLineID1")))
                    s.DeleteRow()
                Next
            End Sub
        Dim line = lines.NewRow()
        lines.AddRow(line)
        Dim switch = switches.NewRow()
        switch("PowerLineID1") = line("ID")
        switches.AddRow(switch)

        line.DeleteRow()
        Assert.Equal(eRowState.Deleted, switch.RowState)
        ' There are three logged changes: adding the line, adding the switch, and deleting the
        ' line. The cascaded switch deletion belongs to that last change, so one undo brings back
        ' both rows.
        Assert.Equal(3, ds.UndoLevel)
        ds.UndoLastChange()
        Assert.True(switch.RowState <> eRowState.Deleted AndAlso line.RowState <> eRowState.Deleted)
        Assert.Same(line, lines.Lookups(1))
        ds.RedoLastEvent()
        Assert.Equal(eRowState.Deleted, switch.RowState)
        Assert.Equal(0, ds.RedoLevel)

        ' A new change after an undo drops what could be redone.
        ds.UndoLastChange()
        ' Any new change after an undo empties the redo history.
        lines.AddRow(lines.NewRow())
        Assert.Equal(0, ds.RedoLevel)
    End Sub

    <Fact>
    Public Sub DirtyStateFollowsLoggedChangesAndSaves()
        Dim ds = NewModel()
        Assert.False(ds.IsDirty())
        Dim categories = ds.Tables("iFacilityCategories")
        Dim row = categories.NewRow()
        row("Name") = "Hospital"
        categories.AddRow(row)
        Assert.True(ds.IsDirty())
        ds.UndoLastChange()
        ' Undoing the only logged change makes the dataset clean again.
        Assert.False(ds.IsDirty())
        ds.RedoLastEvent()

        Dim file = SaveAsNew(ds, "dirty.rencat")
        Assert.False(ds.IsDirty())
        row.DeleteRow()
        Assert.True(ds.IsDirty())
        ' SaveDataSet writes to the file from the last SaveAsNew, which is why the reloaded file
        ' no longer has the category row.
        Assert.True(ds.SaveDataSet())
        Assert.False(ds.IsDirty())
        Assert.Empty(Reload(file).Tables("iFacilityCategories").Rows)

        ' Clear also turns undo off and resets the undo level to zero.
        ds.Clear()
        Assert.False(ds.EnableUndoRedo)
        Assert.Equal(0, ds.UndoLevel)
    End Sub
End Class
