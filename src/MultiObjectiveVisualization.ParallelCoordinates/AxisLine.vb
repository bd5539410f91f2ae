''' <summary>
''' Base for items owned by a ParallelCoordinateControl: it holds the owner, an index that only
''' assembly code may change through SetIndex, and a free-form Tag.
''' </summary>
Public Class AxisLine

#Region "Constructor"
    Private _pcc As ParallelCoordinateControl
    Private _index As Integer
#End Region

    Public ReadOnly Property Index As Integer
        Get
            Return _index
        End Get
    End Property

    Public ReadOnly Property Owner As ParallelCoordinateControl
        Get
            Return _pcc
        End Get
    End Property

    Public Property Tag As Object

    Friend Sub SetIndex(newIndex As Integer)
        _index = newIndex
    End Sub

    Friend Sub New(pcc As ParallelCoordinateControl, index As Integer)
        _pcc = pcc
        _index = index
    End Sub

End Class
