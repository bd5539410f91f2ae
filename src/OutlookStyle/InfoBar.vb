' Shows a label with a flat background and an optional one-pixel border on any combination of its
' four sides. The base label paints background, text and image, and OnPaint then draws the border
' in BorderColor according to the four side flags. Its defaults come from system and toolstrip
' colors: the tooltip background and the professional pressed-button highlight. AutoSize and
' BorderStyle are hidden and report fixed values, so the bar keeps its layout size and the custom
' border replaces the base style.
#Region "Imports"

Imports System.ComponentModel

#End Region

Public Class InfoBar
    Inherits System.Windows.Forms.Label

#Region "Private Member"

    ''' <summary>
    ''' Overwritten by the constructor with the professional pressed-button highlight color.
    ''' </summary>
    Private moBorderColor As Color = Color.FromArgb(0, 45, 150)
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

        ' Uses SystemColors.Info, the tooltip background, so the bar takes its color from the
        ' user's color scheme.
        Me.BackColor = SystemColors.Info
        Me.BorderColor = System.Windows.Forms.ProfessionalColors.ButtonPressedHighlight
        ' Set on the base, since the AutoSize getter below always reports False.
        MyBase.AutoSize = False

    End Sub

#End Region

#Region "Properties"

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
    ''' Reported as None and hidden, because the border is drawn by OnPaint instead.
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
    ''' The side flags are only stored. OnPaint reads them when the control next repaints.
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
    ''' Passes through to the base; the override only gives the property a designer display name.
    ''' </summary>
    <DisplayName("Background Color")> _
Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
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
            ' Repaints at once so the border shows the new color.
            Invalidate()
        End Set
    End Property

#End Region


#Region "Overridden Methods"

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The base label draws background, text and image before the border is added on top.
        MyBase.OnPaint(e)

        ' With all sides on, one rectangle is drawn, inset by one pixel so the right and bottom
        ' edges land on the last column and row, e.g. x 149 for a width of 150.
        If moBorderTop And moBorderBottom And moBorderLeft And moBorderRight Then
            Using mypen As New Pen(BorderColor, 1)
                e.Graphics.DrawRectangle(mypen, 0, 0, Width - 1, Height - 1)
            End Using
        Else
            ' Otherwise each enabled side is its own line; top and left lines run to Width and
            ' Height, and the overflow is clipped at the control edge.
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

End Class 'InfoBar
