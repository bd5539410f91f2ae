''' <summary>
''' A plotted line with a colour, a width and its own VertexCollection. Selection and visibility are
''' not stored as fields: they are membership in the owner's SelectedLines and VisibleLines
''' collections, which the getters query and the setters add to or remove from. Setting Color or
''' Width notifies the owner so it can redraw. _wantVisible keeps the requested visibility apart
''' from the actual state.
''' </summary>
Public Class Line
    Inherits AxisLine

#Region "Constructor stuff"
    Private _data As VertexCollection
    Private _color As Color = Color.Red
    Private _width As Integer = 1

#End Region

    ''' <summary>
    ''' Line Color
    ''' </summary>
    ''' <returns></returns>
    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(value As Color)
            _color = value
            Owner.OnLineChangedColor(Me)    ' We just need to redraw the graph.
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _width
        End Get
        Set(value As Integer)
            _width = value
            Owner.OnLineChangedWidth(Me)
        End Set
    End Property

    Public ReadOnly Property Vertices As VertexCollection
        Get
            Return _data
        End Get
    End Property

    Public Property Selected() As Boolean
        Get
            Return Owner.SelectedLines.Contains(Me)
        End Get
        Set(value As Boolean)
            If value Then
                Owner.SelectedLines.Add(Me)
            Else
                Owner.SelectedLines.Remove(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visible(False) = x changes only the owner's VisibleLines and keeps _wantVisible; a plain
    ''' Visible = x updates both. The getter ignores setWant.
    ''' </summary>
    Public Property Visible(Optional ByVal setWant As Boolean = True) As Boolean
        Get
            Return Owner.VisibleLines.Contains(Me)
        End Get
        Set(value As Boolean)
            If setWant Then _wantVisible = value
            If value Then
                Owner.VisibleLines.Add(Me)
            Else
                Owner.VisibleLines.Remove(Me)
            End If
        End Set
    End Property

    Protected Friend Property WantVisible As Boolean
        Get
            Return _wantVisible
        End Get
        Friend Set(value As Boolean)
            _wantVisible = value
        End Set
    End Property

    ''' <summary> l(setWant) reads Visible(setWant) </summary>
    Default Public ReadOnly Property IsVisible(setWant As Boolean) As Boolean
        Get
            Return Visible(setWant)
        End Get
    End Property

    Private _wantVisible As Boolean ' Desire or want not to be visible; designed to assist LineCollection's FilterList

    Friend Sub New(pcc As ParallelCoordinateControl, index As Integer)
        MyBase.New(pcc, index)
        ' The vertex collection receives this line as its owner.
        _data = New VertexCollection(Me)
    End Sub

End Class
