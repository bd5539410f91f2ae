''' <summary>A wrong value typed in a cell, the super-user keys, View, Windows and Help.</summary>
<Collection("Main window")>
Public Class ViewTests
    ''' <summary>
    ''' The shared main window fixture. Each test here resets it with NewFile before using it.
    ''' </summary>
    Private ReadOnly _main As MainWindow

    Public Sub New(main As MainWindow)
        _main = main
    End Sub

    <Fact>
    Public Sub WrongTypeIsReportedAndTheKeysViewWindowsAndAboutWork()
        _main.NewFile()
        Dim grid = _main.OpenScreen("Power Lines").Grid
        _main.Click("tsEditAddRow")
        Dim capacity = _main.Col(grid, "iPowerLines", "Capacity")
        ' Modal answers the error message box with OK and returns the texts shown. The list must
        ' hold exactly one text: the parse error raised by "abc".
        Assert.Equal({"Input string was not in a correct format."}, _main.Modal(Sub() grid(grid.Row, capacity) = "abc", DialogResult.OK))
        ' The rejected text leaves both the new data row and its grid cell without a value.
        Assert.Null(_main.Table("iPowerLines").Rows(0)("Capacity"))
        Assert.Null(grid(grid.Row, capacity))

        ' Up Up Down Down Left Right Left Right on the navigation menu toggles super-user mode.
        Dim nav = MainWindow.Member(Of Control)(_main.Form, "fgNavInput")
        ' OnKeyUp is protected on Control, so it is fetched by reflection and called once per key,
        ' just as key-up events reach the navigation menu.
        Dim keyUp = GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        For Each key In {Keys.Up, Keys.Up, Keys.Down, Keys.Down, Keys.Left, Keys.Right, Keys.Left, Keys.Right}
            keyUp.Invoke(nav, {New KeyEventArgs(key)})
        Next
        Assert.True(ApplicationState.IsInSuperUserMode)

        ' The toolbar shows below the menu, inside its panel, and hides again.
        Dim toolbar = MainWindow.Member(Of ToolStrip)(_main.Form, "ToolMain")
        Assert.True(toolbar.Visible)
        ' A bottom edge within the parent's height means the panel does not clip the toolbar. On
        ' failure the message prints both rectangles.
        Assert.True(toolbar.Bottom <= toolbar.Parent.Height, $"{toolbar.Bounds} in {toolbar.Parent.Bounds}")
        _main.Click("tsToolbar")
        Assert.False(toolbar.Visible)
        _main.Click("tsToolbar")
        _main.Click("tsStatusBar")
        Assert.False(MainWindow.Member(Of Control)(_main.Form, "StatusMain").Visible)
        _main.Click("tsStatusBar")
        ' The Errors and Warnings pane hides and shows again, twice.
        For Each visible In {True, False, True, False, True}
            ' Each array entry is the TabVisible state expected after that click. The first click
            ' shows the pane, so it starts hidden, and the fifth click leaves it shown.
            _main.Click("tsViewErrors")
            Assert.Equal(visible, _main.Form.tbPageError.TabVisible)
        Next
        _main.Click("tsbViewAutoSizeColumn")
        ' The Name column of the Power Lines grid must have a positive width after auto-sizing.
        Assert.True(grid.Cols(_main.Col(grid, "iPowerLines", "Name")).Width > 0)

        Dim switches = _main.OpenScreen("Switches")
        _main.Click("tsWindowsTileVertically")
        ' Next must move off Switches, and Previous must bring it back. Together they check that
        ' the two commands step through the children in opposite directions.
        _main.Click("tsWindowsNext")
        Assert.NotSame(switches, _main.Form.ActiveMdiChild)
        _main.Click("tsWindowPrevious")
        Assert.Same(switches, _main.Form.ActiveMdiChild)
        _main.Click("tsWindowsCloseAll")
        ' This checks only that no child remains visible, not that the MdiChildren list is empty.
        Assert.DoesNotContain(_main.Form.MdiChildren, Function(f) f.Visible)

        Dim about As String = Nothing
        ' The About box is a form, not a message box. The Action(Of Form) answer reads its heading
        ' label and closes it itself.
        _main.Modal(Sub() _main.Click("tsHelpAbout"), New Action(Of Form)(Sub(f)
                                                                              about = f.Controls("lbHeading").Text
                                                                              f.Close()
                                                                          End Sub))
        Assert.StartsWith("ReNCAT" & vbCrLf & "Version 2.2.3", about)
    End Sub

    <Fact>
    Public Sub ATwoGridScreenOpensWithTheRightGridFilteredToTheFirstLeftRow()
        _main.NewFile()
        Dim screen = DirectCast(_main.OpenScreen("Facilities"), frmDoubleEntityGrid)
        ' Focus picks which grid tsEditAddRow adds to. Category A gets facility FA and category B
        ' gets FB.
        For Each category In {"A", "B"}
            screen.LeftGrid.Focus()
            _main.Click("tsEditAddRow")
            screen.LeftGrid(screen.LeftGrid.Row, _main.Col(screen.LeftGrid, "iFacilityCategories", "Name")) = category
            screen.Grid.Focus()
            _main.Click("tsEditAddRow")
            screen.Grid(screen.Grid.Row, _main.Col(screen.Grid, "iFacilities", "Name")) = "F" & category
        Next
        ' Closing the screen and opening another one first makes Facilities open fresh. Its right
        ' grid must then list only the facilities of the first left row, A.
        screen.Close()
        _main.OpenScreen("Power Lines")
        Dim right = DirectCast(_main.OpenScreen("Facilities"), frmDoubleEntityGrid).Grid
        Dim name = _main.Col(right, "iFacilities", "Name")
        ' Rows.Fixed skips the header rows, so the range covers the data rows only.
        Assert.Equal({"FA"}, Enumerable.Range(right.Rows.Fixed, right.Rows.Count - right.Rows.Fixed).Select(Function(r) CStr(right(r, name))))
    End Sub

    <Fact>
    Public Sub TheFacilityDamageScreenListsTheFacilitiesOfANonGridCategory()
        _main.NewFile()
        Dim screen = DirectCast(_main.OpenScreen("Non-Grid Facilities"), frmDoubleEntityGrid)
        _main.AddRow(screen.LeftGrid, "iFacilityCategories", "Name", "Shelters")
        For Each shelter In {"N1", "N2"}
            _main.AddRow(screen.Grid, "iNonGridFacilities", "Name", shelter)
        Next
        Dim damage = _main.OpenScreen("Facility Damage").Grid
        ' The damage grid's first visible non-fixed column is taken as the one holding facility
        ' names.
        Dim name = Enumerable.Range(damage.Cols.Fixed, damage.Cols.Count - damage.Cols.Fixed).First(Function(c) damage.Cols(c).Visible)
        ' Both facilities of the non-grid category must be listed, in the order they were added.
        Assert.Equal({"N1", "N2"}, Enumerable.Range(damage.Rows.Fixed, damage.Rows.Count - damage.Rows.Fixed).Select(Function(r) CStr(damage(r, name))))
    End Sub
End Class
