Imports MultiObjectiveVisualization.ParallelCoordinates

''' <summary>
''' Drives ParetoViews through its sliders, toolbar, context menu and grids. The tests check that a
''' filter or selection on the parallel coordinates reaches the shared flags and the scatter chart.
''' </summary>
Public Class ParallelCoordinatesTests

    ''' <summary> Where line i crosses the share t of the way from axis a to axis a + 1, in the control's coordinates </summary>
    Private Shared Function OnLine(v As ParetoViews, i As Integer, a As Integer, t As Double) As Point
        Dim pcc = v.PCC
        ' Axis x positions are relative to the inner control Controls(1).Controls(0). Adding its
        ' Left to that of its parent Controls(1) converts them to PCC coordinates. The y positions
        ' are used as returned.
        Dim offset = pcc.Controls(1).Left + pcc.Controls(1).Controls(0).Left
        Dim responses = {TestResults.Cost, TestResults.Burden, TestResults.Size}
        Dim x0 = pcc.AxisXPosition(a) + offset, x1 = pcc.AxisXPosition(a + 1) + offset
        Dim y0 = pcc.AxisYPosition(a, responses(a).Values(i)), y1 = pcc.AxisYPosition(a + 1, responses(a + 1).Values(i))
        ' Linear interpolation between the two axis points. For example, with x0 = 100, x1 = 200
        ' and t = 0.25, x is 125.
        Return New Point(CInt(x0 + t * (x1 - x0)), CInt(y0 + t * (y1 - y0)))
    End Function

    ''' <summary> Sends a mouse event at a point of the control to the slider of axis 0 that lies under it </summary>
    Private Shared Sub MouseOnAxis0(v As ParetoViews, what As String, pt As Point)
        Dim slider = v.Slider(0)
        ' Goes from PCC client coordinates to screen coordinates and then to the slider's client
        ' coordinates, so the event lands on the same physical point.
        ParetoViews.Mouse(slider, what, slider.PointToClient(v.PCC.PointToScreen(pt)))
    End Sub

    Private Shared Function Tool(v As ParetoViews, name As String) As ToolStripItem
        ' Controls(2) is the toolbar. Find searches nested drop-down items too, and Single
        ' requires exactly one match.
        Return DirectCast(v.PCC.Controls(2), ToolStrip).Items.Find(name, True).Single()
    End Function

    <Fact>
    Public Sub SlidersFilterOnRelease_OrLiveWithRealTimeFilter()
        Using v As New ParetoViews
            Dim slider = v.Slider(0) ' Cost: 1..5
            Dim changes As New List(Of Integer())
            AddHandler v.Filter.UnfilteredSolutions.FlagStatesChanged, Sub(s, indices) changes.Add(indices.ToArray())
            Dim stem = slider.StemLocationX()

            ' Pressing 2 pixels above the pixel for value 5 grabs the top handle. Moving to 3.5
            ' drags the axis Top there.
            ParetoViews.Mouse(slider, "Down", New Point(stem, slider.PositionToPixel(5) - 2))
            ParetoViews.Mouse(slider, "Move", New Point(stem, slider.PositionToPixel(3.5) - 2))
            Assert.InRange(v.PCC.Axes(0).Top, 3.4, 3.6)
            ' All five lines still show while the mouse is held, because without real-time
            ' filtering the filter applies only on release.
            Assert.Equal(5, v.PCC.VisibleLines.Count)
            ParetoViews.Mouse(slider, "Up", New Point(stem, slider.PositionToPixel(3.5) - 2))
            Assert.Equal({0, 1, 2}, v.PCC.VisibleLines.Select(Function(l) l.Index).OrderBy(Function(i) i))
            ' FlagStatesChanged fires once on release, listing only the two lines hidden by Top =
            ' 3.5.
            Assert.Equal({New Integer() {3, 4}}, changes)
            Assert.Equal({0, 1, 2}, v.Flagged(v.Visible))
            ' Point 4 of scatter series 1 is set to Hidden, so the filtered line also disappears
            ' from the chart.
            Assert.Equal(ChartFX.WinForms.Chart.Hidden, v.Chart.Data.Y(1, 4))

            DirectCast(Tool(v, "tsbRTFilter"), ToolStripButton).PerformClick()
            ParetoViews.Mouse(slider, "Down", New Point(stem, slider.PositionToPixel(1) + 2))
            ParetoViews.Mouse(slider, "Move", New Point(stem, slider.PositionToPixel(1.5) + 2))
            Assert.Equal({1, 2}, v.Flagged(v.Visible))
            ParetoViews.Mouse(slider, "Up", New Point(stem, slider.PositionToPixel(1.5) + 2))

            ' Max Ranges opens both filters again, so all five lines show.
            Tool(v, "tsbMaxRanges").PerformClick()
            Assert.Equal(5, v.PCC.VisibleLines.Count)
            Assert.Equal({0, 1, 2, 3, 4}, v.Flagged(v.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub LinesSelectedByClickOrBox_AreTheSharedSelection()
        Using v As New ParetoViews
            Dim pt = OnLine(v, 1, 0, 0.25)
            MouseOnAxis0(v, "Down", pt)
            MouseOnAxis0(v, "Up", pt)
            Assert.Equal({1}, v.Flagged(v.Selected))

            Dim y3 = OnLine(v, 3, 0, 0.25).Y, y4 = OnLine(v, 4, 0, 0.25).Y
            MouseOnAxis0(v, "Down", New Point(OnLine(v, 3, 0, 0.2).X, Math.Min(y3, y4) - 4))
            MouseOnAxis0(v, "Move", New Point(OnLine(v, 3, 0, 0.3).X, Math.Max(y3, y4) + 4))
            MouseOnAxis0(v, "Up", New Point(OnLine(v, 3, 0, 0.3).X, Math.Max(y3, y4) + 4))
            Assert.Equal({3, 4}, v.Flagged(v.Selected))

            ' Setting a flag directly on the shared selection must reach both the PCC highlight
            ' and the scatter chart's selection series.
            v.Selected.SetFlagState(0, True)
            Assert.Equal({0, 3, 4}, v.PCC.SelectedLines.Select(Function(l) l.Index).OrderBy(Function(i) i))
            Assert.Equal(Color.Aquamarine, v.PCC.Lines(0).Color)
            Assert.Equal(50.0, v.Chart.Data.Y(0, 0)) ' moved to the scatter plot's selection series
        End Using
    End Sub

    <Fact>
    Public Sub ToolbarColorsLinesByTheColorAxis_AndShowsTheSelectedLines()
        Using v As New ParetoViews
            v.PCC.ColorAxis = v.PCC.Axes(2) ' Size: 5, 1, 4, 2, 3
            Dim schemes = DirectCast(Tool(v, "tsbLineColorScheme"), ToolStripDropDownItem).DropDownItems
            schemes(1).PerformClick() ' Rainbow
            Assert.Equal(Color.Red.ToArgb(), v.PCC.Lines(1).Color.ToArgb())
            Assert.Equal(Color.FromArgb(128, 0, 127).ToArgb(), v.PCC.Lines(0).Color.ToArgb())
            schemes(2).PerformClick() ' Gradient
            Assert.Equal(Color.White.ToArgb(), v.PCC.Lines(1).Color.ToArgb())
            Assert.Equal(Color.SlateGray.ToArgb(), v.PCC.Lines(0).Color.ToArgb())

            v.Selected.SetFlagState({1, 3}, True)
            Tool(v, "tsbShowSelected").PerformClick()
            Assert.Equal({1, 3}, v.PCC.VisibleLines.Select(Function(l) l.Index).OrderBy(Function(i) i))
            Tool(v, "tsbShowAll").PerformClick()
            Assert.Equal(5, v.PCC.VisibleLines.Count)
        End Using
    End Sub

    <Fact>
    Public Sub GridsShowTheFilterAndRangeOfEachAxis_AndEditTheFilter()
        Using v As New ParetoViews
            v.PCC.ContextMenuStrip.Items(2).PerformClick() ' Show Grids
            Dim upper = DirectCast(v.PCC.Controls(1).Controls(1), DataGridView)
            Dim lower = DirectCast(v.PCC.Controls(1).Controls(2), DataGridView)
            Assert.True(upper.Visible)
            ' Column 1 of each grid shows values with two decimals for both rows.
            Assert.Equal({"50.00", "50.00", "10.00", "10.00"}, {upper(1, 0).Value, upper(1, 1).Value, lower(1, 0).Value, lower(1, 1).Value})

            upper(1, 1).Value = "35"
            Assert.Equal(35.0, v.PCC.Axes(1).Top)
            Assert.Equal({2, 3, 4}, v.Flagged(v.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub AxisKeepsItsFilterInsideItsRange()
        Using v As New ParetoViews
            Dim ax = v.PCC.Axes(0) ' 1..5, filter open
            ' A Top above the range maximum of 5 throws, and so does a bottom above the top.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() ax.Top = 6)
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() ax.SetBottomTop(4, 3))
            ax.SetLowerUpper(0, 10) ' an open filter stays open
            Assert.Equal({0.0, 10.0}, {ax.Bottom, ax.Top})
            ax.SetBottomTop(2, 4)
            ' The range is 2 to 4, so the filter 3 to 6 keeps its bottom of 3 and has its top cut
            ' from 6 to 4.
            ax.SetLowerUpper(3, 6) ' a closer filter is pulled inside the range
            Assert.Equal({3.0, 4.0}, {ax.Bottom, ax.Top})
            ' Only the two lines inside 3 to 4 stay visible.
            Assert.Equal({2, 3}, v.Flagged(v.Visible))
        End Using
    End Sub
End Class
