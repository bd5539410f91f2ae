''' <summary>
''' VertexEventArgs and VertexCancelEventArgs add a vertex index to the line event arguments, one as
''' a plain event and one as a cancelable event. Both are built only within the assembly.
''' </summary>
Public Class VertexEventArgs
    Inherits LineEventArgs
    Private _index As Integer
    Public ReadOnly Property Vertex() As Integer
        Get
            Return Me._index
        End Get
    End Property

    Friend Sub New(ByVal lineIndex As Integer, ByVal vertexIndex As Integer)
        MyBase.New(lineIndex)
        Me._index = vertexIndex
    End Sub
End Class

Public Class VertexCancelEventArgs
    Inherits LineCancelEventArgs
    Private _index As Integer
    Public ReadOnly Property Vertex() As Integer
        Get
            Return Me._index
        End Get
    End Property

    Friend Sub New(ByVal lineIndex As Integer, ByVal vertexIndex As Integer)
        MyBase.New(lineIndex)
        Me._index = vertexIndex
    End Sub
End Class
