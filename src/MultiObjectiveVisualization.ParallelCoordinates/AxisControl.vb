' A WinForms user control that draws one Axis as a caption label strip above a two-sided slider
' (tssData) and passes the user's actions on to the owning ParallelCoordinateControl. Slider
' coordinates are relative to the slider, so every conversion and forwarded mouse event adds or
' subtracts tssData.Left/Top to work in this control's space. Grabbing a slider records its
' position and calls OnBeginFilter; releasing it compares the new position with the recorded one
' and passes the resulting FilterOperation to OnEndFilter. Axis property changes either repaint
' the label, re-enable or disable the sliders, or re-read every data binding while slider events
' are suspended. _captionFits is recomputed whenever the caption or the size changes, and mouse
' moves over the label use it to decide whether the full caption is shown as a tooltip.
Imports System.ComponentModel
Imports Common.CustomControls

Partial Friend Class AxisControl

    ''' <summary>
    ''' Built once in the shared constructor and shared by all instances; it centres the caption
    ''' both ways on a single line with no wrapping.
    ''' </summary>
    Private Shared ReadOnly CAP_STR_FMT As StringFormat
    Private Shared ReadOnly CAP_STR_FONT As Font

    Shared Sub New()
        CAP_STR_FMT = New StringFormat
        CAP_STR_FONT = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular, GraphicsUnit.Point)
        CAP_STR_FMT.Alignment = StringAlignment.Center
        CAP_STR_FMT.LineAlignment = StringAlignment.Center
        CAP_STR_FMT.FormatFlags = StringFormatFlags.NoWrap
    End Sub

#Region "Handle slider position events"
    ''' <summary>
    ''' The bottom slider's position at grab time; the release handler compares against it to choose
    ''' the filter direction.
    ''' </summary>
    Private _botGrabPos As Double
    Private _topGrabPos As Double
#End Region


    ''' <summary>
    ''' WithEvents so that myAxis_PropertyChanged receives this axis's PropertyChanged events.
    ''' </summary>
    Private WithEvents myAxis As Axis

    Public Sub New(ax As Axis)
        myAxis = ax
        InitializeComponent()
        ' The slider uses the owner's ToolTip, the same instance that me_MouseMove uses for the
        ' caption.
        tssData.ToolTip = ax.Owner.toolTip
        ResetCaptionFitsValue()
    End Sub

    <Bindable(True)>
    <System.ComponentModel.CategoryAttribute("Appearance")>
    Public Property Caption() As String
        Get
            Return _captionText
        End Get
        Set(value As String)
            ' Only a real change re-measures the caption, so assigning the same text does nothing.
            If value <> _captionText Then
                _captionText = value
                ResetCaptionFitsValue()
            End If
        End Set
    End Property

    <Bindable(True)>
    <System.ComponentModel.CategoryAttribute("Behavior")>
    Public Property AutoScale() As Boolean
        Get
            Return myAxis.AutoScale
        End Get
        Set(value As Boolean)
            myAxis.AutoScale = value
        End Set
    End Property

    Public ReadOnly Property Axis As Axis
        Get
            Return myAxis
        End Get
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return myAxis.Index
        End Get
    End Property

    Public ReadOnly Property Owner As ParallelCoordinateControl
        Get
            Return myAxis.Owner
        End Get
    End Property

    Public Function PositionToPixel(posLocY As Double) As Integer ' Translate from data-space to screen-space.
        ' The slider returns a pixel relative to itself, so its Top is added; with the slider at
        ' Top 22, slider pixel 100 becomes 122 in this control.
        Return tssData.PositionToPixel(posLocY) + tssData.Top
    End Function

    Public Function PixelToPosition(pixLocY As Integer) As Double ' Translate from screen-space to data-space.
        ' Inverse of PositionToPixel: the slider's Top is removed before the slider converts the
        ' pixel.
        Return tssData.PixelToPosition(pixLocY - tssData.Top)
    End Function

    Public Function IsPointInLabel(x As Integer, y As Integer) As Boolean
        Return GetLabelRectangle().Contains(x, y)
    End Function

    Public Function StemLocationX() As Integer
        Return tssData.StemLocationX() + tssData.Left
    End Function

    Public Sub ManageSliderButtons()
        ' The sliders work only when both the owner and this axis allow sliding.
        tssData.SlidersEnabled = Owner.SlidersEnabled AndAlso myAxis.AllowSliding
    End Sub

    Public Sub OnLineAdded(l As Line)
        myAxis.OnLineAdded(l)
    End Sub

    Public Sub OnLineRemoved(l As Line)
        myAxis.OnLineRemoved(l)
    End Sub

    Public Sub OnVertexChanged(l As Line)
        myAxis.OnVertexChanged(l)
    End Sub

    ' ================================================== OVERRIDES ===============================================================
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        DataBindings.Add(New Binding("Caption", AxisBindingSource, "Caption", True))
        ' The slider's range and bounds are set before the binding source is attached.
        tssData.SetMinMax(myAxis.LowerBound, myAxis.UpperBound)
        tssData.SetBottomTop(myAxis.Bottom, myAxis.Top)
        ' Axis checks and slider events stay suspended while the data source is attached, so the
        ' initial binding pushes neither trigger checks nor raise slider events.
        Axis.SuspendChecks()
        tssData.SuspendEvents()
        AxisBindingSource.DataSource = myAxis
        tssData.ResumeEvents()
        Axis.ResumeChecks()
        ManageSliderButtons()
    End Sub


    'Doing this directly will proof against the possibility...
    'That Caption getting updated before HeaderPushed
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim labelRect = GetLabelRectangle()
        ' The label is drawn darker while the axis header is pushed.
        Dim br = If(Axis.HeaderPushed, Brushes.DarkGray, Brushes.LightGray)
        Dim g = e.Graphics
        g.FillRectangle(br, labelRect)
        g.DrawRectangle(Pens.Black, labelRect)
        g.DrawString(_captionText, CAP_STR_FONT, Brushes.Black, labelRect, CAP_STR_FMT)
    End Sub

    ' ================================================== END OVERRIDES ===========================================================

    Protected Overrides Sub OnResize(e As System.EventArgs)
        MyBase.OnResize(e)
        ' A new size re-runs the caption measurement used for the tooltip decision.
        ResetCaptionFitsValue()
    End Sub

    Friend Function HitTest(pt As Point) As TwoSidedSlider.HitTestInfo
        Return tssData.HitTest(pt.X, pt.Y)
    End Function

    Friend Function HitTest(x As Integer, y As Integer) As TwoSidedSlider.HitTestInfo
        Return tssData.HitTest(x, y)
    End Function

    Private Shared Function ComputeColorComplement(toColor As Color) As Color
        ' Each RGB channel is inverted and alpha is kept; for example (200, 50, 0) becomes (55,
        ' 205, 255).
        Return Color.FromArgb(toColor.A, 255 - toColor.R, 255 - toColor.G, 255 - toColor.B)
    End Function

    Private Sub me_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Owner.OnAxisControlMouseDown(Me, e)
    End Sub

    Private Sub me_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim tip = myAxis.Owner.toolTip
        ' 22 is the label height, so the tooltip applies only while the pointer is in the label
        ' strip and the caption is too large to show in full. The text is set only when it
        ' differs, and the tooltip is cleared everywhere else.
        If e.Y < 22 AndAlso Not _captionFits Then
            If tip.GetToolTip(Me) <> _captionText Then
                tip.SetToolTip(Me, _captionText)
            End If
        Else
            tip.SetToolTip(Me, Nothing)
        End If
        ' Every move is forwarded to the owner, whether or not the tooltip changed.
        Owner.OnAxisControlMouseMove(Me, e)
    End Sub

    Private Sub me_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Owner.OnAxisControlMouseUp(Me, e)
    End Sub


    Private _captionText As String
    Private _captionFits As Boolean = False

    Private Sub tssData_BottomSliderGrabbed(sender As System.Object, e As System.EventArgs) Handles tssData.BottomSliderGrabbed
        _botGrabPos = tssData.BottomPosition
        Me.Owner.OnBeginFilter()
    End Sub

    Private Sub tssData_BottomSliderReleased(sender As System.Object, e As System.EventArgs) Handles tssData.BottomSliderReleased
        Dim pos = tssData.BottomPosition
        ' An unchanged position gives NoChange; a larger release position gives BottomButtonUp and
        ' a smaller one BottomButtonDown, so a grab at 2.0 and a release at 3.5 gives
        ' BottomButtonUp.
        Dim filter = If(pos = _botGrabPos, ParallelCoordinateControl.FilterOperation.NoChange,
                        If(_botGrabPos < pos, ParallelCoordinateControl.FilterOperation.BottomButtonUp, ParallelCoordinateControl.FilterOperation.BottomButtonDown))
        Owner.OnEndFilter(Axis, filter)
    End Sub

    Private Sub tssData_TopSliderGrabbed(sender As System.Object, e As System.EventArgs) Handles tssData.TopSliderGrabbed
        _topGrabPos = tssData.TopPosition
        Me.Owner.OnBeginFilter()
    End Sub

    Private Sub tssData_TopSliderReleased(sender As System.Object, e As System.EventArgs) Handles tssData.TopSliderReleased
        Dim pos = tssData.TopPosition
        ' Unlike the bottom release, an unchanged top position returns here, before OnEndFilter is
        ' called.
        If pos = _topGrabPos Then Return
        Dim filter As ParallelCoordinateControl.FilterOperation = If(_topGrabPos < pos, ParallelCoordinateControl.FilterOperation.TopButtonUp,
                                                                        ParallelCoordinateControl.FilterOperation.TopButtonDown)
        Owner.OnEndFilter(Axis, filter)
    End Sub

    ' These are 'pass-thrus' so that the base control can be accessed externally.
    Private Sub tssData_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles tssData.MouseDown
        ' Slider mouse events are moved into this control's coordinates and passed through the
        ' same handlers, so the owner sees a single coordinate space.
        me_MouseDown(Me, TransformTSSMouseEvent(e))
    End Sub

    Private Sub tssData_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles tssData.MouseMove
        me_MouseMove(Me, TransformTSSMouseEvent(e))
    End Sub

    Private Sub tssData_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles tssData.MouseUp
        me_MouseUp(Me, TransformTSSMouseEvent(e))
    End Sub

    Private Function TransformTSSMouseEvent(e As MouseEventArgs) As System.Windows.Forms.MouseEventArgs ' Transform the hitPoint
        ' The point is offset by the slider's location; with the slider at (0, 22), the point (5,
        ' 10) becomes (5, 32).
        Return New MouseEventArgs(e.Button, e.Clicks, e.X + tssData.Left, e.Y + tssData.Top, e.Delta)
    End Function

    Private Sub myAxis_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles myAxis.PropertyChanged
        If e.PropertyName = "HeaderPushed" Then
            ' Only the label area is repainted.
            Invalidate(GetLabelRectangle())
        ElseIf e.PropertyName = "AllowSliding" Then
            ManageSliderButtons()
        Else ' Mono's BindingSource does not follow PropertyChanged: the bound values are read here
            ' Both the slider's bindings and this control's own bindings are re-read; slider
            ' events are suspended so that pushing the values in does not raise them.
            tssData.SuspendEvents()
            For Each b As Binding In tssData.DataBindings.Cast(Of Binding).Concat(DataBindings.Cast(Of Binding))
                b.ReadValue()
            Next
            tssData.ResumeEvents()
        End If
    End Sub

    Private Function GetLabelRectangle() As Rectangle
        Return New Rectangle(0, 0, 98, 22)
    End Function

    Private Sub ResetCaptionFitsValue()
        ' The caption fits only if it is strictly smaller than the 98x22 label in both width and
        ' height.
        Dim sz = TextRenderer.MeasureText(_captionText, CAP_STR_FONT)
        Dim captionRect = GetLabelRectangle()
        _captionFits = sz.Width < captionRect.Width AndAlso sz.Height < captionRect.Height
    End Sub

End Class
