' Shows a results set as a parallel coordinates plot, with one axis per response and one line per
' solution, and keeps the plot in step with shared selection, visibility and color state.
' Configure stores the collaborators and builds the axes. LoadData then fills the lines and runs
' again through RefreshData or OnSolutionsUpdateFinalized. Selection flows both ways: plot
' selections go to the selection flag set, and flag changes are written back to the lines while
' the plot's SelectionChanged handler is detached, so the two sides never echo each other.
Imports System.ComponentModel
Imports MultiObjectiveVisualization.ParallelCoordinates
Imports Dravotix.MADS.ApplicationUtils.FlagSets
Imports Dravotix.MADS.ApplicationUtils.Visualization.Coloring
Imports Dravotix.MADS.ResultsInterface

Public Class SolutionResponseFilter

    Private WithEvents _results As IResultsSet
    Private WithEvents _colorProvider As IColorProvider
    Private WithEvents _selectionManager As IFlagSet
    Private WithEvents _visibilityManager As IFlagSetReader
    ''' <summary>
    ''' Built from the plot and exposed as UnfilteredSolutions. SolutionsUpdated resizes it, and it
    ''' is told to re-notify after a reload or a filter reset.
    ''' </summary>
    Private _filterFlags As FilterStateIndicator

    Public Event AxisHeaderClicked(sender As SolutionResponseFilter, e As AxisEventArgs)

    Private Const DOMINATION_EPSILON As Double = 0.000001

    Public Class AxisEventArgs : Inherits EventArgs
        Public Property Axis As Axis
        Public Sub New(axis As Axis)
            Me.Axis = axis
        End Sub
    End Class
    Public ReadOnly Property PCC As ParallelCoordinateControl
        Get
            Return _pcc
        End Get
    End Property

    Public ReadOnly Property UnfilteredSolutions As IFlagSetReader
        Get
            Return _filterFlags
        End Get
    End Property

    ''' <summary>
    ''' Reads back the response that LoadAxes stored in the axis Tag, so it works only for axes
    ''' created there; any other Tag makes the cast fail.
    ''' </summary>
    Default Public ReadOnly Property AxisResponse(axis As Axis) As IResponse
        Get
            Return CType(CType(axis, AxisLine).Tag, IResponse)
        End Get
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _filterFlags = New FilterStateIndicator(PCC)
    End Sub

    ''' <summary>
    ''' Must run before any data load, because LoadData and every handler dereference the stored
    ''' results, color provider and flag sets.
    ''' </summary>
    Public Sub Configure(ByVal results As IResultsSet,
                         ByVal responses As IEnumerable(Of IResponse),
                         ByVal selectionManager As IFlagSet,
                         ByVal visibility_manager As IFlagSetReader,
                         ByVal colorManager As IColorProvider)
        _results = results
        _colorProvider = colorManager
        _selectionManager = selectionManager
        _visibilityManager = visibility_manager

        LoadAxes(responses)
        If _pcc.Axes.Count > 0 Then
            _pcc.ScrollAxisIntoView(0)
        End If
        If PCC.Axes.Count > 1 Then
            ' Only with two or more axes, this gives the first nested child of the plot's second
            ' control the same height as its sibling and resets the first axis scale.
            PCC.Controls(1).Controls(0).Controls(0).Height = PCC.Controls(1).Controls(0).Controls(1).Height
            PCC.Axes(0).ResetScale()
        End If

        PCC.Controls(1).Width = PCC.Width - 4
    End Sub

    ' load axes into PCC
    Private Sub LoadAxes(responses As IEnumerable(Of IResponse))
        ' Redraw is switched off while axes are cleared and re-added, so the plot is not repainted
        ' once per axis. Each axis Tag keeps its response, which SetLineDataFromSolution and
        ' AxisResponse read back.
        Dim wasRedrawing As Boolean = _pcc.Redraw(True)
        _pcc.Redraw(True) = False

        _pcc.BeginLoadingAxes()
        _pcc.Clear()
        For Each response In responses
            Dim new_axis = _pcc.Axes.Add
            new_axis.Caption = response.DisplayText
            CType(new_axis, AxisLine).Tag = response
            new_axis.AutoScale = True
            new_axis.DecimalPrecision = 15

        Next
        _pcc.EndLoadingAxes()

        _pcc.Redraw(wasRedrawing) = wasRedrawing
    End Sub

    Private Sub LoadData()
        Dim wasRedrawing As Boolean

        _pcc.BeginLoadingData()
        ' Detached while lines are cleared and re-added, so rebuilding does not push a selection
        ' state to the selection manager.
        RemoveHandler _pcc.SelectionChanged, AddressOf _pcc_SelectionChanged
        _pcc.Lines.Clear()
        For Each sample_index In _results.SolutionIndices
            AddSolutionToPCC(sample_index)
        Next
        AddHandler _pcc.SelectionChanged, AddressOf _pcc_SelectionChanged

        ' Filtering stays suspended across the end of loading and the range maximization, so
        ' filters are reapplied once, at ResumeFiltering.
        _pcc.SuspendFiltering()
        _pcc.EndLoadingData()
        wasRedrawing = _pcc.Redraw(True)
        _pcc.Redraw(True) = False
        _pcc.MaximizeAxisRanges()
        _pcc.Redraw(wasRedrawing) = wasRedrawing
        _pcc.ResumeFiltering(True)
    End Sub

    Public Sub RefreshData()
        LoadData()
    End Sub
    Private Sub AddSolutionToPCC(ByVal solutionIndex As Integer)
        SetLineDataFromSolution(_pcc.Lines.Add, solutionIndex)
    End Sub

    ''' <summary>
    ''' Tag keeps the solution index, and each vertex is placed at its axis Index. A solution with
    ''' no value for the response on axis 2 gets vertex 2 set to 0.
    ''' </summary>
    Private Sub SetLineDataFromSolution(ByVal line As Line, ByVal solutionIndex As Integer)
        CType(line, AxisLine).Tag = solutionIndex
        line.Selected = False
        line.Color = GetLineColor(line)
        For Each axis As Axis In _pcc.Axes
            Dim response As IResponse = CType(CType(axis, AxisLine).Tag, IResponse)
            Dim respValue As Double? = _results.GetSolutionResponseValue(solutionIndex, response)
            line.Vertices(CType(axis, AxisLine).Index) = If(respValue.HasValue, respValue.Value, 0)
        Next axis
    End Sub

    Private Sub _pcc_SelectionChanged(sender As Object, e As EventArgs) Handles _pcc.SelectionChanged
        Dim wasRedrawing As Boolean = _pcc.Redraw(True)
        _pcc.Redraw(True) = False
        For Each solutionIndex In _results.SolutionIndices
            ' Lines are looked up by solution index, which matches their position only while lines
            ' are added in solution order starting at zero.
            Dim line = _pcc.Lines(solutionIndex)
            line.Color = GetLineColor(line)
        Next
        _pcc.Redraw(wasRedrawing) = wasRedrawing

        ' Sends the full set of selected solution indices, not just the changed ones.
        _selectionManager.SetTrueFlags((From i In _results.SolutionIndices
                                        Where (_pcc.Lines(i).Selected)))
    End Sub

    Private Sub HandlePccHeaderClick(ByVal sender As Object, ByVal e As MultiObjectiveVisualization.ParallelCoordinates.AxisEventArgs) Handles _pcc.AxisHeaderClicked
        RaiseEvent AxisHeaderClicked(Me, New AxisEventArgs(_pcc.Axes(e.Axis)))
    End Sub

    Private Function GetLineColor(ByVal line As Line) As Color

        ' Uses the line's position Index, not its Tag, as the solution number for the color
        ' lookup.
        Return _colorProvider.GetSolutionColor(CType(line, AxisLine).Index)
    End Function

    Private Sub OnVisibilityChanged(ByVal sender As IFlagSetReader, ByVal changedIndices As IEnumerable(Of Integer)) Handles _visibilityManager.FlagStatesChanged
        For Each solutionIndex In changedIndices
            _pcc.Lines(solutionIndex).Visible(True) = sender.FlagState(solutionIndex)
        Next
    End Sub

    Private Sub OnSelectionStateChanged(ByVal sender As IFlagSetReader, ByVal changedIndices As IEnumerable(Of Integer)) Handles _selectionManager.FlagStatesChanged
        Dim wasRedrawing As Boolean = _pcc.Redraw(True)
        _pcc.Redraw(True) = False
        ' Setting line.Selected would raise SelectionChanged and push the same flags back to the
        ' selection manager. Detaching the handler stops that loop.
        RemoveHandler _pcc.SelectionChanged, AddressOf _pcc_SelectionChanged
        For Each index In changedIndices
            Dim line As Line = _pcc.Lines(index)
            line.Selected = sender.FlagState(index)
            line.Color = GetLineColor(line)
        Next
        AddHandler _pcc.SelectionChanged, AddressOf _pcc_SelectionChanged
        _pcc.Redraw(True) = wasRedrawing
    End Sub

    Private Sub OnSolutionColorsChanged(sender As IColorProvider, selections As IEnumerable(Of Integer)) Handles _colorProvider.SolutionColorsChanged
        Dim wasRedrawing As Boolean = _pcc.Redraw(True)
        _pcc.Redraw(True) = False
        For Each solNum In selections
            Dim line As Line = _pcc.Lines(solNum)
            line.Color = GetLineColor(line)
        Next
        _pcc.Redraw(True) = wasRedrawing
    End Sub

    Public Sub SolutionsUpdated(delta_count As Integer)
        ' Only resizes the filter flags; the lines are rebuilt later, in
        ' OnSolutionsUpdateFinalized.
        _filterFlags.Length = _results.SolutionCount
    End Sub

    Public Sub OnSolutionsUpdateFinalized(delta_count As Integer)
        ' Lines are reloaded before the filter change is announced, so listeners read flags that
        ' match the new lines.
        LoadData()
        _filterFlags.OnFilterChanged()
    End Sub

    Public Sub ResetFilters()
        ' Widens every axis range to its maximum, then notifies listeners through the filter
        ' flags.
        _pcc.MaximizeAxisRanges()
        _filterFlags.OnFilterChanged()
    End Sub


End Class
