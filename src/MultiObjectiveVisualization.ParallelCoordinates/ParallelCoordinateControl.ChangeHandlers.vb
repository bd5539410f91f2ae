' Keeps the parallel-coordinate control's lines, axes, selection, filters and drawing caches
' consistent as its contents change. Axes and lines change through On* methods. Each one raises a
' cancellable Before event, updates the collections, then refreshes the caches and raises an After
' event. Drawing reads two caches: _axisXLocCache holds each axis stem's x position, and
' _pointCache holds each visible line's points, one per axis. Both caches must be rebuilt in that
' order after any layout change, and neither is built until _bools(Bools.Loaded) is set in OnLoad.
' Mouse input from child axis controls is translated and handled by the control's own
' drag-selection code.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports MultiObjectiveVisualization
Imports System.Math

Partial Public Class ParallelCoordinateControl
  Inherits System.Windows.Forms.UserControl

#Region "Parallel Coordinate Control Events"

#Region "Attach/Detach Linkage"

#Region "Axes"
  ''' <summary>
  ''' Returns the removed axis, or Nothing when a BeforeRemoveAxis handler cancels. Checking the
  ''' event's backing field first means no arguments object is built when nobody listens.
  ''' </summary>
  Friend Function OnRemoveAxis(ByVal index As Integer) As Axis
    Dim toCancle As Boolean = False
    If Not BeforeRemoveAxisEvent Is Nothing Then
      Dim e As New AxisCancelEventArgs(index)
      RaiseEvent BeforeRemoveAxis(Me, e)
      toCancle = e.Cancel
    End If

    OnRemoveAxis = Nothing
    If toCancle Then
      'raise cancled event
      RaiseEvent RemoveAxisCanceled(Me, New AxisEventArgs(index))
      Return Nothing
    End If

    ' Graphics go before the axis leaves the collection, and axis indices are renumbered from the
    ' removed slot so that later axes shift down by one.
    RemoveAxisGraphics(index, True)
    OnRemoveAxis = Me._axes.SimpleRemove(index)
    ResetAxisIndices(index)
    'Events
    RemoveHandler OnRemoveAxis.PropertyChanged, AddressOf axis_PropertyChanged

    'Connecting lines and caches
    RemoveLineVertices(index)
    ' Each line's vertex at the removed index is dropped first, so that vertices stay aligned with
    ' axes. The x cache must be rebuilt before the point cache, because points read their x from
    ' it, and lines are redrawn last.
    RebuildAxisXLocCache()
    RebuildPointCache()
    RebuildLines()

    'status
    ResetStatusLabelContents()

    'raise AfterRemoveAxis event
    RaiseEvent AfterRemoveAxis(Me, New AxisEventArgs(index))

  End Function

#End Region 'axes

#Region "Lines"

  ''' <summary>
  ''' Returns the new line, or Nothing when a BeforeAddLine handler cancels. wantVisible only sets
  ''' the line's WantVisible flag; it does not put the line into _visLines.
  ''' </summary>
  Friend Function OnInsertLine(ByVal index As Integer, Optional ByVal wantVisible As Boolean = True) As Line
    Dim toCancle As Boolean = False
    If Not BeforeAddLineEvent Is Nothing Then
      Dim e As New LineCancelEventArgs(index)
      RaiseEvent BeforeAddLine(Me, e)
      toCancle = e.Cancel
    End If

    OnInsertLine = Nothing
    If toCancle Then
      'raise cancled event
      RaiseEvent AddLineCanceled(Me, New LineEventArgs(index))
      Return Nothing
    End If

    OnInsertLine = Me._allLines.SimpleInsert(index)
    ' Renumbering starts one past the new slot, where the lines shifted by the insert begin.
    ResetLineIndices(index + 1)
    OnInsertLine.WantVisible = wantVisible

    ' While _bools(Bools.LoadingData) is set, axes are not told about the new line and the status label is not
    ' reset.
    If Not _bools(Bools.LoadingData) Then
      'axis cache
      ResetStatusLabelContents()
      ' Each axis is told about the new line so that it can update its own per-line state.
      For Each ac In Me._axes
        ac.OnLineAdded(OnInsertLine)
      Next
    End If

    'raise AfterAddLine event
    RaiseEvent AfterAddLine(Me, New LineEventArgs(index))

  End Function

  ''' <summary>
  ''' Returns the removed line, or Nothing when cancelled.
  ''' </summary>
  Friend Function OnRemoveLine(ByVal index As Integer) As Line
    Dim toCancle As Boolean = False
    If Not BeforeRemoveLineEvent Is Nothing Then
      Dim e As New LineCancelEventArgs(index)
      RaiseEvent BeforeRemoveLine(Me, e)
      toCancle = e.Cancel
    End If

    OnRemoveLine = Nothing
    If toCancle Then
      'raise cancled event
      RaiseEvent RemoveLineCanceled(Me, New LineEventArgs(index))
      Return Nothing
    End If

    OnRemoveLine = Me._allLines.SimpleRemove(index)
    ResetLineIndices(index)
    ' OnMakeLineInvisible takes the line out of the visible set and the point cache, and deselects
    ' it, which can raise SelectionChanged.
    Me.OnMakeLineInvisible(OnRemoveLine)
    If Not _bools(Bools.LoadingData) Then
      'axis cache
      ResetStatusLabelContents()
      For Each ac In Me._axes
        ac.OnLineRemoved(OnRemoveLine)
      Next
    End If

    'raise AfterRemoveLine event
    RaiseEvent AfterRemoveLine(Me, New LineEventArgs(index))

  End Function

  ''' <summary>
  ''' _selLine tracks the most recently selected line. Returns False without side effects when the
  ''' line is already selected.
  ''' </summary>
  Friend Function OnSelectLine(ByVal l As Line, Optional ByVal raiseEvents As Boolean = True) As Boolean
    If Me._selLines.Contains(l) Then Return False

    Me._selLine = l
    Me._selLines.SimpleInsert(l)

    ResetStatusLabelContents()

    ' Raising the event needs both the caller's raiseEvents flag and the FiringSelectionEvents
    ' switch.
    If raiseEvents AndAlso Me.FiringSelectionEvents Then
      RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End If

    Me.Invalidate()
    Return True
  End Function

  ''' <summary>
  ''' Returns False when the line was not selected. _selLine is cleared only if it pointed at this
  ''' line; it is not moved to another selected line.
  ''' </summary>
  Friend Function OnDeselectLine(ByVal l As Line, Optional ByVal raiseEvents As Boolean = True) As Boolean
    If Not Me._selLines.SimpleRemove(l) Then Return False

    If Me._selLine Is l Then Me._selLine = Nothing

    ResetStatusLabelContents()

    If raiseEvents AndAlso Me.FiringSelectionEvents Then
      RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End If

    Me.Invalidate()
    Return True
  End Function

  ''' <summary>
  ''' Does nothing on an empty selection, so no SelectionChanged is raised for a no-op.
  ''' </summary>
  Friend Sub OnClearSelection(Optional ByVal raiseEvents As Boolean = True)
    If Me._selLines.Count = 0 Then Return
    Me._selLines.SimpleClear()
    Me._selLine = Nothing

    ResetStatusLabelContents()

    If raiseEvents AndAlso Me.FiringSelectionEvents Then
      RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End If

    Me.Invalidate()
  End Sub

  ''' <summary>
  ''' Hides every line but leaves the selection untouched. The point cache is rebuilt from the now
  ''' empty visible set.
  ''' </summary>
  Friend Sub OnClearVisible()
    If Me._visLines.Count = 0 Then Return
    Me._visLines.SimpleClear()

    ResetStatusLabelContents()
    Me.RebuildPointCache()
    Me.RebuildLines()
  End Sub

  ''' <summary>
  ''' Clears the selection without raising SelectionChanged, then makes visible every line that
  ''' wants to be. No axis-range check is made here.
  ''' </summary>
  Friend Sub OnResetVisible()
    Me._selLines.SimpleClear()
    Me._visLines.SimpleClear()
    Me._visLines.SimpleInsertAllWanted(Me._allLines)

    ResetStatusLabelContents()
    Me.RebuildPointCache()
    Me.RebuildLines()
  End Sub

  ''' <summary>
  ''' Returns early for a line already visible or outside the visible range. Only the new line's
  ''' points are computed, not the whole cache.
  ''' </summary>
  Friend Sub OnMakeLineVisible(ByVal l As Line)
    If Me._visLines.Contains(l) Then Return
    If Not IsInVisibleRange(l) Then Return

    Me._visLines.SimpleInsert(l)

    ResetStatusLabelContents()
    Me.InsertCachedPoint(l)
    Me.RebuildLines()
  End Sub

  ''' <summary>
  ''' Returns early when the line was not visible. Otherwise it deselects the line, drops its cached
  ''' points and redraws.
  ''' </summary>
  Friend Sub OnMakeLineInvisible(ByVal l As Line)
    If Not Me._visLines.SimpleRemove(l) Then Return

    Me.OnDeselectLine(l)
    ResetStatusLabelContents()
    Me.RemoveCachedPoint(l)
    Me.RebuildLines()
  End Sub

  Friend Sub OnLineChangedColor(ByVal l As Line)
    ' Colour changes redraw only while FiringColorChangedEvent is on, which lets callers recolour
    ' many lines and redraw once.
    If Me.FiringColorChangedEvent Then Me.RebuildLines()
  End Sub

  Friend Sub OnLineChangedWidth(ByVal l As Line)
    Me.RebuildLines()
  End Sub

  ''' <summary>
  ''' Changes one vertex, the line's value on one axis. The value is written only after
  ''' BeforeChangeVertex allows it.
  ''' </summary>
  Friend Sub OnChangeVertex(ByVal l As Line, ByVal vertIndex As Integer, ByVal value As Double)
    Dim toCancle As Boolean = False
    If Not BeforeChangeVertexEvent Is Nothing Then
      Dim e As New VertexCancelEventArgs(l.Index, vertIndex)
      RaiseEvent BeforeChangeVertex(Me, e)
      toCancle = e.Cancel
    End If

    If toCancle Then
      'raise cancled event
      RaiseEvent ChangeVertexCanceled(Me, New VertexEventArgs(l.Index, vertIndex))
      Return
    End If

    l.Vertices.SimpleSetVertex(vertIndex, value)
    ' While _bools(Bools.LoadingData) is set, the value is stored but the axis cache, point cache and
    ' AfterChangeVertex are skipped.
    If _bools(Bools.LoadingData) Then Return

    'axis cache
    _axes(vertIndex).OnVertexChanged(l)
    ' Only the changed vertex's point is recomputed, and only when l(True) holds.
    If l(True) Then Me.AmmendCachedPoint(l, vertIndex)

    'Raise AfterChangeVertex event
    RaiseEvent AfterChangeVertex(Me, New VertexEventArgs(l.Index, vertIndex))
  End Sub

#End Region ' lines

#Region "mouse"

  ''' <summary>
  ''' Axis-control mouse events are moved into this control's coordinates and sent through the same
  ''' Execute* handlers as its own events, so drag selection works across axes.
  ''' </summary>
  Friend Sub OnAxisControlMouseDown(ByVal ac As AxisControl, ByVal e As MouseEventArgs)
    Me.ExecuteMouseDown(New MouseEventArgs(e.Button, e.Clicks, Me.ToGlobalX(ac, e.X), Me.ToGlobalY(ac, e.Y), e.Delta))
  End Sub

  Friend Sub OnAxisControlMouseMove(ByVal ac As AxisControl, ByVal e As MouseEventArgs)
    Me.ExecuteMouseMove(New MouseEventArgs(e.Button, e.Clicks, Me.ToGlobalX(ac, e.X), Me.ToGlobalY(ac, e.Y), e.Delta))
  End Sub

  Friend Sub OnAxisControlMouseUp(ByVal ac As AxisControl, ByVal e As MouseEventArgs)
    Me.ExecuteMouseUp(New MouseEventArgs(e.Button, e.Clicks, Me.ToGlobalX(ac, e.X), Me.ToGlobalY(ac, e.Y), e.Delta))
  End Sub

  ''' <summary>
  ''' Converts an axis-control x into the space where the control is placed by adding ac.Left: with
  ''' ac.Left 120 and acx 5 the result is 125.
  ''' </summary>
  Friend Function ToAxisX(ByVal ac As AxisControl, ByVal acx As Integer) As Integer
    ToAxisX = acx + ac.Left
  End Function

  Friend Function ToAxisY(ByVal ac As AxisControl, ByVal acy As Integer) As Integer
    ToAxisY = acy + ac.Top
  End Function

  Friend Function ToAxisRect(ByVal ac As AxisControl, ByVal acRect As Rectangle) As Rectangle
    ToAxisRect = New Rectangle(Me.ToAxisX(ac, acRect.X), Me.ToAxisY(ac, acRect.Y), acRect.Width, acRect.Height)
  End Function

  ''' <summary>
  ''' Adds the panMain, panAxes and axis-control offsets to reach this control's coordinates: with
  ''' offsets 0, 10 and 120 and acx 5 the result is 135.
  ''' </summary>
  Friend Function ToGlobalX(ByVal ac As AxisControl, ByVal acx As Integer) As Integer
    ToGlobalX = acx + Me.panMain.Left + Me.panAxes.Left + ac.Left
  End Function

  Friend Function ToGlobalY(ByVal ac As AxisControl, ByVal acy As Integer) As Integer
    ToGlobalY = acy + Me.panMain.Top + Me.panAxes.Top + ac.Top
  End Function

  Friend Function ToGlobalRect(ByVal ac As AxisControl, ByVal acRect As Rectangle) As Rectangle
    ToGlobalRect = New Rectangle(Me.ToGlobalX(ac, acRect.X), Me.ToGlobalY(ac, acRect.Y), acRect.Width, acRect.Height)
  End Function

#End Region ' mousehandling

#Region "filtering"

  ''' <summary>
  ''' Opens a filter batch; while _bools(Bools.AxisSliding) is set, top and bottom changes refilter
  ''' only in real-time mode.
  ''' </summary>
  Friend Sub OnBeginFilter()
    Me._bools(Bools.AxisSliding) = True
  End Sub

  ''' <summary>
  ''' Returns True when any line's visibility changed. Unspecified rechecks every line against every
  ''' axis. A narrowing operation checks only the visible lines, and only against ax when one is
  ''' given. The widening operations, TopButtonUp and BottomButtonDown, check only the hidden lines.
  ''' </summary>
  Friend Function OnEndFilter(Optional ByVal ax As Axis = Nothing, Optional ByVal filterOp As FilterOperation = FilterOperation.Unspecified) As Boolean 'If rtf (and not isinbatch) add/remove lines  raise event and reset vis indecies.
    Me._bools(Bools.AxisSliding) = False
    ' Returns without raising AfterFilter or changing visibility when _bools(Bools.Filter) is off or the
    ' operation is NoChange.
    If Not Me._bools(Bools.Filter) OrElse filterOp = FilterOperation.NoChange Then Return False  'false if no changeToLineVis

    Dim lineVisChanged As Boolean = False
    Dim lineSelChanged As Boolean = False
    ' Widening can only reveal lines and narrowing can only hide them, so each case scans just the
    ' lines that could change.
    Dim filterWidened As Boolean = (filterOp = FilterOperation.TopButtonUp OrElse filterOp = FilterOperation.BottomButtonDown)

    'If One or more axes range changed, a top changed, or a bottom changed update all lines
    If filterOp = FilterOperation.Unspecified Then

      For Each l As Line In Me._allLines
        Dim notSuppressed = True
        For Each axc As Axis In Me._axes
          notSuppressed = l.WantVisible AndAlso axc.IsInVisibleRange(l)
          If Not notSuppressed Then Exit For
        Next axc

        ' Only lines whose computed state differs from l(True) are touched. A hidden line also
        ' loses its selection, and _selLine is cleared if it pointed at that line.
        If notSuppressed <> l(True) Then
          If notSuppressed Then
            Me._visLines.SimpleInsert(l)
            Me.InsertCachedPoint(l)
          Else
            If Me._visLines.SimpleRemove(l) Then
              Me.RemoveCachedPoint(l)
              If Me._selLines.SimpleRemove(l) Then
                If Me._selLine Is l Then Me._selLine = Nothing
                lineSelChanged = True
              End If
            End If
          End If
          lineVisChanged = True
        End If
      Next l
      'If a bottom or top count changed travese all viswanted lines and remove if also out of range
    ElseIf Not filterWidened Then
      Dim c As Integer = 0

      ' Runs backwards because lines are removed from _visLines while it is indexed.
      For c = Me._visLines.Count - 1 To 0 Step -1
        Dim l As Line = Me._visLines(c)
        Dim notSuppressed = l.WantVisible
        If notSuppressed Then
          If ax IsNot Nothing Then
            notSuppressed = ax.IsInVisibleRange(l)
          Else
            If l.WantVisible Then
              For Each axc In Me._axes
                notSuppressed = axc.IsInVisibleRange(l)
                If Not notSuppressed Then Exit For
              Next
            End If
          End If

        End If

        If Not notSuppressed Then
          If Me._visLines.SimpleRemove(l) Then
            Me.RemoveCachedPoint(l)
            If Me._selLines.SimpleRemove(l) Then
              If Me._selLine Is l Then Me._selLine = Nothing
              lineSelChanged = True
            End If
          End If
          lineVisChanged = True
        End If
      Next

    Else 'filterOp== MOUP, MODN (only change if the list isnt all being added to it (ie change affected something))  very crude but works
      ' When every line is already visible, nothing can be added, so the scan is skipped.
      If Me._visLines.Count < Me._allLines.Count Then
        For Each l As Line In Me._allLines
          If Not Me._visLines.Contains(l) Then
            Dim notSuppressed = l.WantVisible
            If notSuppressed Then
              For Each axc In Me._axes
                notSuppressed = axc.IsInVisibleRange(l)
                If Not notSuppressed Then Exit For
              Next axc
            End If

            If notSuppressed Then
              Me._visLines.SimpleInsert(l)
              Me.InsertCachedPoint(l)
              lineVisChanged = True
            End If
          End If
        Next l
      End If
    End If

    If lineVisChanged Then Me.RebuildLines()
    Me.ResetStatusLabelContents()

    If lineSelChanged AndAlso Me.FiringSelectionEvents Then
      RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End If

    ' The axis index is -1 when no single axis triggered the filter.
    RaiseEvent AfterFilter(Me, New AxisFilterEventArgs(If(ax Is Nothing, -1, ax.Index), lineVisChanged))

    Return lineVisChanged
  End Function

  ''' <summary>
  ''' Ignored before load. A top change goes to the upper grid, and the column check skips axes that
  ''' have no grid column yet.
  ''' </summary>
  Friend Sub OnTopChanged(ByVal ax As Axis, Optional ByVal filterOp As FilterOperation = FilterOperation.Unspecified)
    If Not Me._bools(Bools.Loaded) Then Return

    ' The filter is applied at once when _bools(Bools.RealTimeFilter) is set or no OnBeginFilter batch is open.
    ' Inside a batch only the grid cell is refreshed.
    If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then Me.OnEndFilter(ax, filterOp)
    Dim ind As Integer = ax.Index
    If ind < Me.gridUpper.Columns.Count Then Me.ResetUpperGridValue(FilterRow.Top, ind)
  End Sub

  ''' <summary>
  ''' Mirror of OnTopChanged for the bottom filter, which is shown in the lower grid.
  ''' </summary>
  Friend Sub OnBottomChanged(ByVal ax As Axis, Optional ByVal filterOp As FilterOperation = FilterOperation.Unspecified)
    If Not Me._bools(Bools.Loaded) Then Return

    If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then Me.OnEndFilter(ax, filterOp)
    Dim ind As Integer = ax.Index
    If ind < Me.gridLower.Columns.Count Then Me.ResetLowerGridValue(FilterRow.Bottom, ind)
  End Sub

  ''' <summary>
  ''' Called without a filter operation, so any filter pass it runs is a full Unspecified recheck.
  ''' </summary>
  Friend Sub OnBottomTopChanged(ByVal ax As Axis)
    If Not Me._bools(Bools.Loaded) Then Return

    If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then Me.OnEndFilter(ax)
    Dim ind As Integer = ax.Index
    If ind < Me.gridLower.Columns.Count Then
      Me.ResetLowerGridValue(FilterRow.Bottom, ind)
      Me.ResetUpperGridValue(FilterRow.Top, ind)
    End If

  End Sub

  ''' <summary>
  ''' A new maximum changes the mapping from value to pixel, so every point is recomputed.
  ''' Visibility is not refiltered.
  ''' </summary>
  Friend Sub OnMaxChanged(ByVal ax As Axis)
    If Not Me._bools(Bools.Loaded) Then Return

    Me.RebuildPointCache()
    Me.RebuildLines()
    Dim ind As Integer = ax.Index
    If ind < Me.gridUpper.Columns.Count Then Me.ResetUpperGridValue(FilterRow.Max, ind)
  End Sub

  ''' <summary>
  ''' Like OnMaxChanged, but for the minimum, which is shown in the lower grid.
  ''' </summary>
  Friend Sub OnMinChanged(ByVal ax As Axis)
    If Not Me._bools(Bools.Loaded) Then Return

    Me.RebuildPointCache()
    Me.RebuildLines()
    Dim ind As Integer = ax.Index
    If ind < Me.gridLower.Columns.Count Then Me.ResetLowerGridValue(FilterRow.Min, ind)
  End Sub

  ''' <summary>
  ''' Unlike the single Min or Max changes, this one also runs the filter, subject to the same batch
  ''' rule.
  ''' </summary>
  Friend Sub OnMinMaxChanged(ByVal ax As Axis, Optional ByVal filterOp As FilterOperation = FilterOperation.Unspecified)
    If Not Me._bools(Bools.Loaded) Then Return

    If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then Me.OnEndFilter(ax, filterOp)
    Dim ind As Integer = ax.Index
    If ind < Me.gridLower.Columns.Count Then
      Me.ResetLowerGridValue(FilterRow.Min, ind)
      Me.ResetUpperGridValue(FilterRow.Max, ind)
    End If
  End Sub

  ''' <summary>
  ''' Returns Nothing when no axis control exists yet at the axis's index.
  ''' </summary>
  Friend ReadOnly Property Control(ByVal forAx As Axis) As AxisControl
    Get
      Dim ind As Integer = forAx.Index
      If ind >= Me._axisConts.Count Then Return Nothing
      Return Me._axisConts(ind)
    End Get
  End Property

#End Region 'filtering

#Region "dataMap"

  ''' <summary>
  ''' Refreshes both filter cells, with no grid-column check.
  ''' </summary>
  Friend Sub OnDataMapChanged(ByVal ax As Axis)
    If Not Me._bools(Bools.Loaded) Then Return

    Me.ResetUpperGridValue(FilterRow.Top, ax.Index)
    Me.ResetLowerGridValue(FilterRow.Bottom, ax.Index)
  End Sub

#End Region 'dataMap

#End Region 'control events

#End Region ' Attach/Detach Linkag

#Region "Overrides"

  ''' <summary>
  ''' User visibility changes and panMain auto-scroll are switched off during setup and restored in
  ''' Finally even if setup throws.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    Dim was As Boolean = Me.AllowUserToChangeLinesVisibility
    Me.AllowUserToChangeLinesVisibility = False
    Dim startAutoScroll As Boolean = Me.panMain.AutoScroll
    Me.panMain.AutoScroll = False

    Try
      Me.panAxes.Owner = Me
      Me.panMain.Owner = Me
      Me.tsItemConstant.Image = Me.CreateSolidIcon(Me._constColor)
      Me.tsItemGradient.Image = Me.CreateGradientIcon((Me._gradColor1), (Me._gradColor2))
      ' Must be set before axis graphics and caches are built; every cache method returns early
      ' while _bools(Bools.Loaded) is False.
      Me._bools(Bools.Loaded) = True

      Me.SuspendLayout()
      ' The resize handler is detached while axis graphics are inserted and repositioned, so it
      ' does not run on each intermediate layout, and it is reattached in Finally.
      RemoveHandler panAxes.Resize, AddressOf panAxes_Resize
      Try
        For Each ac In Me._axes
          Me.InsertAxisGraphics(ac.Index, False)
        Next
        Me.RepositionAll()
      Finally
        AddHandler panAxes.Resize, AddressOf panAxes_Resize
        Me.ResumeLayout()
      End Try

      ' Needs the x-location cache that RepositionAll prepares through the axis layout.
      Me.RebuildPointCache()

      'grids
      Me.ReloadGrids()

      Me.ManageRealTimeFilterBtnToolTipText()

      'colorization widgets
      Me.tscbColorAxis.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
      Me.ManageColorMenu()

      Dim tsddm As ToolStripDropDownMenu = CType(Me.tsbLineColorScheme.DropDown, ToolStripDropDownMenu)
      tsddm.ShowCheckMargin = True
      tsddm.ShowImageMargin = True
      Me.tsItemPrimary.Image = Me.CreateSolidIcon(Me._gradColor1)
      Me.tsItemSecondary.Image = Me.CreateSolidIcon(Me._gradColor2)
    Finally
      Me.panMain.AutoScroll = startAutoScroll

      Me.AllowUserToChangeLinesVisibility = was
    End Try
    ' Called last, so Load subscribers see a fully built control.
    MyBase.OnLoad(e)
  End Sub

  ''' <summary>
  ''' Stored as a bit in _bools. When False, every SelectionChanged raise in this class is
  ''' suppressed.
  ''' </summary>
  Protected Property FiringSelectionEvents() As Boolean
    Get
      Return Me._bools(Bools.FireSelectionEvents)
    End Get
    Set(ByVal value As Boolean)
      Me._bools(Bools.FireSelectionEvents) = value
    End Set
  End Property

  ''' <summary>
  ''' The handler is removed first so it is never attached twice. In gradient mode the submenu holds
  ''' the primary and secondary items; otherwise the item handles Click itself.
  ''' </summary>
  Protected Sub ManageColorMenu()
    RemoveHandler tsItemBackground.Click, AddressOf tsItemBackground_Click
    If Me.GradientBackgroundColor Then
      Me.tsItemBackground.DropDownItems.Add(tsItemPrimaryBkgnd)
      Me.tsItemBackground.DropDownItems.Add(tsItemSecondaryBkgnd)
    Else
      AddHandler tsItemBackground.Click, AddressOf tsItemBackground_Click
      Me.tsItemBackground.DropDownItems.Clear()
    End If
  End Sub

#Region "Paint"

  Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    'draw a gradient background if desired otherwise let the base class paint it

    If DrawGradientBackground(e.Graphics) Then Return
    MyBase.OnPaintBackground(e)
  End Sub

  Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
    Me.tsItemBackground.Image = Me.CreateSolidIcon(Me.BackColor)
    MyBase.OnBackColorChanged(e)
  End Sub

  ''' <summary>
  ''' Two or more axes are needed because DrawLines needs at least two points. Selected lines with
  ''' no cached points are skipped.
  ''' </summary>
  Protected Sub DrawSelectedLines(ByVal g As Graphics)
    If Me._selLines.Count = 0 OrElse Me._axes.Count < 2 Then Return

    'do lines
    For Each l In Me._selLines
      Dim pnts As Point() = Nothing
      If Me._pointCache.TryGetValue(l, pnts) Then
        Me._lPen.Color = l.Color
        Me._lPen.Width = l.Width
        g.DrawLines(Me._lPen, pnts)
      End If
    Next l
  End Sub

  ''' <summary>
  ''' Every visible line must have an entry in _pointCache, because the indexer is used directly.
  ''' The progress bar shows only when the line count exceeds DEFAULT_AXIS_WIDTH.
  ''' </summary>
  Protected Sub DrawVisibleLines(ByVal g As Graphics)
    Dim linesCnt As Integer = Me._visLines.Count

    If linesCnt = 0 OrElse Me._axes.Count < 2 Then Return

    Me.tspbGeneral.Style = ProgressBarStyle.Continuous
    Me.tspbGeneral.Visible = linesCnt > DEFAULT_AXIS_WIDTH
    Me.tspbGeneral.Minimum = 0
    Me.tspbGeneral.Maximum = linesCnt
    Me.tspbGeneral.Value = 0

    ' CInt rounds halves to even: 30 lines give 2.5, which becomes 2, so progress updates every
    ' second line. Six or fewer lines give 0 and take the plain loop.
    Dim inc As Integer = CInt(linesCnt / 12)
    If inc > 0 Then
      Dim c As Integer = 0
      For Each l In Me._visLines
        Me._lPen.Color = l.Color
        Me._lPen.Width = l.Width
        g.DrawLines(Me._lPen, Me._pointCache(l))

        If c Mod inc = 0 Then Me.tspbGeneral.Value = c
        c += 1
      Next l

    Else
      For Each l In Me._visLines
        Me._lPen.Color = l.Color
        Me._lPen.Width = l.Width
        g.DrawLines(Me._lPen, Me._pointCache(l))
      Next l
    End If
    Me.tspbGeneral.Visible = False
  End Sub

  ''' <summary>
  ''' The bar's visibility is saved and restored, because this may run right after DrawVisibleLines.
  ''' With a divisor of 15, seven or fewer lines take the loop without progress.
  ''' </summary>
  Protected Sub DrawPoints(ByVal g As Graphics)
    If Me._visLines.Count = 0 OrElse Me._axes.Count = 0 Then Return

    Dim wantVis As Boolean = Me.tspbGeneral.Visible
    Me.tspbGeneral.Visible = Me._visLines.Count > DEFAULT_AXIS_WIDTH

    Me.tspbGeneral.Minimum = 0
    Me.tspbGeneral.Maximum = Me._visLines.Count
    Me.tspbGeneral.Value = 0

    Dim inc As Integer = CInt(Me._visLines.Count / 15)
    If inc > 0 Then
      Dim c As Integer = 0
      For Each l As Line In Me._visLines
        ' The diameter is four times the line width, and the point is the ellipse's top-left
        ' corner: width 2 gives an 8-pixel circle whose corner sits on the first axis point.
        Dim d As Integer = 4 * l.Width
        Me._pBrush.Color = l.Color
        Dim pnt As Point = Me._pointCache(l)(0)
        g.FillEllipse(Me._pBrush, New Rectangle(pnt.X, pnt.Y, d, d))

        If c Mod inc = 0 Then Me.tspbGeneral.Value = c
        c += 1
      Next l
    Else
      For Each l As Line In Me._visLines
        Dim d As Integer = 4 * l.Width
        Me._pBrush.Color = l.Color
        Dim pnt As Point = Me._pointCache(l)(0)
        g.FillEllipse(Me._pBrush, New Rectangle(pnt.X, pnt.Y, d, d))
      Next l
    End If
    Me.tspbGeneral.Visible = wantVis
  End Sub

  ''' <summary>
  ''' Returns False so the base class paints a solid fill when the gradient is off, the control has
  ''' no area, or both colours are equal. Vertical mode puts SecondaryBackgroundColor at the top and
  ''' BackColor at the bottom.
  ''' </summary>
  Protected Overloads Function DrawGradientBackground(ByVal g As Graphics) As Boolean
    If Not Me.GradientBackgroundColor OrElse Me.Width <= 0 OrElse Me.Height <= 0 OrElse Me.BackColor = Me.SecondaryBackgroundColor Then
      Return False
    End If
    Dim rect As New RectangleF(0, 0, Me.Width, Me.Height)
    Using lgb As New System.Drawing.Drawing2D.LinearGradientBrush(rect, Me.SecondaryBackgroundColor, Me.BackColor, Drawing2D.LinearGradientMode.Vertical)
      g.FillRectangle(lgb, rect)
    End Using
    Return True
  End Function

#End Region 'paint

#Region "Rebuild"

  ''' <summary>
  ''' Replaces the dictionary instead of clearing it, sized for the axis count. InsertCachedAxisXLoc
  ''' uses Add, which throws on a key that is already present.
  ''' </summary>
  Protected Sub RebuildAxisXLocCache()
    If Not Me._bools(Bools.Loaded) Then Return

    Me._axisXLocCache = New Dictionary(Of Axis, Integer)(Me._axes.Count)
    For Each a As Axis In Me._axes
      Me.InsertCachedAxisXLoc(a)
    Next
  End Sub

  Protected Sub RemoveCachedAxisXLoc(ByVal ax As Axis)
    If Not Me._bools(Bools.Loaded) Then Return

    Me._axisXLocCache.Remove(ax)
  End Sub

  ''' <summary>
  ''' Stores the stem's x in axes-panel space by passing the control-local StemLocationX through
  ''' ToAxisX.
  ''' </summary>
  Protected Sub InsertCachedAxisXLoc(ByVal ax As Axis)
    If Not Me._bools(Bools.Loaded) Then Return

    Dim ac As AxisControl = Me._axisConts(ax.Index)
    Me._axisXLocCache.Add(ax, Me.ToAxisX(ac, ac.StemLocationX))
  End Sub

  Protected Sub AmmendCachedAxisXLoc(ByVal ax As Axis)
    If Not Me._bools(Bools.Loaded) Then Return

    Dim ac As AxisControl = Me._axisConts(ax.Index)
    Me._axisXLocCache(ax) = Me.ToAxisX(ac, ac.StemLocationX)
  End Sub

  ''' <summary>
  ''' Rebuilds from _visLines only, so hidden lines keep no points.
  ''' </summary>
  Protected Sub RebuildPointCache()
    ' Also skipped while _bools(Bools.LoadingData) is set.
    If Not Me._bools(Bools.Loaded) OrElse Me._bools(Bools.LoadingData) Then Return
    Me._pointCache.Clear()
    For Each l As Line In Me._visLines
      Me.InsertCachedPoint(l)
    Next l
  End Sub

  ''' <summary>
  ''' Updates arrays in place using the current x cache. It stops completely at the first line whose
  ''' array length differs from the axis-control count.
  ''' </summary>
  Protected Sub AmmendPointCache()
    If Not Me._bools(Bools.Loaded) Then Return
    For Each l As Line In Me._visLines
      Dim pnts As Point() = Me._pointCache(l)
      If Me._axisConts.Count <> pnts.Length Then Return

      For Each ac As AxisControl In Me._axisConts
        Dim ind As Integer = ac.Index
        pnts(ind).X = Me._axisXLocCache(Me._axes(ind))
        pnts(ind).Y = Me.ToAxisY(ac, ac.PositionToPixel(l.Vertices(ind)))
      Next
    Next
  End Sub

  Protected Sub RemoveCachedPoint(ByVal forLine As Line)
    If Not Me._bools(Bools.Loaded) Then Return

    Me._pointCache.Remove(forLine)
  End Sub

  ''' <summary>
  ''' The array is sized from _axes.Count, but it is filled only for as many entries as
  ''' _axisXLocCache holds, each pairing the axis x with the vertex's pixel y.
  ''' </summary>
  Protected Sub InsertCachedPoint(ByVal l As Line)
    If Not Me._bools(Bools.Loaded) Then Return

    Dim pnts As Point() = New Point(Me._axes.Count - 1) {}
    Me._pointCache(l) = pnts
    For i As Integer = 0 To Me._axisXLocCache.Count - 1
      Dim ac As AxisControl = Me._axisConts(i)
      pnts(i) = New Point(Me._axisXLocCache(Me._axes(i)), Me.ToAxisY(ac, ac.PositionToPixel(l.Vertices(i))))
    Next i
  End Sub

  Protected Sub AmmendCachedPoint(ByVal l As Line, ByVal vertInd As Integer)
    If Not Me._bools(Bools.Loaded) Then Return

    Dim ac As AxisControl = Me._axisConts(vertInd)
    Me._pointCache(l)(vertInd) = New Point(Me._axisXLocCache(Me._axes(vertInd)), Me.ToAxisY(ac, ac.PositionToPixel(l.Vertices(vertInd))))
  End Sub

  ''' <summary>
  ''' Keeps each line's vertex list aligned with the axes when an axis is removed.
  ''' InsertLineVertices does the same on insert, using 0.0 as the new value.
  ''' </summary>
  Protected Sub RemoveLineVertices(ByVal index As Integer)
    For Each l In Me._allLines
      l.Vertices.Remove(index)
    Next l
  End Sub

  Protected Sub InsertLineVertices(ByVal index As Integer)
    For Each l In Me._allLines
      l.Vertices.Insert(index, 0.0)
    Next l
  End Sub

#End Region 'rebuild

#End Region 'overrides

  ''' <summary>
  ''' Pixel y of the first axis's UpperBound in axes-panel space, or -1 when there are no axis
  ''' controls. AxisBottom does the same for LowerBound.
  ''' </summary>
  Protected ReadOnly Property AxisTop() As Integer
    Get
      If _axisConts.Count = 0 Then Return -1
      Dim ac As AxisControl = _axisConts(0)
      Return ToAxisY(ac, ac.PositionToPixel(Me._axes(0).UpperBound))
    End Get
  End Property

  Protected ReadOnly Property AxisBottom() As Integer
    Get
      If _axisConts.Count = 0 Then Return -1
      Dim ac As AxisControl = _axisConts(0)
      Return ToAxisY(ac, ac.PositionToPixel(Me._axes(0).LowerBound))
    End Get
  End Property

#Region "mouse"

  Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    MyBase.OnMouseDown(e)
    ExecuteMouseDown(e)
  End Sub

  ''' <summary>
  ''' Drag selection starts only on a left press with visible lines and axes. Points are stored in
  ''' screen coordinates because ControlPaint.DrawReversibleFrame draws in screen space.
  ''' </summary>
  Protected Sub ExecuteMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button <> Windows.Forms.MouseButtons.Left OrElse Me._visLines.Count = 0 OrElse Me._axes.Count = 0 Then Return

    Me._dragSelecting = True
    Me._dragSelInitPt = Me.PointToScreen(e.Location)
    Me._dragSelCurrPt = Me._dragSelInitPt
  End Sub

  Protected Sub ExecuteMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button <> Windows.Forms.MouseButtons.Left OrElse Not Me._dragSelecting Then Return

    ' Reversible frames invert what is beneath them, so drawing the old rectangle again erases it
    ' before the new one is drawn.
    ControlPaint.DrawReversibleFrame(GetNormalizedRectangle(Me._dragSelInitPt, Me._dragSelCurrPt), Me.BackColor, FrameStyle.Dashed)
    Me._dragSelCurrPt = Me.PointToScreen(e.Location)
    ControlPaint.DrawReversibleFrame(GetNormalizedRectangle(Me._dragSelInitPt, Me._dragSelCurrPt), Me.BackColor, FrameStyle.Dashed)

  End Sub

#End Region 'mouse

End Class
