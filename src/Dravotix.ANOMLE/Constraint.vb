''' <summary>
''' A constraint on decision variables is a comparison sense
''' between two linear expressions.
''' </summary>
Public Class Constraint
  ''' <summary>Creates a constraint without an expression.</summary>
  Sub New()
    ' IsEquivalent dereferences Expression, so it needs an expression set on both constraints.
    Expression = Nothing
  End Sub

  ''' <summary>
  ''' Creates a constraint from a constraint expression.
  ''' </summary>
  ''' <param name="expr">A constraint expression.</param>
  Sub New(ByVal expr As ConstraintExpression)
    Expression = expr
  End Sub

  ''' <summary>The expression corresponding to this constraint.</summary>
  Public Property Expression() As ConstraintExpression
    Get
      Return _Expression
    End Get
    Set(ByVal value As ConstraintExpression)
      _Expression = value
    End Set
  End Property
  Public Property Name() As String
    Get
      Return _Name
    End Get
    Set(ByVal value As String)
      _Name = value
    End Set
  End Property

  ''' <summary>
  ''' Converts a constraint expression to a single constraint.
  ''' </summary>
  ''' <param name="expr">A constraint expression.</param>
  ''' <returns>A constraint corresponding to the given expression.</returns>
  Public Shared Widening Operator CType(ByVal expr As ConstraintExpression) As Constraint
    ' Widening lets a comparison result be passed wherever a Constraint is expected, without a
    ' cast.
    Return New Constraint(expr)
  End Operator

  ''' <summary>
  ''' Determines whether a given constraint for which the
  ''' order of the operands does not matter is equal to a given
  ''' constraint.  
  ''' </summary>
  ''' <param name="constraint">The constraint to test for equality.</param>
  ''' <returns><c>True</c> if the constraint given is equivalent to this constraint, regardless of
  ''' operand order.  <c>False</c> otherwise.</returns>
  Public Function IsEquivalent(ByVal constraint As Constraint) As Boolean
    ' Name plays no part here, so differently named constraints with matching expressions count
    ' as equivalent.
    Return Me.Expression.IsEquivalent(constraint.Expression)
  End Function

  Private _Expression As ConstraintExpression
  Private _Name As String
End Class
