''' <summary>
''' A vertical range slider: a stem from Min (bottom) to Max (top) with a top and a bottom handle
''' that the user drags. BottomPositionChanged and TopPositionChanged let data bindings follow the
''' handles; the Grabbed and Released events frame each drag. Mouse events over the handles are
''' taken by the drag and not raised.
''' </summary>
Public Class TwoSidedSlider
    Inherits Control

    ''' <summary>
    ''' Chooses where OnPaint draws the value labels. None draws no labels. Left draws them
    ''' right-aligned in the strip left of the handles, and Right draws them left-aligned from just
    ''' past the handles to the right edge.
    ''' </summary>
    Public Enum PositionEnum
        None = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum OrientationEnum
        Vertical = 0
    End Enum

    ''' <summary>
    ''' HitTest reports one of these for a point. Only TopSlider and BottomSlider start a drag.
    ''' </summary>
    Public Enum Parts
        None
        Stem
        TopSlider
        BottomSlider
    End Enum

    Public Class HitTestInfo
        Public ReadOnly Property Part As Parts
        Public Sub New(part As Parts)
            Me.Part = part
        End Sub
    End Class

    ''' <summary>
    ''' Pixels kept free above Max and below Min. With Height 124, the track runs from y 12 to y
    ''' 112, so it is 100 pixels long.
    ''' </summary>
    Private Const TRACK_MARGIN As Integer = 12
    ''' <summary>
    ''' The half-width and height of each triangular handle. It is also the horizontal distance from
    ''' the stem within which HitTest finds a handle.
    ''' </summary>
    Private Const HANDLE_SIZE As Integer = 8

    Private _min As Double = 0
    Private _max As Double = 1
    Private _bottom As Double = 0
    Private _top As Double = 1
    ''' <summary>
    ''' Nesting count set by SuspendEvents and ResumeEvents. The ...Changed events are raised only
    ''' while it is zero, but repainting goes on regardless.
    ''' </summary>
    Private _suspended As Integer
    ''' <summary>
    ''' The handle being dragged, or None when no drag is in progress. OnMouseMove and OnMouseUp use
    ''' it to tell a drag from an ordinary mouse event.
    ''' </summary>
    Private _grabbed As Parts = Parts.None
    ''' <summary>
    ''' Pixels between the press point and the grabbed handle's tip. Subtracting it while dragging
    ''' keeps the handle from jumping to the cursor.
    ''' </summary>
    Private _grabOffset As Integer

    Public Event BottomPositionChanged As EventHandler
    Public Event TopPositionChanged As EventHandler
    Public Event MinChanged As EventHandler
    Public Event MaxChanged As EventHandler
    Public Event BottomSliderGrabbed As EventHandler
    Public Event BottomSliderReleased As EventHandler
    Public Event TopSliderGrabbed As EventHandler
    Public Event TopSliderReleased As EventHandler

    Public Sub New()
        ' ResizeRedraw repaints after a resize, because every pixel position depends on Height and
        ' Width. SupportsTransparentBackColor must be on before the transparent BackColor below
        ' can be set.
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.Transparent
    End Sub

    Public Property BottomPosition As Double
        Get
            Return _bottom
        End Get
        Set(value As Double)
            ' An unchanged value returns here with no repaint and no event, so a binding that
            ' writes the same value back raises nothing. The setter does not clamp the value; only
            ' a drag keeps the handles inside Min..Max and in order.
            If value = _bottom Then Return
            _bottom = value
            Changed(BottomPositionChangedEvent)
        End Set
    End Property

    Public Property TopPosition As Double
        Get
            Return _top
        End Get
        Set(value As Double)
            If value = _top Then Return
            _top = value
            Changed(TopPositionChangedEvent)
        End Set
    End Property

    Public Property Min As Double
        Get
            Return _min
        End Get
        Set(value As Double)
            If value = _min Then Return
            _min = value
            Changed(MinChangedEvent)
        End Set
    End Property

    Public Property Max As Double
        Get
            Return _max
        End Get
        Set(value As Double)
            If value = _max Then Return
            _max = value
            Changed(MaxChangedEvent)
        End Set
    End Property

    ''' <summary> Text shown in place of a value on the labels (value -> text) </summary>
    Public Property DataMap As IDictionary
    ''' <summary> Text shown in place of a value in the handle tooltips </summary>
    Public Property PopupMap As IDictionary
    ''' <summary> Decimals a dragged handle's position is rounded to </summary>
    Public Property DecimalPrecision As Integer = 6
    Public Property DrawStem As Boolean = True
    Public Property LabelFormat As String = "0.00#"
    Public Property LabelPosition As PositionEnum = PositionEnum.Right
    Public Property Orientation As OrientationEnum
    Public Property RangeHilightColor As Color = Color.LightYellow
    Public Property ShowRangeHilightColor As Boolean
    Public Property SlidersEnabled As Boolean = True
    Public Property ToolTip As ToolTip

    ''' <summary>
    ''' The handler is the event's backing delegate, which is Nothing while nobody has subscribed.
    ''' </summary>
    Private Sub Changed(handler As EventHandler)
        Invalidate()
        If _suspended = 0 AndAlso handler IsNot Nothing Then handler(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Each setter raises its own event. Min is set first, so a MinChanged handler still sees the
    ''' old Max.
    ''' </summary>
    Public Sub SetMinMax(min As Double, max As Double)
        Me.Min = min
        Me.Max = max
    End Sub

    Public Sub SetBottomTop(bottom As Double, top As Double)
        BottomPosition = bottom
        TopPosition = top
    End Sub

    ''' <summary> Stops the ...Changed events until the matching ResumeEvents </summary>
    Public Sub SuspendEvents()
        _suspended += 1
    End Sub

    Public Sub ResumeEvents()
        _suspended -= 1
    End Sub

    Public Function StemLocationX() As Integer
        Return Width \ 2
    End Function

    ''' <summary> Max lies TRACK_MARGIN pixels below the top, Min TRACK_MARGIN pixels above the bottom </summary>
    Public Function PositionToPixel(position As Double) As Integer
        Dim span = _max - _min
        If span = 0 Then Return Height - TRACK_MARGIN
        Return CInt(Math.Round(Height - TRACK_MARGIN - (position - _min) / span * (Height - 2 * TRACK_MARGIN)))
    End Function

    ''' <summary>
    ''' The inverse of PositionToPixel: with the same sizes, pixel 87 gives (112 - 87) / 100 = 0.25.
    ''' A control too short for a track returns Min.
    ''' </summary>
    Public Function PixelToPosition(pixel As Integer) As Double
        Dim track = Height - 2 * TRACK_MARGIN
        If track <= 0 Then Return _min
        Return _min + (Height - TRACK_MARGIN - pixel) / track * (_max - _min)
    End Function

    ''' <summary>
    ''' The top handle owns the rows from 9 pixels above its tip down to the tip, and the bottom
    ''' handle owns the rows from its tip down 9 pixels. The top handle is tested first, so it wins
    ''' where the two overlap. The stem counts only within 3 pixels horizontally and inside the
    ''' track.
    ''' </summary>
    Public Function HitTest(x As Integer, y As Integer) As HitTestInfo
        Dim stem = StemLocationX()
        If Math.Abs(x - stem) <= HANDLE_SIZE Then
            Dim topPx = PositionToPixel(_top), botPx = PositionToPixel(_bottom)
            If y >= topPx - HANDLE_SIZE - 1 AndAlso y <= topPx Then Return New HitTestInfo(Parts.TopSlider)
            If y >= botPx AndAlso y <= botPx + HANDLE_SIZE + 1 Then Return New HitTestInfo(Parts.BottomSlider)
            If Math.Abs(x - stem) <= 3 AndAlso y >= TRACK_MARGIN AndAlso y <= Height - TRACK_MARGIN Then Return New HitTestInfo(Parts.Stem)
        End If
        Return New HitTestInfo(Parts.None)
    End Function

    ''' <summary>
    ''' A map entry is found only when its key equals the boxed Double, so an Integer key 1 does not
    ''' match the value 1.0. With no entry, the value is formatted, so 0.5 shows as "0.50" and 0.125
    ''' as "0.125".
    ''' </summary>
    Private Function MapText(value As Double, map As IDictionary) As String
        If map IsNot Nothing AndAlso map.Contains(value) Then Return map(value).ToString()
        Return value.ToString(LabelFormat)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g = e.Graphics
        Dim stem = StemLocationX()
        Dim topPx = PositionToPixel(_top), botPx = PositionToPixel(_bottom)
        If ShowRangeHilightColor Then
            Using br As New SolidBrush(RangeHilightColor)
                ' The highlight is 10 pixels wide and runs from the top handle's tip down to the
                ' bottom handle's tip.
                g.FillRectangle(br, stem - 5, topPx, 10, botPx - topPx)
            End Using
        End If
        If DrawStem Then g.DrawLine(Pens.DimGray, stem, TRACK_MARGIN, stem, Height - TRACK_MARGIN)
        Dim handleBrush = If(SlidersEnabled, Brushes.SteelBlue, Brushes.Gray)
        ' The top handle is a triangle whose point is at the value's pixel and whose body lies
        ' above it; the bottom handle mirrors it below.
        g.FillPolygon(handleBrush, {New Point(stem - HANDLE_SIZE, topPx - HANDLE_SIZE), New Point(stem + HANDLE_SIZE, topPx - HANDLE_SIZE), New Point(stem, topPx)})
        g.FillPolygon(handleBrush, {New Point(stem - HANDLE_SIZE, botPx + HANDLE_SIZE), New Point(stem + HANDLE_SIZE, botPx + HANDLE_SIZE), New Point(stem, botPx)})
        If LabelPosition <> PositionEnum.None Then
            Dim flags = TextFormatFlags.VerticalCenter Or If(LabelPosition = PositionEnum.Left, TextFormatFlags.Right, TextFormatFlags.Left)
            Dim x = If(LabelPosition = PositionEnum.Left, 0, stem + HANDLE_SIZE + 1)
            Dim w = If(LabelPosition = PositionEnum.Left, stem - HANDLE_SIZE - 1, Width - x)
            ' The label box starts 10 pixels above the tip and is 14 pixels tall, so the text is
            ' centred on the triangle's body.
            TextRenderer.DrawText(g, MapText(_top, DataMap), Font, New Rectangle(x, topPx - HANDLE_SIZE - 2, w, 14), ForeColor, flags)
            TextRenderer.DrawText(g, MapText(_bottom, DataMap), Font, New Rectangle(x, botPx - 4, w, 14), ForeColor, flags)
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        Dim part = HitTest(e.X, e.Y).Part
        ' Only a left press on a handle while SlidersEnabled starts a drag. Such a press is not
        ' passed to the base class, so MouseDown is not raised for it.
        If SlidersEnabled AndAlso e.Button = MouseButtons.Left AndAlso (part = Parts.TopSlider OrElse part = Parts.BottomSlider) Then
            _grabbed = part
            _grabOffset = e.Y - PositionToPixel(If(part = Parts.TopSlider, _top, _bottom))
            ' Capture keeps move and up messages coming to the control even when the cursor leaves
            ' it during a drag.
            Capture = True
            If part = Parts.TopSlider Then RaiseEvent TopSliderGrabbed(Me, EventArgs.Empty) Else RaiseEvent BottomSliderGrabbed(Me, EventArgs.Empty)
        Else
            MyBase.OnMouseDown(e)
        End If
    End Sub

    ''' <summary> A dragged handle stays between the other handle and its end of the stem </summary>
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        If _grabbed = Parts.None Then
            Dim part = HitTest(e.X, e.Y).Part
            ' The tooltip prefers PopupMap and falls back to DataMap. Away from a handle the text
            ' is Nothing, which clears the tooltip.
            Dim tip = If(part = Parts.TopSlider, MapText(_top, If(PopupMap, DataMap)), If(part = Parts.BottomSlider, MapText(_bottom, If(PopupMap, DataMap)), Nothing))
            ' SetToolTip is called only when the text actually changes, not on every mouse move.
            If ToolTip IsNot Nothing AndAlso ToolTip.GetToolTip(Me) <> If(tip, "") Then ToolTip.SetToolTip(Me, tip)
            MyBase.OnMouseMove(e)
            Return
        End If
        ' The pointer position minus the offset is the handle tip's pixel. For example, with
        ' Height 124 and offset -3, a mouse at y 60 gives pixel 63, which is (112 - 63) / 100 =
        ' 0.49, rounded to DecimalPrecision.
        Dim pos = Math.Round(PixelToPosition(e.Y - _grabOffset), DecimalPrecision)
        If _grabbed = Parts.TopSlider Then
            ' The top handle is clamped to Bottom..Max and the bottom handle to Min..Top. So with
            ' Bottom at 0.6, the 0.49 above becomes 0.6.
            TopPosition = Math.Min(_max, Math.Max(_bottom, pos))
        Else
            BottomPosition = Math.Max(_min, Math.Min(_top, pos))
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        If _grabbed = Parts.None Then
            MyBase.OnMouseUp(e)
            Return
        End If
        Dim part = _grabbed
        ' _grabbed is cleared before capture is released and the Released event is raised, so a
        ' handler finds the control out of drag mode.
        _grabbed = Parts.None
        Capture = False
        If part = Parts.TopSlider Then RaiseEvent TopSliderReleased(Me, EventArgs.Empty) Else RaiseEvent BottomSliderReleased(Me, EventArgs.Empty)
    End Sub

End Class
