' Represents a family of constraints, one per index value, as a read-only dictionary from index to
' Constraint without storing any constraint. Only the index sequence and a function from index to
' Constraint are kept, and that function runs each time a constraint is looked up or enumerated,
' so every access builds a new object. The write-only indexer sets both pieces together, which is
' what makes the template(indices) = Function(t) ... form of definition work.
Imports Dravotix.ANOMLE.SolverInterface

Namespace ModelingTemplates
Public Class ConstraintTemplate(Of T)
    Implements IReadOnlyCollection(Of Constraint), IReadOnlyDictionary(Of T, Constraint)

    Private _indices As IEnumerable(Of T)
    Private _pattern As Func(Of T, Constraint)

    ''' <summary>
    ''' Default pattern: every index maps to the trivial 0 = 0 constraint, converted to Constraint.
    ''' </summary>
    Private Shared DoNothingConstraintPattern As Func(Of T, Constraint) = Function(i As T) CType(New LinearExpression() = New LinearExpression(), Constraint)

    Public Sub New()
        _indices = New T() {}
        _pattern = DoNothingConstraintPattern
    End Sub

    Public Sub New(ByVal indices As IEnumerable(Of T), ByVal pattern As Func(Of T, Constraint))
        ' The sequence itself is kept, so Keys, Count and enumeration see its contents at the time
        ' of each call.
        _indices = indices
        _pattern = pattern
    End Sub

    Default Public ReadOnly Property Item(ByVal i As T) As Constraint Implements IReadOnlyDictionary(Of T, Constraint).Item
        Get
            ' Any value is accepted, even one not in the indices; the pattern is simply run on it.
            Return _pattern(i)
        End Get
    End Property

    Default Public WriteOnly Property Item(ByVal index As IEnumerable(Of T)) As Func(Of T, Constraint)
        Set(ByVal value As Func(Of T, Constraint))
            _indices = index
            _pattern = value
        End Set
    End Property

    Public ReadOnly Property Keys As IEnumerable(Of T) Implements IReadOnlyDictionary(Of T, Constraint).Keys
        Get
            Return _indices
        End Get
    End Property

    Public ReadOnly Property Values As IEnumerable(Of Constraint) Implements IReadOnlyDictionary(Of T, Constraint).Values
        Get
            Return _indices.Select(Function(i) _pattern(i))
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of Constraint) Implements IEnumerable(Of Constraint).GetEnumerator
        Return Values.GetEnumerator()
    End Function

    Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of Constraint).Count, IReadOnlyCollection(Of KeyValuePair(Of T, Constraint)).Count
        Get
            ' Enumerates the index sequence on every call.
            Return _indices.Count()
        End Get
    End Property

    Private Function NonGenericGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Public Function GetKeyValuePairs() As IEnumerator(Of KeyValuePair(Of T, Constraint)) Implements IEnumerable(Of KeyValuePair(Of T, Constraint)).GetEnumerator
        Return _indices.Select(Function(key) New KeyValuePair(Of T, Constraint)(key, _pattern(key))).GetEnumerator()
    End Function

    Private Function ContainsKey(ByVal key As T) As Boolean Implements IReadOnlyDictionary(Of T, Constraint).ContainsKey
        ' Membership is judged by the indices alone, while Item and TryGetValue do not check it.
        Return _indices.Contains(key)
    End Function

    Private Function TryGetValue(ByVal key As T, ByRef value As Constraint) As Boolean Implements IReadOnlyDictionary(Of T, Constraint).TryGetValue
        ' Always succeeds and runs the pattern, whether or not the key is among the indices.
        value = _pattern(key)
        Return True
    End Function

End Class
End Namespace
