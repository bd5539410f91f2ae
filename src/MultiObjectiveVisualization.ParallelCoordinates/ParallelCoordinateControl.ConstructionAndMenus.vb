' Sets up the parallel-coordinate control's initial state and ties its menus, toolbar buttons,
' filter grids and child panels to the control's properties. The constructor fills an 18-entry
' BitArray of flags indexed by the Bools enum, and the default Item property reads and writes that
' array, except that Redraw goes through the Redraw property. The main panel passes its mouse
' events to the control after shifting their coordinates, and the axis panel shows the cached line
' bitmap _lImage as its background. RebuildLines draws into that bitmap, and a parent-form resize
' turns redraw off from ResizeBegin until ResizeEnd, so the point cache is amended once rather
' than on every intermediate size.
Imports System.ComponentModel
Imports Common.CustomControls.TwoSidedSlider
Imports Common.CustomControls

Partial Public Class ParallelCoordinateControl
    Inherits UserControl

    ''' <summary>
    ''' Used by _posDel, which BeginInvoke posts so that the scroll position is restored after the
    ''' current event processing has finished.
    ''' </summary>
    Private Delegate Sub ResetAutoScrollPositionDelegate(ByVal scrollable As System.Windows.Forms.ScrollableControl, ByVal toPoint As Point)
    Public Delegate Sub AxisHeaderClickedEventHandler(ByVal sender As Object, ByVal args As AxisEventArgs)

#Region "Declarations"
    'Events

#Region "Loading State"

    ' old variables to implement a dragselectbox
#End Region
#End Region

    ''' <summary>
    ''' A panel that passes mouse up, move and down to the owning control. Owner must be set before
    ''' any mouse event arrives, because _pcc starts as Nothing and each handler dereferences it.
    ''' </summary>
    Protected Friend Class MainPanel
        Inherits Panel
        Private _pcc As ParallelCoordinateControl = Nothing
        Public Property Owner() As ParallelCoordinateControl
            Get
                Return _pcc
            End Get
            Set(ByVal value As ParallelCoordinateControl)
                Me._pcc = value
            End Set
        End Property
        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseUp(e)
            Me._pcc.ExecuteMouseUp(Me.MakeGlobalMouseArgs(e))

        End Sub
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)
            Me._pcc.ExecuteMouseMove(Me.MakeGlobalMouseArgs(e))
        End Sub
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            Me._pcc.ExecuteMouseDown(Me.MakeGlobalMouseArgs(e))
        End Sub
        ''' <summary>
        ''' Adds the panel's Left and Top, so the owner gets coordinates in the panel parent's
        ''' client space. For example, a click at (10,5) in a panel at Left 30, Top 20 is forwarded
        ''' as (40,25).
        ''' </summary>
        Private Function MakeGlobalMouseArgs(ByVal fromArgs As System.Windows.Forms.MouseEventArgs) As System.Windows.Forms.MouseEventArgs
            Return New System.Windows.Forms.MouseEventArgs(fromArgs.Button, fromArgs.Clicks, fromArgs.X + Me.Left, fromArgs.Y + Me.Top, fromArgs.Delta)
        End Function
    End Class

    ''' <summary>
    ''' A double-buffered panel whose background image is switched to the owner's line bitmap when
    ''' painting is allowed.
    ''' </summary>
    Protected Friend Class AxisPanel
        Inherits Panel
        Private _pcc As ParallelCoordinateControl = Nothing
        Public Property Owner() As ParallelCoordinateControl
            Get
                Return _pcc
            End Get
            Set(ByVal value As ParallelCoordinateControl)
                Me._pcc = value
            End Set
        End Property
        ''' <summary>
        ''' The swap runs only when the current background is not already _lImage. In that case the
        ''' background is cleared while redraw is off or nothing has been loaded, and is set to
        ''' _lImage otherwise.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            If _pcc IsNot Nothing AndAlso _
                Me.BackgroundImage IsNot _pcc._lImage Then

                If Not _pcc(Bools.Redraw) OrElse _
                        Not _pcc._bools(Bools.Loaded) Then
                    Me.BackgroundImage = Nothing
                Else
                    Me.BackgroundImage = _pcc._lImage
                End If
            End If
            MyBase.OnPaintBackground(e)
        End Sub
        Sub New()
            Me.DoubleBuffered = True
        End Sub
    End Class

#Region "Resizing"
    ''' <summary>
    ''' Remembers the current Redraw value and the starting client size, then turns redraw off so
    ''' the intermediate sizes during the drag do not re-render the lines.
    ''' </summary>
    Private Sub parentForm_ResizeBegin(ByVal sender As Object, ByVal e As EventArgs) Handles myPrntForm.ResizeBegin, myMDIPrntForm.ResizeBegin
        Me._bools(Bools.FormResizing) = True
        Me._bools(Bools.PreviousRedraw) = Me(Bools.Redraw)
        Me._beginSize = Me.panMain.ClientSize
        Me(Bools.Redraw) = False
    End Sub
    Private Sub parentForm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles myPrntForm.ResizeEnd, myMDIPrntForm.ResizeEnd

        ' Only a height change amends the point cache. A width-only resize skips it.
        Dim heightChanged As Boolean = Me.panMain.ClientSize.Height <> Me._beginSize.Height
        If heightChanged Then
            Me.AmmendPointCache()
        End If
        ' Restoring through Me(...) goes to the Redraw property, which rebuilds the lines when it
        ' turns back on (see the Item property).
        Me(Bools.Redraw) = Me._bools(Bools.PreviousRedraw)
        ' Assigning Nothing to a Size gives the empty size (0,0).
        Me._beginSize = Nothing
        Me._bools(Bools.FormResizing) = False
        Me.Invalidate()
    End Sub
#End Region

#Region "Paint"
    Public Delegate Sub PaintAxisPanelEventHandler(ByVal sender As Object, ByVal args As PaintEventArgs)

    Public Delegate Sub PaintMainPanelEventHandler(ByVal sender As Object, ByVal args As PaintEventArgs)
#End Region

#Region "Declarations"
    Protected Friend WithEvents tsItemShowMenu As ToolStripMenuItem
    Protected Friend WithEvents tsItemShowStatus As ToolStripMenuItem
    Protected Friend WithEvents tsItemBkgdGradient As ToolStripMenuItem
    Protected Friend WithEvents tsItemRainbow As ToolStripMenuItem
    Protected Friend WithEvents tsbRTFilter As ToolStripButton

    ''' <summary>
    ''' All fields, collections and flags are assigned before InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        Me._dataMember = Nothing
        Me._dataSource = Nothing
        Me._axisConts = New List(Of AxisControl)
        Me._axisXLocCache = New Dictionary(Of Axis, Integer)
        Me._pointCache = New Dictionary(Of Line, Point())
        Me._lastAxPanHeight = -1

        Me._currScheme = ColorSchemes.Constant
        Me._constColor = Color.Red
        Me._gradColor1 = Color.SlateGray
        Me._gradColor2 = Color.White

        Me._prevColorAxSel = -1
        ' Holds one bit per Bools value, from 0 to 17. A new flag needs both an enum member and a
        ' larger array.
        Me._bools = New System.Collections.BitArray(18)
        Me._lPen = New Pen(System.Drawing.Color.White, 1.0F)
        Me._pBrush = New SolidBrush(System.Drawing.Color.White)
        Me._lImage = Nothing
        Me._lostFocPt = Nothing
        Me._suspendFilteringCount = 0
        Me._suspendSelectionEventsCount = 0
        Me._secondaryColor = Color.White
        Me._posDel = AddressOf Me.ResetAutoScrollPosition
        Me._dragSelecting = False
        Me._dragSelInitPt = Nothing
        Me._dragSelCurrPt = Nothing

        ' Each collection gets the control as its owner, and its public Add, Remove and Clear call
        ' back into the control.
        Me._axes = New AxisCollection(Me)
        Me._allLines = New LineCollection(Me)
        Me._selLines = New SelectedLineCollection(Me)
        Me._visLines = New VisibleLineCollection(Me)
        ' A new BitArray starts all False, so ResetColorableDropWidth, which is not set here,
        ' begins False.
        Me._bools(CInt(Bools.GradBackColor)) = True
        Me._bools(CInt(Bools.AxisSliding)) = False
        Me._bools(CInt(Bools.RealTimeFilter)) = False
        Me._bools(CInt(Bools.Redraw)) = True
        Me._bools(CInt(Bools.PreviousRedraw)) = True
        Me._bools(CInt(Bools.FormResizing)) = False
        Me._bools(CInt(Bools.Loaded)) = False
        Me._bools(CInt(Bools.Filter)) = True
        Me._bools(CInt(Bools.SlidersEnabled)) = True
        Me._bools(CInt(Bools.ValidateGrids)) = True
        Me._bools(CInt(Bools.LoadingData)) = False
        Me._bools(CInt(Bools.LoadingAxes)) = False

        Me._bools(CInt(Bools.ShowStems)) = True
        Me._bools(CInt(Bools.ShowGrids)) = True
        Me._bools(CInt(Bools.ShowStatusStrip)) = True
        Me._bools(CInt(Bools.ShowToolbar)) = True
        Me._bools(CInt(Bools.FireSelectionEvents)) = True

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only OK applies the new second gradient colour. The dialog opens on the current colour.
    ''' </summary>
    Private Sub tsItemSecondary_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sec As New Windows.Forms.ColorDialog()
        sec.Color = Me._gradColor2
        If sec.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.GradientSchemeColor2 = sec.Color
        End If
    End Sub

    Private Sub tsItemSecondaryBkgnd_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sec As New Windows.Forms.ColorDialog()
        sec.Color = Me.SecondaryBackgroundColor
        If sec.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.SecondaryBackgroundColor = sec.Color
        End If
    End Sub

    Private Sub tsItemBkgdGradient_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.GradientBackgroundColor = Not Me.GradientBackgroundColor
    End Sub


    ''' <summary>
    ''' Refreshes the check mark each time the menu opens, so it follows property changes made
    ''' elsewhere.
    ''' </summary>
    Private Sub tsdColor_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.tsItemBkgdGradient.Checked = Me.GradientBackgroundColor
    End Sub

    ''' <summary>
    ''' Refreshes the layout check marks from the current properties each time the menu opens.
    ''' </summary>
    Private Sub tsdLayout_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs)
        Me.tsItemShowStatus.Checked = Me.ShowStatusStrip
        Me.tsItemShowMenu.Checked = Me.ShowMenu
        Me.tsItemShowGrids.Checked = Me.ShowGrids
        Me.tsItemShowStems.Checked = Me.ShowStems
    End Sub

    Private Function GetAxis(ByVal x As Integer, ByVal y As Integer) As AxisControl
        Return Me.GetAxis(New Point(x, y))
    End Function
    ''' <summary>
    ''' pt is in screen coordinates, and PointToClient converts it for each axis control. Returns
    ''' the first axis whose client rectangle contains the point, or Nothing if no axis does.
    ''' </summary>
    Private Function GetAxis(ByVal pt As Point) As AxisControl
        For Each axis As AxisControl In Me._axisConts
            If axis.ClientRectangle.Contains(axis.PointToClient(pt)) Then
                Return axis
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The context menu is cancelled when the cursor is over a slider thumb. Anywhere else it opens
    ''' with its check marks refreshed.
    ''' </summary>
    Private Sub cmsMain_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim pt As Point = System.Windows.Forms.Cursor.Position
        Dim ac As AxisControl = Me.GetAxis(pt)
        ' With no axis under the cursor there is no hit test, so hti stays Nothing and the menu
        ' opens.
        Dim hti As TwoSidedSlider.HitTestInfo = If(ac Is Nothing, Nothing, ac.HitTest(pt))
        If hti IsNot Nothing AndAlso _
           (hti.Part = TwoSidedSlider.Parts.BottomSlider OrElse _
            hti.Part = TwoSidedSlider.Parts.TopSlider) Then
            e.Cancel = True

        Else
            Me.cmItemShowStatus.Checked = Me.ShowStatusStrip
            Me.cmItemShowMenu.Checked = Me.ShowMenu
            Me.cmItemShowGrids.Checked = Me.ShowGrids
            Me.cmItemShowStems.Checked = Me.ShowStems

        End If

    End Sub

    Protected Friend WithEvents cmItemShowMenu As ToolStripMenuItem
    Protected Friend WithEvents cmItemShowStatus As ToolStripMenuItem

    Private Sub tsItemShowGrids_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowGrids = Not Me.ShowGrids
    End Sub

    Private Sub tsItemShowMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowMenu = Not Me.ShowMenu
    End Sub

    Private Sub tsItemShowStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowStatusStrip = Not Me.ShowStatusStrip
    End Sub

    Private Sub tsItemShowStems_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowStems = Not Me.ShowStems
    End Sub

    Protected Friend WithEvents tsItemShowStems As ToolStripMenuItem
    Protected Friend WithEvents cmItemShowStems As ToolStripMenuItem
    Protected Friend WithEvents cmItemShowGrids As ToolStripMenuItem
    Protected Friend WithEvents tsItemShowGrids As ToolStripMenuItem

    ''' <summary>
    ''' In the upper grid the Max row sets UpperBound and the Top row sets Top, and each then
    ''' refreshes the other row for that axis. If a setter throws, the message is shown and both
    ''' rows are refreshed from the axis.
    ''' </summary>
    Private Sub gridUpper_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim mappedNum As Double = 0
        If ResolveCellValue(gridUpper, e, mappedNum) Then
            'grid cell, not header cell
            Dim col As Integer = e.ColumnIndex
            ' Grid columns follow axis order, so the column index is the axis index.
            Dim myAxis As Axis = Me._axes(col)
            Try
                If e.RowIndex = FilterRow.Max Then
                    myAxis.UpperBound = mappedNum
                    Me.ResetUpperGridValue(FilterRow.Top, myAxis.Index)
                ElseIf e.RowIndex = FilterRow.Top Then
                    myAxis.Top = mappedNum
                    Me.ResetUpperGridValue(FilterRow.Max, myAxis.Index)
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
                'reset to earlier value
                Me.ResetUpperGridValue(FilterRow.Max, myAxis.Index)
                Me.ResetUpperGridValue(FilterRow.Top, myAxis.Index)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' In the lower grid the Bottom row sets Bottom and the Min row sets LowerBound, and each then
    ''' refreshes the other row. If a setter throws, the message is shown and both rows are
    ''' refreshed.
    ''' </summary>
    Private Sub gridLower_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim mappedNum As Double = 0
        If ResolveCellValue(gridLower, e, mappedNum) Then
            'grid cell, not header cell
            Dim col As Integer = e.ColumnIndex
            Dim myAxis As Axis = Me._axes(col)
            Try
                If e.RowIndex = FilterRow.Bottom Then
                    myAxis.Bottom = mappedNum
                    Me.ResetLowerGridValue(FilterRow.Min, myAxis.Index)
                ElseIf e.RowIndex = FilterRow.Min Then
                    myAxis.LowerBound = mappedNum
                    Me.ResetLowerGridValue(FilterRow.Bottom, myAxis.Index)
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
                'reset to earlier value
                Me.ResetLowerGridValue(FilterRow.Bottom, myAxis.Index)
                Me.ResetLowerGridValue(FilterRow.Min, myAxis.Index)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns False and leaves val unchanged for header cells (negative indexes) or out-of-range
    ''' indexes. Otherwise the cell text is matched against the axis DataMap values. If it matches,
    ''' the entry's key is parsed; if not, the text itself is parsed. For example, with DataMap
    ''' {3:"High"} a cell reading "High" yields 3.
    ''' </summary>
    Private Function ResolveCellValue(ByVal grid As DataGridView, ByVal e As DataGridViewCellEventArgs, ByRef val As Double) As Boolean
        Dim ret As Boolean
        With grid
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 _
                AndAlso e.RowIndex < .RowCount _
                AndAlso e.ColumnIndex < .Columns.Count Then

                Dim txt As String = .Item(e.ColumnIndex, e.RowIndex).Value.ToString
                Dim dm As System.Collections.IDictionary = Me._axes(e.ColumnIndex).DataMap
                Dim key As Object = Nothing
                If dm IsNot Nothing Then
                    ' On duplicate display values the first matching entry in enumeration order
                    ' wins.
                    For Each var As Object In dm
                        Dim de As DictionaryEntry = CType(var, DictionaryEntry)
                        Dim v As Object = de.Value
                        If v IsNot Nothing AndAlso v.ToString = txt Then
                            key = de.Key
                            Exit For
                        End If
                    Next
                End If
                ' Double.Parse throws on text that is neither mapped nor numeric.
                ' grid_CellValidating rejects such text beforehand while ValidateGrids is set.
                If key Is Nothing Then 'to numeric
                    val = Double.Parse(txt, Globalization.NumberStyles.Any)
                Else
                    val = Double.Parse(key.ToString)
                End If
                ret = True
            End If
        End With
        Return ret
    End Function

    Private Sub gridLower_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        Me.grid_CellValidating(Me.gridLower, e)
    End Sub

    Private Sub gridUpper_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        Me.grid_CellValidating(Me.gridUpper, e)
    End Sub

    ''' <summary>
    ''' While ValidateGrids is set, this accepts numeric text or text equal to a value in the column
    ''' axis's DataMap. Anything else cancels the validation, so the cell stays in edit mode, and a
    ''' message is shown.
    ''' </summary>
    Private Sub grid_CellValidating(ByVal grid As DataGridView, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        If Me._bools(CInt(Bools.ValidateGrids)) Then
            Dim txt As String = e.FormattedValue.ToString
            Dim num As Double = 0
            ' A Nothing format provider makes TryParse use the current culture.
            If Not Double.TryParse(txt, Globalization.NumberStyles.Any, Nothing, num) Then
                Dim dm As System.Collections.IDictionary = Me._axes(e.ColumnIndex).DataMap
                If dm IsNot Nothing Then
                    For Each var As Object In dm.Values
                        If var IsNot Nothing AndAlso txt = var.ToString Then
                            Return
                        End If
                    Next
                End If
                e.Cancel = True
                MsgBox("Input to the parallel coordinate control grids must be numeric or a value contained in the corresponding axis' data map.")
            End If
        End If
    End Sub

    Public Enum ColorSchemes
        None = 0
        Rainbow = 1
        Constant = 2
        Gradient = 3
    End Enum
    Public Enum FilterOperation
        Unspecified = 0
        TopButtonUp = 1
        TopButtonDown = 2
        BottomButtonUp = 3
        BottomButtonDown = 4
        NoChange = 5
    End Enum
    ''' <summary>
    ''' Grid rows: the upper grid holds Max (row 0) over Top (row 1), the lower grid Bottom (row 0)
    ''' over Min (row 1).
    ''' </summary>
    Friend Enum FilterRow
        ''' <summary>
        ''' Max and Bottom share 0, and Top and Min share 1, so a row number only has meaning
        ''' together with the grid it came from.
        ''' </summary>
        Max = 0
        Top = 1
        Bottom = 0
        Min = 1
    End Enum

    ''' <summary>
    ''' Me(flag) reads and writes a state flag; Redraw goes through the Redraw property, so turning
    ''' it back on rebuilds the lines.
    ''' </summary>
    Default Friend Property Item(ByVal flag As Bools) As Boolean
        Get
            Return If(flag = Bools.Redraw, Me.Redraw, Me._bools(flag))
        End Get
        Set(ByVal value As Boolean)
            If flag = Bools.Redraw Then Me.Redraw = value Else Me._bools(flag) = value
        End Set
    End Property

    Private _firingColorChanged As Boolean = True
    ''' <summary>
    ''' While False, a line's colour change does not rebuild the lines; setting it back to True
    ''' rebuilds them once.
    ''' </summary>
    Private Property FiringColorChangedEvent() As Boolean
        Get
            Return Me._firingColorChanged
        End Get
        Set(ByVal value As Boolean)
            Me._firingColorChanged = value
            ' Setting True rebuilds the lines even when the flag was already True.
            If value Then Me.RebuildLines()
        End Set
    End Property

    Public Property AllowUserToChangeLinesVisibility() As Boolean = True
    ''' <summary>
    ''' Any dialog result other than Cancel applies the colour. ColorScheme is then set to Constant
    ''' if another scheme was active, or set again if the colour actually changed, so the lines pick
    ''' up the new colour.
    ''' </summary>
    Private Sub tsItemConstant_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim com As Windows.Forms.ColorDialog = New Windows.Forms.ColorDialog()
        com.Color = Me._constColor
        If com.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            Dim oldone As Color = Me._constColor
            Me.ConstantSchemeColor = com.Color
            If Me.ColorScheme <> ParallelCoordinateControl.ColorSchemes.Constant OrElse _
                oldone <> Me._constColor Then
                Me.ColorScheme = ParallelCoordinateControl.ColorSchemes.Constant
            End If
        End If
    End Sub
    Private Sub tsItemGradient_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ColorScheme = ParallelCoordinateControl.ColorSchemes.Gradient
    End Sub
#Region "ColorSchemeImages"
    ''' <summary>
    ''' The brush is disposed after drawing. The caller owns the returned bitmap.
    ''' </summary>
    Private Function CreateSolidIcon(ByVal solidColor As Color) As System.Drawing.Bitmap
        Using b As New SolidBrush(solidColor)
            Return Me.CreateIcon(b)
        End Using
    End Function
    Private Function CreateGradientIcon(ByVal color1 As Color, ByVal color2 As Color) As System.Drawing.Bitmap
        ' An angle of 90 runs the gradient downward, from color1 at the top to color2 at the
        ' bottom of the 16x16 square.
        Using b As New System.Drawing.Drawing2D.LinearGradientBrush(New Rectangle(0, 0, 16, 16), color1, color2, 90)
            Return Me.CreateIcon(b)
        End Using
    End Function
    Private Function CreateIcon(ByVal usingBrush As Brush) As System.Drawing.Bitmap
        Dim val As New Bitmap(16, 16)
        Using grfx As Graphics = Graphics.FromImage(val)
            grfx.FillRectangle(usingBrush, New Rectangle(0, 0, 16, 16))


        End Using
        Return val
    End Function
#End Region
#End Region

#Region "Paint Events of Axis and Main Panel"
    ''' <summary>
    ''' Selected lines are drawn over the background bitmap only when data is loaded and redraw is
    ''' on. PaintAxisPanel is raised every time, with the panel as sender.
    ''' </summary>
    Private Sub panAxes_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If Me._bools(Bools.Loaded) AndAlso Me(Bools.Redraw) Then
            Me.DrawSelectedLines(e.Graphics)
        End If
        RaiseEvent PaintAxisPanel(sender, e)
    End Sub
    Private Sub panMain_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Unlike PaintAxisPanel, this event passes the control itself as sender.
        RaiseEvent PaintMainPanel(Me, e)
    End Sub

    ''' <summary>
    ''' Skipped while the parent form is resizing, because ResizeEnd amends the cache once the
    ''' resize has finished.
    ''' </summary>
    Private Sub panAxes_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me._bools(Bools.Loaded) AndAlso Not Me._bools(Bools.FormResizing) Then
            Me.AmmendPointCache()
            Me.RebuildLines()
        End If
    End Sub

#End Region

#Region "Toolbar"
    Private Sub tsbMaxRanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.MaximizeAxisRanges()
    End Sub

    Private Sub tsbMinRanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.MinimizeAxisRanges()
    End Sub

    ''' <summary>
    ''' Acts only when the selected index differs from _prevColorAxSel. Rainbow and gradient are
    ''' enabled only if an axis is selected. Under a non-constant scheme, clearing the selection
    ''' falls back to Constant and picking an axis rescales the colours. _prevColorAxSel is updated
    ''' only in that non-constant branch.
    ''' </summary>
    Private Sub tscbColorAxis_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.tscbColorAxis.SelectedIndex <> Me._prevColorAxSel Then
            Dim axis As Object = Me.tscbColorAxis.SelectedItem
            Me.tsItemRainbow.Enabled = axis IsNot Nothing
            Me.tsItemGradient.Enabled = axis IsNot Nothing
            If Me.ColorScheme <> ParallelCoordinateControl.ColorSchemes.Constant Then
                If axis Is Nothing Then
                    Me.ColorScheme = ParallelCoordinateControl.ColorSchemes.Constant
                Else
                    Me.RescaleColors(CType(axis, Axis), False)
                End If
                Me._prevColorAxSel = Me.tscbColorAxis.SelectedIndex
            End If

        End If

    End Sub

#End Region

#Region "Toolstrip dropdown autosize"

    ''' <summary>
    ''' Runs only when both ResetColorableDropWidth and Loaded are set. The widest item text,
    ''' rounded up, sets the drop-down width, clamped to 50–1000. For example, a widest item of 37.2
    ''' px gives 38, which is raised to 50; 1200 px is cut to 1000.
    ''' </summary>
    Private Sub AdjustColorAxisDropDownWidth()
        If Me._bools(CInt(Bools.ResetColorableDropWidth)) AndAlso Me._bools(CInt(Bools.Loaded)) Then
            Dim mDropDownWidthNeeded As Integer = 0
            Dim drawFont As Font = Me.tscbColorAxis.Font
            Using g As Graphics = Graphics.FromHwnd(Handle)
                For Each itmo As Object In Me.tscbColorAxis.Items
                    If Not (itmo Is Nothing) Then
                        Dim it As String = itmo.ToString
                        Dim strWidth As Integer = CInt(Math.Ceiling(g.MeasureString(it, drawFont).Width))
                        mDropDownWidthNeeded = Math.Max(mDropDownWidthNeeded, strWidth)
                    End If
                Next
            End Using
            Me.tscbColorAxis.DropDownWidth = Math.Max(Math.Min(mDropDownWidthNeeded, 1000), 50)
        End If
    End Sub

#End Region

#Region "Colormode"
    Private Sub tsItemRainbow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ColorScheme = ParallelCoordinateControl.ColorSchemes.Rainbow
    End Sub

    ''' <summary>
    ''' The button part of the split button reapplies the colours using the current ColorAxis.
    ''' </summary>
    Private Sub tsbLineColorScheme_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.RescaleColors(Me.ColorAxis, False)
    End Sub
#End Region

#Region "Misc. Toolbar"

    Private Sub tsbShowSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ShowSelectedLines()
    End Sub

    Private Sub tsbShowAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ends filtering with no axis and an Unspecified operation, then raises OnViewAllInRange.
        Me.OnEndFilter(Nothing, ParallelCoordinateControl.FilterOperation.Unspecified)
        RaiseEvent OnViewAllInRange(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "RebuildLines"
    ''' <summary>
    ''' Runs only with redraw on, data loaded and no data load in progress. It draws into a new
    ''' bitmap the size of the axis panel. A zero-sized panel keeps the previous bitmap. The axis
    ''' panel adopts the new bitmap at its next background paint, because the reference now differs.
    ''' </summary>
    Private Sub RebuildLines()
        If Me(Bools.Redraw) AndAlso Me._bools(CInt(Bools.Loaded)) AndAlso Not Me._bools(CInt(Bools.LoadingData)) Then

            Dim width As Integer = panAxes.Width
            Dim height As Integer = panAxes.Height
            If width > 0 AndAlso height > 0 Then
                Me._lImage = New Bitmap(width, height)
                Using grfx As Graphics = Graphics.FromImage(Me._lImage)
                    ' With two or more axes there are segments to connect. With one axis or none,
                    ' only points are drawn.
                    If Me._axes.Count > 1 Then
                        Me.DrawVisibleLines(grfx)
                    Else
                        Me.DrawPoints(grfx)
                    End If
                End Using
                Me.Invalidate()
            End If
        End If
    End Sub
#End Region

#Region "RTF"
    Private Sub tsbRTFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.RealTimeFilter = Not Me.RealTimeFilter
    End Sub

    ''' <summary>
    ''' The tooltip names the action a click would take: "Off" while the real-time filter is on,
    ''' "On" otherwise. The text is both applied and returned.
    ''' </summary>
    Private Function ManageRealTimeFilterBtnToolTipText() As String
        Dim text As String = "Toggle Real-Time Filter "
        If Me.RealTimeFilter Then
            text &= "Off"
        Else
            text &= "On"
        End If
        Me.tsbRTFilter.ToolTipText = text
        Return text
    End Function
#End Region

#Region "AutoScroll kludge"
    'Try to force the controls to stay in place
    Private Sub anyChild_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' AutoScrollPosition reads negative offsets but is set with positive ones, hence the sign
        ' flip. For example, a panel scrolled 120 px down reads (0,-120) and is restored with
        ' (0,120). The restore is posted with BeginInvoke, so it runs after the current Enter
        ' processing.
        Dim autoPoint As Point = Me.panMain.AutoScrollPosition
        autoPoint.X = -autoPoint.X
        autoPoint.Y = -autoPoint.Y
        Me.BeginInvoke(Me._posDel, New Object() {Me.panMain, autoPoint})
    End Sub
    Private Sub ResetAutoScrollPosition(ByVal scrollable As ScrollableControl, ByVal asp As Point)
        If scrollable.AutoScrollPosition <> asp Then
            scrollable.AutoScrollPosition = asp
        End If
    End Sub

    Private Sub anyChild_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' _lostFocPt holds a boxed Point, or Nothing when no position is saved. A saved position
        ' is applied at most once, because it is cleared right after.
        If Me._lostFocPt IsNot Nothing Then
            Me.panMain.AutoScrollPosition = DirectCast(Me._lostFocPt, System.Drawing.Point)
        End If
        Me._lostFocPt = Nothing
    End Sub

    Private Sub anyChild_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Me._lostFocPt = Nothing
        ' The same sign flip as on Enter turns the negative reading into a value that can be
        ' assigned back.
        Dim autoPoint As Point = Me.panMain.AutoScrollPosition
        autoPoint.X = -autoPoint.X
        autoPoint.Y = -autoPoint.Y
        Me._lostFocPt = autoPoint
    End Sub
#End Region

    Private Sub tsbMinAxes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ResetAxisBoundsToFilterLocations()
    End Sub

    Private Sub tsbMaxAxes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.MaximizeAxisBoundsToData()
    End Sub

    ''' <summary>
    ''' Each value is a bit index into _bools and must stay below the array length of 18.
    ''' </summary>
    Friend Enum Bools As Byte
        GradBackColor = 0
        AxisSliding = 1
        RealTimeFilter = 2
        Redraw = 3
        PreviousRedraw = 4
        FormResizing = 5
        Loaded = 6
        Filter = 7
        SlidersEnabled = 8
        ValidateGrids = 9
        LoadingData = 10
        LoadingAxes = 11
        ShowStems = 12
        ShowGrids = 13
        ShowStatusStrip = 14
        ShowToolbar = 15
        FireSelectionEvents = 16
        ResetColorableDropWidth = 17
    End Enum

End Class
