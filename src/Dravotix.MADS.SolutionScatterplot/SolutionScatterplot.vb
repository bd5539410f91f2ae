Imports ChartFX.WinForms
Imports Dravotix.MADS.ApplicationUtils
Imports Dravotix.MADS.ApplicationUtils.FlagSets
Imports Dravotix.MADS.ApplicationUtils.Visualization.Coloring
Imports Dravotix.MADS.ApplicationUtils.Visualization.Markers
Imports Dravotix.MADS.ResultsInterface

''' <summary>
''' A control that displays a scatterplot of solution result values for a given 
''' pair of responses from the ResultsSet object.
''' </summary>
Public Class SolutionScatterplot
#Region "Private Members"
    Private WithEvents mResults As IResultsSet
    Private WithEvents mSelectionManager As IFlagSet
    Private WithEvents mVisibilityManager As IFlagSetReader
    Private mManualFilter As IFlagSet
    Private WithEvents mColorManager As IColorProvider
    Private mPointSize As Int16
    Private mUseCustomMarkers As Boolean = False
    Private mMarkerProvider As IMarkerProvider
    Private _dragSelecting As Boolean = False
    Private _dragSelInitAbsPt As Point
    Private _dragSelInitRelPt As Point
    Private _dragSelCurrAbsPt As Point
    Private _MinVisibleX As Double = Double.MaxValue
    Private _MaxVisibleX As Double = Double.MinValue
    Private _MinVisibleY As Double = Double.MaxValue
    Private _MaxVisibleY As Double = Double.MinValue
    Private _xResponse As IResponse
    Private _yResponse As IResponse
    Private _customMenuItems As New List(Of CustomOperationDescriptor)
    Private Structure CustomOperationDescriptor
        Public Text As String
        Public Operation As SolutionOperation
    End Structure

#End Region

    'Chart series are grouped into one of two categories, allowing them to be displayed for the
    'selection below:
    Private Const SELECTION_SERIES As Integer = 0
    Private Const MAIN_SERIES As Integer = 1
#Region "Initialization"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        '2 data series are required for our chart's selection-handling abilities:
        chrtPlot.Data.Series = 2 'It is sufficient to max out to the second series for the selection logic to work ... the fact that other middle series are present is not important.
    End Sub

    ''' <summary>
    ''' Constructor.  Use this version for standalone projects.
    ''' </summary>
    ''' <param name="results">The results set to read from.</param>
    ''' <param name="selectionManager">The object that manages which solutions are selected.</param>
    ''' <param name="visibility_manager">The object responsible for indicating 'visible' solutions ... those that display in line with global filter criteria.</param>
    ''' <param name="color_manager">The object responsible for assigning colors to solutions in such a way as to multiply on top of the appearance of Markers.</param>
    ''' <param name="marker_provider">The marker provider responsible for assigning markers to a solutions, to be used together with color as an appearance coding device in the scatterplot.</param>
    ''' <remarks></remarks>
    Public Sub New(results As IResultsSet, selectionManager As IFlagSet, manual_filter As IFlagSet, visibility_manager As IFlagSetReader, color_manager As IColorProvider, marker_provider As IMarkerProvider)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Configure(results, selectionManager, manual_filter, visibility_manager, color_manager, marker_provider)
    End Sub

    Public Sub Configure(results As IResultsSet, selectionManager As IFlagSet, manual_filter As IFlagSet, visibility_manager As IFlagSetReader, color_manager As IColorProvider, marker_provider As IMarkerProvider)

        ' All fields are set before SetDisplayProperties runs, because it reads the results title
        ' from mResults.
        mResults = results
        mSelectionManager = selectionManager
        mVisibilityManager = visibility_manager
        mManualFilter = manual_filter
        mColorManager = color_manager
        mMarkerProvider = marker_provider

        ModifyChartMenus()

        '2 data series are required for our chart's selection-handling abilities:
        chrtPlot.Data.Series = 2 'It is sufficient to max out to the second series for the selection logic to work ... the fact that other middle series are present is not important.
        chrtPlot.AxisY.Notify = True
        SetDisplayProperties()
        chrtPlot.ExtraStyle = chrtPlot.ExtraStyle Or ChartStyles.NoZoomFit
    End Sub
#End Region

#Region "Public Interface"

    ''' <summary>
    ''' The minimum visible X-axis value.  This value updates as points are filtered from the display
    ''' at the global filtering level.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property MinVisibleX As Double
        Get
            Return _MinVisibleX
        End Get
    End Property

    ''' <summary>
    ''' The maximum visible X-axis value.  This property
    ''' updates as points are filtered from global view.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxVisibleX As Double
        Get
            Return _MaxVisibleX
        End Get
    End Property

    ''' <summary>
    ''' The minimum visible Y-axis value.  This value changes as points
    ''' are filtered from global view.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property MinVisibleY As Double
        Get
            Return _MinVisibleY
        End Get
    End Property

    ''' <summary>
    ''' The maximum visible Y-axis value.  This value changes as points
    ''' are filtered from global view.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxVisibleY As Double
        Get
            Return _MaxVisibleY
        End Get
    End Property
    ''' <summary>
    ''' The current size of objects corresponding to an individual solution.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>This value will always correspond to the size of the default marker.  If other custom markers are shapes selected in the Solution Settings window, often the appearance
    ''' of these colors will not reflect the exact value of this property, and may instead account for its size in an alternative fashion.
    ''' </remarks>
    Public Property PointSize As Short
        Get
            Return mPointSize
        End Get
        Set(value As Short)
            If mPointSize <> value Then
                mPointSize = value
                UpdateSeriesPointSizes()
            End If
        End Set
    End Property

    Private Sub UpdateSeriesPointSizes()
        'We reserve the forst 8 pixels for the alt-style markers.
        Dim marker_size As Integer = mPointSize
        If mUseCustomMarkers Then
            marker_size += 8
        End If
        chrtPlot.Series(MAIN_SERIES).MarkerSize = marker_size
        chrtPlot.Series(MAIN_SERIES).PointLabels.Alignment = StringAlignment.Far

        ' Integer times 1.5 gives a Double, which is rounded back into the Integer with banker's
        ' rounding. For example, point size 5 gives 7.5, which rounds to 8; with custom markers,
        ' 13 × 1.5 = 19.5, which rounds to 20.
        marker_size = marker_size * 1.5
        chrtPlot.Series(SELECTION_SERIES).MarkerSize = marker_size
        chrtPlot.Series(SELECTION_SERIES).PointLabels.Alignment = StringAlignment.Far
    End Sub

    ''' <summary>
    ''' Flag for whether any given solution is represented by a custom marker (provided by the IMarkerProvider) or by a default marker.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property UseCustomMarkers As Boolean
        Get
            Return mUseCustomMarkers
        End Get
        Set(value As Boolean)
            If mUseCustomMarkers <> value Then
                mUseCustomMarkers = value
                UpdateSeriesPointSizes()
                UpdateMarkerImages()
            End If
        End Set
    End Property

    Public Enum eCustomMenuId
        SOLUTION_CONTEXT = 29473
        BACK_CONTEXT = eCustomMenuId.SOLUTION_CONTEXT + 10
    End Enum

    Private Sub ModifyChartMenus()
        With chrtPlot.Commands
            ' This is the same command as eCustomMenuId.SOLUTION_CONTEXT. It is emptied here and
            ' refilled from _customMenuItems at the end of this method, so this submenu holds only
            ' the custom operations.
            .Item(eCustomMenuId.SOLUTION_CONTEXT).SubCommands.Clear()


            'Configure the Export dialog to contain only Export to Image:
            With .Item(29474).SubCommands
                ' Removals run from the highest index down, because each RemoveAt shifts every
                ' later entry one place left. Reordering these calls would remove different
                ' commands.
                .RemoveAt(9)
                'Export to data
                .RemoveAt(7)
                'HTML Page
                .RemoveAt(4)
                'Export to Clipboard
                .RemoveAt(3)
                'vCard
                .RemoveAt(2)
                'Save Chart
                .RemoveAt(1)
            End With


            'Configure the Print dialog:
            With .Item(29475).SubCommands
                'Page Setup
                .RemoveAt(6)
                'Print Settings
                .RemoveAt(5)
                'Print Preview
                .RemoveAt(4)
                'Print Setup
                .RemoveAt(3)
                'Print Image
                .RemoveAt(2)
            End With


            'Configure the Interaction dialog to contain only Data Cursor with 1 and 2 present:
            With .Item(29476).SubCommands
                'Data Cursor 
                .RemoveAt(0)
            End With


            With chrtPlot.ToolBar
                ' As with the command lists, toolbar entries are removed highest index first so
                ' the remaining indexes still point at the intended buttons. The ToolBar(6) and
                ' ToolBar(1) lookups below run after these removals, so they index the shortened
                ' toolbar.
                .RemoveAt(18)
                'Rotate Chart Horizontal
                .RemoveAt(17)
                'Rotate Chart Clockwise
                .RemoveAt(16)
                'Remove Legend
                .RemoveAt(12)
                'Strackedbar
                .RemoveAt(11)
                '2Dbar
                .RemoveAt(10)
                '3Dbar(special case, leave Bar itself in place)
                .RemoveAt(9)
                '3Dhorizonal bar
                .RemoveAt(8)
                'Area
                .RemoveAt(7)
                '3DArea
                .RemoveAt(5)
                'pie
                .RemoveAt(4)
            End With

            'Configure the toolbar's display options:
            With .Item(chrtPlot.ToolBar(6).CommandId).SubCommands
                'Correlation
                .RemoveAt(8)
                'Status
                .RemoveAt(7)
                'Show data tips
                .RemoveAt(6)
            End With
            'Configure toolbar's graph type options:
            With .Item(chrtPlot.ToolBar(1).CommandId).SubCommands
                .RemoveAt(1)
            End With

            'Disable selected commands that pertain to this specalized display:
            .Item(29467).Enabled = False
            .Item(29453).Enabled = False
            .Item(29456).Enabled = False
            .Item(29450).Enabled = False

        End With

        'And finally, add all pre-configured menu items to the menu:
        For i As Integer = 0 To _customMenuItems.Count - 1
            AddMenuItemToContextMenu(_customMenuItems(i), i)
        Next
    End Sub

    Private Sub AddMenuItemToContextMenu(op As CustomOperationDescriptor, index As Integer)
        ' The command ID is the item's position in _customMenuItems. chrtPlot_UserCommand treats
        ' any ID below the list count as a custom operation, so list positions must not be
        ' reordered or removed.
        Dim cmd As New Command(index)
        cmd.Text = op.Text
        cmd.Style = ChartFX.WinForms.CommandStyles.Item
        chrtPlot.Commands.Add(cmd)
        chrtPlot.Commands(eCustomMenuId.SOLUTION_CONTEXT).SubCommands.Add(index)
    End Sub

    ''' <summary>
    ''' Unloads the chart.  Usually called prior to a data loading operation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearChart()
        chrtPlot.Data.Clear()
        chrtPlot.SetMessageText("NoData", "X or Y Plot values not applicable at the variant specific level")
    End Sub

    ''' <summary>
    ''' Reads in the X and Y values and response identifier information.
    ''' </summary>
    ''' <param name="x_result_desc">The response descriptor that identifies which response is to be used for the X axis of the plot.</param>
    ''' <param name="y_result_desc">The response descriptor that identifies which response is to be used for the Y axis of the plot.</param>
    Public Sub LoadData(x_result_desc As IResponse, y_result_desc As IResponse)

        _xResponse = x_result_desc
        _yResponse = y_result_desc

        chrtPlot.Data.Series = 2 'It is sufficient to max out to the second series for the selection logic to work ... the fact that other middle series are present is not important.
        chrtPlot.Points.Clear()

        'Set X axis values (static):
        SetXAxisValues(x_result_desc)

        ' Order matters here. SetYAxisValues fills the point Tags that UpdateMarkerAppearance
        ' reads next.
        SetYAxisValues(y_result_desc)

        'Color and size the pointers according to selection conditions:
        UpdateMarkerAppearance()

    End Sub


    Public Sub SetXAxisValues(x_result_desc As IResponse)
        Dim x_values As IDataArray = chrtPlot.Data.X
        ' Starting at MaxValue and MinValue lets the first visible value set both bounds. If no
        ' solution is visible, they stay at these values, so min exceeds max when passed to
        ' AutoScaleAxis.
        _MinVisibleX = Double.MaxValue
        _MaxVisibleX = Double.MinValue


        'By resetting all values in the X series to be equal, we ensure that when points are selected and repositioned to the second series,
        'they are always in a visually selected state, as they will continue to remain in the same line.
        'The only difference between the two series should be their Y value.
        x_values(MAIN_SERIES, 0) = Chart.Hidden
        x_values(SELECTION_SERIES, 0) = Chart.Hidden

        ' Fills one X slot per solution in mResults, whether or not it is visible, so hidden
        ' solutions can reappear without reloading.
        For i As Integer = 0 To mResults.SolutionCount - 1
            Dim val As System.Nullable(Of Double) = mResults.GetSolutionResponseValue(i, x_result_desc)
            If val.HasValue Then
                Dim x_value As Double = val.Value
                ' X values are identical in both series, so only the Y value decides in which
                ' series a solution is drawn.
                x_values(SELECTION_SERIES, i) = x_value
                x_values(MAIN_SERIES, i) = x_value

                If mVisibilityManager.GetFlagState(i) Then
                    _MinVisibleX = Math.Min(x_value, _MinVisibleX)
                    _MaxVisibleX = Math.Max(x_value, _MaxVisibleX)
                End If
            Else
                ' A solution with no value for this response is placed at 1.0E+108 in both series.
                x_values(MAIN_SERIES, i) = Chart.Hidden
                x_values(SELECTION_SERIES, i) = Chart.Hidden
            End If
        Next
        ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleX, _MaxVisibleX, chrtPlot.AxisX)
        ManageXAxisTitle(x_result_desc)
    End Sub

    Public Sub SetYAxisValues(y_result_desc As IResponse)

        Dim y_values As IDataArray = chrtPlot.Data.Y
        y_values.Clear()
        _MinVisibleY = Double.MaxValue
        _MaxVisibleY = Double.MinValue

        'By resetting all values in the X series to be equal, we ensure that when points are selected and repositioned to the second series,
        'they are always in a visually selected state, as they will continue to remain in the same line.
        'The only difference between the two series should be their Y value.
        y_values(MAIN_SERIES, 0) = Chart.Hidden
        y_values(SELECTION_SERIES, 0) = Chart.Hidden

        For i As Integer = 0 To mResults.SolutionCount - 1
            Dim val As System.Nullable(Of Double) = mResults.GetSolutionResponseValue(i, y_result_desc)
            If val.HasValue Then
                Dim y_value As Double = val.Value
                ' Tag is written before the visibility check so hidden solutions keep their Y
                ' value. SetMarkerAppearance restores it from here when they become visible again.
                chrtPlot.Points(MAIN_SERIES, i).Tag = y_value
                If mVisibilityManager.GetFlagState(i) Then

                    ' Every visible solution starts in the main series. UpdateMarkerAppearance
                    ' later moves the selected ones into SELECTION_SERIES.
                    y_values(SELECTION_SERIES, i) = Chart.Hidden
                    y_values(MAIN_SERIES, i) = y_value


                    _MinVisibleY = Math.Min(y_value, _MinVisibleY)
                    _MaxVisibleY = Math.Max(y_value, _MaxVisibleY)

                Else
                    'We don't wawnt to make the main series' value invalid (this would cause an identically-valued point from the selection series to not be visible below), 
                    'but we want to temporarily store the value:
                End If

            Else

                chrtPlot.Points(MAIN_SERIES, i).Tag = Chart.Hidden
                y_values(MAIN_SERIES, i) = Chart.Hidden
                y_values(SELECTION_SERIES, i) = Chart.Hidden

            End If

        Next

        ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleY, _MaxVisibleY, chrtPlot.AxisY)
        ManageYAxisTitle(y_result_desc)
    End Sub

    ''' <summary>
    ''' The extents set here last only until the next SetXAxisValues, SetYAxisValues or visibility
    ''' change recomputes them. Note the argument order: both maxima come before both minima.
    ''' </summary>
    Public Sub SetManualExtents(max_x As Double, max_y As Double, min_x As Double, min_y As Double)
        _MaxVisibleX = max_x
        _MaxVisibleY = max_y
        _MinVisibleX = min_x
        _MinVisibleY = min_y

        ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleX, _MaxVisibleX, chrtPlot.AxisX)
        ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleY, _MaxVisibleY, chrtPlot.AxisY)
    End Sub

    ''' <summary>
    ''' Exposes the ability for cusomer-specific applications to add functionality to the context menu provided with mouse-right-click.
    ''' </summary>
    ''' <param name="menuText">The text of the menu item.</param>
    ''' <param name="operationMethod">The method taking a single int parameter to be called with the selected solution's index.</param>
    ''' <remarks></remarks>
    Public Sub AddCustomMenuItem(menuText As String, operationMethod As SolutionOperation)
        Dim op As New CustomOperationDescriptor
        op.Text = menuText
        op.Operation = operationMethod
        _customMenuItems.Add(op)
        ' The item is added to the chart at once, and also re-added by ModifyChartMenus whenever
        ' the menus are rebuilt.
        AddMenuItemToContextMenu(op, _customMenuItems.Count - 1)
    End Sub

#End Region

#Region "Chart-Specific Functionality"

    Public Delegate Sub SolutionOperation(solutionIndex As Integer)

    Private Sub ManageXAxisTitle(x_result_desc As IResponse)
        chrtPlot.AxisX.Title.Text = x_result_desc.DisplayText

    End Sub

    Private Sub ManageYAxisTitle(y_result_desc As IResponse)
        chrtPlot.AxisY.Title.Text = y_result_desc.DisplayText
    End Sub

    Private Sub chrtPlot_GetPointLabel(sender As Object, e As PointLabelEventArgs) Handles chrtPlot.GetPointLabel
        ' The chart point index equals the solution index in mResults, in both series.
        e.Text = mResults.GetSolutionCondensedName(e.Point)
    End Sub

    Private Sub chrtPlot_GetAxisLabel(sender As Object, e As AxisLabelEventArgs) Handles chrtPlot.GetAxisLabel
    End Sub

    Private Sub chrtPlot_GetTip(sender As Object, e As GetTipEventArgs) Handles chrtPlot.GetTip
        If (e.HitType = HitType.Series) Then
            ' No tooltips are shown while a selection box is being dragged.
            If _dragSelecting Then
                e.Text = String.Empty
            Else
                e.Text = mResults.GetSolutionHoverText(e.Point)
            End If
        End If
    End Sub
    Private Sub chrtPlot_MouseDown(sender As Object, e As HitTestEventArgs) Handles chrtPlot.MouseDown
        ' Drag selection starts only with the left button and only while chart zoom is off.
        If e.Button = MouseButtons.Left AndAlso Not chrtPlot.Zoom Then
            _dragSelecting = True
            ' Two copies of the start point are kept. The physical-pixel screen point is used for
            ' drawing the reversible frame. The plain screen point is used for click detection and
            ' for the box passed to SelectAllInBox.
            _dragSelInitAbsPt = ChartPointToScreenPoint(e.AbsoluteLocation)
            _dragSelInitRelPt = chrtPlot.PointToScreen(e.Location)
            _dragSelCurrAbsPt = _dragSelInitAbsPt
        End If
    End Sub

    Private Sub chrtPlot_MouseMove(sender As Object, e As HitTestEventArgs) Handles chrtPlot.MouseMove
        If _dragSelecting Then
            'Erase old rectangle by redrawing it:
            Dim erase_rect As Rectangle = ChartUtil.GetNormalizedRectangle(_dragSelInitAbsPt, _dragSelCurrAbsPt)

            ' DrawReversibleFrame inverts screen pixels, so drawing the previous rectangle a
            ' second time erases it. This must run before _dragSelCurrAbsPt is updated, or the old
            ' frame stays on screen.
            ControlPaint.DrawReversibleFrame(erase_rect, chrtPlot.BackColor, FrameStyle.Dashed)

            'Draw new rectangle:
            _dragSelCurrAbsPt = ChartPointToScreenPoint(e.AbsoluteLocation)

            Dim new_rect As Rectangle = ChartUtil.GetNormalizedRectangle(_dragSelInitAbsPt, _dragSelCurrAbsPt)
            ControlPaint.DrawReversibleFrame(new_rect, chrtPlot.BackColor, FrameStyle.Dashed)

        End If
    End Sub

    Private Sub chrtPlot_MouseUp(sender As Object, e As HitTestEventArgs) Handles chrtPlot.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _dragSelecting Then
            _dragSelecting = False

            Dim ctrlDown As Boolean = (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0
            Dim altdown As Boolean = (System.Windows.Forms.Control.ModifierKeys And Keys.Alt) <> 0

            ' Without Ctrl, a click or box replaces the selection. With Ctrl, a box adds to it and
            ' a click toggles one solution.
            If Not ctrlDown Then
                mSelectionManager.SetStateForAll(False)
            End If

            _dragSelecting = False
            Dim new_rect As Rectangle = ChartUtil.GetNormalizedRectangle(_dragSelCurrAbsPt, _dragSelInitAbsPt)
            ControlPaint.DrawReversibleFrame(new_rect, chrtPlot.BackColor, FrameStyle.Dashed)
            _dragSelCurrAbsPt = ChartPointToScreenPoint(e.AbsoluteLocation)

            ' Only an unchanged mouse position counts as a single click. Moving even one pixel
            ' turns this into a box selection.
            If chrtPlot.PointToScreen(e.Location) = _dragSelInitRelPt Then
                'Do a simple single-point selection with no dragging:
                If e.Point < 0 Then
                    ' Clicking empty space returns here. Without Ctrl the selection was already
                    ' cleared above, so this deselects everything, and the Alt filter below is
                    ' skipped.
                    Return
                End If
                Dim index As Integer = e.Point
                If Not ctrlDown Then
                    mSelectionManager.SetFlagState(index, True)
                Else

                    mSelectionManager.SetFlagState(index, Not mSelectionManager.GetFlagState(index))
                End If
            Else
                'In this case, a rectangle-based multiselection is being built up.
                SelectAllInBox(Me.RectangleToClient(ChartUtil.GetNormalizedRectangle(chrtPlot.PointToScreen(e.Location), _dragSelInitRelPt)))
            End If

            ' Alt narrows the manual filter to the selected solutions and then rescales the axes
            ' to the current visible extents.
            If altdown Then
                ShowOnlySelected()
                RescaleChartAxes()
            End If

        End If
    End Sub


    Private Sub SelectAllInBox(box As Rectangle)
        'Box must be relative to this control.
        Dim selected_solutions As New List(Of Integer)

        For solution_index As Integer = 0 To mResults.SolutionCount - 1
            ' Positions are read from the main series, where selected and hidden solutions hold
            ' 1.0E+108 rather than their value.
            Dim x_value As Double = chrtPlot.Data.X(MAIN_SERIES, solution_index)
            Dim y_value As Double = chrtPlot.Data.Y(MAIN_SERIES, solution_index)
            Dim screen_point As Point = New Point(chrtPlot.AxisX.ValueToPixel(x_value), chrtPlot.AxisY.ValueToPixel(y_value))

            If box.Contains(screen_point) Then
                selected_solutions.Add(solution_index)
            End If
        Next
        mSelectionManager.SetFlagState(selected_solutions, True)

    End Sub
    ''' <summary>
    ''' Ensures that the visual appearance of the chart's markers conforms to the 
    ''' current global selection and solution colorings.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateMarkerImages()
        If chrtPlot.Series.Count = 0 Then
            'This is a hack to accommodate a bug in the chart library, where the act of setting 
            'the point's Marker to a custom Image conflicts wth the chart's ability to automatically
            'update the Series collection to accomodate a Series added with a state of Visisble = True,
            'on initial configuration for some reason.
            Return
        End If
        If mUseCustomMarkers Then
            For i As Integer = 0 To mResults.SolutionCount - 1

                Dim marker As Drawing.Image = mMarkerProvider.GetMarker(i)

                If marker IsNot Nothing Then
                    chrtPlot.Points(i).MarkerShape = ChartFX.WinForms.MarkerShape.Image 'Image
                    ' Each point gets its own copy of the provider's image. A solution for which
                    ' the provider returns Nothing keeps whatever shape and picture it had before.
                    chrtPlot.Points(i).Picture = marker.Clone()
                End If
            Next
        Else
            ' Switching back to default markers resets every point, not only the solutions with a
            ' custom image.
            For i As Integer = 0 To chrtPlot.Points.Count - 1

                chrtPlot.Points(i).MarkerShape = ChartFX.WinForms.MarkerShape.Sphere
                chrtPlot.Points(i).Picture = Nothing

            Next
        End If

        chrtPlot.Refresh()
    End Sub

    ''' <summary>
    ''' Ensures that the visual appearance of the chart's markers conforms to the 
    ''' current global selection and solution colorings.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateMarkerAppearance()

        'Updates all the markers if the underlying image changes.

        For i As Integer = 0 To mResults.SolutionCount - 1

            SetMarkerAppearance(i)
        Next

    End Sub

    ''' <summary>
    ''' Tag must already hold the Y value written by SetYAxisValues. Otherwise the value restored
    ''' here is whatever Tag held before.
    ''' </summary>
    Private Sub SetMarkerAppearance(solution_index As Integer)
        If Not mVisibilityManager.GetFlagState(solution_index) Then
            chrtPlot.Data(MAIN_SERIES, solution_index) = Chart.Hidden
            chrtPlot.Data(SELECTION_SERIES, solution_index) = Chart.Hidden
        ElseIf mSelectionManager.GetFlagState(solution_index) Then
            chrtPlot.Data(MAIN_SERIES, solution_index) = Chart.Hidden
            ' Each visible solution is plotted in exactly one series: unselected ones in
            ' MAIN_SERIES, selected ones in SELECTION_SERIES, with 1.0E+108 in the other series.
            ' The real Y value is kept in the main-series point's Tag, so moving a point between
            ' series never loses it.
            chrtPlot.Data(SELECTION_SERIES, solution_index) = chrtPlot.Points(MAIN_SERIES, solution_index).Tag

            chrtPlot.Points(SELECTION_SERIES, solution_index).Color = GetSolutionColor(solution_index)
        Else
            chrtPlot.Data(MAIN_SERIES, solution_index) = chrtPlot.Points(MAIN_SERIES, solution_index).Tag
            chrtPlot.Data(SELECTION_SERIES, solution_index) = Chart.Hidden

            chrtPlot.Points(MAIN_SERIES, solution_index).Color = GetSolutionColor(solution_index)
        End If
    End Sub

    Private Function GetSolutionColor(solution_index As Integer) As System.Drawing.Color
        Return mColorManager.GetSolutionColor(solution_index)
    End Function

    Private Sub ShowOnlySelected()
        mManualFilter.SetTrueFlags(mSelectionManager.FlaggedIndices)
    End Sub

    Public Sub RescaleChartAxes()
        ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleX, _MaxVisibleX, chrtPlot.AxisX)
        ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleY, _MaxVisibleY, chrtPlot.AxisY)
    End Sub

    Private Sub mSelectionManager_SelectionStateChanged(sender As IFlagSetReader, selections As IEnumerable(Of Integer)) Handles mSelectionManager.FlagStatesChanged
        For Each i As Integer In selections
            SetMarkerAppearance(i)
        Next

    End Sub
    Private Sub mColorManager_ColorsChanged(sender As IColorProvider, indices As IEnumerable(Of Integer)) Handles mColorManager.SolutionColorsChanged
        For Each i As Integer In indices
            SetMarkerAppearance(i)
        Next
    End Sub

    Private Sub OnVisibleSolutionsChanged(sender As IFlagSetReader, changedIndices As IEnumerable(Of Integer)) Handles mVisibilityManager.FlagStatesChanged
        'No change needed unless data has been loaded.
        Dim y_values As IDataArray = Me.chrtPlot.Data.Y
        Dim x_values As IDataArray = Me.chrtPlot.Data.X
        ' Before the first LoadData the data arrays are empty, so visibility changes are ignored.
        If x_values.HasData AndAlso y_values.HasData Then

            'First, remove hidden elements.
            For Each solutionnum As Integer In changedIndices
                If mVisibilityManager.GetFlagState(solutionnum) Then
                    SetMarkerAppearance(solutionnum)
                Else
                    y_values(MAIN_SERIES, solutionnum) = Chart.Hidden
                    y_values(SELECTION_SERIES, solutionnum) = Chart.Hidden
                End If
            Next

            'Now, make any change tot he scale.
            _MinVisibleX = Double.MaxValue
            _MaxVisibleX = Double.MinValue
            _MinVisibleY = Double.MaxValue
            _MaxVisibleY = Double.MinValue

            For solutionnum As Integer = 0 To mVisibilityManager.ItemCount - 1
                If mVisibilityManager.GetFlagState(solutionnum) Then
                    Dim x_value As Double = x_values(MAIN_SERIES, solutionnum)
                    ' Y comes from the Tag because the Y data of selected and hidden points holds
                    ' 1.0E+108. X is the same in both series and is not overwritten by selection
                    ' or visibility changes.
                    Dim y_value As Double = chrtPlot.Points(MAIN_SERIES, solutionnum).Tag


                    If x_value <> Chart.Hidden AndAlso y_value <> Chart.Hidden Then
                        _MinVisibleX = Math.Min(x_value, _MinVisibleX)
                        _MaxVisibleX = Math.Max(x_value, _MaxVisibleX)
                        _MinVisibleY = Math.Min(y_value, _MinVisibleY)
                        _MaxVisibleY = Math.Max(y_value, _MaxVisibleY)
                    End If
                End If
            Next


            ' The axis is rescaled here only when the visible range reaches outside the current
            ' axis limits. Hiding points never shrinks the axis in this handler; RescaleChartAxes
            ' does that.
            If _MinVisibleX < Me.chrtPlot.AxisX.Min OrElse _MaxVisibleX > Me.chrtPlot.AxisX.Max Then
                ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleX, _MaxVisibleX, chrtPlot.AxisX)
            End If
            If _MinVisibleY < Me.chrtPlot.AxisY.Min OrElse _MaxVisibleY > Me.chrtPlot.AxisY.Max Then
                ChartUtil.AutoScaleAxis(chrtPlot, _MinVisibleY, _MaxVisibleY, chrtPlot.AxisY)
            End If
        End If


    End Sub

    Public Sub OnSolutionsUpdateFinalized(delta_count As Integer)
        'The typical cause for this event is a setting change in the Solutions Settings configuration form.
        LoadData(_xResponse, _yResponse)

        'It is unlikely that the data range or X or Y values has changed, so we do not enforce new autoscaling here.

    End Sub
    Private Sub ShowSolutionDetails(solution_index As Integer)
    End Sub

    Private Sub SetDisplayProperties()
        'Role the toolbar:
        chrtPlot.ToolBar.Visible = False

        'Set the appearance of the title:
        chrtPlot.Titles(0).Text = mResults.GetResultsTitle
        chrtPlot.Titles(0).Font = New System.Drawing.Font(chrtPlot.Titles(0).Font.Name, 14)
    End Sub

    Private Sub chrtPlot_MouseDoubleClick(sender As Object, e As HitTestEventArgs) Handles chrtPlot.MouseDoubleClick
        If e.HitType = HitType.Series Then
            ShowSolutionDetails(e.Point)
        End If
    End Sub

    Private Sub chrtPlot_UserCommand(sender As Object, e As CommandUIEventArgs) Handles chrtPlot.UserCommand
        ' Custom commands have IDs 0 to Count - 1, as assigned in AddMenuItemToContextMenu.
        ' e.Point is passed on as the solution index.
        If e.CommandId < _customMenuItems.Count Then
            _customMenuItems(e.CommandId).Operation.Invoke(e.Point)
        End If
    End Sub

#End Region

#Region "Utility"
    Private Declare Ansi Sub LogicalToPhysicalPoint Lib "User32.dll" Alias "LogicalToPhysicalPointForPerMonitorDPI" (hWnd As IntPtr, ByRef lpPoint As Point)

    ''' <summary>
    ''' Converts chart-relative coordinates to screen coordinates in physical pixels. The Win32
    ''' LogicalToPhysicalPointForPerMonitorDPI call rewrites pt in place, and DrawReversibleFrame
    ''' works in screen coordinates.
    ''' </summary>
    Private Function ChartPointToScreenPoint(chart_point As Point) As Point
        Dim pt As Point = chrtPlot.PointToScreen(chart_point)
        Try
            LogicalToPhysicalPoint(Me.Handle, pt)
        Catch ex As EntryPointNotFoundException ' no per-monitor DPI call (Mono): logical pixels are physical
        End Try
        Return New Point(pt.X, pt.Y)
    End Function

#End Region


End Class
