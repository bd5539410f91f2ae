Imports System.ComponentModel

Partial Public Class ParallelCoordinateControl
    Inherits UserControl

#Region "Protected Methods"
    Protected Sub ExecuteMouseUp(ByVal e As MouseEventArgs)
        ' A nonzero axis count converts to True, so only left-button releases over a chart with at
        ' least one axis are handled.
        If e.Button = MouseButtons.Left AndAlso _axes.Count Then
            'The drag selection box is completed, so this last drawing has to show up.
            'The only way this can be accomplished is to redraw the final dragged
            'selection box. This is done by drawing a Reversible frame hollow box around
            'wherever the bounds of the drag selection box would have encompassed; the
            'frame probably is going to have to be smaller depending upon what parent 
            'container this control resides in.
            'NOTE: This whole rigmarole has to be done only because the HatchBrush brush is 
            'something which just will not draw when the parent container is the Screen 
            'itself. To get around that problem, a Frame Style of Dashed has to be used 
            'instead (for that whole drag represented rectangle that comes next in the 
            'future). When the previous code block executed, the frame had to simply be
            'erased by redrawing it.

            Dim idxAxisHeaderClicked As Integer
            ' Returns the clicked axis index, or -1 when the release was not on an axis header.
            idxAxisHeaderClicked = DoHeaderClickCheck(e)

            'The mouse up event on the control should raise the mouse up event on an
            'axis header, if applicable.
            If idxAxisHeaderClicked >= 0 Then 'Will now be at least 0, or -1 if not.
                Dim arg As New AxisEventArgs(idxAxisHeaderClicked)

                RaiseEvent AxisHeaderClicked(Me, arg)

            ElseIf _visLines.Count Then
                Dim changed As Boolean = False

                ' Without Ctrl held the old selection is cleared first, so clearing alone counts
                ' as a change even when the click or drag then selects nothing. With Ctrl the old
                ' selection stays and clicked lines toggle.
                If (ModifierKeys And Keys.Control) = 0 Then
                    changed = _selLines.Count > 0
                    OnClearSelection(False)
                End If

                _dragSelecting = False
                _dragSelCurrPt = PointToScreen(e.Location)

                ' Equal press and release points mean a plain click. Both points are in screen
                ' coordinates because DrawReversibleFrame works in screen coordinates; they are
                ' turned back into client coordinates before hit testing.
                If _dragSelCurrPt <> _dragSelInitPt Then
                    ' Drawing the same reversible frame a second time restores the screen, which
                    ' erases the last box drawn while dragging.
                    ControlPaint.DrawReversibleFrame(GetNormalizedRectangle(_dragSelCurrPt, _dragSelInitPt), BackColor, FrameStyle.Dashed)

                    If _dragSelCurrPt <> _dragSelInitPt Then
                        'Convert to client coordinates
                        Dim pt1 As Point = PointToClient(_dragSelInitPt)
                        Dim pt2 As Point = PointToClient(_dragSelCurrPt)

                        'Capture the normalized rectangle of this drag selection box.
                        Dim rect As Rectangle = GetNormalizedRectangle(pt2, pt1)

                        'Only if one or more selected will this statement return true.
                        changed = changed Or SelectAllInBox(rect) > 0
                    End If
                Else
                    changed = changed Or DoSinglePointSelection(e)
                End If

                ' The selection helpers below are called with raiseEvents False, so this is the
                ' single SelectionChanged for the whole mouse-up. It fires only if something was
                ' cleared, selected or deselected.
                If changed AndAlso FiringSelectionEvents Then
                    RaiseEvent SelectionChanged(Me, EventArgs.Empty)
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ExecuteMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ExecuteMouseMove(e)
    End Sub
#End Region

#Region "Color-Changing Functions"
    ''' <summary>
    ''' Applies a rainbow color scheme to all lines.
    ''' </summary>
    ''' <param name="forAxis">The axis whose position value to use to color by.</param>
    Private Sub ApplyRainbowColorScheme(ByVal forAxis As Axis, Optional ByVal fullRange As Boolean = False)
        If forAxis Is Nothing Then
            Exit Sub
        End If

        Dim wasFiring As Boolean = Me.FiringColorChangedEvent
        ' The flag is switched off for the recolouring loop and restored in Finally, so an
        ' exception cannot leave it off.
        Me.FiringColorChangedEvent = False

        Try
            Dim tp As Double
            Dim bm As Double

            tp = forAxis.Top
            bm = forAxis.Bottom

            If fullRange Then
                tp = forAxis.UpperBound
                bm = forAxis.LowerBound
            End If

            Dim idx As Integer = forAxis.Index
            ' When tp equals bm the scale stays 1 to avoid dividing by zero, so ptnt is just the
            ' distance from bm.
            Dim tpbm As Double = 1.0
            If tp <> bm Then
                ' Maps bm..tp onto 0..6 for the six colour bands. For example, with bm = 0 and tp
                ' = 12, a vertex of 3 gives ptnt 1.5 and Color(255, 191, 0).
                tpbm = 6.0 / (tp - bm)
            End If

            For Each ln As Line In _allLines
                'Change the color for this line.
                Dim ptnt As Double = (ln.Vertices(idx) - bm) * tpbm

                ' Each band's formula keeps every component within 0..255, so FromArgb never
                ' throws. Values below bm fall to Red and values above tp fall to Purple.
                Select Case ptnt
                    Case Is <= 0
                        ln.Color = Color.Red
                    Case Is <= 2
                        ln.Color = Color.FromArgb(255, CInt(ptnt / 2 * 255), 0)
                    Case Is <= 3
                        ln.Color = Color.FromArgb(CInt((3 - ptnt) * 255), 255, 0)
                    Case Is <= 4
                        ln.Color = Color.FromArgb(0, CInt((4 - ptnt) * 255), CInt((ptnt - 3) * 255))
                    Case Is <= 5
                        ' Blue fades from 255 at 4 to 128 at 5, because CInt rounds 127.5 to the
                        ' even 128.
                        ln.Color = Color.FromArgb(0, 0, CInt((3 - ptnt / 2) * 255))
                    Case Is <= 6
                        ' Red climbs from 0 at 5 to 128 at 6 while blue stays at 127.
                        ln.Color = Color.FromArgb(CInt((ptnt - 5) / 2 * 255), 0, 127)
                    Case Else
                        ln.Color = Color.Purple
                End Select
            Next
        Finally
            Me.FiringColorChangedEvent = wasFiring
        End Try
    End Sub

    ''' <summary>
    ''' Applies the constant color scheme to all lines.
    ''' </summary>
    Private Sub ApplyConstColorScheme()
        Dim wasFiring As Boolean = Me.FiringColorChangedEvent
        Me.FiringColorChangedEvent = False

        Try
            For Each ln As Line In _allLines
                ln.Color = _constColor
            Next
        Finally
            Me.FiringColorChangedEvent = wasFiring
        End Try
    End Sub

    ''' <summary>
    ''' Applies the gradient color scheme to all lines.
    ''' </summary>
    ''' <param name="forAxis">The axis whose position value to use to color by.</param>
    Private Sub ApplyGradientColorScheme(ByVal forAxis As Axis, Optional ByVal fullRange As Boolean = False)
        If forAxis Is Nothing Then
            Exit Sub
        End If

        Dim wasFiring As Boolean = Me.FiringColorChangedEvent
        Me.FiringColorChangedEvent = False

        Dim tp As Double = forAxis.Top
        Dim bm As Double = forAxis.Bottom

        If fullRange Then
            tp = forAxis.UpperBound
            bm = forAxis.LowerBound
        End If

        Dim idx As Integer = forAxis.Index
        Dim tpbm As Double = If(tp <> bm, tp - bm, 1.0)

        Try
            For Each ln As Line In _allLines
                ' pct is 1 at tp, which gives _gradColor1, and 0 at bm, which gives _gradColor2.
                ' For example, pct 0.25 with R values 200 and 40 gives 50 + 30 = 80.
                Dim pct As Double = Math.Min(Math.Max((ln.Vertices(idx) - bm) / tpbm, 0.0), 1.0)
                Dim invPct As Double = 1 - pct

                ln.Color = Color.FromArgb(CByte(_gradColor1.R * pct + _gradColor2.R * invPct), _
                                              CByte(_gradColor1.G * pct + _gradColor2.G * invPct), _
                                              CByte(_gradColor1.B * pct + _gradColor2.B * invPct))
            Next
        Finally
            Me.FiringColorChangedEvent = wasFiring
        End Try
    End Sub

#End Region

#Region "Selection Private Methods"
    Private Function DoHeaderClickCheck(ByVal e As MouseEventArgs) As Integer
        Dim xAxisHeaderClickLoc As Integer = e.X
        Dim yAxisHeadersClickLoc As Integer = e.Y
        Dim clickedOnAxis As AxisControl = Nothing
        Dim idxAxisHeaderClicked As Integer

        'Is there any axis control drawn in the first place?
        clickedOnAxis = _axisConts.FirstOrDefault

        ' All axis controls are added to panAxes, so the first one is enough to find the parent
        ' chain shared by every axis.
        If clickedOnAxis Is Nothing Then
            'No drawn axes, therefore no axis control exists that has not been clicked.
            'Small optimization here.
            idxAxisHeaderClicked = -1
            Return (idxAxisHeaderClicked)
        End If

        'First, convert points of this control to the panel axes (holds axis controls) 
        'coordinate system.
        Dim parnt As Control = clickedOnAxis.Parent 'An axis control's immediate parent

        ' This relies on the axis controls being nested inside Me. Subtracting each ancestor's
        ' Left and Top moves the click into panAxes coordinates. panAxes.Left already carries the
        ' scroll offset, so scrolling is accounted for.
        While parnt IsNot Me
            'This loop goes through all parents that reside for the current control
            'until this control is found.
            xAxisHeaderClickLoc -= parnt.Left
            yAxisHeadersClickLoc -= parnt.Top
            parnt = parnt.Parent 'Start climbing going from parent to parent......
        End While

        'Now find the axis whose horizontal extent contains the x coordinate, that is
        'the axis on top of which the mouse button was released.
        clickedOnAxis = _axisConts.FirstOrDefault(Function(axc) xAxisHeaderClickLoc >= axc.Left AndAlso xAxisHeaderClickLoc < axc.Right)

        ' The search treats Right as exclusive, so a point on the shared edge of two adjacent axes
        ' matches only the right-hand one. IsPointInLabel then gets coordinates relative to the
        ' axis itself.
        If clickedOnAxis Is Nothing Then
            'User did not click on any axis, regardless of the (valid) y coordinate.
            idxAxisHeaderClicked = -1
            Return (idxAxisHeaderClicked)
        End If

        'Make sure the point is on the header of that axis.
        If clickedOnAxis.IsPointInLabel(xAxisHeaderClickLoc - clickedOnAxis.Left, yAxisHeadersClickLoc - clickedOnAxis.Top) Then
            'The user clicked somewhere on the header of an axis. 
            'Since this coordinate system is the same as that of the real axes coordinate 
            'system, all that has to be done is just get the index of the clickedOnAxis axis.
            idxAxisHeaderClicked = clickedOnAxis.Index
            Return (idxAxisHeaderClicked)
        End If

        idxAxisHeaderClicked = -1
        Return (idxAxisHeaderClicked)
    End Function

    Private Function DoSinglePointSelection(ByVal e As MouseEventArgs) As Boolean
        Dim retVal As Boolean
        Dim mainTop As Integer = panMain.Top

        If e.Y > mainTop + panAxes.Bottom OrElse e.Y < mainTop + panAxes.Top Then
            'The Y position of the mouse is outside the bounds of the actual
            'axes, which is really what we care about, unless of course
            'the coordinates specifically refer to the lines' plotting area
            Return (False)
        End If

        ' Requires at least one axis control; the caller only gets here when axes exist.
        Dim fstAxis As AxisControl = _axisConts(0)
        Dim lstAxis As AxisControl = _axisConts(_axisConts.Count - 1)

        If e.X > ToAxisX(lstAxis, lstAxis.StemLocationX) OrElse _
            e.X < ToAxisX(fstAxis, fstAxis.StemLocationX) Then
            'The X position of the mouse is totally to the right of the rightmost 
            'column header or totally to the left of the leftmost column header. 
            Return (False)
        End If

        retVal = False

        ' Axes are scanned left to right. A click within 1 pixel of a stem toggles lines on that
        ' axis only. Otherwise the first stem to the right of the click closes the segment that
        ' holds it. Index - 1 stays at 0 or above because clicks left of the first stem were
        ' rejected above, and Index must match the position in _axisConts.
        For Each acCont As AxisControl In _axisConts
            Dim xPos As Integer

            xPos = ToGlobalX(acCont, acCont.StemLocationX())

            ' Both SelectLines overloads toggle: a line that is already selected is deselected.
            If Math.Abs(xPos - e.X) <= 1 Then
                'The click was specifically directly on the way to select lines if
                'between this axis and the one previous, where only the one axis is
                'specified
                retVal = retVal Or SelectLines(acCont, e.Y, False) > 0

                Exit For
            ElseIf xPos > e.X Then
                'The point clicked on is between this axis and the one before it
                retVal = retVal Or SelectLines(_axisConts(acCont.Index - 1), acCont, e.X, e.Y, False) > 0

                Exit For
            End If
        Next

        Return (retVal)

    End Function

    Private Function SelectAllInBox(ByVal box As Rectangle) As Integer
        'Will grab all axes that have elements within the drag box the lines. Seeing what lines cross 
        'through the box grabbed will have to be done for every execution of Me that 
        'occurs that is between (or bounded by) these two axes.
        Dim idxLoAxis As Integer = -1
        Dim idxHiAxis As Integer = -1
        Dim scrollXOffset As Integer = panMain.AutoScrollPosition.X

        For groupCtr As Integer = 0 To _axisConts.Count - 1
            'Find the first axis whose bounds contains any part of the box, starting from
            'the left and moving right.
            Dim acCont As AxisControl = _axisConts(groupCtr)
            Dim bnds As Rectangle = acCont.Bounds

            ' AutoScrollPosition.X is zero or negative, so adding it shifts each axis's bounds by
            ' the scrolled amount to line them up with the box.
            bnds.Offset(New Point(scrollXOffset, 0))

            Dim xPos As Integer = ToGlobalX(acCont, acCont.StemLocationX())

            If idxLoAxis = -1 Then
                'Because a major column header is acCont and the found box is overlapping
                'or bounded somewhere within the left side of acCont, then found box (lower)
                'has to be between the next major (left) column. If the found lower box 
                'is before acCont's center, then it must lie between acCont and 
                'the major column header directly on the left (which is one column before). 
                'Otherwise the lower box must be between acCont and the major column header 
                'that is directly on the right (which is two columns after).
                If Not box.IntersectsWith(bnds) Then
                    Continue For
                End If

                ' The low axis is the first axis the box touches. If the box starts left of that
                ' axis's stem, the segment from the previous axis is included too, clamped at 0.
                ' For example, a box touching axis 2 first, left of its stem, and ending past the
                ' stem of axis 3 inside axis 3 gives lo 1 and hi 4, so segments 1-2, 2-3 and 3-4
                ' are tested.
                idxLoAxis = If(box.Left < xPos, Math.Max(groupCtr - 1, 0), groupCtr)
            End If

            ' The high axis is the first one, from lo onward, whose right edge lies beyond the
            ' box. If the box reaches past its stem, the next axis is included, clamped at the
            ' last one.
            If idxLoAxis <> -1 AndAlso box.Right < bnds.Right Then
                'Now go from the right end of the found box to the left beginning looking
                'for the first major (right) column containing an starting box that is also 
                'partially contained in it. The righmost column is this one, but it is 
                'that other column that contains an starting box needs to be found.
                idxHiAxis = If(box.Right > xPos, Math.Min(groupCtr + 1, _axisConts.Count - 1), groupCtr)
                Exit For
            End If
            'Move on to next axis
        Next

        If idxLoAxis <> -1 AndAlso idxHiAxis = -1 Then
            idxHiAxis = _axisConts.Count - 1
        End If

        ' When no axis meets the box, both indices stay -1 and the overload returns 0.
        Return (SelectAllInBox(box, idxLoAxis, idxHiAxis))
    End Function

    Private Function SelectAllInBox(ByVal box As Rectangle, ByVal loAx As Integer, ByVal hiAx As Integer) As Integer
        ' Equal indices leave no segment between two axes to test.
        If loAx = hiAx Then
            Return (0)
        End If

        'Will select all lines that cross through the found box
        Dim slcCount As Integer = 0

        'The left-most (lower) and right-most (upper) are already controlled. Here the must be something in between, looking for the all the lines
        'that intersect the drawn rectangle. Alas, there is no way to check for these lines through
        'a region search or the like, so just looping with the seemingly slow method of having to 
        'check every line. That is what needed to happen all along, so count your blessings.
        For Each ln As Line In _visLines

            ' A line is tested in every segment from loAx to hiAx. Box selection only ever
            ' selects; it never deselects.
            For grCtrA As Integer = loAx To hiAx - 1
                'Since the ln element is ALREADY visible according to this control, then only
                'is where each element that makes up ln has to be tested, because it may or may NOT be visible.
                Dim axCont1 As AxisControl = _axisConts(grCtrA)
                Dim axCont2 As AxisControl = _axisConts(grCtrA + 1)
                Dim goX1 As Integer = ToGlobalX(axCont1, axCont1.StemLocationX)
                Dim goX2 As Integer = ToGlobalX(axCont2, axCont2.StemLocationX)
                Dim goY1 As Integer = ToGlobalY(axCont1, axCont1.PositionToPixel(ln.Vertices(axCont1.Index)))
                Dim goY2 As Integer = ToGlobalY(axCont2, axCont2.PositionToPixel(ln.Vertices(axCont2.Index)))

                'See if the coordinates of some part of the line intersect with any part
                'of the box.
                If LineIntersectsRect(New Point(goX1, goY1), New Point(goX2, goY2), box) Then
                    If OnSelectLine(ln, False) Then
                        slcCount += 1
                    End If
                End If
            Next
        Next

        Return (slcCount)
    End Function

    Private Shared Function LineIntersectsRect(ByVal p1 As Point, ByVal p2 As Point, ByVal r As Rectangle) As Boolean
        ' The four edge tests catch segments that cross the border. The Contains checks catch
        ' segments lying entirely inside the box, which cross no edge.
        Return LineIntersectsLine(p1, p2, New Point(r.X, r.Y), New Point(r.Right, r.Y)) _
            OrElse LineIntersectsLine(p1, p2, New Point(r.Right, r.Y), New Point(r.Right, r.Bottom)) _
            OrElse LineIntersectsLine(p1, p2, New Point(r.Right, r.Bottom), New Point(r.X, r.Bottom)) _
            OrElse LineIntersectsLine(p1, p2, New Point(r.X, r.Bottom), New Point(r.X, r.Y)) _
            OrElse r.Contains(p1) OrElse r.Contains(p2)
    End Function

    Private Shared Function LineIntersectsLine(ByVal l1p1 As Point, ByVal l1p2 As Point, _
        ByVal l2p1 As Point, ByVal l2p2 As Point) As Boolean

        'source: http://www.faqs.org/faqs/graphics/algorithms-faq/, Subject 1.03
        'This is actually a pretty nice article
        'the line-segment that are being determined for intersection those with a length of 
        'zero, but it pays to be safe when compared to the cost........after all this is a machine 
        'program and the inputs are floating point numbers
        Dim d As Single = (l2p2.Y - l2p1.Y) * (l1p2.X - l1p1.X) - (l2p2.X - l2p1.X) * (l1p2.Y - l1p1.Y)

        ' d is zero for parallel or collinear segments, including zero-length ones, and these
        ' report no intersection.
        If d = 0 Then
            Return (False)
        End If

        Dim n_b As Single = (l2p2.X - l2p1.X) * (l1p1.Y - l2p1.Y) - (l2p2.Y - l2p1.Y) * (l1p1.X - l2p1.X)
        Dim n_a As Single = (l1p2.X - l1p1.X) * (l1p1.Y - l2p1.Y) - (l1p2.Y - l1p1.Y) * (l1p1.X - l2p1.X)
        ' ua and ub are the positions of the crossing along each segment. For (0,0)-(10,10)
        ' against (0,10)-(10,0): d = -200 and n_a = n_b = -100, so ua = ub = 0.5.
        Dim ub As Single = n_b / d
        Dim ua As Single = n_a / d

        ' Both parameters must lie within 0..1 for the crossing to fall on both segments;
        ' endpoints count.
        Return (0 <= ub AndAlso ub <= 1 AndAlso 0 <= ua AndAlso ua <= 1)
    End Function


#End Region

#Region "GUI Control Private methods"

    ''' <summary>
    ''' Any drag direction gives a non-negative width and height. For example, (50,10) and (20,40)
    ''' give X 20, Y 10, width 30, height 30.
    ''' </summary>
    Private Function GetNormalizedRectangle(ByVal pt1 As Point, ByVal pt2 As Point) As Rectangle
        Dim rectTopLeft As Point
        Dim rectBotRight As Point

        'Determine the top left point and the bottom right point. The code just has to
        'do a little something different for each of the four possible location
        'combinations of the initial point verses the current point on the zero
        'inclusion line.
        rectTopLeft = New Point(Math.Min(pt1.X, pt2.X), Math.Min(pt1.Y, pt2.Y))
        rectBotRight = New Point(Math.Max(pt1.X, pt2.X), Math.Max(pt1.Y, pt2.Y))

        'Capture the normalized rectangle of this drag selection box.
        Return New Rectangle(rectTopLeft.X, rectTopLeft.Y, rectBotRight.X - rectTopLeft.X, _
                             rectBotRight.Y - rectTopLeft.Y)
    End Function

    Private Sub ResetStatusLabelContents()
        ' Runs only while _bools(Bools.Loaded) is True. The same guard is used by
        ' ReloadGrids and the axis insert and remove routines.
        If _bools(Bools.Loaded) = False Then
            Exit Sub
        End If

        Dim apOS As Point = panMain.AutoScrollPosition

        panMain.SuspendLayout()

        Try
            labAxesData.Text = _axes.Count.ToString
            labTotalData.Text = _allLines.Count.ToString
            labVisibleData.Text = _visLines.Count.ToString
            labSelectedData.Text = _selLines.Count.ToString
        Finally
            ' AutoScrollPosition reads back negative but is set with positive values, hence the
            ' negation to keep the scroll where it was.
            panMain.AutoScrollPosition = New Point(-apOS.X, -apOS.Y)
            panMain.ResumeLayout(False)
        End Try
    End Sub

    Private Sub ResetColorSchemeMenuItemChecks()
        Dim currentItem As ToolStripMenuItem = Nothing

        Select Case _currScheme
            Case ColorSchemes.Rainbow
                currentItem = tsItemRainbow
            Case ColorSchemes.Constant
                currentItem = tsItemConstant
            Case ColorSchemes.Gradient
                currentItem = tsItemGradient
        End Select

        ResetColorSchemeMenuItemChecks(currentItem)
    End Sub

    Private Sub ResetColorSchemeMenuItemChecks(ByVal current As ToolStripMenuItem)
        For Each itm As ToolStripMenuItem In tsbLineColorScheme.DropDownItems
            ' Exactly one item ends up checked. When the scheme matches no item, current is
            ' Nothing and all items are unchecked.
            itm.Checked = (itm Is current)
        Next
    End Sub

    Private Sub ManageGradientSubitems()
        ' The items are cleared before being re-added, so repeated calls never duplicate them. The
        ' Primary and Secondary entries exist only under the gradient scheme.
        tsItemGradient.DropDownItems.Clear()

        If _currScheme <> ColorSchemes.Gradient Then
            Exit Sub
        End If

        Dim grdItms As ToolStripItemCollection = tsItemGradient.DropDownItems

        grdItms.Add(tsItemPrimary)
        grdItms.Add(tsItemSecondary)
    End Sub

    ''' <summary>
    ''' In reality this handles when the form host of Me changes.
    ''' </summary>
    Private Sub parent_ParentChanged(ByVal sender As Object, _
        ByVal args As EventArgs) Handles myPrntForm.ParentChanged

        '...or this is called when the form containing Me becomes an MDI child
        'of something.
        myMDIPrntForm = myPrntForm.MdiParent
    End Sub

    Private Sub AddChildControlHandlers(ByVal child As Control)
        AddHandler child.Enter, AddressOf anyChild_Enter
        AddHandler child.GotFocus, AddressOf anyChild_GotFocus
        AddHandler child.LostFocus, AddressOf anyChild_LostFocus

        For Each ctl As Control In child.Controls
            AddChildControlHandlers(ctl)
        Next
    End Sub

    Private Sub RemoveChildControlHandlers(ByVal child As Control)
        RemoveHandler child.Enter, AddressOf anyChild_Enter
        RemoveHandler child.GotFocus, AddressOf anyChild_GotFocus
        RemoveHandler child.LostFocus, AddressOf anyChild_LostFocus

        For Each ctl As Control In child.Controls
            RemoveChildControlHandlers(ctl)
        Next
    End Sub

    Private Sub control_ParentChanged(ByVal sender As Object, _
        ByVal args As EventArgs) Handles myPrntControl.ParentChanged, Me.ParentChanged

        Dim prnt As Form = ParentForm

        If prnt Is Nothing Then
            ' Without a form, the topmost control is tracked so that its ParentChanged, handled
            ' above, fires when the chain is later attached to something. Once a form is found,
            ' the form and its MDI parent are tracked instead.
            myPrntControl = TopmostParent(Nothing)
            myPrntForm = Nothing
            myMDIPrntForm = Nothing
        Else
            myPrntControl = Nothing
            myPrntForm = prnt
            myMDIPrntForm = prnt.MdiParent
        End If

    End Sub

    ''' <summary>
    ''' Returns the outermost ancestor of ofCont, or Me when called with Nothing. Recursion depth
    ''' equals the nesting depth.
    ''' </summary>
    Private Function TopmostParent(Optional ByVal ofCont As Control = Nothing) As Control
        If ofCont Is Nothing Then
            ofCont = Me
        End If

        If ofCont.Parent Is Nothing Then
            'Me cannot have an immediate control parent unless a form is its ultimate parent then.
            Return (ofCont)
        End If

        Return TopmostParent(ofCont.Parent)

    End Function

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Disposed

        ' Unhooking PropertyChanged stops Axis objects that outlive the control from holding it
        ' through their handlers or calling into it after disposal.
        For Each ax As Axis In _axes
            RemoveHandler ax.PropertyChanged, AddressOf axis_PropertyChanged
        Next

        myPrntForm = Nothing
        myMDIPrntForm = Nothing
        myPrntControl = Nothing
    End Sub
#End Region

#Region "Axis and their component controls' management"

    Private Sub ResetAllGridValues()
        ResetLowerGridValues()
        ResetUpperGridValues()
    End Sub

    Private Sub ResetLowerGridValues()
        For c As Integer = 0 To _axes.Count - 1
            ResetLowerGridValue(FilterRow.Bottom, c)
            ResetLowerGridValue(FilterRow.Min, c)
        Next
    End Sub

    Private Sub ResetLowerGridValues(ByVal col As Integer)
        ResetLowerGridValue(FilterRow.Bottom, col)
        ResetLowerGridValue(FilterRow.Min, col)
    End Sub

    ''' <summary>
    ''' Lower grid row 0 shows Bottom and row 1 shows LowerBound. Any other row is ignored.
    ''' </summary>
    Private Sub ResetLowerGridValue(ByVal row As Integer, ByVal col As Integer)
        Dim theAxis As Axis = _axes(col)

        If row = FilterRow.Min Then
            SetLowerGridValue(row, col, theAxis.InnerString(theAxis.LowerBound))
        ElseIf row = FilterRow.Bottom Then
            SetLowerGridValue(row, col, theAxis.InnerString(theAxis.Bottom))
        End If
    End Sub

    Private Sub SetLowerGridValue(ByVal row As Integer, ByVal col As Integer, ByVal val As String)
        Dim theAxis As Axis = _axes(col)

        ' The handler is detached so writing the value does not reach gridLower_CellValueChanged.
        ' Removing twice drops up to two subscriptions, and the Finally adds one back.
        For ctr As Integer = 0 To 1
            RemoveHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        Next

        Try
            gridLower.Item(col, row).Value = val
        Finally
            AddHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        End Try
    End Sub

    Private Sub ResetUpperGridValues()
        For c As Integer = 0 To _axes.Count - 1
            ResetUpperGridValue(FilterRow.Max, c)
            ResetUpperGridValue(FilterRow.Top, c)
        Next
    End Sub

    Private Sub ResetUpperGridValues(ByVal col As Integer)
        ResetUpperGridValue(FilterRow.Max, col)
        ResetUpperGridValue(FilterRow.Top, col)
    End Sub

    ''' <summary>
    ''' Upper grid row 0 shows UpperBound and row 1 shows Top, so the outer bounds sit in the
    ''' outermost rows of the two grids.
    ''' </summary>
    Private Sub ResetUpperGridValue(ByVal row As Integer, ByVal col As Integer)
        Dim theAxis As Axis = _axes(col)

        If row = FilterRow.Max Then
            SetUpperGridValue(row, col, theAxis.InnerString(theAxis.UpperBound))
        ElseIf row = FilterRow.Top Then
            SetUpperGridValue(row, col, theAxis.InnerString(theAxis.Top))
        End If
    End Sub

    Private Sub SetUpperGridValue(ByVal row As Integer, ByVal col As Integer, ByVal val As String)
        Dim theAxis As Axis = _axes(col)


        For ctr As Integer = 0 To 1
            RemoveHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
        Next

        Try
            gridUpper.Item(col, row).Value = val
        Finally
            AddHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
        End Try
    End Sub

    Private Sub ReloadGrids()
        'Do to the complexity of this routine, start by disallowing reentrancy for drawing
        'these structures when it is not yet time to do so.
        If _bools(Bools.Loaded) = False Then
            Exit Sub
        End If

        ' The change handlers stay detached for the whole refresh and are re-attached in Finally
        ' even if a reset throws.
        For conv As Integer = 0 To 1
            RemoveHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
            RemoveHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        Next

        Try
            ResetAllGridValues()
        Finally
            RemoveHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
            RemoveHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
            AddHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
            AddHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        End Try
    End Sub

#Region "Axis Control Management"
    Private Sub InsertAxisGraphics(ByVal index As Integer, Optional ByVal reposition As Boolean = True)
        If _bools(Bools.Loaded) = False Then
            Exit Sub
        End If

        'Assume that the given axis is already been added to Me.Axes prior to using it
        'here.
        Dim axs As Axis = _axes(index)

        ' Order matters: InsertGridColumns reads _axisConts(index).Width, so the axis control must
        ' exist first. The axis must already sit in _axes at index.
        InsertAxisControl(index)
        InsertColorableAxis(index)
        InsertGridColumns(index)
        InsertCachedAxisXLoc(axs)

        ' Pass False when inserting several axes, then reposition once at the end.
        If reposition Then
            RepositionAll()
        End If

    End Sub

    Private Sub RemoveAxisGraphics(ByVal index As Integer, Optional ByVal reposition As Boolean = True)
        If _bools(Bools.Loaded) = False Then
            Exit Sub
        End If

        'Assume that the given axis is still in Me.Axes prior to using it
        'here.
        Dim axs As Axis = _axes(index)

        ' The axis must still be in _axes at index, because it is read here to remove its cached x
        ' location.
        RemoveAxisControl(index)
        RemoveColorableAxis(index)
        RemoveGridColumns(index)
        RemoveCachedAxisXLoc(axs)

        If reposition Then
            RepositionAll()
        End If
    End Sub

    ''' <summary>
    ''' Index must match list position after any insert or removal. Vertices, neighbouring axis
    ''' controls, combo box items and grid columns are all looked up by it.
    ''' </summary>
    Private Sub ResetAxisIndices(Optional ByVal startIndex As Integer = 0)
        For ctr As Integer = startIndex To _axes.Count - 1
            _axes(ctr).SetIndex(ctr)
        Next
    End Sub

    Private Sub ResetLineIndices(Optional ByVal startIndex As Integer = 0)
        For lnCtr As Integer = startIndex To _allLines.Count - 1
            _allLines(lnCtr).SetIndex(lnCtr)
        Next
    End Sub

    Private Sub InsertAxisControl(ByVal index As Integer)
        Dim fmAx As Axis = _axes(index)
        Dim newAx As New AxisControl(fmAx)

        newAx.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
        newAx.Height = panAxes.ClientSize.Height
        newAx.Width = DEFAULT_AXIS_WIDTH
        newAx.Left = 0

        If index > 0 Then
            newAx.Left = _axisConts(index - 1).Right
        End If

        newAx.Top = 0

        'Move subsequent axes to the right by the width of the inserted axes.
        For c As Integer = index To _axisConts.Count - 1
            With _axisConts(c)
                .Left += newAx.Width
            End With
        Next

        ' The shift loop runs before Insert, so it moves the controls currently at index and
        ' beyond, and these end up to the right of the new control.
        _axisConts.Insert(index, newAx)
        panAxes.Controls.Add(newAx)
        panAxes.Width = _axisConts(_axisConts.Count - 1).Right
        ResetStatusLabelContents()

        AddChildControlHandlers(newAx)
    End Sub

    Private Sub InsertGridColumns(ByVal index As Integer)
        ' Columns track their axis control's width, one pixel less for the column at index 0.
        Dim nbrEndCols As Integer = If(index = 0, 1, 0)

        _bools(Bools.ValidateGrids) = False

        ' DataGridView refuses rows while it has no columns, so RowCount is set only after a
        ' column has been inserted into a grid that started empty.
        Dim upperWasEmpty As Boolean = gridUpper.Columns.Count = 0
        Dim lowerWasEmpty As Boolean = gridLower.Columns.Count = 0

        If gridUpper.Columns.Count < _axes.Count Then
            'Insert which is dependent upon # of axes controls and the count of axes
            Dim col2 As New DataGridViewTextBoxColumn
            col2.Width = _axisConts(index).Width - nbrEndCols
            col2.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridUpper.Columns.Insert(index, col2)
            If upperWasEmpty Then
                gridUpper.RowCount = 2
            End If
        Else
            'Dynamically resizing the control.
            Dim colAt As DataGridViewColumn = gridUpper.Columns(index)
            colAt.Width = _axisConts(index).Width - nbrEndCols
            colAt.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        If gridLower.Columns.Count < _axes.Count Then
            'Do the above with this grid as well
            Dim col As New DataGridViewTextBoxColumn
            col.Width = _axisConts(index).Width - nbrEndCols
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridLower.Columns.Insert(index, col)
            If lowerWasEmpty Then
                gridLower.RowCount = 2
            End If
        Else
            Dim colAt As DataGridViewColumn = gridLower.Columns(index)
            colAt.Width = _axisConts(index).Width - nbrEndCols
            colAt.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        'Add values to both grids of a column for the added axis
        gridUpper.RowCount = 2
        gridLower.RowCount = 2

        ResetLowerGridValues(index)
        ResetUpperGridValues(index)

        _bools(Bools.ValidateGrids) = True
    End Sub

    Private Sub axis_PropertyChanged(ByVal sender As Object, _
        ByVal e As PropertyChangedEventArgs)

        If _bools(Bools.Loaded) = False OrElse e.PropertyName <> "Caption" Then
            Exit Sub
        End If

        Dim axs As Axis = DirectCast(sender, Axis)

        ' Removing and re-inserting the same Axis at its Index makes the combo box show the new
        ' caption. This relies on Index matching the item's position.
        tscbColorAxis.Items.RemoveAt(axs.Index)
        tscbColorAxis.Items.Insert(axs.Index, axs)
        AdjustColorAxisDropDownWidth()
    End Sub

    Private Sub RemoveGridColumns(ByVal index As Integer)
        ' The validation handlers are detached so that any validation raised while removing
        ' columns does not reach them.
        RemoveHandler gridLower.CellValidating, AddressOf gridLower_CellValidating
        RemoveHandler gridUpper.CellValidating, AddressOf gridUpper_CellValidating

        Try
            gridUpper.Columns.RemoveAt(index)
            gridLower.Columns.RemoveAt(index)
        Finally
            AddHandler gridLower.CellValidating, AddressOf gridLower_CellValidating
            AddHandler gridUpper.CellValidating, AddressOf gridUpper_CellValidating
        End Try
    End Sub

    Private Sub InsertColorableAxis(ByVal index As Integer)
        tscbColorAxis.Items.Insert(index, _axes(index))
        AdjustColorAxisDropDownWidth()
    End Sub

    Private Sub RemoveColorableAxis(ByVal index As Integer)
        If IsDisposed OrElse tscbColorAxis.Items Is Nothing Then
            Exit Sub
        End If
        'Thus Me should run commands only when being run in a standalone fashion and not
        'from within Me class. Checking this proves to be important because the checkbox
        'drop down list cannot be empty

        tscbColorAxis.Items.RemoveAt(index)
        AdjustColorAxisDropDownWidth()
    End Sub

    Private Sub RepositionAll()
        'Ensures that only the last call is made after all axes disposals
        'are completed.
        Dim wasFiringEvents As Boolean = FiringSelectionEvents
        ' Selection events stay off during layout and are restored in Finally.
        FiringSelectionEvents = False

        Try
            Dim apOS As Point = panMain.AutoScrollPosition
            ' panMain fills the client height minus the visible menu and status strip. For
            ' example, 400 - 25 - 22 leaves 353, and panMain starts under the menu.
            Dim newHgt As Integer = ClientRectangle.Height

            If ShowMenu Then
                newHgt -= tsMain.Height
            End If

            If ShowStatusStrip Then
                newHgt -= stripStatus.Height
            End If

            If newHgt <> panMain.Height Then
                panMain.Height = newHgt
            End If

            Dim newTop As Integer = 0

            If ShowMenu Then
                newTop = tsMain.Bottom
            End If

            If newTop <> panMain.Top Then
                panMain.Top = newTop
            End If

            ' Contents are stacked top to bottom: upper grid, axes panel, lower grid. Each is
            ' offset by the negative scroll X so all three scroll together.
            Dim wdth As Integer = panAxes.Right - apOS.X
            Dim prnCRect As Rectangle = panMain.ClientRectangle
            Dim evTop As Integer = prnCRect.Top
            Dim grdHgt As Integer = 0

            If gridUpper.Visible Then
                grdHgt += gridUpper.Height
            End If

            If gridLower.Visible Then
                grdHgt += gridLower.Height
            End If

            If gridUpper.Visible Then
                'If not both the grids should not be visible, the the upper one 
                'in gets precedence when being visible.
                gridUpper.Top = evTop
                gridUpper.Left = prnCRect.Left + apOS.X
                gridUpper.Width = wdth
                evTop = gridUpper.Bottom
            End If

            panAxes.Top = evTop
            panAxes.Left = prnCRect.Left + apOS.X
            panAxes.Width = wdth
            ' The axes panel takes whatever height the visible grids leave.
            panAxes.Height = prnCRect.Height - grdHgt
            evTop = panAxes.Bottom

            If gridLower.Visible Then
                gridLower.Top = evTop
                gridLower.Left = prnCRect.Left + apOS.X
                gridLower.Width = wdth
                evTop = gridLower.Bottom
            End If
        Finally
            FiringSelectionEvents = wasFiringEvents
        End Try
    End Sub

    Private Sub RemoveAxisControl(ByVal index As Integer)
        Dim nWdth As Integer = _axisConts(index).Width
        Dim acRem As AxisControl = _axisConts(index)

        ' Handlers are detached before the control leaves, mirroring AddChildControlHandlers.
        RemoveChildControlHandlers(acRem)

        panAxes.Controls.Remove(acRem)
        _axisConts.RemoveAt(index)
        acRem.Dispose()

        'Move subsequent axes to the left by the width of the removed axes.
        For c As Integer = index To _axisConts.Count - 1
            With _axisConts(c)
                .Left -= nWdth
            End With
        Next

        ' With no axes left the panel width drops to 0.
        panAxes.Width = If(_axisConts.Count > 0, _axisConts(_axisConts.Count - 1).Right, 0)
        ResetStatusLabelContents()
    End Sub

    Private Function SelectLines(ByVal onAxis As AxisControl, ByVal y As Integer, Optional ByVal raiseEvents As Boolean = True) As Integer
        Dim slcCount As Integer = 0
        Dim idx As Integer = onAxis.Index

        For Each ln As Line In _visLines
            'Where this line crosses the onAxis axis.
            Dim pos As Integer = ToGlobalY(onAxis, onAxis.PositionToPixel(ln.Vertices(idx)))

            ' A line within 1 pixel of y on this axis is toggled. raiseEvents is passed through to
            ' each line's select or deselect.
            If Math.Abs(pos - y) <= 1 Then
                If _selLines.Contains(ln) Then
                    If OnDeselectLine(ln, raiseEvents) Then
                        slcCount += 1
                    End If
                Else
                    'Select this line
                    If OnSelectLine(ln, raiseEvents) Then
                        slcCount += 1
                    End If
                End If
            End If
        Next

        Return (slcCount)
    End Function

    Private Function SelectLines(ByVal lAxis As AxisControl, _
      ByVal rAxis As AxisControl, ByVal x As Integer, ByVal y As Integer, _
      Optional ByVal raiseEvents As Boolean = True) As Integer

        Dim xLft As Integer = ToGlobalX(lAxis, lAxis.StemLocationX)
        Dim xRgt As Integer = ToGlobalX(rAxis, rAxis.StemLocationX)
        Dim slcCount As Integer = 0

        'Which lines intersect where the mouse button was released.
        'BTW, if the mouse button was clicked and not released then the m/button click 
        'event would be being handled........just like it was done here earlier for a
        'point click......speaking of which the same thing will have have to be done here.
        For Each ln As Line In _visLines
            Dim yLft As Integer = ToGlobalY(lAxis, lAxis.PositionToPixel(ln.Vertices(lAxis.Index)))
            Dim yRgt As Integer = ToGlobalY(rAxis, rAxis.PositionToPixel(ln.Vertices(rAxis.Index)))

            ' Lines whose ends both lie above or both below y are skipped. For a flat segment only
            ' a click exactly on its y passes this test.
            If y > yLft AndAlso y > yRgt _
                OrElse y < yLft AndAlso y < yRgt Then
                'The pint is not in between the line in terms of the Y coordinates, so
                'no way can the X coordinates hold true.
                Continue For
            End If

            'Find the distance from the point to the line
            Dim slope As Double = -(yRgt - yLft) / (xRgt - xLft)
            ' The line through the two stem points is written as slope*x + y + b = 0, and dst is
            ' the point's distance from it. For (0,0)-(100,100): slope = -1 and b = 0, so the
            ' point (50,52) is about 1.41 away.
            Dim b As Double = -(yRgt + slope * xRgt)
            Dim cP As Double = Math.Sqrt(slope ^ 2 + 1)
            Dim dst As Double = (slope * x + y + b) / cP

            ' Lines within 2 pixels are toggled without events, and one SelectionChanged is raised
            ' below.
            If Math.Abs(dst) <= 2 Then
                'So within 2 pixels Me it was safe to guess that the mouse end button was 
                'released on that line........a nice guess seeing where the mouse 
                'button would have had to be released at the same position to even be a 
                'easy target.
                If _selLines.Contains(ln) Then
                    If OnDeselectLine(ln, False) Then
                        slcCount += 1
                    End If
                Else
                    If OnSelectLine(ln, False) Then
                        slcCount += 1
                    End If
                End If
            End If
        Next

        If slcCount > 0 Then
            If raiseEvents AndAlso FiringSelectionEvents Then
                RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            End If
        End If

        Return (slcCount)
    End Function

#End Region

#End Region

#Region "Color Scheme Dialog"         'Handles dlg action and the menu items (like wwo color pickers) actions
    Private Sub tsItemBackground_Click(ByVal sender As Object, _
        ByVal e As EventArgs)

        Dim col As New ColorDialog()
        ' The dialog opens on the current colour, and only OK applies the choice.
        col.Color = BackColor()
        If col.ShowDialog() = Windows.Forms.DialogResult.OK Then
            BackColor = col.Color
        End If
    End Sub

    Private Sub tsItemPrimary_Click(ByVal sender As Object, _
        ByVal e As EventArgs)

        Dim col As New ColorDialog()
        col.Color = _gradColor1

        If col.ShowDialog() = Windows.Forms.DialogResult.OK Then
            GradientSchemeColor1 = col.Color
        End If
    End Sub
#End Region

End Class
