Imports System.IO

''' <summary>The File jobs on project files, through the main window's handlers.</summary>
<Collection("Main window")>
Public Class FileTests
    ''' <summary>
    ''' This is the same shared window as in EditTests, so each test begins with `NewFile`.
    ''' </summary>
    Private ReadOnly _main As MainWindow

    Public Sub New(main As MainWindow)
        _main = main
    End Sub

    <Fact>
    Public Sub NewProjectFilledSavedClosedAndOpenedAgainKeepsItsData()
        _main.NewFile()
        _main.AddRow(_main.OpenScreen("Power Lines").Grid, "iPowerLines", "Name", "Line A")
        _main.AddRow(_main.OpenScreen("Population Blocks").Grid, "iPopulationBlocks", "Name", "Block 1")
        Dim file = Path.Combine(_main.Dir, "project.rencat")

        ' `Modal` gives the path to the save dialog and answers Yes to the prompt that follows.
        ' Any messages shown are joined into the failure text.
        Dim shown = _main.Modal(Sub() _main.Click("tsFileSaveAs"), file, DialogResult.Yes)
        Assert.True(IO.File.Exists(file), String.Join(" / ", shown))
        Assert.Contains("project.rencat - ReNCAT", _main.Form.Text)
        Assert.False(_main.Model.IsDirty)

        _main.Click("tsFileClose")
        Assert.Empty(_main.Form.MdiChildren)
        ' Closing leaves no model loaded.
        Assert.Equal(ApplicationState.eRunState.NoModel, ApplicationState.RunState)

        ' The open dialog is answered with the path. An empty `shown` means that opening showed no
        ' message.
        shown = _main.Modal(Sub() _main.Click("tsFileOpen"), file)
        Assert.Empty(shown)
        Assert.Equal("Line A", _main.Table("iPowerLines").Rows(0)("Name"))
        Assert.Equal("Block 1", _main.Table("iPopulationBlocks").Rows(0)("Name"))
        Assert.Equal(ApplicationState.eRunState.Editing, ApplicationState.RunState)
        Dim screen = _main.OpenScreen("Power Lines")
        ' The reopened screen shows the saved row in its first data row.
        Assert.Equal("Line A", screen.Grid(screen.Grid.Rows.Fixed, _main.Col(screen.Grid, "iPowerLines", "Name")))
    End Sub

    <Fact>
    Public Sub ExportWritesTheEnteredDataAsJson()
        _main.NewFile()
        _main.AddRow(_main.OpenScreen("Power Lines").Grid, "iPowerLines", "Name", "Export Line")
        Dim file = IO.Path.Combine(_main.Dir, "export.json")
        ' The path goes to the export dialog and OK answers the next box. The only message shown
        ' is the completion notice.
        Dim shown = _main.Modal(Sub() _main.Click("tsFileExport"), file, DialogResult.OK)
        Assert.Equal({"Export Complete"}, shown)
        ' The name appears as a quoted JSON string.
        Assert.Contains("""Export Line""", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub RunDiagnosticsListsAFacilityWithoutAPowerLine()
        _main.NewFile()
        Dim screen = DirectCast(_main.OpenScreen("Facilities"), frmDoubleEntityGrid)
        _main.AddRow(screen.LeftGrid, "iFacilityCategories", "Name", "Hospitals")
        _main.AddRow(screen.Grid, "iFacilities", "Name", "General")
        Dim shown = _main.Modal(Sub() _main.Click("tsProjectRunDiagnostics"), DialogResult.OK)

        Assert.Equal({"1 warning was found."}, shown)
        Dim errors = _main.Form.fgError
        ' The two rows are the header and the one warning. Column 2 holds category:facility and
        ' column 3 the message.
        Assert.Equal(2, errors.Rows.Count)
        Assert.Equal("Facility must be associated with a power line", errors(1, 3))
        Assert.Equal("Hospitals:General", errors(1, 2))
        Assert.True(_main.Form.tbPageError.TabVisible)
    End Sub

    <Fact>
    Public Sub AnOlderFileIsUpgradedOnOpen()
        _main.NewFile()
        _main.AddRow(_main.OpenScreen("Power Lines").Grid, "iPowerLines", "Name", "Old Line")
        Dim file = IO.Path.Combine(_main.Dir, "old.rencat")
        _main.Modal(Sub() _main.Click("tsFileSaveAs"), file, DialogResult.Yes)
        _main.Click("tsFileClose")
        ' The file as version 2.2.2 wrote it: no IsActivated column.
        Dim provider As New DbProviderMdb64(file)
        provider.Open()
        provider.ExecuteSql("ALTER TABLE oGridFacilityConnection DROP COLUMN IsActivated")
        provider.ExecuteSql("UPDATE DatabaseVersionInfo SET Build = 2")
        provider.Close()

        Dim upgraded = IO.Path.Combine(_main.Dir, "upgraded.rencat")
        ' The answers, in order: the path for the open dialog, Yes to the upgrade offer, then the
        ' new path for the upgraded copy.
        Dim shown = _main.Modal(Sub() _main.Click("tsFileOpen"), file, DialogResult.Yes, upgraded)
        Assert.Single(shown)
        ' The upgraded copy carries the current file version.
        Assert.Equal(FileVersionManager.eVersionStatus.Matches, New RencatFileVersionManager(upgraded).CheckFileVersion())
        Assert.Equal("Old Line", _main.Table("iPowerLines").Rows(0)("Name"))
        Assert.Contains("upgraded.rencat", _main.Form.Text)
    End Sub

    <Fact>
    Public Sub SaveAndCloseWithTheOfferToSaveKeepEditsAndRecentFilesOutliveTheWindow()
        _main.NewFile()
        Dim grid = _main.OpenScreen("Power Lines").Grid
        _main.AddRow(grid, "iPowerLines", "Name", "A")
        Dim file = Path.Combine(_main.Dir, "saved.rencat")
        _main.Modal(Sub() _main.Click("tsFileSaveAs"), file, DialogResult.Yes)
        _main.AddRow(grid, "iPowerLines", "Name", "B")
        ' Saving to the known file shows no dialog.
        Assert.Empty(_main.Modal(Sub() _main.Click("tsFileSave")))
        Assert.False(_main.Model.IsDirty)
        _main.AddRow(grid, "iPowerLines", "Name", "C")
        ' Closing with unsaved edits shows `FileDirty`, and Yes saves "C" before the close.
        Assert.Equal({Message.FileDirty}, _main.Modal(Sub() _main.Click("tsFileClose"), DialogResult.Yes))
        Assert.Empty(_main.Form.MdiChildren)

        ' A file dropped on the window opens; a read-only one warns and saves only as a new file.
        IO.File.SetAttributes(file, FileAttributes.ReadOnly)
        ' Opening a read-only file by drop shows two messages, each answered with OK.
        Assert.Equal(2, _main.Drop(_main.Form, file, DialogResult.OK, DialogResult.OK).Count)
        Assert.Equal({"A", "B", "C"}, _main.Names("iPowerLines"))
        _main.AddRow(_main.OpenScreen("Power Lines").Grid, "iPowerLines", "Name", "D")
        Dim copy = Path.Combine(_main.Dir, "copy.rencat")
        ' Saving the read-only file shows `FileSaveReadOnly` with its path. Yes leads to a save
        ' dialog answered with the copy's path.
        Assert.Equal({String.Format(Message.FileSaveReadOnly, file)}, _main.Modal(Sub() _main.Click("tsFileSave"), DialogResult.Yes, copy))
        Assert.Contains("copy.rencat - ReNCAT", _main.Form.Text)
        Assert.False(New FileInfo(copy).IsReadOnly)

        ' Recent files are kept between runs: one window opens the file and closes, the next lists it.
        Dim windows = {New frmMainMDI(), New frmMainMDI()}
        Try
            windows(0).Show()
            _main.Drop(windows(0), copy)
            _main.Modal(AddressOf windows(0).Close)
            windows(1).Show()
            Dim mru = MainWindow.Member(Of ToolStripMenuItem)(windows(1), "tsFileMRU")
            ' Recent-file items carry the tag "MRU" and the full path as their tooltip. `Single`
            ' fails if none or several match.
            Dim recent = mru.GetCurrentParent().Items.OfType(Of ToolStripMenuItem)().Single(Function(i) CStr(i.Tag) = "MRU" AndAlso i.ToolTipText = copy)
            Assert.Empty(_main.Modal(AddressOf recent.PerformClick))
            ' The second window's model is read from its private field, so the check is made
            ' against that window, not the fixture.
            Dim model = MainWindow.Member(Of RencatDbModel)(windows(1), "moDataModel")
            Assert.Equal({"A", "B", "C", "D"}, DbUtilities.ActiveRows(model.DataSet.Tables("iPowerLines")).Select(Function(r) CStr(r("Name"))))
            _main.Modal(AddressOf windows(1).Close)
        Finally
            ' The shared statics are pointed back at the fixture window and its model, which later
            ' tests in the collection rely on.
            UI.Utilities.TopLevelForm = _main.Form
            UI.Utilities.DataModel = _main.Model
            ApplicationState.ResultsProvider = _main.Model.ResultsStateProvider
        End Try
    End Sub
End Class
