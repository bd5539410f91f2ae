''' <summary>The Edit jobs on an input screen, through the main window's menu.</summary>
<Collection("Main window")>
Public Class EditTests
    ''' <summary>
    ''' This is the shared window from the "Main window" collection, which FileTests uses too, so
    ''' each test begins with `NewFile`.
    ''' </summary>
    Private ReadOnly _main As MainWindow

    Public Sub New(main As MainWindow)
        _main = main
    End Sub

    Private Function Names() As String()
        ' Only active rows are read, in table order. Undone additions therefore drop out of the
        ' list.
        Return DbUtilities.ActiveRows(_main.Table("iPowerLines")).Select(Function(r) CStr(r("Name"))).ToArray()
    End Function

    ''' <summary>A new project's Power Lines screen with five rows added at once (Add Multiple Rows).</summary>
    Private Function FiveLines() As EntityGrid
        _main.NewFile()
        Dim grid = _main.OpenScreen("Power Lines").Grid
        ' `Modal` runs the click and answers the Add Multiple form by pressing its Add button. The
        ' check below expects five rows from the form's defaults.
        _main.Modal(Sub() _main.Click("tsEditAddMultipleRows"), New Action(Of Form)(Sub(f) CType(f, frmAddMultiple).btAdd.PerformClick()))
        Assert.Equal(5, Names().Length)
        Return grid
    End Function

    <Fact>
    Public Sub UndoAndRedoTakeBackGroupedEditsAsOneStep()
        Dim grid = FiveLines()
        Dim name = _main.Col(grid, "iPowerLines", "Name")
        Dim top = grid.Rows.Fixed
        grid(top, name) = "L1"
        ' `before` holds the state ahead of the fill: "L1" and then four `Nothing` names.
        Dim before = Names()
        grid.Select(top, name, top + 4, name, False)
        _main.Click("tsFillDown")
        Assert.Equal({"L1", "L1", "L1", "L1", "L1"}, Names())

        _main.Click("tsEditUndo")
        Assert.Equal(before, Names())
        _main.Click("tsEditRedo")
        ' The grid cells are read here instead of the table, which shows that the grid reloaded
        ' after Redo too.
        Assert.Equal({"L1", "L1", "L1", "L1", "L1"}, Enumerable.Range(top, 5).Select(Function(r) CStr(grid(r, name))))
        ' Three undos: the fill, the typed name, the five added rows.
        _main.Click("tsEditUndo") : _main.Click("tsEditUndo") : _main.Click("tsEditUndo")
        ' Three undos leave no rows and nothing left to undo, so the Undo item turns disabled.
        Assert.Empty(Names())
        Assert.False(MainWindow.Member(Of ToolStripItem)(_main.Form, "tsEditUndo").Enabled)
    End Sub

    <Fact>
    Public Sub CopiedCellsPasteIntoRowsAndAsNewRowsAndFillRight()
        Dim grid = FiveLines()
        Dim name = _main.Col(grid, "iPowerLines", "Name")
        Dim top = grid.Rows.Fixed
        grid(top, name) = "A"
        grid(top + 1, name) = "B"
        grid.Select(top, name, top + 1, name, False)
        _main.Click("tsEditCopy")
        ' The paste is anchored at the fourth row. The two copied lines land on rows 4 and 5, and
        ' row 3 keeps `Nothing`.
        grid.Select(top + 3, name)
        _main.Click("tsEditPaste")
        Assert.Equal({"A", "B", Nothing, "A", "B"}, Names())

        ' Insert adds the clipboard lines as new rows, so the table now has 7 names, the last two
        ' being "A" and "B".
        _main.Click("tsEditInsert")
        Assert.Equal({"A", "B"}, Names().Skip(5))
        ' Undone and redone, the inserted rows show last again, as their sort order puts them.
        _main.Click("tsEditUndo") : _main.Click("tsEditRedo")
        Assert.Equal({"A", "B"}, Enumerable.Range(grid.Rows.Count - 2, 2).Select(Function(r) CStr(grid(r, name))))

        ' Fill Right copies the first selected column over the next ones of the row.
        Dim load = _main.Col(grid, "iPowerLines", "NonCriticalLoad")
        grid(top, load) = 7.5
        ' The selection runs along the top row from NonCriticalLoad to Capacity. The fill copies
        ' 7.5 into each column after the first one.
        grid.Select(top, load, top, _main.Col(grid, "iPowerLines", "Capacity"), False)
        _main.Click("tsFillRight")
        ' Table row 0 is the top grid row here, since no rows were inserted above it.
        Assert.Equal(7.5, _main.Table("iPowerLines").Rows(0)("Capacity"))

        ' Blank lines on the clipboard paste nothing.
        Clipboard.SetText(vbCrLf)
        _main.Click("tsEditPaste")
        Assert.Equal({"A", "B", Nothing, "A", "B", "A", "B"}, Names())
    End Sub

    ''' <summary>A key message as Mono's message loop handles it: shortcuts and mnemonics first, then the control.</summary>
    Private Shared Sub Send(target As Control, msg As Integer, code As Integer)
        ' The key code goes in wParam and lParam is zero.
        Dim m = System.Windows.Forms.Message.Create(target.Handle, msg, New IntPtr(code), IntPtr.Zero)
        ' `PreProcessControlMessage` reports `MessageProcessed` when a shortcut or mnemonic took
        ' the key. Only otherwise is the protected `WndProc` invoked through reflection.
        If target.PreProcessControlMessage(m) <> PreProcessControlState.MessageProcessed Then
            GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, {m})
        End If
        ' `DoEvents` lets posted messages run before the next key, for example the grid opening
        ' its editor.
        Application.DoEvents()
    End Sub

    Private Const WM_KEYDOWN = &H100, WM_CHAR = &H102

    <Fact>
    Public Sub LettersTypedIntoACellGoToTheCellAndRunNoMenuItem()
        _main.NewFile()
        Dim grid = _main.OpenScreen("Power Lines").Grid
        _main.Click("tsEditAddRow")
        grid.Select(grid.Row, _main.Col(grid, "iPowerLines", "Name"))
        Dim shown = _main.Modal(Sub()
                                    For Each ch In "Line1" ' l: He&lp, i, n: &New, e: &Edit
                                        ' Virtual-key codes for letters are the uppercase
                                        ' character codes, so WM_KEYDOWN gets `ToUpper` and
                                        ' WM_CHAR gets the typed character. The target is the grid
                                        ' until an editor exists.
                                        Send(If(grid.Editor, grid), WM_KEYDOWN, AscW(Char.ToUpper(ch)))
                                        Send(If(grid.Editor, grid), WM_CHAR, AscW(ch))
                                    Next
                                    ' Return commits the editor, which must exist by now because
                                    ' typing opened it.
                                    Send(grid.Editor, WM_KEYDOWN, Keys.Return)
                                End Sub)
        ' `shown` lists the dialogs that opened. An empty list means no menu item's dialog ran.
        Assert.Empty(shown)
        Assert.Equal({"Line1"}, Names())
    End Sub

    <Fact>
    Public Sub ADropDownCellListingAnotherTablesRowsSetsTheRowsID()
        _main.NewFile()
        _main.AddRow(_main.OpenScreen("Power Lines").Grid, "iPowerLines", "Name", "L1")
        Dim grid = _main.OpenScreen("Switches").Grid
        _main.AddRow(grid, "iSimpleSwitches", "Name", "S1")
        grid.Select(grid.Row, _main.Col(grid, "iSimpleSwitches", "PowerLineID1"))
        ' F2 opens the cell editor. `DirectCast` fails unless it is a `ComboBox`.
        Send(grid, WM_KEYDOWN, Keys.F2)
        Dim list = DirectCast(grid.Editor, ComboBox)
        ' `FindStringExact` gives -1 if no item reads "L1".
        list.SelectedIndex = list.FindStringExact("L1")
        Send(list, WM_KEYDOWN, Keys.Return)
        ' The cell stores the power line's ID, not its name.
        Assert.Equal(_main.Table("iPowerLines").Rows(0)("ID"), _main.Table("iSimpleSwitches").Rows(0)("PowerLineID1"))
    End Sub

    <Fact>
    Public Sub UndoOfAServiceMappingFillShowsTheOldValue()
        _main.NewFile()
        Dim facilities = DirectCast(_main.OpenScreen("Facilities"), frmDoubleEntityGrid)
        _main.AddRow(facilities.LeftGrid, "iFacilityCategories", "Name", "Hospitals")
        _main.AddRow(facilities.LeftGrid, "iFacilityCategories", "Name", "Schools")
        _main.AddRow(_main.OpenScreen("Services").Grid, "iFacilityServices", "Name", "Water")
        Dim grid = _main.OpenScreen("Service Mapping").Grid
        ' The last column belongs to Water, the only service. The two data rows are the two
        ' categories.
        Dim top = grid.Rows.Fixed, water = grid.Cols.Count - 1
        ' A `Short` is used because `Assert.Equal` on boxed values also compares their type.
        grid(top, water) = CShort(3)
        grid.Select(top, water, top + 1, water, False)
        _main.Click("tsFillDown")
        Assert.Equal(CShort(3), grid(top + 1, water))
        _main.Click("tsEditUndo")
        ' Undo brings back 0 for the second category, the value it had before the fill.
        Assert.Equal(CShort(0), grid(top + 1, water))
    End Sub

    Private Function Count(table As String) As Integer
        Return DbUtilities.ActiveRows(_main.Table(table)).Count()
    End Function

    <Fact>
    Public Sub DeleteRowCascadesDuplicateRowGoesLastAndTheContextMenuFiltersBySelection()
        _main.NewFile()
        Dim lines = _main.OpenScreen("Power Lines").Grid
        For Each line In {"L1", "L2", "L3"}
            _main.AddRow(lines, "iPowerLines", "Name", line)
        Next
        Dim l1 = _main.Table("iPowerLines").Rows(0)("ID")
        ' The switch points at L1, so deleting L1 must clear this reference.
        _main.AddRow(_main.OpenScreen("Switches").Grid, "iSimpleSwitches", "Name", "S1", "PowerLineID1", l1)
        Dim upgrades = DirectCast(_main.OpenScreen("Power Line Capacity Upgrades"), frmDoubleEntityGrid)
        ' Selecting the first left-grid row (L1) makes the upgrade added next belong to L1.
        upgrades.LeftGrid.Select(upgrades.LeftGrid.Rows.Fixed, 0)
        _main.AddRow(upgrades.Grid, "iPowerLineUpgrades")
        Dim facilities = DirectCast(_main.OpenScreen("Facilities"), frmDoubleEntityGrid)
        _main.AddRow(facilities.LeftGrid, "iFacilityCategories", "Name", "Hospitals")
        _main.AddRow(facilities.Grid, "iFacilities", "Name", "F1", "PowerLineID", l1)
        ' A new service or category adds its service-mapping rows.
        _main.AddRow(_main.OpenScreen("Services").Grid, "iFacilityServices", "Name", "Water")
        facilities = DirectCast(_main.OpenScreen("Facilities"), frmDoubleEntityGrid)
        _main.AddRow(facilities.LeftGrid, "iFacilityCategories", "Name", "Schools")
        ' One service and two categories give one mapping row per category, 2 in all.
        Assert.Equal(2, Count("iBenefitMap"))

        ' Deleting a line deletes its upgrades and clears the switch and facility that used it.
        lines = _main.OpenScreen("Power Lines").Grid
        lines.Select(lines.Rows.Fixed, 0)
        ' The top row is L1, the line that the switch, the upgrade and F1 all refer to.
        _main.Click("tsEditDeleteRow")
        Assert.Equal({"L2", "L3"}, _main.Names("iPowerLines"))
        Assert.Equal(0, Count("iPowerLineUpgrades"))
        Assert.Null(_main.Table("iSimpleSwitches").Rows(0)("PowerLineID1"))
        Assert.Null(_main.Table("iFacilities").Rows(0)("PowerLineID"))

        ' The copy takes the next sort order, so it shows last.
        lines.Select(lines.Rows.Fixed, 0)
        ' The top row, L2, is duplicated.
        _main.Click("tsEditDuplicateRow")
        Dim name = _main.Col(lines, "iPowerLines", "Name")
        Dim shown = Function() Enumerable.Range(lines.Rows.Fixed, lines.Rows.Count - lines.Rows.Fixed).Select(Function(r) CStr(lines(r, name))).ToArray()
        Assert.Equal({"L2", "L3", "L2"}, shown())

        lines.Select(lines.Rows.Fixed, name)
        Dim menu = lines.ContextMenuStrip
        ' Filtering on the selected Name cell, which holds "L2", keeps only the rows named L2.
        menu.Items("tscFilterSelection").PerformClick()
        Assert.Equal({"L2", "L2"}, shown())
        menu.Items("tscRemoveFilter").PerformClick()
        Assert.Equal({"L2", "L3", "L2"}, shown())

        ' Deleting a category deletes its facilities and service-mapping rows.
        facilities = DirectCast(_main.OpenScreen("Facilities"), frmDoubleEntityGrid)
        ' Focus goes to the left grid so that Delete Row acts on the categories, not on the
        ' facility grid.
        facilities.LeftGrid.Focus()
        facilities.LeftGrid.Select(facilities.LeftGrid.Rows.Fixed, 0)
        _main.Click("tsEditDeleteRow")
        Assert.Equal(0, Count("iFacilities"))
        ' Hospitals held F1, so F1 goes with it. Only the Schools mapping row stays.
        Assert.Equal(1, Count("iBenefitMap"))
    End Sub
End Class
