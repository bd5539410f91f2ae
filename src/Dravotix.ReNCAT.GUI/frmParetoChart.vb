' Shows solutions in a pareto chart of the cost and burden responses, alongside a solution
' response filter. Both controls share one selection flagset and one color manager, so solutions
' flagged as selected get the aquamarine override color and the others the red default. Visibility
' is a composite of a manual visibility flagset and the filter's UnfilteredSolutions, assembled
' when the form loads.
Imports Dravotix.MADS.ResultsInterface
Imports Dravotix.MADS.ApplicationUtils.Visualization.Coloring

Class frmParetoChart
    Inherits ReadOnlyUIForm

    Private _results As RencatResults
    Private _selected As MADS.ApplicationUtils.FlagSets.FlagSet
    Private _filtered As MADS.ApplicationUtils.FlagSets.FlagSet
    Private _manualVisible As MADS.ApplicationUtils.FlagSets.FlagSet
    Public ReadOnly Property Colors As MADS.ApplicationUtils.Visualization.Coloring.ColorManager
    ''' <summary>
    ''' Combines the flagsets added in OnLoad; it is handed to the chart and the filter before the
    ''' filter's own flagset is added.
    ''' </summary>
    Private _overallVisible As MADS.ApplicationUtils.FlagSets.CompositeFlagSet
    Private _state As OperationTargetState = New OperationTargetState

    Sub New(ByVal resultsSet As RencatResults)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Make sure that we have a flagset that can hold all designs.
        ' Also sets up a filter flagset to hold the set of designs to actually
        ' display. The main reason for this filter flagset is so that different forms
        ' can display the same set of designs.
        _results = resultsSet
        ' Gives one flag per solution index; the count is read once, so the flagsets do not grow
        ' with later results.
        Dim resultCount As Integer = resultsSet.SolutionCount
        _selected = New MADS.ApplicationUtils.FlagSets.FlagSet(resultCount, False)
        _filtered = New MADS.ApplicationUtils.FlagSets.FlagSet(resultCount, False)
        _manualVisible = New MADS.ApplicationUtils.FlagSets.FlagSet(resultCount, True)
        _overallVisible = New MADS.ApplicationUtils.FlagSets.CompositeFlagSet(resultCount)
        ' Built last because it reads _selected, which must already exist.
        _Colors = SetupColorManager()
    End Sub

    Private Function SetupColorManager() As MADS.ApplicationUtils.Visualization.Coloring.ColorManager
        Dim retval = New ColorManager()
        ' DefaultColor is set through the type, so it is shared and applies to every ColorManager,
        ' not only this one.
        ColorManager.DefaultColor = Color.Red
        Dim overrideFlags As IColorProvider
        ' Solutions flagged in _selected take Aquamarine over the default.
        overrideFlags = New FilteringColorProvider(_selected, Color.Aquamarine)
        retval.RegisterOverrideColor(overrideFlags)
        Return retval
    End Function


    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Setup the filtering interface for the pareto chart
        ' setup the visibility flagset to be the composite of
        _overallVisible.AddFlagSet(_manualVisible)
        ' The chart receives the manual visibility flagset separately from the composite, then
        ' loads the cost and burden responses.
        ParetoChart.Configure(_results, _selected, _manualVisible, _overallVisible, Colors, Nothing)
        ParetoChart.LoadData(_results.Responses.Cost, _results.Responses.Burden)
        SolutionResponseFilter.Configure(_results, _results.Responses, _selected, _overallVisible, Colors)
        SolutionResponseFilter.RefreshData()
        ' UnfilteredSolutions is read only after Configure and RefreshData, so the composite gains
        ' the filter's flagset last.
        _overallVisible.AddFlagSet(SolutionResponseFilter.UnfilteredSolutions)
    End Sub

    Public Overrides ReadOnly Property Category As eFormCategory
        Get
            Return eFormCategory.Result
        End Get
    End Property

    ''' <summary>
    ''' A chart-only view whose display options are fixed; setters throw and the remaining command
    ''' overrides are empty.
    ''' </summary>
    Public Overrides Property ResultViewType As eResultViewStyle
        Get
            Return eResultViewStyle.ChartOnly
        End Get
        Set(value As eResultViewStyle)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides ReadOnly Property ResultViewAllow As eResultViewStyle
        Get
            Return eResultViewStyle.ChartOnly
        End Get
    End Property

    Public Overrides ReadOnly Property CanStackChart As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Property StackSeries As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowChart3D As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowChartClustered As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowLegend As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowChartToolbar As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    ''' <summary>
    ''' Returns the same state object for the form's whole lifetime.
    ''' </summary>
    Public Overrides ReadOnly Property OperationState As IOperationTargetState
        Get
            Return _state
        End Get
    End Property

    Public Overrides Sub FindAndFocusRow(row As DBEngine.DBRow)
        Throw New NotImplementedException
    End Sub

    Public Overrides Sub UpdateMenu()
    End Sub

    Public Overrides Sub SetGridRedraw(redraw As Boolean)
    End Sub

    Public Overrides Sub AdjustThemeStyle()
    End Sub

    Public Overrides Sub AutoResizeColumns()
    End Sub

    Public Overrides Sub Copy()
    End Sub

    Public Overrides Sub FilterSelected()
    End Sub

    Public Overrides Sub RemoveFilters()
    End Sub

    Public Overrides Sub SelectAll()
    End Sub
End Class
