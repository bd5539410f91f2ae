Imports ChartFX.WinForms

Public Class ScatterplotTests

    ''' <summary>
    ''' The tests expect a selected point to carry its Burden value in series 0 and Chart.Hidden in
    ''' series 1.
    ''' </summary>
    Private Const SELECTION_SERIES As Integer = 0
    Private Const MAIN_SERIES As Integer = 1

    ''' <summary>
    ''' Solution i's Cost is the x value and its Burden the y value, each turned into a pixel by its
    ''' axis; solution 2, for example, is placed at cost 3, burden 30.
    ''' </summary>
    Private Shared Function PointOf(chart As Chart, i As Integer) As Point
        Return New Point(chart.AxisX.ValueToPixel(TestResults.Cost.Values(i)), chart.AxisY.ValueToPixel(TestResults.Burden.Values(i)))
    End Function

    <Fact>
    Public Sub ClickAndBoxSelectPointsIntoTheSelectionFlags()
        Using v As New ParetoViews
            ParetoViews.Click(v.Chart, PointOf(v.Chart, 2))
            Assert.Equal({2}, v.Flagged(v.Selected))
            ' the selected point moves to the selection series
            Assert.Equal(30.0, v.Chart.Data.Y(SELECTION_SERIES, 2))
            Assert.Equal(Chart.Hidden, v.Chart.Data.Y(MAIN_SERIES, 2))

            ' The drag starts 5 pixels off solution 0 (cost 1, burden 50) and ends 5 pixels off
            ' solution 1 (cost 2, burden 40). The test expects both points inside the box, and
            ' expects them to replace the earlier selection of solution 2 rather than be added to
            ' it.
            Dim a = PointOf(v.Chart, 0), b = PointOf(v.Chart, 1)
            ParetoViews.Mouse(v.Chart, "Down", a + New Size(-5, -5))
            ParetoViews.Mouse(v.Chart, "Move", b)
            ParetoViews.Mouse(v.Chart, "Up", b + New Size(5, 5))
            Assert.Equal({0, 1}, v.Flagged(v.Selected))
        End Using
    End Sub
End Class

Public Class ScatterplotVisibilityTests
    <Fact>
    Public Sub HiddenSolutionsLeaveThePlotAndTheFilterAndComeBack()
        Using v As New ParetoViews
            ' Hiding solution 2 in ManualVisible reaches the plot directly and reaches the filter
            ' through the composite Visible set. The test expects it to leave the main series and
            ' the parallel coordinates; restoring the flag should bring back its Burden of 30.
            v.ManualVisible.SetFlagState(2, False)
            Assert.Equal(ChartFX.WinForms.Chart.Hidden, v.Chart.Data.Y(1, 2))
            Assert.False(v.PCC.Lines(2).Visible)
            v.ManualVisible.SetFlagState(2, True)
            Assert.Equal(30.0, v.Chart.Data.Y(1, 2))
            Assert.True(v.PCC.Lines(2).Visible)
        End Using
    End Sub
End Class
