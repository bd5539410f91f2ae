' Builds compiled delegates from expression-tree factories taking one or two typed parameters. If
' the tree cannot be built or compiled, no error is raised here. Instead, the returned delegate
' throws InvalidOperationException with the original message each time it is invoked. As a result,
' the type initializers in NumericOperator that build these delegates fail only when an
' unsupported operation is actually called.
Imports System.Linq.Expressions
Friend Module ExpressionUtil
    Function CreateExpression(Of TArg1, TResult)(body As Func(Of Expression, UnaryExpression)) As Func(Of TArg1, TResult)
        Dim lhs = Expression.Parameter(GetType(TArg1), "inp")
        Dim result As Func(Of TArg1, TResult)
        Try
            result = Expression.Lambda(Of Func(Of TArg1, TResult))(body(lhs), lhs).Compile()
        Catch ex As Exception
            Dim msg = ex.Message
            result = Function(a0)
                         Throw New InvalidOperationException(msg)
                     End Function
        End Try
        Return result
    End Function
    Function CreateExpression(Of TArg1, TArg2, TResult)(body As Func(Of Expression, Expression, BinaryExpression)) As Func(Of TArg1, TArg2, TResult)
        Return CreateExpression(Of TArg1, TArg2, TResult)(body, False)
    End Function
    Function CreateExpression(Of TArg1, TArg2, TResult)(body As Func(Of Expression, Expression, BinaryExpression), castArgsToResultOnFailure As Boolean) As Func(Of TArg1, TArg2, TResult)
        Dim lhs = Expression.Parameter(GetType(TArg1), "lhs")
        Dim rhs = Expression.Parameter(GetType(TArg2), "rhs")
        Dim result As Func(Of TArg1, TArg2, TResult)
        Try
            Try
                result = Expression.Lambda(Of Func(Of TArg1, TArg2, TResult))(body(lhs, rhs), lhs, rhs).Compile()
            Catch ex As InvalidOperationException
                ' Operator factories such as Expression.Add throw InvalidOperationException when
                ' no operator exists for the operand types. With the flag set, the build is
                ' retried after converting each argument whose type differs from the result.
                ' Example: a Double result with an Integer right operand is retried as lhs +
                ' CDbl(rhs).
                If castArgsToResultOnFailure AndAlso (GetType(TArg1) IsNot GetType(TResult) OrElse GetType(TArg2) IsNot GetType(TResult)) Then
                    Dim cCastArg1 = If(GetType(TArg1) IsNot GetType(TResult),
                    Expression.Convert(lhs, GetType(TResult)),
                    DirectCast(lhs, Expression))
                    Dim cCastArg2 = If(GetType(TArg2) IsNot GetType(TResult),
                        Expression.Convert(rhs, GetType(TResult)),
                        DirectCast(rhs, Expression))
                    result = Expression.Lambda(Of Func(Of TArg1, TArg2, TResult))(body(cCastArg1, cCastArg2), lhs, rhs).Compile()
                Else
                    Throw
                End If
            End Try
        Catch ex As Exception
            ' Also catches the rethrow above and any failure of the conversion retry, so every
            ' build failure becomes a throwing delegate.
            Dim msg = ex.Message
            result = Function(arg1, arg2)
                         Throw New InvalidOperationException(msg)
                     End Function
        End Try
        Return result
    End Function
End Module
