' Draws a label-based title bar with a two-color linear gradient background and a one-pixel border
' on any chosen edges. Painting runs in two steps. OnPaintBackground fills the client area with a
' gradient from BackColor to BackColor2 along GradientMode. OnPaint then lets the base label draw
' its text and image before laying the border over them. AutoSize and BorderStyle are hidden from
' the designer and report fixed values, so the header keeps its layout size and only the custom
' border is drawn.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Drawing2D

#End Region

Public Class Header
    Inherits System.Windows.Forms.Label

#Region "Private Member"
    ''' <summary>
    ''' Ending color of the gradient. It is seeded from the inherited BackColor at field
    ''' initialization, then replaced by the constructor.
    ''' </summary>
    Private moBackColor2 As Color = BackColor
    Private moBorderColor As Color = Color.FromArgb(0, 45, 150)
    ''' <summary>
    ''' Direction in which OnPaintBackground blends BackColor into BackColor2.
    ''' </summary>
    Private moGradientMode As LinearGradientMode = LinearGradientMode.Vertical
    Private moDrawBorder As Boolean = True
    ''' <summary>
    ''' Per-side flags read by OnPaint. When all four are True the border is drawn as one rectangle;
    ''' otherwise each side is drawn on its own.
    ''' </summary>
    Private moBorderTop As Boolean = True
    Private moBorderLeft As Boolean = True
    Private moBorderBottom As Boolean = True
    Private moBorderRight As Boolean = True
#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        Me.TextAlign = ContentAlignment.MiddleLeft
        Me.ImageAlign = ContentAlignment.MiddleRight

        ' Default look: bold 11-point Tahoma, white text on a blue gradient, with text on the left
        ' and any image on the right.
        Me.Font = New Font("Tahoma", 11.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Me.BackColor = Color.FromArgb(89, 135, 214)
        Me.BackColor2 = Color.FromArgb(3, 56, 147)
        Me.ForeColor = Color.White
        ' Sets the base property directly because the overridden AutoSize getter reports False
        ' regardless. This keeps the header at the size its layout gives it.
        MyBase.AutoSize = False

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Hidden from the property grid. The getter always reports False, while the setter still
    ''' forwards to the base label.
    ''' </summary>
    <Browsable(False)> _
     Public Overrides Property AutoSize() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            MyBase.AutoSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden and reported as None, since the visible border comes from OnPaint and BorderColor
    ''' rather than the base label's style.
    ''' </summary>
    <Browsable(False)> _
     Public Overrides Property BorderStyle() As BorderStyle
        Get
            Return BorderStyle.None
        End Get
        Set(ByVal Value As BorderStyle)
            MyBase.BorderStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' The side flags are only stored here. OnPaint reads them on the next repaint.
    ''' </summary>
    <Category("Appearance"), _
     DisplayName("Draw Border Top")> _
    Public Property BorderTop() As Boolean
        Get
            Return moBorderTop
        End Get
        Set(ByVal value As Boolean)
            moBorderTop = value
        End Set
    End Property

    <Category("Appearance"), _
     DisplayName("Draw Border Bottom")> _
    Public Property BorderBottom() As Boolean
        Get
            Return moBorderBottom
        End Get
        Set(ByVal value As Boolean)
            moBorderBottom = value
        End Set
    End Property

    <Category("Appearance"), _
     DisplayName("Draw Border Left")> _
    Public Property BorderLeft() As Boolean
        Get
            Return moBorderLeft
        End Get
        Set(ByVal value As Boolean)
            moBorderLeft = value
        End Set
    End Property

    <Category("Appearance"), _
     DisplayName("Draw Border Right")> _
    Public Property BorderRight() As Boolean
        Get
            Return moBorderRight
        End Get
        Set(ByVal value As Boolean)
            moBorderRight = value
        End Set
    End Property

    ''' <summary>
    ''' Relays to the base color unchanged; the override exists to show it in the designer as the
    ''' gradient's starting color.
    ''' </summary>
    <DisplayName("Back Color Begin")> _
     Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
        End Set
    End Property

    <Category("Appearance"), _
     DisplayName("Back Color End")> _
    Public Property BackColor2() As Color
        Get
            Return moBackColor2
        End Get
        Set(ByVal Value As Color)
            moBackColor2 = Value
            ' Repaints so the gradient picks up the new end color at once.
            Invalidate()
        End Set
    End Property

    <Category("Appearance"), _
     DisplayName("Border Color")> _
    Public Property BorderColor() As Color
        Get
            Return moBorderColor
        End Get
        Set(ByVal Value As Color)
            moBorderColor = Value
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> _
    Public Property GradientMode() As LinearGradientMode
        Get
            Return moGradientMode
        End Get
        Set(ByVal Value As LinearGradientMode)
            moGradientMode = Value
            ' Repaints so the gradient is redrawn along the new direction.
            Invalidate()
        End Set
    End Property

#End Region

#Region "Overidden Methods"

    Protected Overrides Sub OnPaintBackground(ByVal pevent As _
     PaintEventArgs)
        ' The base fill runs first and is then fully covered by the gradient.
        MyBase.OnPaintBackground(pevent)

        Dim myBrush As Brush
        ' Bounds is in parent coordinates, so X and Y are reset to paint from the control's own
        ' origin. A header at (20, 40) sized 200 by 30 becomes (0, 0, 200, 30).
        Dim rec As Rectangle = Bounds

        rec.X = 0
        rec.Y = 0

        myBrush = New LinearGradientBrush( _
         rec, _
         BackColor, _
         BackColor2,
         GradientMode)

        pevent.Graphics.FillRectangle(myBrush, rec)
        ' The brush holds a GDI+ resource, so it is released right after the fill.
        myBrush.Dispose()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The base label paints text and image first, so the border lines end up on top of them.
        MyBase.OnPaint(e)

        ' With all four sides on, one rectangle is drawn. Width - 1 and Height - 1 keep the
        ' 1-pixel pen inside the client area, so a 200 by 30 header gets its right edge at x 199
        ' and its bottom at y 29.
        If moBorderTop And moBorderBottom And moBorderLeft And moBorderRight Then
            Using mypen As New Pen(BorderColor, 1)
                e.Graphics.DrawRectangle(mypen, 0, 0, Width - 1, Height - 1)
            End Using
        Else
            ' With mixed sides, each enabled edge is a separate line. Bottom and right sit on the
            ' last pixel row and column, while top and left run to Width and Height, where drawing
            ' past the edge is clipped.
            Using mypen As New Pen(BorderColor, 1)
                If moBorderTop = True Then
                    e.Graphics.DrawLine(mypen, 0, 0, Width, 0)
                End If
                If moBorderBottom = True Then
                    e.Graphics.DrawLine(mypen, 0, Height - 1, Width, Height - 1)
                End If
                If moBorderLeft = True Then
                    e.Graphics.DrawLine(mypen, 0, 0, 0, Height)
                End If
                If moBorderRight = True Then
                    e.Graphics.DrawLine(mypen, Width - 1, 0, Width - 1, Height - 1)
                End If
            End Using
        End If

    End Sub
#End Region

#Region "Control EventHandler"

    Private Sub Header_SystemColorsChanged(ByVal sender As Object, _
     ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        ' Repaints when system colors change so the control is redrawn with the current values.
        Invalidate()
    End Sub

#End Region

End Class 'Header
