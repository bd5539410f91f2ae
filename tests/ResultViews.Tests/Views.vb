Imports System.Reflection
Imports ChartFX.WinForms
Imports Dravotix.MADS.ApplicationUtils.FlagSets
Imports Dravotix.MADS.ApplicationUtils.Visualization.Coloring
Imports Dravotix.MADS.ResultsInterface
Imports Dravotix.MADS.SolutionResponseFilter
Imports Dravotix.MADS.SolutionScatterplot
Imports MultiObjectiveVisualization.ParallelCoordinates

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary> Five solutions with three responses, as a results set the views read </summary>
Public Class TestResults
    Implements IResultsSet

    ''' <summary>
    ''' Holds one value per solution index. GetSolutionResponseValue casts any response back to this
    ''' class, so only these instances can be queried.
    ''' </summary>
    Public Class Response
        Implements IResponse
        Public ReadOnly Values As Double()
        Public Sub New(text As String, values As Double())
            DisplayText = text
            Me.Values = values
        End Sub
        Public ReadOnly Property DisplayText As String Implements IResponse.DisplayText
    End Class

    ''' <summary>
    ''' Values are indexed by solution 0 to 4. Cost rises while Burden falls, so solution 2 has cost
    ''' 3, burden 30 and size 4.
    ''' </summary>
    Public Shared ReadOnly Cost As New Response("Cost", {1, 2, 3, 4, 5})
    Public Shared ReadOnly Burden As New Response("Burden", {50, 40, 30, 20, 10})
    Public Shared ReadOnly Size As New Response("Size", {5, 1, 4, 2, 3})
    Public Shared ReadOnly Responses As IResponse() = {Cost, Burden, Size}

    ''' <summary>
    ''' Neither event is raised in this class, so the set stays at five solutions.
    ''' </summary>
    Public Event SolutionsUpdated(delta_count As Integer) Implements IResultsSet.SolutionsUpdated
    Public Event SolutionsUpdateFinalized(delta_count As Integer) Implements IResultsSet.SolutionsUpdateFinalized
    ''' <summary>
    ''' The count and indices must match the five values per response and the size of 5 given to
    ''' every flag set.
    ''' </summary>
    Public ReadOnly Property SolutionCount As Integer = 5 Implements IResultsSet.SolutionCount
    Public ReadOnly Property SolutionIndices As IEnumerable(Of Integer) = Enumerable.Range(0, 5) Implements IResultsSet.SolutionIndices
    ''' <summary>
    ''' Always returns a value; an index outside 0 to 4 throws from the array access.
    ''' </summary>
    Public Function GetSolutionResponseValue(i As Integer, response As IResponse) As Double? Implements IResultsSet.GetSolutionResponseValue
        Return DirectCast(response, Response).Values(i)
    End Function
    Public Function GetSolutionName(i As Integer) As String Implements IResultsSet.GetSolutionName
        Return "Solution " & i
    End Function
    Public Function GetSolutionCondensedName(i As Integer) As String Implements IResultsSet.GetSolutionCondensedName
        Return "S" & i
    End Function
    Public Function GetSolutionHoverText(i As Integer) As String Implements IResultsSet.GetSolutionHoverText
        Return "Solution " & i
    End Function
    Public Function GetResultsTitle() As String Implements IResultsSet.GetResultsTitle
        Return "Test results"
    End Function
End Class

''' <summary> The two views on one form, joined through flag sets as the Pareto screen joins them </summary>
Public Class ParetoViews
    Implements IDisposable

    Public ReadOnly Results As New TestResults
    ''' <summary>
    ''' No solution starts selected, and every solution starts manually visible.
    ''' </summary>
    Public ReadOnly Selected As New FlagSet(5, False)
    Public ReadOnly ManualVisible As New FlagSet(5, True)
    ''' <summary>
    ''' Combines ManualVisible and, once the filter has data, the filter's UnfilteredSolutions.
    ''' </summary>
    Public ReadOnly Visible As New CompositeFlagSet(5)
    Public ReadOnly Colors As New ColorManager
    Public ReadOnly Plot As New SolutionScatterplot
    Public ReadOnly Filter As New SolutionResponseFilter
    Private ReadOnly _form As New Form With {.Size = New Size(900, 700)}

    Public Sub New()
        ' Selected solutions are drawn in Aquamarine over their other colours.
        Colors.RegisterOverrideColor(New FilteringColorProvider(Selected, Color.Aquamarine))
        Plot.Dock = DockStyle.Fill
        Filter.Dock = DockStyle.Bottom
        Filter.Height = 300
        _form.Controls.Add(Plot)
        _form.Controls.Add(Filter)
        ' The form is shown before the views are configured and loaded.
        _form.Show()
        Visible.AddFlagSet(ManualVisible)
        Plot.Configure(Results, Selected, ManualVisible, Visible, Colors, Nothing)
        ' Cost on x and Burden on y, the same pairing PointOf uses to find pixels.
        Plot.LoadData(TestResults.Cost, TestResults.Burden)
        Filter.Configure(Results, TestResults.Responses, Selected, Visible, Colors)
        Filter.RefreshData()
        ' The filter's UnfilteredSolutions joins Visible only after Filter.RefreshData has run.
        Visible.AddFlagSet(Filter.UnfilteredSolutions)
        ' Handles pending window messages before any test reads pixel positions or sends mouse
        ' input.
        Application.DoEvents()
    End Sub

    Public ReadOnly Property Chart As Chart
        Get
            ' Assumes the chart is the scatterplot's first child control; the cast throws
            ' otherwise.
            Return DirectCast(Plot.Controls(0), Chart)
        End Get
    End Property

    Public ReadOnly Property PCC As ParallelCoordinateControl
        Get
            Return Filter.PCC
        End Get
    End Property

    ''' <summary> The axis control of axis i (in the axis panel, the first control of the main panel) </summary>
    Public Function AxisControl(i As Integer) As Control
        ' The path is the PCC's second child, then that control's first child, then its i-th
        ' child.
        Return PCC.Controls(1).Controls(0).Controls(i)
    End Function

    Public Function Slider(i As Integer) As Common.CustomControls.TwoSidedSlider
        ' Assumes the slider is the first child of the axis control.
        Return DirectCast(AxisControl(i).Controls(0), Common.CustomControls.TwoSidedSlider)
    End Function

    Public Shared Sub Mouse(target As Control, what As String, pt As Point, Optional button As MouseButtons = MouseButtons.Left)
        ' Calls the protected OnMouseDown, OnMouseMove or OnMouseUp, chosen by what, so the
        ' control's handlers run without real input. The point is in the control's client pixels,
        ' with one click and no wheel delta. Any other value of what finds no method, and the
        ' Invoke call then throws.
        GetType(Control).GetMethod("OnMouse" & what, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {New MouseEventArgs(button, 1, pt.X, pt.Y, 0)})
    End Sub

    Public Shared Sub Click(target As Control, pt As Point)
        ' A click is a press and release at the same point, with no move between them.
        Mouse(target, "Down", pt)
        Mouse(target, "Up", pt)
    End Sub

    Public Function Flagged(flags As IFlagSetReader) As Integer()
        ' Copies the indices in the order FlaggedIndices yields them; the tests compare against
        ' ascending arrays.
        Return flags.FlaggedIndices.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form also disposes its child controls, Plot and Filter.
        _form.Dispose()
    End Sub
End Class
