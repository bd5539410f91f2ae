' Gives every term type the full set of arithmetic and comparison operators by copying the term
' into a new LinearExpression and handing the work to LinearExpression's operators. Subclasses
' supply only NumericTerm and VariableCoefficients, which are read when the copy is made. The
' LinearExpression operators change an operand in place, so building a fresh expression first
' means the term itself is only read, never altered. Arithmetic yields a LinearExpression,
' comparisons yield a ConstraintExpression, and every <> form ends in LinearExpression's
' InvalidOperationException.
Imports Dravotix.ANOMLE.SolverInterface

''' <summary>
''' Logical grouping to reduce risk of creating invalid algebraic operations.
''' ExpressionTerm can be used in an ExpressionTemplate and combined with other
''' terms to build a LinearExpression that represents the value associated with
''' an element from a set of possible expressions.
''' </summary>
Public MustInherit Class ExpressionTerm
    ''' <summary>
    ''' Constant part of the term; it becomes the starting constant of every expression built from
    ''' this term.
    ''' </summary>
    Public MustOverride ReadOnly Property NumericTerm As Double
    ''' <summary>
    ''' Variable and coefficient pairs. LinearExpression's constructor copies them with
    ''' Dictionary.Add, so a variable repeated here raises ArgumentException there, and a zero
    ''' coefficient is kept as an entry.
    ''' </summary>
    Public MustOverride ReadOnly Property VariableCoefficients As IEnumerable(Of KeyValuePair(Of DecisionVariable, Double))

    '-------------------------------------------------------------------------------------------------------------
    ' Arithmetic Operators
    '                               TERM   TERM
    Public Shared Operator +(ByVal term1 As ExpressionTerm, ByVal term2 As ExpressionTerm) As LinearExpression
        ' The left term becomes a new expression, then the expression-plus-term operator adds
        ' term2's constant and coefficients into it, merging shared variables: (2x + 1) + (3x)
        ' gives 5x + 1.
        Return New LinearExpression(term1) + term2
    End Operator
    Public Shared Operator -(ByVal term1 As ExpressionTerm, ByVal term2 As ExpressionTerm) As LinearExpression
        ' Goes through expression-minus-term, which negates a new copy of term2 before adding it,
        ' so term2 is not changed.
        Return New LinearExpression(term1) - term2
    End Operator
    '                               TERM   NUM
    Public Shared Operator +(ByVal term As ExpressionTerm, ByVal num As Double) As LinearExpression
        Return New LinearExpression(term) + num
    End Operator
    Public Shared Operator -(ByVal term As ExpressionTerm, ByVal num As Double) As LinearExpression
        Return New LinearExpression(term) - num
    End Operator
    Public Shared Operator +(ByVal num As Double, ByVal term As ExpressionTerm) As LinearExpression
        Return num + New LinearExpression(term)
    End Operator
    Public Shared Operator -(ByVal num As Double, ByVal term As ExpressionTerm) As LinearExpression
        ' The copy is negated and then num is added: for the term 2x + 1 and num 5 the result is
        ' -2x + 4.
        Return num - New LinearExpression(term)
    End Operator
    '                               TERM   *  NUM
    Public Shared Operator *(ByVal term As ExpressionTerm, ByVal num As Double) As LinearExpression
        Return New LinearExpression(term) * num
    End Operator
    Public Shared Operator *(ByVal num As Double, ByVal term As ExpressionTerm) As LinearExpression
        Return num * New LinearExpression(term)
    End Operator
    '                               TERM   /  NUM
    Public Shared Operator /(ByVal term As ExpressionTerm, ByVal num As Double) As LinearExpression
        ' Scales the copy by 1/num; with num = 0 the factor is infinite and no exception is
        ' raised.
        Return New LinearExpression(term) / num
    End Operator

    '-------------------------------------------------------------------------------------------------------------
    '                               TERM   <- ->   TERM
    Public Shared Operator <=(ByVal term1 As ExpressionTerm, ByVal term2 As ExpressionTerm) As ConstraintExpression
        ' Both sides are copied, so the constraint is built from expressions separate from the two
        ' terms.
        Return New LinearExpression(term1) <= New LinearExpression(term2)
    End Operator
    Public Shared Operator >=(ByVal term1 As ExpressionTerm, ByVal term2 As ExpressionTerm) As ConstraintExpression
        Return New LinearExpression(term1) >= New LinearExpression(term2)
    End Operator
    Public Shared Operator =(ByVal term1 As ExpressionTerm, ByVal term2 As ExpressionTerm) As ConstraintExpression
        Return New LinearExpression(term1) = New LinearExpression(term2)
    End Operator
    Public Shared Operator <>(ByVal term1 As ExpressionTerm, ByVal term2 As ExpressionTerm) As ConstraintExpression
        ' Always throws through LinearExpression's <> operator; Visual Basic requires <> to be
        ' declared whenever = is.
        Return New LinearExpression(term1) <> New LinearExpression(term2)
    End Operator
    '                               TERM   <- ->    NUM
    Public Shared Operator <=(ByVal term As ExpressionTerm, ByVal num As Double) As ConstraintExpression
        Return New LinearExpression(term) <= num
    End Operator
    Public Shared Operator >=(ByVal term As ExpressionTerm, ByVal num As Double) As ConstraintExpression
        Return New LinearExpression(term) >= num
    End Operator
    Public Shared Operator =(ByVal term As ExpressionTerm, ByVal num As Double) As ConstraintExpression
        Return New LinearExpression(term) = num
    End Operator
    Public Shared Operator <>(ByVal term As ExpressionTerm, ByVal num As Double) As ConstraintExpression
        Return New LinearExpression(term) <> num
    End Operator
    '                               NUM   <- ->    TERM
    Public Shared Operator <=(ByVal num As Double, ByVal term As ExpressionTerm) As ConstraintExpression
        Return num <= New LinearExpression(term)
    End Operator
    Public Shared Operator >=(ByVal num As Double, ByVal term As ExpressionTerm) As ConstraintExpression
        Return num >= New LinearExpression(term)
    End Operator
    Public Shared Operator =(ByVal num As Double, ByVal term As ExpressionTerm) As ConstraintExpression
        Return num = New LinearExpression(term)
    End Operator
    Public Shared Operator <>(ByVal num As Double, ByVal term As ExpressionTerm) As ConstraintExpression
        Return num <> New LinearExpression(term)
    End Operator

    '-------------------------------------------------------------------------------------------------------------
    Public Shared Widening Operator CType(ByVal term As ExpressionTerm) As LinearExpression
        ' Lets a term be used wherever a LinearExpression is expected; each conversion builds a
        ' new expression.
        Return New LinearExpression(term)
    End Operator

End Class
