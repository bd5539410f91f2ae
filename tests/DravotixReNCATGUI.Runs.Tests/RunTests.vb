Imports System.IO
Imports System.Reflection
Imports ChartFX.WinForms
Imports Dravotix.ReNCAT.GUI

''' <summary>
''' Drives the real GUI inside a fixture message loop (`Gui.Run` with an async body): it builds a
''' small project, runs an optimization and checks that the result screens agree with the model's
''' design burdens. `DesignBurdens` reads the burdens in the order of `Results.AllDesigns`.
''' `CheckResultScreens` compares that array with the Solution Table, the Pareto chart and its
''' filter, then calls `CheckBurdenScreens` for the checks on each design. The tests close the
''' progress window before opening any result screen. The first test carries the burdens through a
''' warm run and then through a save, close and reopen. Child windows are activated through
''' `MdiClient`'s nonpublic `ActivateChild`, and Interrupt is pressed from the first change of the
''' generation count.
''' </summary>
Public Class RunTests
    Implements IClassFixture(Of Gui.MessageLoop)

    ''' <summary>
    ''' The order follows `AllDesigns`, and callers compare whole arrays, so each screen must list
    ''' its designs in this same order.
    ''' </summary>
    Private Shared Function DesignBurdens(g As Gui) As Double()
        Return g.Model.Results.AllDesigns.Select(Function(d) d.Burden).ToArray()
    End Function

    ''' <summary>The Solution Table and the Pareto screen show one entry per design.</summary>
    Private Shared Sub CheckResultScreens(g As Gui, burdens As Double())
        Dim table = CType(g.OpenResultScreen("Solution Table"), frmSingleEntityGrid).Grid
        ' The captions sit in the header row just above the first data row (`Rows.Fixed - 1`).
        ' `First` throws if no column has the caption "Burden".
        Dim burdenCol = Enumerable.Range(0, table.Cols.Count).First(Function(c) CStr(table(table.Rows.Fixed - 1, c)) = "Burden")
        ' Data rows run from `Rows.Fixed` to `Rows.Count - 1`. With 1 fixed row and 4 designs that
        ' is rows 1 to 4, read in order against `burdens`.
        Assert.Equal(burdens, Enumerable.Range(table.Rows.Fixed, table.Rows.Count - table.Rows.Fixed).Select(Function(r) CDbl(table(r, burdenCol))))

        Dim pareto = CType(g.OpenResultScreen("Pareto"), frmParetoChart)
        Dim chart = CType(pareto.ParetoChart.Controls(0), Chart)
        ' Point i of Y series 1 is compared with the burden of design i.
        Assert.Equal(burdens, Enumerable.Range(0, burdens.Length).Select(Function(i) chart.Data.Y(1, i)))
        ' The filter has one line per design, so its line count equals the number of designs.
        Assert.Equal(burdens.Length, pareto.SolutionResponseFilter.PCC.Lines.Count)
        CheckBurdenScreens(g)
    End Sub

    ''' <summary>Burden Details and Calculate Burden give each design the burden the run found for it
    ''' (one service of weight 1, one threat that damages nothing).</summary>
    Private Shared Sub CheckBurdenScreens(g As Gui)
        Dim designs = g.Model.Results.AllDesigns.ToList()
        Dim calc = CType(g.OpenResultScreen("Calculate Burden"), frmSingleEntityGrid).Grid
        Dim detail = CType(g.OpenResultScreen("Burden Details"), frmBurdenDetail)
        For i = 0 To designs.Count - 1
            Dim powered = designs(i).MultiGrid.BaseGrid.PoweredFacilities.Select(Function(f) f.Name).ToList()
            ' Selecting row `Fixed + i` of the solution grid loads design i into
            ' `BurdenDetailGrid`, which is read just after.
            detail.SolutionGrid.Select(detail.SolutionGrid.Rows.Fixed + i, 0)
            Dim tree = detail.BurdenDetailGrid
            Dim rows = Enumerable.Range(tree.Rows.Fixed, tree.Rows.Count - tree.Rows.Fixed).Select(Function(r) tree.Rows(r)).ToList()
            ' With a single service of weight 1, both the overall row and the Shelter row carry
            ' the design's burden, compared to 6 decimal places below.
            Assert.Equal({"Overall Burden", "Shelter"}, rows.Take(2).Select(Function(r) CStr(r(0))))
            Assert.Equal(designs(i).Burden, CDbl(rows(0)(1)), 6)
            Assert.Equal(designs(i).Burden, CDbl(rows(1)(1)), 6)
            ' Blocks: burden times population adds up to the service burden; under each, the powered facilities.
            Dim blocks = rows.Where(Function(r) r.Node.Level = 2).ToList()
            ' Level-2 nodes are blocks. Column 1 times column 3 is summed over them: blocks of 0.5
            ' × 10 and 0.2 × 5 give 6.
            Assert.Equal(designs(i).Burden, blocks.Sum(Function(r) CDbl(r(1)) * CDbl(r(3))), 6)
            ' Every block lists each powered facility once at level 4, so the matching count is
            ' blocks × powered facilities.
            Assert.Equal(blocks.Count * powered.Count, rows.Where(Function(r) r.Node.Level = 4 AndAlso powered.Contains(CStr(r(0)))).Count())

            For Each name In {"F1", "F2", "F3"}  ' a toggle reloads the rows, maybe in another order
                ' The row is found again by name in column 1 on each pass, because a toggle may
                ' reorder the rows. Column 2 is set to whether this design powers that facility.
                calc(Enumerable.Range(0, calc.Rows.Count).First(Function(r) CStr(calc(r, 1)) = name), 2) = powered.Contains(name)
            Next
            ' After the toggles, the header cell of column 2 shows the computed burden, which must
            ' equal the burden the run found.
            Assert.Equal(designs(i).Burden, CDbl(calc(calc.Rows.Fixed - 1, 2)), 6)
        Next
    End Sub

    <Fact>
    Public Sub RunShowsResultsInTheScreensAndSurvivesSaveAndReopen()
        ' The "N" format gives 32 hex digits without hyphens, so each test run gets its own temp
        ' file.
        Dim file = Path.Combine(Path.GetTempPath(), "runs-" & Guid.NewGuid().ToString("N") & ".rencat")
        Gui.Run(Async Function(g)
                    g.NewSmallProject()
                    Await g.RunOptimization()
                    Assert.Equal({"Optimization completed successfully."}, g.Messages)
                    ' `Single` fails unless exactly one progress window is open.
                    Dim progress = Application.OpenForms.OfType(Of frmOptimizationExecution)().Single()
                    Assert.Equal("Optimization Complete", progress.StatusLabel.Text)
                    Assert.True(CInt(progress.lblEvaluationCount.Text) > 0)
                    ' The progress window is closed before any result screen opens.
                    Gui.Press(progress.btnClose)

                    Dim burdens = DesignBurdens(g)
                    Assert.NotEmpty(burdens)
                    CheckResultScreens(g, burdens)

                    ' A warm run keeps these designs and adds its own, on the same model.
                    Await g.RunOptimization("tsProjectWarmRun")
                    Gui.Press(Application.OpenForms.OfType(Of frmOptimizationExecution)().Single().btnClose)
                    ' The first designs of the warm run must equal the earlier ones, in order.
                    ' `burdens` then takes the full list for the save and reopen check.
                    Assert.Equal(burdens, DesignBurdens(g).Take(burdens.Length))
                    burdens = DesignBurdens(g)

                    g.FileName = file
                    ' The save dialog starts in the temp folder, and the target path was already
                    ' put on `g.FileName`.
                    g.Field(Of SaveFileDialog)("FileSaveAsDlg").InitialDirectory = Path.GetTempPath()
                    g.Click("tsFileSaveAs")
                    g.Click("tsFileClose")
                    ' Closing the file drops every result, so the check after reopening shows that
                    ' the results came from the file.
                    Assert.False(g.Model.Results.HasResults)

                    g.Click("tsFileOpen")
                    ' Reopening restores each design's burden in the same order.
                    Assert.Equal(burdens, DesignBurdens(g))
                    CheckResultScreens(g, burdens)

                End Function)
    End Sub

    <Fact>
    Public Sub AChildWindowActivatedByAClickTakesOverTheEditMenuAndTheNavigation()
        Gui.Run(Async Function(g)
                    g.NewSmallProject()
                    Await g.RunOptimization()
                    Gui.Press(Application.OpenForms.OfType(Of frmOptimizationExecution)().Single().btnClose)
                    Dim pareto = g.OpenResultScreen("Pareto")
                    Dim nav = g.Field(Of NavigationMenu)("fgNavInput")
                    ' Selecting the Power Lines row of the input navigation opens that screen,
                    ' which becomes the active MDI child captured just below.
                    nav.Row = Enumerable.Range(0, nav.Rows.Count).First(Function(r) CStr(nav(r, 0)) = "Power Lines")
                    Dim lines = g.Main.ActiveMdiChild
                    Assert.True(g.Field(Of ToolStripItem)("tsEditAddRow").Enabled)

                    ' What a click on a child's title bar or into it runs in Mono.
                    Dim client = g.Main.Controls.OfType(Of MdiClient)().Single()
                    ' `GetMethod` returns `Nothing` if `MdiClient` has no such member, and the
                    ' call on it then throws.
                    Dim click = Sub(f As Form) GetType(MdiClient).GetMethod("ActivateChild", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(client, {f})
                    click(pareto)
                    Assert.Same(pareto, g.Main.ActiveMdiChild)
                    ' The item name is passed as the assert message, so a failure names the item
                    ' that was still enabled.
                    For Each item In {"tsEditPaste", "tsEditDelete", "tsEditAddRow", "tsbEditPaste"}
                        Assert.False(g.Field(Of ToolStripItem)(item).Enabled, item)
                    Next
                    Dim results = g.Field(Of NavigationMenu)("fgNavResults")
                    ' The results navigation row follows the activated Pareto screen.
                    Assert.Equal("Pareto", CStr(results(results.Row, 0)))
                    Assert.Equal(1, g.Field(Of OutlookStyle.OutlookPanel)("OutlookPanel1").SelectedIndex)

                    ' Back to the input screen, whose grid had the focus: Mono raises no Activated then.
                    click(lines)
                    ' Even without an Activated event, the input screen takes back the Edit menu
                    ' state and its own navigation row.
                    Assert.True(g.Field(Of ToolStripItem)("tsEditAddRow").Enabled)
                    Assert.Equal("Power Lines", CStr(nav(nav.Row, 0)))
                End Function)
    End Sub

    <Fact>
    Public Sub InterruptEndsTheRunAndKeepsTheDesignsFoundSoFar()
        Gui.Run(Async Function(g)
                    g.NewSmallProject()
                    Dim opts = g.Model.DataSet.Tables("iAlgorithmOptions").Rows.First()
                    ' These limits lie far above what the run reaches, so the run ends through
                    ' Interrupt. The final check compares the generation count with 100000.
                    opts("MaxGenerations") = 100000 : opts("MaxEvaluations") = 10000000 : opts("TrackedGenerations") = 100000
                    ' The task is held rather than awaited, so the handler below can be attached
                    ' while the run goes on.
                    Dim run = g.RunOptimization()
                    ' The window is open once the click returns. The stand-in's generations on this small
                    ' project take no time, so Interrupt is pressed on the first report, before their
                    ' reports can flood the message loop.
                    Dim progress = Application.OpenForms.OfType(Of frmOptimizationExecution)().Single()
                    ' `status` stays `Nothing` until the first generation-count change. The check
                    ' on it makes the handler act once, so Interrupt is pressed only once.
                    Dim status As String = Nothing
                    AddHandler progress.lblGnerationCount.TextChanged,
                        Sub()
                            If status Is Nothing Then
                                status = progress.StatusLabel.Text
                                Gui.Press(progress.btnInterrupt)
                            End If
                        End Sub
                    Await run
                    Assert.Equal("Optimization In Progress...", status)
                    Assert.Equal("Optimization Complete", progress.StatusLabel.Text)
                    ' A generation count below the raised `MaxGenerations` shows that the run
                    ' stopped early.
                    Assert.True(CInt(progress.lblGnerationCount.Text) < 100000)
                    Assert.True(g.Model.Results.HasResults)
                    ' After the interrupt the application is back in the editing state.
                    Assert.Equal(ApplicationState.eRunState.Editing, ApplicationState.RunState)
                End Function)
    End Sub

End Class
