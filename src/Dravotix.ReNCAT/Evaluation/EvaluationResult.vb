Namespace Evaluation
    ''' <summary>
    ''' The result of assigning a cost and a burden to a candidate solution.
    ''' </summary>
    Public Structure EvaluationResult

        ''' <summary>
        ''' Total cost of evaluated solution
        ''' </summary>
        ''' <returns></returns>
        Public Property Cost As Decimal

        ''' <summary>
        ''' Total aggregate burden of evaluated solution after the 'worst' N3 condition.
        ''' </summary>
        ''' <returns></returns>
        Public Property Burden As Double
    End Structure
End Namespace
