' Holds a linear expression as a constant plus a map from decision variable to coefficient, and
' implements arithmetic and comparisons among expressions, terms and numbers. The arithmetic
' operators do not create results: they change one operand in place (usually the left, sometimes
' the right) and return it, so an operand should not be relied on after being used in an
' operation. Comparison operators pair two expressions, turning a bare number into a constant-only
' expression, into a ConstraintExpression. AddVariableTerm is where coefficients for the same
' variable are summed and entries that cancel to zero are dropped.
Imports System.Text
Imports Dravotix.ANOMLE.SolverInterface

''' <summary>
''' GOALS:
'''     ACCURATELY RESOLVE ALL WAYS IN WHICH ONE EXPRESSION CAN BE COMBINED (ARITHMETICALLY) WITH ANOTHER.
'''     PROVIDE ACCESSORS FOR DECOMPOSITION AND THEN REBUILDING
''' </summary>
Public Class LinearExpression
    ''' <summary>
    ''' Constant part; starts at 0 and changes only through AddNumericTerm and ScaleByFactor.
    ''' </summary>
    Dim _numericTerm As Double
    ''' <summary>
    ''' Coefficient per variable under the dictionary's key equality; entries written through
    ''' AddVariableTerm are never zero.
    ''' </summary>
    Dim _variableTermCoefficients As Dictionary(Of DecisionVariable, Double)

    '---------------------------------------------------------------------------------------------------------------
    Public Sub New()
        _numericTerm = 0.0
        _variableTermCoefficients = New Dictionary(Of DecisionVariable, Double)
    End Sub
    Public Sub New(ByVal term As ExpressionTerm)
        _numericTerm = 0.0
        _variableTermCoefficients = New Dictionary(Of DecisionVariable, Double)
        ' Entries are copied with Add rather than AddVariableTerm, so zero coefficients from the
        ' term are kept and a repeated variable throws ArgumentException.
        AddNumericTerm(term.NumericTerm)
        For Each item In term.VariableCoefficients
            _variableTermCoefficients.Add(item.Key, item.Value)
        Next
    End Sub


    '---------------------------------------------------------------------------------------------------------------
    '                          EXPR   EXPR
    Public Shared Operator +(ByVal expr1 As LinearExpression, ByVal expr2 As LinearExpression) As LinearExpression
        ' The same-instance case is handled directly, turning x + 1 into 2x + 2 without reading
        ' the dictionary that is being written.
        If expr1 Is expr2 Then
            expr1.ScaleByFactor(2.0)
            Return expr1
        End If
        ' expr1 is changed and returned; expr2 is only read.
        expr1.AddExpression(expr2)
        Return expr1
    End Operator
    '                          EXPR   NUM
    Public Shared Operator +(ByVal expr As LinearExpression, ByVal num As Double) As LinearExpression
        expr.AddNumericTerm(num)
        Return expr
    End Operator
    '                          NUM    EXPR
    Public Shared Operator +(ByVal num As Double, ByVal expr As LinearExpression) As LinearExpression
        ' Here the right operand is the one changed and returned.
        expr.AddNumericTerm(num)
        Return expr
    End Operator
    '                          EXPR   TERM
    Public Shared Operator +(ByVal expr As LinearExpression, ByVal term As ExpressionTerm) As LinearExpression
        expr.AddExpression(term)
        Return expr
    End Operator
    '                          TERM   EXPR
    Public Shared Operator +(ByVal term As ExpressionTerm, ByVal expr As LinearExpression) As LinearExpression
        expr.AddExpression(term)
        Return expr
    End Operator
    '                          EXPR   EXPR
    Public Shared Operator -(ByVal expr1 As LinearExpression, ByVal expr2 As LinearExpression) As LinearExpression
        If expr1 Is expr2 Then
            ' With one shared instance the result is zero; negating first would turn the shared
            ' object into -x and then add it to itself, giving -2x.
            expr1.ScaleByFactor(0.0)
            Return expr1
        End If
        ' expr2 is negated in place and stays negated afterwards: with expr1 = x + 3 and expr2 = y
        ' + 1, expr2 becomes -y - 1 and expr1 becomes x - y + 2.
        expr2.ScaleByFactor(-1.0)
        expr1.AddExpression(expr2)
        Return expr1
    End Operator
    '                          EXPR   NUM
    Public Shared Operator -(ByVal expr As LinearExpression, ByVal num As Double) As LinearExpression
        expr.AddNumericTerm(-num)
        Return expr
    End Operator
    '                          NUM    EXPR
    Public Shared Operator -(ByVal num As Double, ByVal expr As LinearExpression) As LinearExpression
        ' 5 - (x + 1): the expression is negated to -x - 1, then 5 is added, giving -x + 4.
        expr.ScaleByFactor(-1.0)
        expr.AddNumericTerm(num)
        Return expr
    End Operator
    '                          EXPR   TERM
    Public Shared Operator -(ByVal expr As LinearExpression, ByVal term As ExpressionTerm) As LinearExpression
        ' term * -1.0 builds a new negated expression, so the term itself is not changed.
        expr.AddExpression(term * -1.0)
        Return expr
    End Operator
    '                          TERM   EXPR
    Public Shared Operator -(ByVal term As ExpressionTerm, ByVal expr As LinearExpression) As LinearExpression
        expr.ScaleByFactor(-1.0)
        expr.AddExpression(term)
        Return expr
    End Operator
    '                          EXPR   NUM
    Public Shared Operator *(ByVal expr As LinearExpression, ByVal num As Double) As LinearExpression
        expr.ScaleByFactor(num)
        Return expr
    End Operator
    '                          NUM    EXPR
    Public Shared Operator *(ByVal num As Double, ByVal expr As LinearExpression) As LinearExpression
        expr.ScaleByFactor(num)
        Return expr
    End Operator
    '                          EXPR   NUM
    Public Shared Operator /(ByVal expr As LinearExpression, ByVal num As Double) As LinearExpression
        ' Division is scaling by the reciprocal; num = 0 gives an infinite factor, nonzero
        ' coefficients become infinite and a constant of 0 becomes NaN.
        expr.ScaleByFactor(1.0 / num)
        Return expr
    End Operator

    '----------------------------------------------------------------------------------------------------------
    Public Shared Operator <=(ByVal lhs As LinearExpression, ByVal rhs As LinearExpression) As ConstraintExpression
        Return New ConstraintExpression(lhs, ComparisonSense.LessEqual, rhs)
    End Operator
    Public Shared Operator >=(ByVal lhs As LinearExpression, ByVal rhs As LinearExpression) As ConstraintExpression
        Return New ConstraintExpression(lhs, ComparisonSense.GreaterEqual, rhs)
    End Operator
    Public Shared Operator =(ByVal lhs As LinearExpression, ByVal rhs As LinearExpression) As ConstraintExpression
        Return New ConstraintExpression(lhs, ComparisonSense.Equal, rhs)
    End Operator
    Public Shared Operator <>(ByVal lhs As LinearExpression, ByVal rhs As LinearExpression) As ConstraintExpression
        ' Always throws; the operator exists only because Visual Basic requires <> alongside =.
        Throw New InvalidOperationException("Not Equal is not a valid constraint definition operator")
    End Operator

    Public Shared Operator <=(ByVal expr As LinearExpression, ByVal num As Double) As ConstraintExpression
        ' The number becomes a constant-only expression so ConstraintExpression always receives
        ' two expressions: x <= 4 has the right side 4 with no variables.
        Dim n As New LinearExpression()
        n.AddNumericTerm(num)
        Return New ConstraintExpression(expr, ComparisonSense.LessEqual, n)
    End Operator
    Public Shared Operator >=(ByVal expr As LinearExpression, ByVal num As Double) As ConstraintExpression
        Dim n As New LinearExpression()
        n.AddNumericTerm(num)
        Return New ConstraintExpression(expr, ComparisonSense.GreaterEqual, n)
    End Operator
    Public Shared Operator =(ByVal expr As LinearExpression, ByVal num As Double) As ConstraintExpression
        Dim n As New LinearExpression()
        n.AddNumericTerm(num)
        Return New ConstraintExpression(expr, ComparisonSense.Equal, n)
    End Operator
    Public Shared Operator <>(ByVal expr As LinearExpression, ByVal num As Double) As ConstraintExpression
        Throw New InvalidOperationException("Not Equal is not a valid constraint definition operator")
    End Operator

    Public Shared Operator <=(ByVal num As Double, ByVal expr As LinearExpression) As ConstraintExpression
        Dim n As New LinearExpression()
        n.AddNumericTerm(num)
        ' The number stays on the left: 3 <= x is built as 3 LessEqual x, not x GreaterEqual 3.
        Return New ConstraintExpression(n, ComparisonSense.LessEqual, expr)
    End Operator
    Public Shared Operator >=(ByVal num As Double, ByVal expr As LinearExpression) As ConstraintExpression
        Dim n As New LinearExpression()
        n.AddNumericTerm(num)
        Return New ConstraintExpression(n, ComparisonSense.GreaterEqual, expr)
    End Operator
    Public Shared Operator =(ByVal num As Double, ByVal expr As LinearExpression) As ConstraintExpression
        Dim n As New LinearExpression()
        n.AddNumericTerm(num)
        Return New ConstraintExpression(n, ComparisonSense.Equal, expr)
    End Operator
    Public Shared Operator <>(ByVal num As Double, ByVal expr As LinearExpression) As ConstraintExpression
        Throw New InvalidOperationException("Not Equal is not a valid constraint definition operator")
    End Operator

    '-------------------------------------------------------------------------------------------------------------
    Public Function ToDExpr() As DecisionExpression
        Return New DecisionExpression(Me)
    End Function
    '---------------------------------------------------------------------------------------------------------------

    Public Sub AddNumericTerm(ByVal val As Double)
        _numericTerm += val
    End Sub

    Public Sub AddVariableTerm(ByVal variable As DecisionVariable)
        AddVariableTerm(1.0, variable)
    End Sub

    Public Sub AddVariableTerm(ByVal coefficient As Double, ByVal variable As DecisionVariable)
        Dim existing_coefficient As Double = 0.0
        ' When the variable is absent, TryGetValue sets existing_coefficient to 0, so the new
        ' coefficient is added to 0.
        _variableTermCoefficients.TryGetValue(variable, existing_coefficient)
        existing_coefficient += coefficient
        ' A sum that cancels exactly removes the entry, so 2x plus -2x leaves no x. The test is
        ' exact: adding 0.1, 0.2 and -0.3 leaves a tiny nonzero coefficient in place.
        If existing_coefficient = 0.0 Then
            _variableTermCoefficients.Remove(variable)
        Else
            _variableTermCoefficients(variable) = existing_coefficient
        End If
    End Sub

    Public Sub ScaleByFactor(ByVal factor As Double)
        ' Zero clears the whole expression, so no zero coefficients are left behind.
        If factor = 0.0 Then
            _variableTermCoefficients.Clear()
            _numericTerm = 0.0
        Else
            ' Keys are copied to a list first so the dictionary can be written while looping over
            ' them.
            For Each v As DecisionVariable In _variableTermCoefficients.Keys.ToList
                _variableTermCoefficients(v) *= factor
            Next
            _numericTerm *= factor
        End If
    End Sub

    Public Sub AddExpression(ByVal expr As ExpressionTerm)
        AddNumericTerm(expr.NumericTerm)
        For Each item In expr.VariableCoefficients
            AddVariableTerm(item.Value, item.Key)
        Next
    End Sub

    ''' <summary>
    ''' Reads the other expression's field directly; its coefficients go through AddVariableTerm, so
    ''' shared variables merge and cancelling ones are removed.
    ''' </summary>
    Public Sub AddExpression(ByVal expr As LinearExpression)
        AddNumericTerm(expr._numericTerm)
        For Each item In expr.VariableCoefficients
            AddVariableTerm(item.Value, item.Key)
        Next
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    Public ReadOnly Property NumericTerm As Double
        Get
            Return _numericTerm
        End Get
    End Property

    Public ReadOnly Property VariableCoefficients As IDictionary(Of DecisionVariable, Double)
        Get
            ' Returns the live dictionary, so changes made through it alter this expression and
            ' bypass the zero removal in AddVariableTerm.
            Return _variableTermCoefficients
        End Get
    End Property

    ''' <summary>
    ''' Prints the constant first, then each nonzero variable in dictionary order, folding signs
    ''' into the separators: constant 3 with x:-1, y:2.5, z:-4 prints 3 - x + 2.5*y - 4*z.
    ''' Coefficients of 1 and -1 show as the sign alone, an empty result prints 0, and numbers use
    ''' current-culture formatting.
    ''' </summary>
    Public Overrides Function ToString() As String        ' dvars may make better use of ExpressionSigns for display
        Dim s_sum As StringBuilder = New StringBuilder()
        Dim empty As Boolean = True
        If Me.NumericTerm <> 0.0 Then
            s_sum.Append(Me.NumericTerm)
            empty = False
        End If

        For Each item In Me.VariableCoefficients
            If item.Value <> 0.0 Then
                If item.Value = -1.0 Then
                    If empty Then
                        s_sum.Append("-")
                        empty = False
                    Else
                        s_sum.Append(" - ")
                    End If
                ElseIf item.Value < 0.0 Then
                    If empty Then
                        ' A leading negative coefficient keeps its own minus sign, as in -4*z.
                        s_sum.Append(item.Value)
                        empty = False
                    Else
                        s_sum.Append(String.Format(" - {0}", -item.Value))
                    End If
                    s_sum.Append("*"c)
                Else
                    If empty Then
                        empty = False
                    Else
                        s_sum.Append(" + ")
                    End If
                    If item.Value <> 1.0 Then
                        s_sum.Append(String.Format("{0}*", item.Value))
                    End If
                End If
                s_sum.Append(item.Key.Name)
            End If
        Next

        Dim s As String
        If empty Then
            s = "0"
        Else
            s = s_sum.ToString
        End If

        Return s
    End Function

    ''' <summary>
    ''' Needs exactly equal constants and coefficients and the very same variable objects (Is), not
    ''' merely equal ones. With equal counts and unique keys on each side, matching every entry of
    ''' this expression is enough. A stored zero coefficient still counts, so an expression holding
    ''' x with 0 is not equivalent to an empty one.
    ''' </summary>
    Public Function IsEquivalent(ByVal expr As LinearExpression) As Boolean
        ' Check for the same numeric terms on both sides.
        If Me.NumericTerm = expr.NumericTerm Then
            ' Check for the same number of nonzero variable terms
            If Me.VariableCoefficients.Count = expr.VariableCoefficients.Count Then
                ' Check for an equivalent variable term on the right side for each nonzero term on the left
                Return Me.VariableCoefficients.All(Function(kvp1) expr.VariableCoefficients.Any(Function(kvp2) kvp2.Key Is kvp1.Key AndAlso kvp2.Value = kvp1.Value))
            End If
        End If
        Return False
    End Function


End Class
