''' <summary>
''' An ILinearExpression holds a constant plus index-to-coefficient pairs; the parameterless
''' constructor gives zero with no terms, and the given sequence is kept by reference.
''' </summary>
Public Class SimpleLinearExpression
    Implements ILinearExpression

    Public Sub New()
        Me.New(0.0, {})
    End Sub

    Public Sub New(numericTerm As Double, variables As IEnumerable(Of KeyValuePair(Of Integer, Double)))
        Me.NumericTerm = numericTerm
        Me.VariableCoefficients = variables
    End Sub

    Public Property NumericTerm As Double Implements ILinearExpression.NumericTerm

    Public Property VariableCoefficients As IEnumerable(Of KeyValuePair(Of Integer, Double)) Implements ILinearExpression.VariableCoefficients

End Class
