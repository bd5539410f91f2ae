''' <summary>The main window starts, File > New shows every input screen.</summary>
<Collection("Main window")>
Public Class StartTests
    ''' <summary>
    ''' The one MainWindow that the "Main window" collection shares. The same form carries over from
    ''' test to test, so every test starts with File &gt; New.
    ''' </summary>
    Private ReadOnly _main As MainWindow

    Public Sub New(main As MainWindow)
        _main = main
    End Sub

    Public Shared ReadOnly InputScreens As String() = {
        "Algorithm Options", "Power Lines", "Power Line Capacity Upgrades", "Power Sources", "Switches",
        "Discrete Generators", "Facilities", "Non-Grid Facilities", "Variable Effort", "Services",
        "Service Mapping", "Per-Block Service Weights", "Population Blocks", "Threat Profiles",
        "Facility Damage", "Power Line Damage"}

    <Fact>
    Public Sub FileNewShowsTheNavigationAndEveryInputScreenOpensAndEdits()
        ' Clears whatever project an earlier test in the collection left behind. NewFile answers
        ' No if the form offers to save it.
        _main.NewFile()
        Assert.True(MainWindow.Member(Of Control)(_main.Form, "C1DockLeft").Visible)
        Assert.Equal(ApplicationState.eRunState.Editing, ApplicationState.RunState)
        For Each caption In InputScreens
            Dim screen = _main.OpenScreen(caption)
            Assert.NotNull(screen)
            Assert.True(screen.Visible, caption)
            Assert.Equal(eFormCategory.Input, screen.Category)
        Next
        ' The count matches only if each caption opened its own child window and File > New left
        ' no other child open.
        Assert.Equal(InputScreens.Length, _main.Form.MdiChildren.Length)

        ' A grid edit reaches the data set.
        Dim lines = _main.OpenScreen("Power Lines")
        _main.Click("tsEditAddRow")
        Dim grid = lines.Grid
        ' Col finds the grid column whose UserData holds the table column's index. Writing through
        ' the grid's indexer must reach the DataSet row, as the next lines check.
        grid(grid.Row, _main.Col(grid, "iPowerLines", "Name")) = "Line A"
        ' Assert.Single also shows that tsEditAddRow added exactly one row to the fresh table.
        Dim row = Assert.Single(_main.Table("iPowerLines").Rows.Cast(Of DBEngine.DBRow)())
        Assert.Equal("Line A", row("Name"))
    End Sub
End Class
