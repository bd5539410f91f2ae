''' <summary>
''' Holds one Double vertex per axis for a single Line in a List. Reads check the index against the
''' owner's axis count. Writes through the indexer go to the owning control's OnChangeVertex rather
''' than to the list. The Friend methods edit the list directly. The constructor starts the list
''' with one 0.0 per axis.
''' </summary>
Public Class VertexCollection
    Implements System.Collections.Generic.IEnumerable(Of Double)
    Private _guts As System.Collections.Generic.IList(Of Double)
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Double) Implements System.Collections.Generic.IEnumerable(Of Double).GetEnumerator
        Return Me._guts.GetEnumerator
    End Function
    Default Public Property Vertex(ByVal index As Integer) As Double
        Get
            ' Any index equal to or past the axis count throws an ArgumentException, even if the
            ' list holds more entries. A negative index reaches the list and throws there.
            If index >= Me._line.Owner.Axes.Count Then
                Throw New System.ArgumentException("Attempt to retrieve a vertex at index " & index & " which is beyond the last axis index.")
            Else
                Return Me._guts.Item(index)
            End If
        End Get
        Set(ByVal value As Double)
            Me._line.Owner.OnChangeVertex(Me._line, index, value)
        End Set
    End Property
    Private _line As Line
    Public ReadOnly Property Owner() As Line
        Get
            Return Me._line
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._guts.Count
        End Get
    End Property
    Public Function Contains(ByVal v As Double) As Boolean
        Return Me._guts.Contains(v)
    End Function
    Public Function IndexOf(ByVal v As Double) As Integer
        Return Me._guts.IndexOf(v)
    End Function

#Region "Simple Methods"
    Friend Sub Add(ByVal value As Double)
        Me._guts.Add(value)
    End Sub
    ''' <summary>
    ''' Nothing for a Double is 0.0, so the default inserts a zero.
    ''' </summary>
    Friend Sub Insert(ByVal index As Integer, Optional ByVal value As Double = Nothing)
        Me._guts.Insert(index, value)
    End Sub
    ''' <summary>
    ''' Items keep their order: index 2 with {a,b} puts a at 2 and b at 3.
    ''' </summary>
    Friend Function InsertRange(ByVal index As Integer, ByVal values() As Double) As Integer
        For i As Integer = 0 To values.Length - 1
            Me._guts.Insert(index + i, values(i))
        Next
    End Function
    Friend Function InsertRange(ByVal index As Integer, ByVal count As Integer, Optional ByVal fillVal As Double = 0.0) As Integer
        For i As Integer = 0 To count - 1
            Me._guts.Insert(index + i, fillVal)
        Next
    End Function
    Friend Function Remove(ByVal v As Double) As Boolean
        Return Me._guts.Remove(v)
    End Function
    Friend Sub Remove(ByVal index As Integer)
        Me._guts.RemoveAt(index)
    End Sub
    ''' <summary>
    ''' Removes at the same index each time, because later items shift down. For example, index 1
    ''' with count 2 turns [a,b,c,d] into [a,d].
    ''' </summary>
    Friend Function RemoveRange(ByVal index As Integer, ByVal count As Integer) As Integer
        For i As Integer = 0 To count - 1
            Me._guts.RemoveAt(index)
        Next
    End Function
    ''' <summary>
    ''' Grows the list with zeros through index, then sets the value. For example, with 3 items and
    ''' index 5, positions 3 to 5 are added, giving Count 6.
    ''' </summary>
    Friend Sub SimpleSetVertex(ByVal index As Integer, ByVal value As Double)
        Dim oldLen As Integer = Me._guts.Count
        For i As Integer = oldLen To index
            Me._guts.Add(Nothing)
        Next
        Me._guts(index) = value
    End Sub
    Friend Sub Clear()
        Me._guts.Clear()
    End Sub
#End Region

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function
    Friend Sub New(ByVal l As Line)
        Me._line = l
        Me._guts = New System.Collections.Generic.List(Of Double)(Me._line.Owner.Axes.Count)
        Me.InsertRange(0, Me._line.Owner.Axes.Count, 0.0)
    End Sub
End Class
