' Holds the content of one navigation page as a panel that always fills its parent, together with
' the caption, sub-caption and icon used to present it. Caption is the control's Name, and Image
' falls back to a built-in default icon when none is set. Dock and Anchor are locked and hidden
' from the designer. The page is kept out of the toolbox and given its own designer.
#Region "Imports"

Imports System.ComponentModel

#End Region

<ToolboxItem(False), Designer(GetType(NavPageDesigner))> _
Public Class NavPage
    Inherits Panel

#Region "Private Member"

    Private msSubHeader As String = ""

    Private mbVisible As Boolean = True, mbEnable As Boolean = True
    Private mbSelected As Boolean = False

    ''' <summary>
    ''' Starts as the built-in default icon. The Image getter also returns that icon if this field
    ''' is later set to Nothing.
    ''' </summary>
    Private moImage As Icon = My.Resources.DefaultIcon

    ' NavigatorPane draws button for page here
    Friend moButtonRec As Rectangle
    ' checks if the large button mode is turned on
    Friend mbLarge As Boolean

#End Region

#Region "Constructor"

    Public Sub New()

        Me.Dock = DockStyle.Fill

    End Sub

#End Region

    ''' <summary>
    ''' Reads and writes the control's Name, so renaming the page changes its caption and vice
    ''' versa.
    ''' </summary>
    <Category("Appearance")> _
    Public Property Caption() As String
        Get
            Return Name
        End Get
        Set(ByVal value As String)
            Name = value
        End Set
    End Property

    <Category("Appearance")> _
    Public Property SubCaption() As String
        Get
            Return msSubHeader
        End Get
        Set(ByVal value As String)
            msSubHeader = value
        End Set
    End Property

    <Category("Appearance")> _
    Public Property Image() As Icon
        Get
            If moImage Is Nothing Then
                Return My.Resources.DefaultIcon
            Else
                Return moImage
            End If
        End Get
        Set(ByVal value As Icon)
            moImage = value
        End Set
    End Property

    <Browsable(False), _
    DefaultValue(GetType(DockStyle), "Fill"), _
    EditorBrowsable(EditorBrowsableState.Never)> _
    Overrides Property Dock() As DockStyle
        Get
            Return MyBase.Dock
        End Get
        Set(ByVal Value As DockStyle)
            ' Any assigned value is replaced by Fill, so the page always covers its container.
            MyBase.Dock = DockStyle.Fill
        End Set
    End Property

    <Browsable(False), _
    DefaultValue(GetType(AnchorStyles), "None"), _
    EditorBrowsable(EditorBrowsableState.Never)> _
     Overrides Property Anchor() As AnchorStyles
        Get
            Return AnchorStyles.None
        End Get
        Set(ByVal Value As AnchorStyles)
            ' Anchor is pinned to None, since Fill docking already sizes the page.
            MyBase.Anchor = AnchorStyles.None
        End Set
    End Property

End Class 'NavPage
