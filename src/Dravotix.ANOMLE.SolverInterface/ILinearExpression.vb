''' <summary>
''' A linear expression in solver form: a constant plus coefficients keyed by the index of each
''' decision variable in the order it was added to the solver.
''' </summary>
Public Interface ILinearExpression
    ReadOnly Property NumericTerm As Double
    ReadOnly Property VariableCoefficients As IEnumerable(Of KeyValuePair(Of Integer, Double))
End Interface
