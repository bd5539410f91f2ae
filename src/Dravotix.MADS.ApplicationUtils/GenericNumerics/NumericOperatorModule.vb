Namespace GenericNumerics
    ''' <summary>
    ''' Generic operator calls with the type taken from the arguments; each forwards to the
    ''' compiled operator of NumericOperator(Of T) or NumericOperator(Of TValue, TResult).
    ''' </summary>
    Public Module NumericOperator
        ''' <summary>
        ''' Both operands and the result share one T, so StepFunction.IncreaseBy and DeltaAtTime can
        ''' add TValue values without knowing their concrete type.
        ''' </summary>
        Public Function Add(Of T)(lhs As T, rhs As T) As T
            ' With a type argument, the name NumericOperator resolves to the generic class, not
            ' back to this module.
            Return NumericOperator(Of T).Add.Invoke(lhs, rhs)
        End Function
        Public Function Subtract(Of T)(lhs As T, rhs As T) As T
            Return NumericOperator(Of T).Subtract.Invoke(lhs, rhs)
        End Function
        Public Function Multiply(Of T)(lhs As T, rhs As T) As T
            Return NumericOperator(Of T).Multiply.Invoke(lhs, rhs)
        End Function
        Public Function Negate(Of T)(value As T) As T
            Return NumericOperator(Of T).Negate.Invoke(value)
        End Function
        Public Function [Equal](Of T)(lhs As T, rhs As T) As Boolean
            Return NumericOperator(Of T).Equal.Invoke(lhs, rhs)
        End Function
        Public Function GreaterThan(Of T)(lhs As T, rhs As T) As Boolean
            Return NumericOperator(Of T).GreaterThan.Invoke(lhs, rhs)
        End Function
        ''' <summary>
        ''' StepFunction.IncreaseBy compares TKey values with this and with Equal, so those calls
        ''' need the operators for the key type as well as the value type.
        ''' </summary>
        Public Function GreaterThanOrEqual(Of T)(lhs As T, rhs As T) As Boolean
            Return NumericOperator(Of T).GreaterThanOrEqual.Invoke(lhs, rhs)
        End Function
        ''' <summary>
        ''' StepFunction.DeltaAtTimes compares step keys with this to move its cursor.
        ''' </summary>
        Public Function LessThan(Of T)(lhs As T, rhs As T) As Boolean
            Return NumericOperator(Of T).LessThan.Invoke(lhs, rhs)
        End Function
        Public Function LessThanOrEqual(Of T)(lhs As T, rhs As T) As Boolean
            Return NumericOperator(Of T).LessThanOrEqual.Invoke(lhs, rhs)
        End Function
        ''' <summary>
        ''' TOut appears only in the return type and cannot be inferred from the argument, so
        ''' callers must give both type arguments.
        ''' </summary>
        Public Function Convert(Of TIn, TOut)(value As TIn) As TOut
            Return NumericOperator(Of TIn, TOut).Convert.Invoke(value)
        End Function
    End Module
End Namespace
