Imports Dravotix.MADS.ApplicationUtils.FlagSets
Imports Dravotix.MADS.ApplicationUtils.Visualization.Coloring

Public Class ColoringTests

    <Fact>
    Public Sub ColorManager_PrefersOverridesThenStandardThenDefault()
        ' Flags start clear, so the filtering override applies to no index until a flag is set.
        Dim selected As New FlagSet(3, False)
        Dim manager As New ColorManager()
        manager.RegisterOverrideColor(New FilteringColorProvider(selected, Color.Aquamarine))
        ' Index 0 gets value 3 of the range 0..6: the middle stop of the gradient, Lime.
        manager.RegisterStandardColor(New GradientColorProvider(0, 6, Function(i) If(i = 0, 3.0, CType(Nothing, Double?))))
        Dim changed As New List(Of Integer)
        ' This records only the indices the manager reports as changed.
        AddHandler manager.SolutionColorsChanged, Sub(s, indices) changed.AddRange(indices)

        selected.SetFlagState(1, True)

        Assert.Equal({1}, changed)
        ' Colours are compared as ARGB because a gradient colour may not equal the named Color
        ' even when its components match.
        Assert.Equal(Color.Lime.ToArgb(), manager.GetSolutionColor(0).ToArgb())
        Assert.Equal(Color.Aquamarine, manager.GetSolutionColor(1))
        ' Index 2 has a clear flag and a gradient value of Nothing, so neither provider applies
        ' and the default is used.
        Assert.Equal(ColorManager.DefaultColor, manager.GetSolutionColor(2))
    End Sub

    <Fact>
    Public Sub GradientColorProvider_ClampsAndFollowsAReversedRange()
        Dim values = {-10.0, 20.0, 0.0}
        Dim ascending As New GradientColorProvider(0, 6, Function(i) values(i))
        Dim descending As New GradientColorProvider(6, 0, Function(i) values(i))
        ' Out-of-range values are clamped: -10 takes the low end of the range (Crimson) and 20
        ' takes the high end (Navy).
        Assert.Equal({Color.Crimson.ToArgb(), Color.Navy.ToArgb()}, {ascending.GetSolutionColor(0).ToArgb(), ascending.GetSolutionColor(1).ToArgb()})
        ' With the range reversed, 0 is the far end, so it gives Navy.
        Assert.Equal(Color.Navy.ToArgb(), descending.GetSolutionColor(2).ToArgb())
    End Sub
End Class
