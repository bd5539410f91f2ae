''' <summary>Issue 11: the Edit jobs on an input screen, through the main window's menu.</summary>
<Collection("Main window")>
Public Class EditTests
    Private ReadOnly _main As MainWindow

    Public Sub New(main As MainWindow)
        _main = main
    End Sub

    Private Function Names() As String()
        Return DbUtilities.ActiveRows(_main.Table("iPowerLines")).Select(Function(r) CStr(r("Name"))).ToArray()
    End Function

    ''' <summary>A new project's Power Lines screen with five rows added at once (Add Multiple Rows).</summary>
    Private Function FiveLines() As EntityGrid
        _main.NewFile()
        Dim grid = _main.OpenScreen("Power Lines").Grid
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
        Dim before = Names()
        grid.Select(top, name, top + 4, name, False)
        _main.Click("tsFillDown")
        Assert.Equal({"L1", "L1", "L1", "L1", "L1"}, Names())

        _main.Click("tsEditUndo")
        Assert.Equal(before, Names())
        _main.Click("tsEditRedo")
        Assert.Equal({"L1", "L1", "L1", "L1", "L1"}, Enumerable.Range(top, 5).Select(Function(r) CStr(grid(r, name))))
        ' Three undos: the fill, the typed name, the five added rows.
        _main.Click("tsEditUndo") : _main.Click("tsEditUndo") : _main.Click("tsEditUndo")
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
        grid.Select(top + 3, name)
        _main.Click("tsEditPaste")
        Assert.Equal({"A", "B", Nothing, "A", "B"}, Names())

        _main.Click("tsEditInsert")
        Assert.Equal({"A", "B"}, Names().Skip(5))

        ' Fill Right copies the first selected column over the next ones of the row.
        Dim load = _main.Col(grid, "iPowerLines", "NonCriticalLoad")
        grid(top, load) = 7.5
        grid.Select(top, load, top, _main.Col(grid, "iPowerLines", "Capacity"), False)
        _main.Click("tsFillRight")
        Assert.Equal(7.5, _main.Table("iPowerLines").Rows(0)("Capacity"))
    End Sub
End Class
