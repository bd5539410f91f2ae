' Exposes the public surface of the parallel coordinate user control: display switches for grids,
' stems, menu and status strip, color scheme settings, data loading, scrolling, axis range
' adjustment and coordinate conversion. Shared state lives in the _bools flag array, the filtering
' and selection-event suspend counters, and the line, axis, axis control and x-location
' collections. Most bulk operations follow one pattern: save Redraw, set it False, suspend
' filtering, change every axis, then restore Redraw and resume filtering. As a result the lines
' are rebuilt at most once and the filter runs only once at the end. Loading is bracketed by
' matching Begin/End calls for data and for axes, and each End call restores the flags and
' recomputes what its Begin deferred.
Imports CustomControls
Imports System.ComponentModel
Imports System.Math
Imports System.Drawing.Imaging
Imports MultiObjectiveVisualization.ParallelCoordinates.Exceptions
Partial Public Class ParallelCoordinateControl
    Inherits System.Windows.Forms.UserControl

#Region " Events "

#End Region

#Region " Members "

    Private WithEvents myMDIPrntForm As Form
    Private WithEvents myPrntControl As Control

    ''' <summary>
    ''' Child controls of the layout; ShowMenu, ShowStatusStrip and ShowGrids below drive the
    ''' Visible state of tsMain, stripStatus and both grids, and tscbColorAxis holds the current
    ''' color axis.
    ''' </summary>
    Protected Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents panMain As MainPanel
    Protected Friend WithEvents gridUpper As System.Windows.Forms.DataGridView
    Protected Friend WithEvents gridLower As System.Windows.Forms.DataGridView
    Protected Friend WithEvents panAxes As AxisPanel
    Protected Friend WithEvents tscbColorAxis As System.Windows.Forms.ToolStripComboBox
    Protected Friend WithEvents tsItemConstant As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents stripStatus As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents tspbGeneral As System.Windows.Forms.ToolStripProgressBar
    Protected Friend WithEvents tsItemSecondaryBkgnd As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsItemPrimaryBkgnd As System.Windows.Forms.ToolStripMenuItem
#End Region

#Region " Properties and Methods "

    <Browsable(False)> _
    Public ReadOnly Property Axes() As AxisCollection
        Get
            Return Me._axes
        End Get
    End Property

    <RefreshProperties(RefreshProperties.Repaint), Bindable(True), Description("The lines to be displayed on this parallel coordinate control")> _
    Public ReadOnly Property Lines() As LineCollection
        Get
            Return Me._allLines
        End Get
    End Property

    ''' <summary>
    ''' Holds the lines that currently pass the filter; ShowSelectedLines replaces its contents with
    ''' SelectedLines, and MinimizeAxisRanges reads only these lines.
    ''' </summary>
    <RefreshProperties(RefreshProperties.Repaint), Bindable(True), Description("The lines to be currently visible on this parallel coordinate control")> _
    Public ReadOnly Property VisibleLines() As VisibleLineCollection
        Get
            Return Me._visLines
        End Get
    End Property

    <RefreshProperties(RefreshProperties.Repaint), Bindable(True), Description("The lines to be currently selected on this parallel coordinate control")> _
    Public ReadOnly Property SelectedLines() As SelectedLineCollection
        Get
            Return Me._selLines
        End Get
    End Property

    ''' <summary>
    ''' Reads the single-line field, while the setter replaces the whole selection so that
    ''' afterwards only value is selected, or nothing when value is Nothing.
    ''' </summary>
    <Browsable(False)> _
    Public Property SelectedLine() As Line
        Get
            Return Me._selLine
        End Get
        Set(ByVal value As Line)
            ' A non-empty selection counts as a change because clearing it alters the selection
            ' even when no new line is selected.
            Dim selectionChanged As Boolean = (Me._selLines.Count > 0)

            Me.OnClearSelection(False)
            If value IsNot Nothing Then selectionChanged = (selectionChanged Or Me.OnSelectLine(value, False))

            ' Raises SelectionChanged at most once for the clear plus the select, and not at all
            ' when the selection was empty and value was Nothing or was not selected.
            If selectionChanged AndAlso Me.FiringSelectionEvents Then RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Set
    End Property

    <RefreshProperties(RefreshProperties.Repaint), Bindable(True), Category("Appearance"), Description("Whether or not to display the grids showing the top, bottom, max, and min values for each axis on this parallel coordinate control.")> _
    Public Property ShowGrids() As Boolean
        Get
            Return _bools(Bools.ShowGrids)
        End Get
        Set(ByVal value As Boolean)
            ' Both grids get their Visible state on every set, but the relayout, point cache and
            ' line rebuild below run only when the stored flag actually changes.
            Dim cv As Boolean = Me.ShowGrids
            Me.gridLower.Visible = value
            Me.gridUpper.Visible = value
            If value <> cv Then
                _bools(Bools.ShowGrids) = value
                Dim initRedraw As Boolean = Me.Redraw

                ' Turning Redraw off stops each step from repainting separately; restoring it in
                ' Finally triggers a single rebuild if it was on, even when a step throws.
                Me.Redraw = False
                Try
                    Me.RepositionAll()
                    Me.AmmendPointCache()
                    Me.RebuildLines()
                    ' Grids are reloaded only when they become visible; hidden grids keep their
                    ' old contents.
                    If value Then
                        Me.ReloadGrids()
                    End If
                Finally
                    Me.Redraw = initRedraw
                End Try
            End If
        End Set
    End Property

    <RefreshProperties(RefreshProperties.Repaint), Bindable(True), Category("Appearance"), Description("Whether or not to display the central stems for each axis on this parallel coordinate control.")> _
    Public Property ShowStems() As Boolean
        Get
            Return _bools(Bools.ShowStems)
        End Get
        Set(ByVal value As Boolean)
            ' The flag is pushed to every axis before the single Invalidate, so stems appear or
            ' disappear together.
            If value <> Me.ShowStems Then
                _bools(Bools.ShowStems) = value
                For Each ax As Axis In _axes
                    ax.ShowStem = value
                Next
                Invalidate()
            End If
        End Set
    End Property

    <Category("Behavior"), Description("Whether or not to allow the user to edit the values in the upper and lower grids.")> _
    Public Property ReadOnlyGrids() As Boolean
        Get
            ' Reports True only when both grids are read-only; a mixed state reads as False.
            Return Me.gridLower.ReadOnly AndAlso Me.gridUpper.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            Me.gridLower.ReadOnly = value
            Me.gridUpper.ReadOnly = value
        End Set
    End Property

    <Category("Behavior"), Description("Whether or not to allow the user to move the sliders at the top and bottom of the axes.")> _
    Public Property SlidersEnabled() As Boolean
        Get
            Return _bools(Bools.SlidersEnabled)
        End Get
        Set(ByVal value As Boolean)
            ' The flag is stored first so that each axis control's ManageSliderButtons call sees
            ' the new value.
            _bools(Bools.SlidersEnabled) = value
            For Each axCont As AxisControl In _axisConts
                axCont.ManageSliderButtons()
            Next
        End Set
    End Property

    Public Sub ScrollAxisIntoView(ByVal index As Integer)
        If Me.panMain.HorizontalScroll.Visible Then

            ' The index is clamped into 0..count-1, so out-of-range requests scroll to the first
            ' or last axis instead of failing.
            index = Math.Min(Me._axisConts.Count - 1, Math.Max(index, 0))
            Dim axisCenter As Integer = Me._axisXLocCache(Me._axes(index))
            Dim axisW As Integer = Me._axisConts(index).Width

            ' With the cached center 500 and width 100, the axis spans 450..550; the division by 2
            ' is rounded by CInt, so an odd width such as 101 gives 50.
            Dim axiLeft As Integer = axisCenter - CInt(axisW / 2)
            Dim axiRight As Integer = axisCenter + CInt(axisW / 2)

            ' AutoScrollPosition reports negative offsets, so negating X gives the left edge of
            ' the visible region in content coordinates.
            Dim scrLeft As Integer = -Me.panMain.AutoScrollPosition.X
            Dim scrRight As Integer = scrLeft + Me.panMain.Width

            'if the axis is not already in the visible region of the control...
            If axiLeft < scrLeft OrElse axiRight > scrRight Then

                Dim loc As New Point(-Me.panMain.AutoScrollPosition.X, -Me.panMain.AutoScrollPosition.Y)
                If axiLeft < scrLeft Then
                    loc.X = axiLeft
                ElseIf axiRight > scrRight Then
                    ' This aligns the axis's right edge with the panel's right edge; with the span
                    ' 450..550, a scroll of 0 and a panel 400 wide, loc.X becomes 150.
                    loc.X = axiLeft + axisW - Me.panMain.Width
                End If
                ' The setter takes positive offsets, which is why loc was built from the negated
                ' current position; Y is kept unchanged.
                Me.panMain.AutoScrollPosition = loc

            End If

        End If
    End Sub

    Public Property ScrollPosition() As Point
        Get
            Return Me.panMain.AutoScrollPosition
        End Get
        Set(ByVal value As Point)
            Me.panMain.AutoScrollPosition = value
        End Set
    End Property


    Public Sub Clear()
        Dim initRedraw As Boolean = Me.Redraw

        Me.Redraw = False
        Try

            ' This loop prevents additional processing that is wasteful during
            ' a global clear, such as an in-progress resizing of all other
            ' axes to the left and right (to compensate for the resized one in
            ' the middle).  Why do this at all?  Well...it's addressing the
            ' problem of having a tablelayoutpanel sitting at the 2,2 position
            ' of ANOTHER tablelayoutpanel...in theory, the latter keeps up with
            ' the actual size of the former, but while that's being done, the
            ' former is incoming drawing calls from the latter and sporatically
            ' crashes...pretty hard to attach the VS.NET 2003 debugger to this.
            ' I haven't seen this error anywhere else since the insertion and
            ' deletion of axes, and sometimes in the filter movement, too, but
            ' it's not as bad as it is here because it never crashes the IDE
            ' when attached, in filter movement it simply doesn't happen so
            ' much, and the insertion-deletion issue is more related to a
            ' general recursive redrawing behavior than an intraredrawing
            ' incomingcall-state error.
            Try
                ' Autoscaling is switched off on every axis before the collections are emptied,
                ' for the reason given below.
                For Each ax As Axis In Me._axes
                    ax.AutoScale = False
                Next

                ' Every line, axis and cache collection is emptied, so no view or selection
                ' survives a Clear.
                Me._allLines.Clear()
                Me._axes.Clear()
                Me._axisConts.Clear()
                Me._axisXLocCache.Clear()
                Me._selLines.Clear()
                Me._visLines.Clear()

            Finally

            End Try
        Finally
            Me.Redraw = initRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Passing True here differs from the SelectedLine setter, which passes False, and lets this
    ''' public call take the event-raising path.
    ''' </summary>
    Public Sub ClearSelection()
        Me.OnClearSelection(True)
    End Sub

    Public Sub BeginLoadingData()
        ' Only sets the flag; EndLoadingData must follow to compute bounds, caches and the
        ' filtered view.
        Me._bools(Bools.LoadingData) = True
    End Sub

    Public Sub EndLoadingData()

        ' Filtering is suspended while each axis discovers its data range, so a range change does
        ' not trigger a filter pass per axis.
        Me.SuspendFiltering()
        For Each ax As Axis In _axes
            ax.DiscoverLowerUpper()
            Me.OnBottomTopChanged(ax)
        Next
        ' Resumes without running the filter, because the filter runs below once the point cache
        ' has been rebuilt.
        Me.ResumeFiltering(False)
        Me._bools(Bools.LoadingData) = False
        Me.RebuildPointCache()
        ' When OnEndFilter returns False, the lines are rebuilt directly so that the view still
        ' reflects the new data.
        If Not Me.OnEndFilter(Nothing, FilterOperation.Unspecified) Then Me.RebuildLines()
        Me.ResetStatusLabelContents()
    End Sub

    Public Sub BeginLoadingAxes()
        Me._bools(Bools.LoadingAxes) = True
        ' The marquee progress bar stays visible until EndLoadingAxes hides it.
        Me.tspbGeneral.Visible = True
        Me.tspbGeneral.Style = ProgressBarStyle.Marquee


        ' completely disallow stuff from being called while
        ' we're modifying the axes.
        Me._bools(Bools.ValidateGrids) = False
        ' Grid validation and drop-down width adjustment stay disabled until EndLoadingAxes
        ' re-enables them and performs one adjustment.
        Me._bools(Bools.ResetColorableDropWidth) = False

        ' Layout is suspended and the same message is sent to the panels and grids, with 0 here
        ' and with 1 in EndLoadingAxes, only after the control has loaded.
        If Me._bools(Bools.Loaded) Then
            Me.panAxes.SuspendLayout()
            Me.panMain.SuspendLayout()
            SendMessage(Me.panMain.Handle, 11, 0, 0)
            SendMessage(Me.panAxes.Handle, 11, 0, 0)
            SendMessage(Me.gridLower.Handle, 11, 0, 0)
            SendMessage(Me.gridUpper.Handle, 11, 0, 0)
        End If
    End Sub

    Public Sub EndLoadingAxes()

        If Me._bools(Bools.Loaded) Then
            ' Mirrors the four calls in BeginLoadingAxes with 1 in place of 0, in the same order,
            ' before the layout is resumed.
            SendMessage(Me.panMain.Handle, 11, 1, 0)
            SendMessage(Me.panAxes.Handle, 11, 1, 0)
            SendMessage(Me.gridLower.Handle, 11, 1, 0)
            SendMessage(Me.gridUpper.Handle, 11, 1, 0)

            'even when the SuspendLayout call is in place,
            'the DataGridView resets itself to the maximum
            'width computable by the DataGridViewColumns it
            'contains; this boosts the width of the
            'DataGridViews back to their expected widths
            'before the layout is resumed:
            Dim gridWidth As Integer = 0
            If Me.Axes.Count > 0 Then
                Dim lastAxis As Axis
                lastAxis = Me.Axes(Me.Axes.Count - 1)
                ' The grid width is the right edge of the last axis control, looked up by that
                ' axis's Index; with no axes the width is 0.
                gridWidth = Me._axisConts(lastAxis.Index).Right
            End If
            Me.gridLower.Width = gridWidth
            Me.gridUpper.Width = gridWidth

            Me.panAxes.ResumeLayout(True)
            Me.panMain.ResumeLayout(True)
        End If
        Me._bools(Bools.ResetColorableDropWidth) = True
        Me._bools(Bools.ValidateGrids) = True
        ' Runs once here, while the flag set two lines above allows it, instead of once for each
        ' axis change during loading.
        AdjustColorAxisDropDownWidth()

        Me.tspbGeneral.Visible = False
        Me.tspbGeneral.Style = ProgressBarStyle.Marquee
        Me._bools(Bools.LoadingAxes) = False

        Me.Invalidate()
    End Sub

    Public Sub SuspendFiltering()
        ' Calls nest: two SuspendFiltering calls leave the count at 2, the first ResumeFiltering
        ' only lowers it to 1, and filtering is re-enabled only when the second brings it to 0.
        Me._suspendFilteringCount += 1
        If Me._suspendFilteringCount > 0 Then
            Me._bools(Bools.Filter) = False
        End If
    End Sub

    Public Sub ResumeFiltering(Optional ByVal executeFilter As Boolean = True)
        Me._suspendFilteringCount -= 1
        If Me._suspendFilteringCount = 0 Then
            Me._bools(Bools.Filter) = True
            ' The deferred filter runs once, and only at the outermost resume; pass False when the
            ' caller will run the filter itself.
            If executeFilter Then Me.OnEndFilter(Nothing, FilterOperation.Unspecified)
        End If
    End Sub

    Public Sub SuspendSelectionEvents()
        ' Nests the same way as SuspendFiltering; SelectionChanged is raised only when the count
        ' returns to 0.
        Me._suspendSelectionEventsCount += 1
        If Me._suspendSelectionEventsCount > 0 Then
            Me._bools(Bools.FireSelectionEvents) = False
        End If
    End Sub

    Public Sub ResumeSelectionEvents(Optional ByVal executeFire As Boolean = True)
        Me._suspendSelectionEventsCount -= 1
        If Me._suspendSelectionEventsCount = 0 Then
            Me._bools(Bools.FireSelectionEvents) = True
            If executeFire Then
                ' Raised unconditionally when executeFire is True, whether or not the selection
                ' changed while events were suspended.
                RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            End If
        End If
    End Sub

    <Category("Data"), Bindable(True)> _
    Public Property DataSource() As Object
        Get
            Return Me._dataSource
        End Get
        Set(ByVal value As Object)
            ' Only stores the value; nothing here loads or binds data from it.
            Me._dataSource = value
        End Set
    End Property

    <Category("Data")> _
    Public Property DataMember() As String
        Get
            Return Me._dataMember
        End Get
        Set(ByVal value As String)
            Me._dataMember = value
        End Set
    End Property

    <Bindable(True), RefreshProperties(RefreshProperties.Repaint), Category("Appearance"), Description("Whether or not to display the background color as a gradient on this parallel coordinate control."), DisplayName("Gradient Background Color")> _
    Public Property GradientBackgroundColor() As Boolean
        Get
            Return Me._bools(Bools.GradBackColor)
        End Get
        Set(ByVal value As Boolean)
            ' Menu state and lines are refreshed right after the flag changes, because the
            ' background mode affects how the lines are rebuilt.
            Me._bools(Bools.GradBackColor) = value
            Me.ManageColorMenu()
            Me.RebuildLines()
        End Set
    End Property

    <Bindable(True), RefreshProperties(RefreshProperties.Repaint), Category("Appearance"), Description("The color to mix with the background color when drawing in gradient mode."), DisplayName("Secondary Background Color")> _
    Public Property SecondaryBackgroundColor() As Color
        Get
            Return _secondaryColor
        End Get
        Set(ByVal value As Color)
            _secondaryColor = value
            RebuildLines()
            ' The menu item's icon is regenerated so it shows the new color.
            tsItemSecondaryBkgnd.Image = CreateSolidIcon(_secondaryColor)
        End Set
    End Property

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
            ' Lines are rebuilt because the background color is part of what RebuildLines draws
            ' with.
            RebuildLines()
            tsItemPrimaryBkgnd.Image = CreateSolidIcon(Me.BackColor)
        End Set
    End Property

    <Bindable(True), Category("Behavior"), Description("Whether or not to filter lines in real time as sliders are moved on this parallel coordinate control.")> _
    Public Property RealTimeFilter() As Boolean
        Get
            Return Me._bools(Bools.RealTimeFilter)
        End Get
        Set(ByVal value As Boolean)
            Me._bools(Bools.RealTimeFilter) = value
            ' Only the flag and the button's tooltip change; no filter pass is run here.
            Me.ManageRealTimeFilterBtnToolTipText()
        End Set
    End Property

    <Bindable(True), RefreshProperties(RefreshProperties.Repaint), Category("Appearance"), Description("Whether or not to display the status strip along the bottom of this parallel coordinate control.")> _
    Public Property ShowStatusStrip() As Boolean
        Get
            Return Me._bools(Bools.ShowStatusStrip)
        End Get
        Set(ByVal value As Boolean)
            ' Visible is applied on every set, and RepositionAll runs only when the stored flag
            ' changes.
            Me.stripStatus.Visible = value
            If Me.ShowStatusStrip <> value Then
                Me._bools(Bools.ShowStatusStrip) = value
                Me.RepositionAll()
            End If
        End Set
    End Property

    <Bindable(True), RefreshProperties(RefreshProperties.Repaint), Category("Appearance"), Description("Whether or not to display the main menu along the top of this parallel coordinate control.")> _
    Public Property ShowMenu() As Boolean
        Get
            ' Reads and writes the ShowToolbar flag, not a flag named for the menu.
            Return Me._bools(Bools.ShowToolbar)
        End Get
        Set(ByVal value As Boolean)
            Me.tsMain.Visible = value
            If Me.ShowMenu <> value Then
                Me._bools(Bools.ShowToolbar) = value
                Me.RepositionAll()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets both binding fields together without triggering a load.
    ''' </summary>
    Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String)
        Me._dataSource = dataSource
        Me._dataMember = dataMember
    End Sub

    Public Sub MinimizeAxisRanges()
        If Me._axes.Count <> 0 Then
            ' With no visible lines there is nothing to shrink to, so the axes are maximized
            ' instead.
            If Me._visLines.Count = 0 Then
                Me.MaximizeAxisRanges()
            Else
                Dim initRedraw As Boolean
                Dim minArr(Me._axes.Count - 1) As Double
                Dim maxArr(Me._axes.Count - 1) As Double
                Dim tl As Line

                ' The first visible line seeds the per-axis minima and maxima, and the loops
                ' compare only the remaining lines.
                tl = Me._visLines(0)
                For d As Integer = 0 To Me._axes.Count - 1
                    minArr(d) = tl.Vertices(d)
                    maxArr(d) = tl.Vertices(d)
                Next
                For r As Integer = 1 To Me._visLines.Count - 1
                    tl = Me._visLines(r)
                    For d As Integer = 0 To Me._axes.Count - 1
                        minArr(d) = Math.Min(minArr(d), tl.Vertices(d))
                        maxArr(d) = Math.Max(maxArr(d), tl.Vertices(d))
                    Next
                Next

                initRedraw = Me.Redraw
                Me.Redraw = False
                Me.SuspendFiltering()
                Try
                    For Each ax As Axis In _axes
                        Dim n As Integer = ax.Index
                        Dim newLower As Double
                        Dim newUpper As Double

                        ' Each result is clamped to the axis bounds; visible values 3..8 on an
                        ' axis bounded 0..5 give SetBottomTop(3, 5).
                        newLower = Math.Max(minArr(n), ax.LowerBound)
                        newUpper = Math.Min(maxArr(n), ax.UpperBound)
                        ax.SetBottomTop(newLower, newUpper)
                    Next
                Finally
                    Me.Redraw = initRedraw
                    ' ResumeFiltering with its default argument runs the filter once after every
                    ' axis has been narrowed.
                    Me.ResumeFiltering()
                End Try
            End If
        End If
    End Sub

    Public Sub MinimizeAxisRange(ByVal ax As Axis)
        If Me._visLines.Count = 0 Then
            Me.MaximizeAxisRange(ax)
        Else
            ' Seeding with the opposite extremes means the first visible line sets both values.
            Dim newTop As Double = Double.MinValue
            Dim newBottom As Double = Double.MaxValue
            Dim n As Integer = ax.Index

            For Each tl As Line In Me.VisibleLines
                newBottom = Math.Min(newBottom, tl.Vertices(n))
                newTop = Math.Max(newTop, tl.Vertices(n))
            Next
            newBottom = Math.Max(newBottom, ax.LowerBound)
            newTop = Math.Min(newTop, ax.UpperBound)
            ' For example, visible values 2, 7 and 4 on an axis bounded 0..5 give
            ' SetBottomTop(2, 5).
            ax.SetBottomTop(newBottom, newTop)
        End If
    End Sub

    Public Sub MaximizeAxisRanges()
        ' With no axes, allMax stays True and only the visible and total line counts decide
        ' whether to refilter.
        Dim allMax As Boolean = True
        For Each ax As Axis In Me._axes
            If Not ax.IsMaximized Then
                allMax = False : Exit For
            End If
        Next

        If allMax Then
            ' When every axis is already at its bounds, only a re-filter can restore hidden lines,
            ' and it runs only if some lines are hidden.
            If Me._visLines.Count < Me._allLines.Count Then Me.OnEndFilter(Nothing, FilterOperation.Unspecified)
        Else
            Dim initRedraw As Boolean = Me.Redraw

            Me.Redraw = False
            Me.SuspendFiltering()
            Try
                For Each ax As Axis In Me._axes
                    ' Moves each axis's bottom and top to its full bounds, with the filter
                    ' deferred to the single ResumeFiltering in Finally.
                    ax.SetBottomTop(ax.LowerBound, ax.UpperBound)
                Next
            Finally
                Me.Redraw = initRedraw
                Me.ResumeFiltering()
            End Try
        End If
    End Sub

    Public Sub MaximizeAxisRange(ByVal ax As Axis)
        If Not ax.IsMaximized Then
            ax.SetBottomTop(ax.LowerBound, ax.UpperBound)
        ElseIf Me._visLines.Count <> Me._allLines.Count Then
            'If no change in the mapped positions is occurring, then
            'this ends up being the same as calling Me.OnEndFilter()
            'with no parameters, but yet closer for efficiency's sake:
            Me.OnEndFilter(ax, FilterOperation.Unspecified)
        End If
    End Sub

    Public Sub ResetAxisBoundsToFilterLocations()
        If Me._axes.Count <> 0 Then
            Dim initRedraw As Boolean = Me.Redraw

            Me.Redraw = False
            Me.SuspendFiltering()
            Try
                For Each ax As Axis In Me._axes
                    ' Each per-axis call runs while filtering is suspended, so the filter runs
                    ' only once, at the resume.
                    Me.ResetAxisBoundsToFilterLocations(ax)
                Next
            Finally
                Me.Redraw = initRedraw
                Me.ResumeFiltering()
            End Try
        End If
    End Sub

    Public Sub ResetAxisBoundsToFilterLocations(ByVal ax As Axis)
        ' The current Bottom and Top become the new bounds, so the axis range shrinks or grows to
        ' exactly the filtered region.
        Dim nwBot As Double = ax.Bottom
        Dim nwTop As Double = ax.Top
        ' SetLowerUpper is skipped when the bounds already match the filter positions.
        If nwBot <> ax.LowerBound OrElse nwTop <> ax.UpperBound Then
            ax.SetLowerUpper(nwBot, nwTop)
        End If
    End Sub

    Public Sub MaximizeAxisBoundsToData()
        If Me._axes.Count <> 0 AndAlso Me._allLines.Count <> 0 Then
            Dim minArr(Me._axes.Count - 1) As Double
            Dim maxArr(Me._axes.Count - 1) As Double
            Dim tl As Line

            ' The first line seeds the minima and maxima across all lines, visible or not; every
            ' line must have a vertex for every axis index.
            tl = Me._allLines(0)
            For d As Integer = 0 To Me._axes.Count - 1
                minArr(d) = tl.Vertices(d)
                maxArr(d) = tl.Vertices(d)
            Next
            For r As Integer = 1 To Me._allLines.Count - 1
                tl = Me._allLines(r)
                For d As Integer = 0 To Me._axes.Count - 1
                    minArr(d) = Math.Min(minArr(d), tl.Vertices(d))
                    maxArr(d) = Math.Max(maxArr(d), tl.Vertices(d))
                Next
            Next

            Dim initRedraw As Boolean = Me.Redraw
            Me.Redraw = False
            Me.SuspendFiltering()
            Try
                For Each ax As Axis In _axes
                    Dim n As Integer = ax.Index
                    ' Bounds are set to the data extremes; three lines with values 2, 9 and 5 on
                    ' an axis give SetLowerUpper(2, 9).
                    ax.SetLowerUpper(minArr(n), maxArr(n))
                Next
            Finally
                Me.Redraw = initRedraw
                Me.ResumeFiltering()
            End Try
        End If
    End Sub

    Public Sub MaximizeAxisBoundsToData(ByVal ax As Axis)
        If Me._allLines.Count <> 0 Then

            Dim newLower As Double
            Dim newUpper As Double
            Dim n As Integer

            ' Seeding with the opposite extremes means the first line sets both bounds; with no
            ' lines the method does nothing.
            newLower = Double.MaxValue : newUpper = Double.MinValue
            n = ax.Index

            For Each tl As Line In Me._allLines
                newLower = Math.Min(newLower, tl.Vertices(n))
                newUpper = Math.Max(newUpper, tl.Vertices(n))
            Next

            ax.SetLowerUpper(newLower, newUpper)
        End If
    End Sub

    ''' <summary>
    ''' Setting False only stores the flag, and setting True also resets the status label and
    ''' rebuilds the lines unless invalidateOnTrue is False.
    ''' </summary>
    <Browsable(False)> _
    Public Property Redraw( _
            Optional ByVal invalidateOnTrue As Boolean = True) As Boolean
        Get
            Return _bools(Bools.Redraw)
        End Get
        Set(ByVal value As Boolean)
            _bools(Bools.Redraw) = value
            If invalidateOnTrue Then
                If value Then
                    ResetStatusLabelContents()
                    RebuildLines()
                End If
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property ColorScheme() As ColorSchemes
        Get
            Return Me._currScheme
        End Get
        Set(ByVal value As ColorSchemes)
            Me._currScheme = value
            ' Every scheme change is reapplied immediately to the current color axis, which may be
            ' Nothing.
            RescaleColors(Me.ColorAxis)
            ManageGradientSubitems()
        End Set
    End Property

    Public Sub RescaleColors( _
            ByVal forAxis As Axis, _
            Optional ByVal fullRange As Boolean = False)
        ' A scheme value not matched by the three branches applies no colors, but menu checks are
        ' still reset and the event is still raised.
        If Me._currScheme = ColorSchemes.Rainbow Then
            Me.ApplyRainbowColorScheme(forAxis, fullRange)
        ElseIf Me._currScheme = ColorSchemes.Constant Then
            Me.ApplyConstColorScheme()
        ElseIf Me._currScheme = ColorSchemes.Gradient Then
            Me.ApplyGradientColorScheme(forAxis, fullRange)
        End If
        ResetColorSchemeMenuItemChecks()
        ' The event carries index -1 when no axis was given.
        RaiseEvent AfterColorSchemeApplied(Me, New AxisEventArgs(If(forAxis Is Nothing, -1, forAxis.Index)))
    End Sub

    Public Property ConstantSchemeColor() As Color
        Get
            Return Me._constColor
        End Get
        Set(ByVal value As Color)
            If value <> Me._constColor Then
                Me._constColor = value
                ' The lines are recolored only when Constant is the active scheme, while the menu
                ' icon is updated whenever the color changes.
                If Me._currScheme = ColorSchemes.Constant Then Me.RescaleColors(Me.ColorAxis)
                Me.tsItemConstant.Image = CreateSolidIcon(Me._constColor)
            End If
        End Set
    End Property

    Public Property GradientSchemeColor1() As Color
        Get
            Return Me._gradColor1
        End Get
        Set(ByVal value As Color)
            If value <> Me._gradColor1 Then
                Me._gradColor1 = value
                If Me._currScheme = ColorSchemes.Gradient Then Me.RescaleColors(Me.ColorAxis)
                ' The gradient icon combines both colors, so it is regenerated on either color
                ' change together with the single-color icon.
                Me.tsItemGradient.Image = CreateGradientIcon(Me._gradColor1, Me._gradColor2)
                Me.tsItemPrimary.Image = CreateSolidIcon(_gradColor1)
            End If
        End Set
    End Property

    Public Property GradientSchemeColor2() As Color
        Get
            Return Me._gradColor2
        End Get
        Set(ByVal value As Color)
            If value <> Me._gradColor2 Then
                Me._gradColor2 = value
                If Me._currScheme = ColorSchemes.Gradient Then Me.RescaleColors(Me.ColorAxis)
                Me.tsItemGradient.Image = CreateGradientIcon(Me._gradColor1, Me._gradColor2)
                Me.tsItemSecondary.Image = CreateSolidIcon(_gradColor2)
            End If
        End Set
    End Property

    Public Function IsInVisibleRange(ByVal l As Line) As Boolean
        ' A line counts as in range only if every axis accepts it; with no axes any line passes.
        For Each ax As Axis In Me._axes
            If Not ax.IsInVisibleRange(l) Then Return False
        Next
        Return True
    End Function

    Public Function IsInFullRange(ByVal l As Line) As Boolean
        For Each ax As Axis In Me._axes
            If Not ax.IsInFullRange(l) Then Return False
        Next
        Return True
    End Function

    <Browsable(False)> _
    Public Property ColorAxis() As Axis
        Get
            ' The color axis is the item currently selected in the tool strip combo box, so the
            ' getter returns Nothing when nothing is selected.
            Return DirectCast(Me.tscbColorAxis.SelectedItem, Axis)
        End Get
        Set(ByVal value As Axis)
            ' Nothing clears the combo selection, and an axis from outside this control is
            ' rejected with ArgumentException.
            If value Is Nothing Then
                Me.tscbColorAxis.SelectedIndex = -1
            ElseIf Not Me._axes.Contains(value) Then
                Throw New ArgumentException( _
                        "Attempt to set the current color axis to one that is not an axis of the parallel coordinate control.")
            Else
                Me.tscbColorAxis.SelectedItem = value
            End If
        End Set
    End Property

    Public Function ParentFormWndProcBegin(ByVal m As System.Windows.Forms.Message) As Boolean
        ' The low four bits of WParam for WM_SYSCOMMAND are used internally by the system, so they
        ' are masked off before comparing with SC_MAXIMIZE and SC_RESTORE.
        Dim lngCompare As Long = m.WParam.ToInt64 And &HFFF0&
        Const WM_SYSCOMMAND As Integer = &H112
        Const SC_MAXIMIZE As Long = &HF030&
        Const SC_RESTORE As Long = &HF120&
        If m.Msg = WM_SYSCOMMAND AndAlso (lngCompare = SC_MAXIMIZE OrElse lngCompare = SC_RESTORE) Then
            ' if the parent form is getting maximized or restored, then
            ' suspend all redrawing while it's in worker process, just
            ' because the drawing is going to be so incredibly inefficient

            Me._bools(Bools.PreviousRedraw) = Me.Redraw()
            ' The prior Redraw value is saved in the PreviousRedraw flag so that
            ' ParentFormWndProcEnd can restore it; both return True only for maximize and restore
            ' commands.
            Me.Redraw() = False
            Return True
        End If
        Return False
    End Function

    Public Function ParentFormWndProcEnd(ByVal m As System.Windows.Forms.Message) As Boolean
        Dim lngCompare As Long = m.WParam.ToInt64 And &HFFF0&
        Const WM_SYSCOMMAND As Integer = &H112
        Const SC_MAXIMIZE As Long = &HF030&
        Const SC_RESTORE As Long = &HF120&
        If m.Msg = WM_SYSCOMMAND AndAlso (lngCompare = SC_MAXIMIZE OrElse lngCompare = SC_RESTORE) Then
            ' re-enable the control's redrawing behavior according to
            ' the state it was in during the most recent window state
            ' change on the parent:

            Me.Redraw() = Me._bools(Bools.PreviousRedraw)
            ' Restores whatever Begin saved, and restoring True triggers one rebuild of the lines.
            Return True
        End If
        Return False
    End Function

    Public Sub ShowAllLines(Optional ByVal moveFilters As Boolean = False)
        'Simply rebuilds all lines and axes.
        If moveFilters Then
            ' With moveFilters True, the sliders move to the full bounds, which also reveals
            ' lines; otherwise the filter reruns with the sliders left where they are.
            Me.MaximizeAxisRanges()
        Else
            Me.OnEndFilter(Nothing, FilterOperation.Unspecified)
        End If
    End Sub

    Public Sub ShowSelectedLines()
        'Clear all lines and replace them with lines that are currently selected.
        Dim initialRedraw As Boolean = Me.Redraw
        Me.Redraw = False
        Try
            Me._visLines.Clear()
            ' The visible set is replaced by the selected set without running the filter, so later
            ' filter passes can change it again.
            Me._visLines.SimpleInsertAllWanted(Me._selLines)
            Me.RebuildPointCache()
            ' The point cache is rebuilt before the event is raised, and restoring Redraw in
            ' Finally triggers the rebuild of the lines.
            RaiseEvent OnViewOnlySelected(Me, EventArgs.Empty)
        Finally
            Me.Redraw = initialRedraw
        End Try
    End Sub

    Public ReadOnly Property MainPanelYOffset() As Integer
        Get
            Return Me.panMain.Top
        End Get
    End Property

    Public ReadOnly Property AxisPanelYOffset() As Integer
        Get
            Return Me.panAxes.Top
        End Get
    End Property

    Public ReadOnly Property AxisPanelXOffset() As Integer
        Get
            ' Negated so that the value is the positive horizontal scroll distance.
            Return -(Me.panMain.AutoScrollPosition.X)
        End Get
    End Property

    Public Overloads ReadOnly Property AxisXPosition(ByVal index As Integer) As Integer
        Get
            Return Me.AxisXPosition(Me._axes(index))
        End Get
    End Property

    Public Overloads ReadOnly Property AxisXPosition(ByVal ax As Axis) As Integer
        Get
            ' The cache holds x in scrolled content coordinates; adding the negative scroll offset
            ' gives x on the visible panel, so a cached 600 with a scroll of 150 gives 450.
            Return Me._axisXLocCache(ax) + Me.panMain.AutoScrollPosition.X
        End Get
    End Property

    Public Overloads ReadOnly Property AxisYPosition(ByVal index As Integer, _
                ByVal drawY As Double) As Integer
        Get
            Dim axCont As AxisControl = Me._axisConts(index)
            ' Converts an axis value to a pixel y by offsetting the axis control's pixel by the
            ' tops of the axis panel and the main panel.
            Return Me.panAxes.Top + Me.panMain.Top + Me.ToAxisY( _
                    axCont, axCont.PositionToPixel(drawY))
        End Get
    End Property

    Public Overloads ReadOnly Property AxisYPosition(ByVal ax As Axis, _
            ByVal drawY As Double) As Integer
        Get
            Return Me.AxisYPosition(ax.Index, drawY)
        End Get
    End Property

    ''' <summary>
    ''' Overload resolution picks this pixel-to-value version for an Integer second argument and the
    ''' value-to-pixel version for a Double, so argument types matter.
    ''' </summary>
    Public Overloads ReadOnly Property AxisYPosition(ByVal index As Integer, _
                ByVal pixY As Integer) As Double
        Get
            Dim axCont As AxisControl = Me._axisConts(index)
            Dim loc As New Point(0, pixY)
            ' PointToClient treats pixY as a screen coordinate and converts it to the axis
            ' control's client space before mapping it to an axis value.
            loc = axCont.PointToClient(loc)
            Return axCont.PixelToPosition(loc.Y)
        End Get
    End Property

    Public Overloads ReadOnly Property AxisYPosition(ByVal ax As Axis, _
            ByVal pixY As Integer) As Double
        Get
            Return Me.AxisYPosition(ax.Index, pixY)
        End Get
    End Property

    Public ReadOnly Property IdealWidth() As Integer
        Get
            If Me._axisConts.Count = 0 Then
                ' With no axes a fixed width of 200 is returned; otherwise the width spans from
                ' the first control's left edge to the last control's right edge.
                Return 200
            ElseIf Me._axisConts.Count = 1 Then
                Return Me._axisConts(0).Width
            Else
                Return Me._axisConts(Me._axisConts.Count - 1).Right - Me._axisConts(0).Left
            End If
        End Get
    End Property

    Friend Function OnInsertAxis(ByVal index As Integer) As Axis
        Dim tAx As Axis
        Dim b As Boolean = False

        ' BeforeAddAxisEvent is the hidden backing field of the event, so the cancelable event is
        ' raised only when there are handlers; otherwise insertion proceeds.
        If Me.BeforeAddAxisEvent IsNot Nothing Then
            Dim cancelArgs As New AxisCancelEventArgs(index)
            RaiseEvent BeforeAddAxis(Me, cancelArgs)
            b = cancelArgs.Cancel
        End If
        tAx = Nothing
        ' A canceled insert raises AddAxisCanceled and returns Nothing, so callers must check the
        ' result.
        If b Then
            RaiseEvent AddAxisCanceled(Me, New AxisEventArgs(index))
        Else
            tAx = Me._axes.SimpleInsert(index)
            ' Axes after the new one are renumbered before the vertices are inserted, keeping each
            ' axis's Index aligned with the line vertex positions.
            Me.ResetAxisIndices(index + 1)
            AddHandler tAx.PropertyChanged, AddressOf Me.axis_PropertyChanged

            Me.InsertLineVertices(index)
            Me.InsertAxisGraphics(index, True)

            RaiseEvent AfterAddAxis(Me, New AxisEventArgs(index))
        End If

        ' Pending window messages are processed at indices 0, 10, 20 and so on, whether or not
        ' this insert was canceled.
        If index Mod 10 = 0 Then
            Application.DoEvents()
        End If

        Return tAx
    End Function

#End Region

End Class
