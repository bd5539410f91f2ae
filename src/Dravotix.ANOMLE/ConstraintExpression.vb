Imports Dravotix.ANOMLE.SolverInterface

''' <summary>
''' A constraint expression is an expression on linear terms that indicates a constraint
''' upon them, of the form lhs sense rhs.
''' </summary>
''' 
Public Class ConstraintExpression
  ''' <summary>
  ''' Constructs a simple constraint.
  ''' </summary>
  ''' <param name="lhs">The left expression.</param>
  ''' <param name="sense">The comparison sense.</param>
  ''' <param name="rhs">The right expression.</param>
  Friend Sub New(ByVal lhs As LinearExpression, ByVal sense As ComparisonSense, ByVal rhs As LinearExpression)
    ' Friend, so only code in this assembly can create constraint expressions.
    _lhs = lhs
    _sense = sense
    _rhs = rhs
  End Sub

  Public ReadOnly Property LeftExpression() As LinearExpression
    Get
      Return _lhs
    End Get
  End Property

  Public ReadOnly Property Sense() As ComparisonSense
    Get
      Return _sense
    End Get
  End Property

  Public ReadOnly Property RightExpression() As LinearExpression
    Get
      Return _rhs
    End Get
  End Property

  ''' <summary>
  ''' Determines whether a constraint expression is equivalent to this constraint.
  ''' Two constraint expressions are equivalent if:
  ''' <list type="bullet">
  ''' <item>The operands and the comparison sense are equivalent.</item>
  ''' <item>The comparison sense is flipped and the operands are given in the opposite order.</item>
  ''' </list>
  ''' </summary>
  ''' <param name="expr">The expression to test for equivalence.</param>
  ''' <returns><c>True</c> if the expression is equivalent, otherwise <c>False</c>.</returns>
  Public Function IsEquivalent(ByVal expr As ConstraintExpression) As Boolean
    ' If the comparison senses are not equivalent or flipped, there is no equivalence
    If (Me.Sense = ComparisonSense.Equal) = (Not expr.Sense = ComparisonSense.Equal) Then Return False

    ' Matching senses compare each side with the same side; two equalities may also compare crossed.
    ' Two inequalities of different sense compare crossed, so x <= y matches y >= x.
    If Me.Sense = expr.Sense Then
      Return (Me.LeftExpression.IsEquivalent(expr.LeftExpression) AndAlso Me.RightExpression.IsEquivalent(expr.RightExpression)) _
        OrElse (Me.Sense = ComparisonSense.Equal AndAlso Me.LeftExpression.IsEquivalent(expr.RightExpression) AndAlso Me.RightExpression.IsEquivalent(expr.LeftExpression))
    Else
      Return Me.LeftExpression.IsEquivalent(expr.RightExpression) AndAlso Me.RightExpression.IsEquivalent(expr.LeftExpression)
    End If
  End Function

  ''' <summary>
  ''' Set only by the constructor and exposed through read-only properties. The reference to each
  ''' part is fixed once created.
  ''' </summary>
  Private _lhs As LinearExpression
  Private _sense As ComparisonSense
  Private _rhs As LinearExpression
End Class
