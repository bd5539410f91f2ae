' Draws an Outlook-style navigation panel whose child controls are NavPage pages: a gradient
' header with the selected page's caption, a subheader, the selected page's content area, a
' draggable gripper, a stack of large buttons and a row of small icon buttons beside an optional
' drop-down arrow. CalculateLayout turns the control size, header settings and requested
' visible-button count into the shared rectangles and DockPadding. CalButtonDimension then writes
' each page's button rectangle and large/small flag, which OnPaint and the mouse handlers only
' read. Property setters, resizes and child add/remove rerun the layout, so the rectangles are
' current before painting or hit testing. Mouse moves track a hover index, dragging the gripper
' changes how many large buttons show, and a left click on a button selects its page and raises
' OnSelectedIndexChange.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' This class reimplements a Panel similirarly to Outlook XP control
''' </summary>
<DefaultProperty("Items"), Designer(GetType(OutlookPanelDesigner))> _
Partial Public Class OutlookPanel
    Inherits System.Windows.Forms.UserControl
    
    ''' <summary>
    ''' Horizontal strip between the page area and the large buttons; 8 pixels high, its Y is set by
    ''' CalculateLayout, and a mouse-down inside it starts a resize drag.
    ''' </summary>
    Private rcGripper As Rectangle
    ''' <summary>
    ''' Strip one button height high at the foot of the control; the small buttons and the arrow sit
    ''' in it, and the large buttons stack upward from its top edge.
    ''' </summary>
    Private rcBottom As Rectangle
    ''' <summary>
    ''' Right-hand end of the bottom strip, 20 pixels wide when the drop-down arrow is shown and 2
    ''' otherwise; small buttons are laid out leftward from its X.
    ''' </summary>
    Private rcArrow As Rectangle
    Private rcHeader As Rectangle
    Private rcSubHeader As Rectangle

    Private miHeaderHeight As Integer = 22
    Private miSubHeaderHeight As Integer = 18
    Private crHeaderFontColor As Color = Color.White
    Private crHeaderColor1 As Color = Color.FromArgb(89, 135, 214)
    Private crHeaderColor2 As Color = Color.FromArgb(3, 56, 147)
    ''' <summary>
    ''' Palette indexed as (button state, gradient stop); FillButton reads columns 0-1 for the
    ''' Outlook2003 look and columns 0-3 for Outlook2007, and row 0 also colours the subheader and
    ''' gripper.
    ''' </summary>
    Private maColors(4, 4) As Color
    Private crSubHeaderColor2 As Color = SystemColors.InactiveCaptionText
    Private moHeaderFont As New Font("Tahoma", 11, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
    Private mbShowArrow As Boolean = False
    Private mbShowHeader As Boolean = True
    Private mbShowSubHeader As Boolean = True

    Private moToolTip As New ToolTip()

    ''' <summary>
    ''' Selects both the palette SetStyleColor fills and the fill style and icons used when painting
    ''' buttons, gripper and arrow.
    ''' </summary>
    Private miRenderer As Renderer = Renderer.Outlook2003

    Private miButtonHeight As Integer = 28
    ''' <summary>
    ''' Width of each small icon button; the constructor replaces it with 80 percent of the button
    ''' height rounded down.
    ''' </summary>
    Private miSmallBWidth As Integer = 16
    ''' <summary>
    ''' Minimum height kept for the page area; the gripper is never placed above DockPadding.Top
    ''' plus this value.
    ''' </summary>
    Private miPanelMinHeight As Integer = 30
    ''' <summary>
    ''' miMaxVisible is how many large buttons are drawn, miSetVisible how many were asked for, and
    ''' miSBMax how many pages show as small buttons; pages 0 to miMaxVisible-1 are large and the
    ''' next miSBMax are small.
    ''' </summary>
    Private miMaxVisible As Integer = 0
    Private miSetVisible As Integer = 0
    Private miSBMax As Integer = 0

    ''' <summary>
    ''' True between a mouse-down on the gripper and the next mouse-up; while set, mouse moves
    ''' resize instead of hover-testing.
    ''' </summary>
    Private mbResizing As Boolean = False

	Public Event OnSelectedIndexChange(ByVal NewIndex As Integer, ByVal OldIndex As Integer)

    ''' <summary>
    ''' Vertical limits for the gripper, recomputed by CalculateLayout: the start is the page-area
    ''' top plus the minimum height, the end is one button height plus the gripper height above the
    ''' bottom.
    ''' </summary>
    Private miBStart As Object = 0
    Private miBEnd As Object = 0
    ''' <summary>
    ''' -2 means nothing is hovered, -1 the drop-down arrow, and 0 or more the page whose button is
    ''' under the pointer.
    ''' </summary>
    Private miHoverButton As Integer = -2
    ''' <summary>
    ''' Index of the selected page; OnPaint and the click handler read it directly, while the
    ''' SelectedIndex getter also pulls it back into the page range.
    ''' </summary>
    Private miSelectedButton As Integer = 0
    Private cBorder As Color = Color.FromArgb(0, 45, 150)

    <Category("Outlook Panel")> _
    Public Property ButtonHeight() As Integer
        Get
            Return miButtonHeight
        End Get
        Set(ByVal Value As Integer)
            miButtonHeight = Value
            rcBottom.Height = miButtonHeight
            ' rcArrow gets its height only here and in the constructor, so it must follow the new
            ' button height for its fill and hit area.
            rcArrow.Height = miButtonHeight
            CalculateLayout()
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property HeaderFont() As Font
        Get
            Return moHeaderFont
        End Get
        Set(ByVal Value As Font)
            moHeaderFont = Value
            CalculateLayout()
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property HeaderHeight() As Integer
        Get
            Return miHeaderHeight
        End Get
        Set(ByVal Value As Integer)
            miHeaderHeight = Value
            CalculateLayout()
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property BorderColor() As Color
        Get
            Return cBorder
        End Get
        Set(ByVal Value As Color)
            cBorder = Value
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property HeaderFontColor() As Color
        Get
            Return crHeaderFontColor
        End Get
        Set(ByVal Value As Color)
            crHeaderFontColor = Value
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property HeaderBGColor1() As Color
        Get
            Return crHeaderColor1
        End Get
        Set(ByVal Value As Color)
            crHeaderColor1 = Value
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property HeaderBGColor2() As Color
        Get
            Return crHeaderColor2
        End Get
        Set(ByVal Value As Color)
            crHeaderColor2 = Value
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property SubHeaderHeight() As Integer
        Get
            Return miSubHeaderHeight
       End Get
       Set(ByVal Value As Integer)
            miSubHeaderHeight = Value
            CalculateLayout()
            Invalidate()
       End Set
   End Property

    <Category("Outlook Panel")> _
    Public Property ShowDropdownArrow() As Boolean
        Get
            Return mbShowArrow
        End Get
        Set(ByVal Value As Boolean)
            mbShowArrow = Value
            CalculateLayout()
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property ShowHeader() As Boolean
        Get
            Return mbShowHeader
        End Get
        Set(ByVal Value As Boolean)
            mbShowHeader = Value
            CalculateLayout()
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property ShowSubHeader() As Boolean
        Get
            Return mbShowSubHeader
        End Get
        Set(ByVal Value As Boolean)
            mbShowSubHeader = Value
            CalculateLayout()
            Invalidate()
        End Set
    End Property

    <Category("Outlook Panel")> _
    Public Property VisibleButton() As Integer
        Get
            Return miSetVisible
        End Get
        Set(ByVal Value As Integer)
            ' CalculateLayout lowers miSetVisible to the page count but only limits miMaxVisible
            ' to what fits, so the getter can report more buttons than are drawn.
            miSetVisible = Value
            CalculateLayout()
            Invalidate()
        End Set
    End Property

    <Editor(GetType(NavPageCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public ReadOnly Property NavPages() As Control.ControlCollection
        Get
            ' Pages are the panel's own child controls, so their order in Controls is the order of
            ' the buttons.
            Return Me.Controls
        End Get
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Default Public ReadOnly Property Pages(ByVal Index As Integer) As NavPage
        Get
            ' Out-of-range indexes give Nothing instead of throwing, which lets the layout and
            ' paint loops stop past the last page; a child that is not a NavPage makes CType
            ' throw.
            If Index >= 0 And Index < Me.Controls.Count Then
                Return CType(Me.Controls.Item(Index), NavPage)
            Else
                Return Nothing
            End If
        End Get
    End Property

    <Category("Outlook Panel")> _
    Public Property SelectedIndex() As Integer
		Get
			' With no pages the index reads as -1; a stored index past the end is moved to the
			' last page and kept.
			If Me.Controls.Count = 0 Then
				Return -1
			ElseIf miSelectedButton >= Me.Controls.Count Then
				miSelectedButton = Me.Controls.Count - 1
			End If
			Return miSelectedButton
		End Get
		Set(ByVal Value As Integer)
			' Any out-of-range value, including -1, selects page 0; with no pages the loop below
			' does nothing.
			If (Value >= 0 And Value < Me.Controls.Count) Then
				miSelectedButton = Value
			Else
				miSelectedButton = 0
			End If

			Dim i As Integer
			' Only the selected page is visible and it receives focus, so the docked content area
			' shows one page at a time.
			For i = 0 To Me.Controls.Count - 1
				Me.Controls(i).Visible = (miSelectedButton = i)
				If miSelectedButton = i Then
					Me.Controls(i).Select()
				End If
			Next

			CalculateLayout()
			Invalidate()
		End Set
    End Property

    Public Sub New()
        ' Double buffering with painting only in WM_PAINT avoids flicker, and ResizeRedraw
        ' repaints the whole control on resize because the layout depends on its size.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
		InitializeComponent()

        ' Keeps docked pages clear of the headers and the one-pixel border; CalculateLayout
        ' recomputes the top and bottom padding every time it runs.
        DockPadding.Top = miHeaderHeight + miSubHeaderHeight + 1
		Me.DockPadding.Left = 1
		Me.DockPadding.Right = 1

        ' The gripper height fixed here feeds miBEnd in CalculateLayout; its width and position
        ' are replaced by the layout.
        rcGripper.Height = 8
        rcGripper.Width = 5
        rcBottom.Height = miButtonHeight
		rcArrow.Width = 20
		rcArrow.Height = miButtonHeight
		' 28 gives floor(22.4) = 22.
		miSmallBWidth = Math.Floor(miButtonHeight * 0.8)

		' The palette must be filled before the first layout and paint, since button fills and the
		' subheader gradient read maColors.
		SetStyleColor()

        CalculateLayout()
    End Sub

    Public Sub UpdateDisplay()
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        ' A new size changes miBEnd and how many buttons fit; the repaint comes from the
        ' ResizeRedraw style.
        CalculateLayout()
	End Sub

	Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
		MyBase.OnControlAdded(e)
		' A new page may become a large or small button, so rectangles are reassigned for all
		' pages.
		CalculateLayout()
		Invalidate()
	End Sub

	Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)
        MyBase.OnControlRemoved(e)
        CalculateLayout()
		' Reassigning the index reruns the visibility loop for the remaining pages; if the stored
		' index is now at or past the page count, the setter falls back to page 0.
		SelectedIndex = miSelectedButton
		Invalidate()
	End Sub


	Private Sub OutlookPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
		' A drag starts only when the press lands on the gripper; any other press clears the flag.
		mbResizing = rcGripper.Contains(e.X, e.Y)
	End Sub

	Private Sub OutlookPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
		mbResizing = False
	End Sub


	Private Sub OutlookPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        ' Clears the hover so no button stays highlighted after the pointer leaves.
        miHoverButton = -2
        Cursor = Cursors.Default
        Invalidate()
    End Sub

    Private Sub OutlookPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Hover is worked out from scratch on each move.
        miHoverButton = -2

        Dim moButton As NavPage
        If mbResizing Then
            ' Drag positions outside the gripper's range are ignored, so the layout keeps its last
            ' state.
            If e.Y > miBStart And e.Y < miBEnd Then
                ' Each full button height between the pointer and miBEnd makes room for one large
                ' button; miBEnd 264, pointer at 200 and height 28 give floor(64 / 28) = 2.
                miMaxVisible = Math.Floor((miBEnd - e.Y) / miButtonHeight)
                ' Storing the count as the request makes later layouts, such as after a resize,
                ' keep it.
                miSetVisible = miMaxVisible
                If miSetVisible > Me.Controls.Count Then
                    miSetVisible = Me.Controls.Count
                    miMaxVisible = miSetVisible
                End If

                miSBMax = Math.Floor((Me.Width - rcArrow.Width) / miSmallBWidth)
                'It mean we don't need scroll button
                If miSBMax > (Me.Controls.Count - miMaxVisible) Then
                    miSBMax = (Me.Controls.Count - miMaxVisible)
                End If

                rcGripper.Y = miBEnd - (miMaxVisible * miButtonHeight)
                ' Rebuilds the gripper, button rectangles and DockPadding from the new request, so
                ' the page area follows the drag.
                CalculateLayout()
            End If
        Else
            ' The gripper is tested first, then the arrow, then the page buttons.
            If rcGripper.Contains(e.X, e.Y) Then
                Cursor = Cursors.SizeNS
            ElseIf rcArrow.Contains(e.X, e.Y) Then
                Cursor = Cursors.Hand
                miHoverButton = -1
            Else
                Dim iIndex As Integer
                ' Only the first miMaxVisible + miSBMax pages have current button rectangles, so
                ' only they are hit-tested.
                For iIndex = 0 To miMaxVisible + miSBMax - 1
                    moButton = Pages(iIndex)
                    If moButton.moButtonRec.Contains(e.X, e.Y) = True Then
                        miHoverButton = iIndex
                        Cursor = Cursors.Hand
                        ' Small buttons draw no caption, so it is offered as a tooltip; over a
                        ' large button, which draws its caption, the tooltip is switched off.
                        If Not moButton.mbLarge Then
                            moToolTip.Active = True
                            moToolTip.SetToolTip(Me, moButton.Caption)
                            moToolTip.Tag = moButton
                        Else
                            moToolTip.Active = False
                        End If
                        Exit For
                    End If
                Next

                'If it's not on any button
                If miHoverButton < 0 Then
                    moToolTip.Active = False
                    moToolTip.Tag = Nothing
                    Cursor = Cursors.Default
                End If

            End If
        End If
        ' The whole control repaints so the previous hover highlight disappears.
        Invalidate()

        ' The selected page, a separate child control, is invalidated too; with no pages
        ' SelectedIndex is -1 and Pages gives Nothing.
        moButton = Pages(SelectedIndex)
        If moButton IsNot Nothing Then
            moButton.Invalidate()
        End If
    End Sub

    Private Sub OutlookPanel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
		' Kept so the event can report both the old and the new index.
		Dim iPrevious As Integer = miSelectedButton
        Select Case e.Button
            Case MouseButtons.Left
                ' Only a hovered page button selects; the arrow (-1) or empty space (-2) leaves
                ' the selection unchanged.
                If miHoverButton >= 0 Then
                    SelectedIndex = miHoverButton
                End If
            Case MouseButtons.Right
        End Select
        ' Raised after every click with any mouse button, so NewIndex can equal OldIndex.
        RaiseEvent OnSelectedIndexChange(miSelectedButton, iPrevious)
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim psBrush1 As Brush
        Dim psPen As New Pen(cBorder)

        Dim moButton As NavPage
        Dim sHeaderText As String = "Headers"
        Dim sSubHeaderText As String = "Subheader"

        ' Bold copy of the control font for large-button captions, disposed at the end of
        ' painting.
        Dim moSmallFont As Font = New Font(Font.FontFamily, Font.Size, FontStyle.Bold)
        ' The header shows the selected page's caption, or the placeholder text when there are no
        ' pages.
        moButton = Pages(miSelectedButton)
        If moButton IsNot Nothing Then
            sHeaderText = moButton.Caption
        End If

        Dim header As New Rectangle(0, 0, Width, miHeaderHeight)
        Dim subheader As New Rectangle(0, miHeaderHeight, Width, miSubHeaderHeight)
        psBrush1 = New Drawing2D.LinearGradientBrush(header, crHeaderColor1, crHeaderColor2, Drawing2D.LinearGradientMode.Vertical)

        Dim psBrushText As Brush = New SolidBrush(crHeaderFontColor)
        e.Graphics.FillRectangle(psBrush1, header)
        ' Centred vertically: half the header height minus half the font height, so 11 minus half
        ' the font height for the default 22.
        e.Graphics.DrawString(sHeaderText, moHeaderFont, psBrushText, 5, miHeaderHeight / 2 - moHeaderFont.Height / 2)
        psBrush1.Dispose()
        psBrushText.Dispose()

        ' Gradient from palette row 0, columns 0 and 2.
        psBrush1 = New Drawing2D.LinearGradientBrush(subheader, maColors(0, 0), maColors(0, 2), Drawing2D.LinearGradientMode.Vertical)

        e.Graphics.FillRectangle(psBrush1, subheader)
        e.Graphics.DrawString(sSubHeaderText, Font, Brushes.Black, 5, _
            (miHeaderHeight) + (miSubHeaderHeight / 2) - Font.Height / 2)
        psBrush1.Dispose()

		e.Graphics.DrawRectangle(psPen, header)
        e.Graphics.DrawRectangle(psPen, 0, miHeaderHeight, Width, miSubHeaderHeight)

        ' The whole bottom strip gets the base fill first, so space not covered by small buttons
        ' or the arrow still matches them.
        FillButton(rcBottom, e.Graphics, ButtonState.Passive)

        Dim iIndex As Integer
        For iIndex = 0 To miMaxVisible + miSBMax - 1
            moButton = Pages(iIndex)
            If moButton IsNot Nothing Then
                ' Each button gets the base fill and then, if needed, one overlay for its state; a
                ' button that is both selected and hovered uses SelectedHovering.
                FillButton(moButton.moButtonRec, e.Graphics, ButtonState.Passive)

                If miSelectedButton = iIndex And miHoverButton = iIndex Then
                    FillButton(moButton.moButtonRec, e.Graphics, ButtonState.SelectedHovering)
                ElseIf miHoverButton = iIndex Then
                    FillButton(moButton.moButtonRec, e.Graphics, ButtonState.Hovering)
                ElseIf miSelectedButton = iIndex Then
                    FillButton(moButton.moButtonRec, e.Graphics, ButtonState.Selected)
                End If

                Dim moImageRec As New Rectangle
                If moButton.mbLarge Then

                    ' Large buttons draw a square icon 70 percent of the button height at X 10
                    ' with the bold caption 8 pixels to its right; height 28 gives a 20-pixel icon
                    ' (19.6 rounded on conversion) 4 pixels below the button top.
                    moImageRec.Width = miButtonHeight * 0.7
                    moImageRec.Height = miButtonHeight * 0.7
                    moImageRec.X = 10
                    moImageRec.Y = moButton.moButtonRec.Y + Math.Floor((miButtonHeight / 2) - (moImageRec.Width / 2))
                    e.Graphics.DrawString(moButton.Caption, moSmallFont, Brushes.Black, _
                            moImageRec.X + moImageRec.Width + 8, moButton.moButtonRec.Y + (miButtonHeight / 2 - Font.Height / 2) + 2)
                Else
                    ' Small buttons centre a square icon 70 percent of the small width; width 22
                    ' gives 15 pixels, placed floor(11 - 7.5) = 3 across and floor(14 - 7.5 - 1) =
                    ' 5 down.
                    moImageRec.Width = miSmallBWidth * 0.7
                    moImageRec.Height = miSmallBWidth * 0.7
                    moImageRec.X = moButton.moButtonRec.X + Math.Floor((miSmallBWidth / 2) - (moImageRec.Width / 2))
                    moImageRec.Y = moButton.moButtonRec.Y + Math.Floor((miButtonHeight / 2) - (moImageRec.Width / 2) - 1)
                End If
                ' The page's Image is converted with ToBitmap on each paint, and that bitmap is
                ' disposed right after drawing.
                Using moImage As Bitmap = moButton.Image.ToBitmap()
                    e.Graphics.DrawImage(moImage, moImageRec)
                End Using

            End If
        Next

        ' The line along the top of the bottom strip is drawn after the buttons so they do not
        ' cover it.
        e.Graphics.DrawLine(psPen, rcBottom.X, rcBottom.Y, rcBottom.Width + rcBottom.X, rcBottom.Y)
        ' Gripper and arrow are painted over the buttons, and the outer border last so nothing
        ' overdraws it.
        PaintGripRectangle(e.Graphics)
        PaintDropDownRectangle(e.Graphics)
        e.Graphics.DrawRectangle(psPen, 0, 0, Me.Width - 1, Me.Height - 1)

        psPen.Dispose()
        moSmallFont.Dispose()
    End Sub

    Private Sub FillButton(ByVal rectangle As Rectangle, ByVal graphics As Graphics, ByVal iState As ButtonState)
        ' The state's integer value picks the maColors row, so every ButtonState used here must
        ' map to 0 through 4.
        Select Case miRenderer
            Case Renderer.Outlook2003
                Dim psBrush As Brush
                psBrush = New Drawing2D.LinearGradientBrush(rectangle, maColors(CInt(iState), 0), maColors(CInt(iState), 1), Drawing2D.LinearGradientMode.Vertical)
                
                graphics.FillRectangle(psBrush, rectangle)
                psBrush.Dispose()
            Case Renderer.Outlook2007
                Dim psBrush As Brush
                Dim psTempRec As Rectangle = rectangle
                psBrush = New Drawing2D.LinearGradientBrush(psTempRec, maColors(CInt(iState), 0), maColors(CInt(iState), 1), Drawing2D.LinearGradientMode.Vertical)
                ' The 2007 look fills two bands from brushes spanning the whole button: the top
                ' 15/32 with columns 0-1, then from 12/32 down to the bottom with columns 2-3,
                ' overlapping the first; for height 28 the top band is 13 pixels and the lower
                ' band starts 10 pixels down.
                psTempRec.Height = miButtonHeight * 15 / 32
                graphics.FillRectangle(psBrush, psTempRec)
                psBrush.Dispose()

                psTempRec = rectangle
                psBrush = New Drawing2D.LinearGradientBrush(psTempRec, maColors(CInt(iState), 2), maColors(CInt(iState), 3), Drawing2D.LinearGradientMode.Vertical)
                psTempRec.Y = psTempRec.Y + miButtonHeight * 12 / 32
                psTempRec.Height = psTempRec.Height - miButtonHeight * 12 / 32
                graphics.FillRectangle(psBrush, psTempRec)
                psBrush.Dispose()
        End Select

        Dim psPen As New Pen(cBorder)
        ' Every fill ends with a border line across its top edge, which separates stacked buttons.
        graphics.DrawLine(psPen, rectangle.X, rectangle.Y, rectangle.Width + rectangle.X, rectangle.Y)
        psPen.Dispose()
    End Sub

    Private Sub PaintGripRectangle(ByVal graphics As Graphics)
        ' Gradient from palette row 0, column 1, down to the border colour.
        Dim pBrush As Brush = New Drawing2D.LinearGradientBrush(rcGripper, maColors(0, 1), cBorder, Drawing2D.LinearGradientMode.Vertical)
        Dim psPen As Pen = New Pen(cBorder, 1)

        graphics.FillRectangle(pBrush, rcGripper)

        Dim Grip_Image As Icon = My.Resources.Grip2003
        If miRenderer = Renderer.Outlook2007 Then
            Grip_Image = My.Resources.Grip2007
        End If

		' The grip icon is centred horizontally in the control and vertically in the gripper, one
		' pixel lower.
		Dim gripRec As New Rectangle(CInt(Me.Width / 2 - CInt(Grip_Image.Width / 2)), CInt(rcGripper.Height / 2) - CInt(Grip_Image.Height / 2) + rcGripper.Y + 1, Grip_Image.Width, Grip_Image.Height)

		graphics.DrawIcon(Grip_Image, gripRec)
		graphics.DrawLine(psPen, rcGripper.X, rcGripper.Y, Width, rcGripper.Y)
		Grip_Image.Dispose()
		psPen.Dispose()
		pBrush.Dispose()
	End Sub

	Private Sub PaintDropDownRectangle(ByVal graphics As Graphics)
		' With the arrow hidden, rcArrow is only 2 pixels wide and nothing is drawn there.
		If (Not Me.mbShowArrow) Then
			Exit Sub
		End If

		Dim Drop_Image As Icon = My.Resources.DropDown2003
        If miRenderer = Renderer.Outlook2007 Then
            Drop_Image = My.Resources.DropDown2007
        End If

        ' -1 is the hover value MouseMove sets over the arrow.
        If miHoverButton = -1 Then
            FillButton(rcArrow, graphics, ButtonState.Hovering)
        Else
            FillButton(rcArrow, graphics, ButtonState.Passive)
        End If

		' The icon is centred in rcArrow, one pixel lower.
		Dim arrowRec As New Rectangle(CInt(rcArrow.X + (rcArrow.Width / 2 - Drop_Image.Width / 2)), CInt(rcArrow.Y + (rcArrow.Height / 2 - Drop_Image.Height / 2 + 1)), Drop_Image.Width, Drop_Image.Height)

		graphics.DrawIcon(Drop_Image, arrowRec)
		Drop_Image.Dispose()
	End Sub

	Private Sub SetStyleColor()
		' Later assignments in a branch replace earlier ones for the same cell, so the
		' ProfessionalColors entries are what gets painted, and they follow the system theme.
		If miRenderer = Renderer.Outlook2003 Then
			maColors(0, 0) = Color.FromArgb(203, 225, 252)
			maColors(0, 1) = Color.FromArgb(125, 166, 223)
			maColors(0, 0) = ProfessionalColors.ToolStripGradientBegin
			maColors(0, 1) = ProfessionalColors.ToolStripGradientEnd
			maColors(0, 2) = ProfessionalColors.ToolStripGradientEnd

			maColors(1, 0) = Color.FromArgb(255, 255, 220)
			maColors(1, 1) = Color.FromArgb(247, 192, 91)
			maColors(2, 0) = Color.FromArgb(247, 218, 124)
			maColors(2, 1) = Color.FromArgb(232, 127, 8)
			maColors(3, 0) = Color.FromArgb(232, 127, 8)
			maColors(3, 1) = Color.FromArgb(247, 218, 124)

				'Set the border color
			cBorder = ProfessionalColors.ButtonPressedHighlightBorder

				'Main pane
			crHeaderColor1 = ProfessionalColors.OverflowButtonGradientBegin
			' This branch also sets the border and header colours, so each call replaces values
			' set through BorderColor, HeaderBGColor1 and HeaderBGColor2.
			crHeaderColor2 = ProfessionalColors.OverflowButtonGradientEnd
		Else
			' Rows here use all four columns for the two-band fill of the 2007 look.
			maColors(0, 0) = Color.FromArgb(227, 239, 255)
			maColors(0, 1) = Color.FromArgb(196, 221, 255)
			maColors(0, 2) = Color.FromArgb(173, 209, 255)
			maColors(0, 3) = Color.FromArgb(193, 219, 255)
			
			maColors(1, 0) = Color.FromArgb(255, 254, 228)
			maColors(1, 1) = Color.FromArgb(255, 232, 166)
			maColors(1, 2) = Color.FromArgb(255, 215, 103)
			maColors(1, 3) = Color.FromArgb(255, 230, 159)
			maColors(2, 0) = Color.FromArgb(255, 217, 170)
			maColors(2, 1) = Color.FromArgb(255, 187, 109)
			maColors(2, 2) = Color.FromArgb(255, 171, 63)
			maColors(2, 3) = Color.FromArgb(254, 225, 123)
			maColors(3, 0) = Color.FromArgb(255, 189, 105)
			maColors(3, 1) = Color.FromArgb(255, 172, 66)
			maColors(3, 2) = Color.FromArgb(251, 140, 60)
			maColors(3, 3) = Color.FromArgb(254, 211, 101)

			cBorder = Color.FromArgb(101, 147, 207)

			' Only columns 0 and 1 of row 0 take ProfessionalColors; columns 2 and 3 keep the
			' fixed colours above.
			maColors(0, 0) = ProfessionalColors.ToolStripGradientBegin
            maColors(0, 1) = ProfessionalColors.ToolStripGradientMiddle

            maColors(1, 0) = Color.FromArgb(255, 254, 228)
			maColors(1, 1) = Color.FromArgb(255, 232, 166)
			maColors(1, 2) = Color.FromArgb(255, 215, 103)
			maColors(1, 3) = Color.FromArgb(255, 230, 159)
				
			maColors(2, 0) = Color.FromArgb(255, 217, 170)
			maColors(2, 1) = Color.FromArgb(255, 187, 109)
			maColors(2, 2) = Color.FromArgb(255, 171, 63)
			maColors(2, 3) = Color.FromArgb(254, 225, 123)

			maColors(3, 0) = Color.FromArgb(255, 189, 105)
			maColors(3, 1) = Color.FromArgb(255, 172, 66)
			maColors(3, 2) = Color.FromArgb(251, 140, 60)
			maColors(3, 3) = Color.FromArgb(254, 211, 101)
		End If
	End Sub

    Private Sub CalculateLayout()
        Dim iCountBA As Integer = 0
        Dim iBEstimated As Integer
        ' Child docking is held until DockPadding and all rectangles are updated, then resumed at
        ' the end.
        Me.SuspendLayout()

        'Determine the small button width
        rcArrow.Width = 2
        If mbShowArrow Then
            rcArrow.Width = 20
        End If
        ' One border pixel plus each header band that is shown; the defaults give 1 + 22 + 18 =
        ' 41.
        DockPadding.Top = 1
        If mbShowHeader Then DockPadding.Top += miHeaderHeight
        If mbShowSubHeader Then DockPadding.Top += miSubHeaderHeight

        ' For a 300-pixel-high control with default sizes, miBStart = 41 + 30 = 71 and miBEnd =
        ' 300 - 28 - 8 = 264.
        miBStart = DockPadding.Top + miPanelMinHeight
        miBEnd = Me.Height - miButtonHeight - rcGripper.Height

        'Adjust the value of visible button
        If miSetVisible > Me.Controls.Count Then
            miSetVisible = Me.Controls.Count
        End If
        ' miMaxVisible starts from the request and is then cut to what fits, while miSetVisible
        ' keeps the request.
        miMaxVisible = miSetVisible

        'Calculate how many button can fit now
        iBEstimated = Math.Floor((miBEnd - miBStart) / miButtonHeight)
        'No button can fit
        If iBEstimated < 0 Then iBEstimated = 0
        'Adjust the max with estimation
        If miMaxVisible > iBEstimated Then miMaxVisible = iBEstimated

        'Adjust the gripper position
        rcGripper.X = 1
        ' With the example, floor((264 - 71) / 28) = 6 buttons fit, and a request of 3 puts the
        ' gripper at 264 - 84 = 180.
        rcGripper.Y = miBEnd - (miMaxVisible * miButtonHeight)
        rcGripper.Width = Width - 1

        'Move the rectangle to the top of large button
        rcBottom.X = 1
        ' The bottom strip takes the last button height of the control, 272 in the example.
        rcBottom.Y = Height - miButtonHeight
        rcBottom.Width = Width - 1
        rcBottom.Height = miButtonHeight

        'The panel is too small to have minimum visible button
        If (miBEnd < miBStart) Then
            ' When even the minimum page area does not fit, the gripper and bottom strip are
            ' pinned just below it, so the strip extends past the control's bottom edge.
            rcGripper.Y = miBStart
            rcBottom.Y = miBStart + rcGripper.Height
        End If

        ' The arrow sits at the right end of the bottom strip.
        rcArrow.Y = rcBottom.Y
        rcArrow.X = Width - rcArrow.Width

        'How many buttons can fit
        miSBMax = Math.Floor((Me.Width - rcArrow.Width) / miSmallBWidth)
        'The number of buttons - the max number we can hold
        iCountBA = Me.Controls.Count - miMaxVisible
        'It mean we don't need scroll button
        If miSBMax > iCountBA Then
            ' With width 200 and the 2-pixel arrow, floor(198 / 22) = 9 small slots, cut to the
            ' pages left after the large ones; 5 pages with 3 large leave 2.
            miSBMax = iCountBA
        End If

        'Adjust the bottom according to the gripper
        DockPadding.Bottom = Height - rcGripper.Top

        ' The bottom padding set above runs from the gripper to the bottom, 300 - 180 = 120 in the
        ' example, so docked pages fill the space between headers and gripper; button rectangles
        ' are assigned only after both counts are final.
        CalButtonDimension()
        Me.ResumeLayout()
    End Sub

    Private Sub CalButtonDimension()
        Dim moButton As NavPage
        Dim rOriginal As Rectangle = rcBottom
        Dim iIndex As Integer = 0

        ' Starting one button above the first slot and adding a height per step stacks the large
        ' buttons directly above the bottom strip: bottom at 272 and 3 buttons give 188, 216 and
        ' 244, just under the gripper at 180-188.
        rOriginal.Y -= miMaxVisible * miButtonHeight + miButtonHeight
        rOriginal.Height = miButtonHeight
        Dim i As Integer
        For i = miMaxVisible To 1 Step -1
            moButton = Pages(iIndex)
            ' Fewer pages than slots simply end the loop.
            If moButton Is Nothing Then Exit For
            rOriginal.Y = rOriginal.Y + miButtonHeight
            moButton.moButtonRec = rOriginal
            moButton.mbLarge = True
            iIndex += 1
        Next

        rOriginal = rcArrow
        rOriginal.Width = miSmallBWidth
        ' Small buttons are placed the same way, right to left against the arrow, using the pages
        ' after the large ones: arrow at 198 and 2 buttons of 22 give X 154 and 176.
        rOriginal.X -= miSBMax * miSmallBWidth + miSmallBWidth

		For i = miSBMax To 1 Step -1
			moButton = Pages(iIndex)
			If moButton Is Nothing Then Exit For
			rOriginal.X = rOriginal.X + miSmallBWidth
			moButton.moButtonRec = rOriginal
			moButton.mbLarge = False
			iIndex += 1
		Next
	End Sub


	''' <summary>
	''' Reports whether a point falls on the gripper or on a current button rectangle; points on the
	''' arrow, headers or page area give False.
	''' </summary>
	Friend Function HitTest(ByVal e As Point) As Boolean
		If rcGripper.Contains(e.X, e.Y) Then Return True

		For iIndex = 0 To miMaxVisible + miSBMax - 1
			Dim moButton As NavPage = Pages(iIndex)
			If (moButton IsNot Nothing) AndAlso moButton.moButtonRec.Contains(e.X, e.Y) Then
				Return True
			End If
		Next
		Return False
	End Function

	Private Sub OutlookPanel_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
		' ProfessionalColors follow the system theme, so the palette is reloaded and the layout
		' rebuilt when system colours change.
		SetStyleColor()
		CalculateLayout()
	End Sub
End Class
