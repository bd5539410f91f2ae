' Provides cached, compiled arithmetic and comparison delegates for generic numeric types, plus
' helpers that add while skipping missing values. Each delegate is built once per closed generic
' type through ExpressionUtil when that type is initialized. An operation the type does not
' support yields a delegate that throws InvalidOperationException when called. NumericOperator(Of
' T) picks a null op in its shared constructor, and the null ops in turn add through
' NumericOperator(Of T).Add. NumericOperator(Of TValue, TResult) serves mixed-type arithmetic
' where the accumulator already has the result type.
Imports System.Linq.Expressions
Namespace GenericNumerics
    ''' <summary>
    ''' Serves both a plain value type and its Nullable form; NumericOperator(Of T) casts it to
    ''' whichever interface matches.
    ''' </summary>
    Friend NotInheritable Class StructNullOp(Of T As Structure)
        Implements INullOp(Of T)
        Implements INullOp(Of T?)
        ''' <summary>
        ''' A plain value type cannot be Nothing, so the value is always added and True returned.
        ''' </summary>
        Public Function AddIfNotNull(ByRef accumulator As T, value As T) As Boolean Implements INullOp(Of T).AddIfNotNull
            accumulator = NumericOperator(Of T).Add.Invoke(accumulator, value)
            Return True
        End Function
        Public Function HasValue(value As T) As Boolean Implements INullOp(Of T).HasValue
            Return True
        End Function
        ''' <summary>
        ''' Skips Nothing values and returns False; the first non-Nothing value seeds an empty
        ''' accumulator. Example: starting from Nothing and adding 3, Nothing, 4 yields 3, then
        ''' unchanged (False), then 7.
        ''' </summary>
        Public Function AddIfNotNull(ByRef accumulator As T?, value As T?) As Boolean Implements INullOp(Of T?).AddIfNotNull
            If value.HasValue Then
                If accumulator.HasValue Then
                    accumulator = NumericOperator(Of T).Add.Invoke(accumulator.GetValueOrDefault(), value.GetValueOrDefault())
                Else
                    accumulator = value
                End If
                Return True
            End If
            Return False
        End Function
        Public Function HasValue(value As T?) As Boolean Implements INullOp(Of T?).HasValue
            Return value.HasValue
        End Function
    End Class

    ''' <summary>
    ''' Reference-type counterpart that treats Nothing as missing. Adding two non-Nothing values
    ''' relies on the type defining an addition operator; otherwise the Add delegate throws when
    ''' called.
    ''' </summary>
    Friend NotInheritable Class ClassNullOp(Of T As Class)
        Implements INullOp(Of T)
        Public Function HasValue(value As T) As Boolean Implements INullOp(Of T).HasValue
            Return value IsNot Nothing
        End Function
        Public Function AddIfNotNull(ByRef accumulator As T, value As T) As Boolean Implements INullOp(Of T).AddIfNotNull
            If value IsNot Nothing Then
                If accumulator IsNot Nothing Then
                    accumulator = NumericOperator(Of T).Add.Invoke(accumulator, value)
                Else
                    accumulator = value
                End If
                Return True
            End If
            Return False
        End Function
    End Class

    Public Class NumericOperator(Of TValue, TResult)
        ''' <summary>
        ''' Converts TValue to TResult, e.g. Integer 7 to Double 7.0; a conversion
        ''' Expression.Convert rejects yields a throwing delegate.
        ''' </summary>
        Private Shared ReadOnly _convert As Func(Of TValue, TResult) =
            ExpressionUtil.CreateExpression(Of TValue, TResult)(Function(body As Expression) Expression.Convert(body, GetType(TResult)))
        Public Shared ReadOnly Property Convert As Func(Of TValue, TResult)
            Get
                Return _convert
            End Get
        End Property
        ''' <summary>
        ''' Accumulator-style add in which the left operand already has the result type. The cast
        ''' retry lets Double + Integer work by converting the Integer, so Add(1.5, 2) returns 3.5.
        ''' Subtract, Multiply and Divide below follow the same pattern.
        ''' </summary>
        Private Shared ReadOnly _add As Func(Of TResult, TValue, TResult) =
            ExpressionUtil.CreateExpression(Of TResult, TValue, TResult)(AddressOf Expression.Add, True)
        Public Shared ReadOnly Property Add As Func(Of TResult, TValue, TResult)
            Get
                Return _add
            End Get
        End Property
        Private Shared ReadOnly _subtract As Func(Of TResult, TValue, TResult) =
            ExpressionUtil.CreateExpression(Of TResult, TValue, TResult)(AddressOf Expression.Subtract, True)
        Public Shared ReadOnly Property Subtract As Func(Of TResult, TValue, TResult)
            Get
                Return _subtract
            End Get
        End Property
        Private Shared ReadOnly _multiply As Func(Of TResult, TValue, TResult) =
            ExpressionUtil.CreateExpression(Of TResult, TValue, TResult)(AddressOf Expression.Multiply, True)
        Public Shared ReadOnly Property Multiply As Func(Of TResult, TValue, TResult)
            Get
                Return _multiply
            End Get
        End Property
        Private Shared ReadOnly _divide As Func(Of TResult, TValue, TResult) =
            ExpressionUtil.CreateExpression(Of TResult, TValue, TResult)(AddressOf Expression.Divide, True)
        Public Shared ReadOnly Property Divide As Func(Of TResult, TValue, TResult)
            Get
                Return _divide
            End Get
        End Property
        ''' <summary>
        ''' An explicit shared constructor keeps the type from being marked beforefieldinit, so the
        ''' field initializers run when the class is first used.
        ''' </summary>
        Shared Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Same-type operations. Arithmetic uses Expression's unchecked operators, so integer overflow
    ''' wraps instead of throwing; integer Divide truncates and throws on a zero divisor.
    ''' </summary>
    Public Class NumericOperator(Of T)
        Private Shared ReadOnly _nullOp As INullOp(Of T)
        Private Shared ReadOnly _zero As T
        Public Shared ReadOnly Property NullOp As INullOp(Of T)
            Get
                Return _nullOp
            End Get
        End Property
        Public Shared ReadOnly Property Zero As T
            Get
                Return _zero
            End Get
        End Property
        Private Shared ReadOnly _negate As Func(Of T, T) =
            ExpressionUtil.CreateExpression(Of T, T)(AddressOf Expression.Negate)
        Public Shared ReadOnly Property Negate As Func(Of T, T)
            Get
                Return _negate
            End Get
        End Property
        ''' <summary>
        ''' For Nullable types these comparisons are lifted but still return Boolean. Equal is True
        ''' when both sides are Nothing, while the ordering comparisons below are False when either
        ''' side is Nothing.
        ''' </summary>
        Private Shared ReadOnly _equal As Func(Of T, T, Boolean) =
            ExpressionUtil.CreateExpression(Of T, T, Boolean)(AddressOf Expression.Equal)
        Public Shared ReadOnly Property [Equal] As Func(Of T, T, Boolean)
            Get
                Return _equal
            End Get
        End Property
        Private Shared ReadOnly _greaterThan As Func(Of T, T, Boolean) =
            ExpressionUtil.CreateExpression(Of T, T, Boolean)(AddressOf Expression.GreaterThan)
        Public Shared ReadOnly Property GreaterThan As Func(Of T, T, Boolean)
            Get
                Return _greaterThan
            End Get
        End Property
        Private Shared ReadOnly _lessThan As Func(Of T, T, Boolean) =
            ExpressionUtil.CreateExpression(Of T, T, Boolean)(AddressOf Expression.LessThan)
        Public Shared ReadOnly Property LessThan As Func(Of T, T, Boolean)
            Get
                Return _lessThan
            End Get
        End Property
        Private Shared ReadOnly _greaterThanOrEqual As Func(Of T, T, Boolean) =
            ExpressionUtil.CreateExpression(Of T, T, Boolean)(AddressOf Expression.GreaterThanOrEqual)
        Public Shared ReadOnly Property GreaterThanOrEqual As Func(Of T, T, Boolean)
            Get
                Return _greaterThanOrEqual
            End Get
        End Property
        Private Shared ReadOnly _lessThanOrEqual As Func(Of T, T, Boolean) =
            ExpressionUtil.CreateExpression(Of T, T, Boolean)(AddressOf Expression.LessThanOrEqual)
        Public Shared ReadOnly Property LessThanOrEqual As Func(Of T, T, Boolean)
            Get
                Return _lessThanOrEqual
            End Get
        End Property
        ''' <summary>
        ''' On Nullable types the lifted Add returns Nothing if either operand is Nothing;
        ''' NullOp.AddIfNotNull skips missing values instead.
        ''' </summary>
        Private Shared ReadOnly _add As Func(Of T, T, T) =
            ExpressionUtil.CreateExpression(Of T, T, T)(AddressOf Expression.Add)
        Public Shared ReadOnly Property Add As Func(Of T, T, T)
            Get
                Return _add
            End Get
        End Property
        Private Shared ReadOnly _subtract As Func(Of T, T, T) =
            ExpressionUtil.CreateExpression(Of T, T, T)(AddressOf Expression.Subtract)
        Public Shared ReadOnly Property Subtract As Func(Of T, T, T)
            Get
                Return _subtract
            End Get
        End Property
        Private Shared ReadOnly _multiply As Func(Of T, T, T) =
            ExpressionUtil.CreateExpression(Of T, T, T)(AddressOf Expression.Multiply)
        Public Shared ReadOnly Property Multiply As Func(Of T, T, T)
            Get
                Return _multiply
            End Get
        End Property
        Private Shared ReadOnly _divide As Func(Of T, T, T) = ExpressionUtil.CreateExpression(Of T, T, T)(AddressOf Expression.Divide)
        Public Shared ReadOnly Property Divide As Func(Of T, T, T)
            Get
                Return _divide
            End Get
        End Property
        ''' <summary>
        ''' Chooses Zero and NullOp from the shape of T, after the field initializers above have
        ''' run.
        ''' </summary>
        Shared Sub New()
            Dim typeOfT = GetType(T)
            ' For Nullable(Of U), Zero is U's default, so Zero for Integer? is 0 rather than
            ' Nothing. The null op is StructNullOp(Of U), used through its INullOp(Of U?)
            ' interface.
            If typeOfT.IsValueType AndAlso typeOfT.IsGenericType AndAlso typeOfT.GetGenericTypeDefinition() Is GetType(Nullable(Of )) Then
                Dim tUnderlying = typeOfT.GetGenericArguments()(0)
                _zero = CType(Activator.CreateInstance(tUnderlying), T)
                _nullOp = CType(Activator.CreateInstance(GetType(StructNullOp(Of )).MakeGenericType(tUnderlying)), INullOp(Of T))
            Else
                ' Plain value types get their default (0 for numbers) and StructNullOp(Of T);
                ' reference types get Nothing and ClassNullOp(Of T).
                _zero = CType(Nothing, T)
                If typeOfT.IsValueType Then
                    _nullOp = CType(Activator.CreateInstance(GetType(StructNullOp(Of )).MakeGenericType(typeOfT)), INullOp(Of T))
                Else
                    _nullOp = CType(Activator.CreateInstance(GetType(ClassNullOp(Of )).MakeGenericType(typeOfT)), INullOp(Of T))
                End If
            End If
        End Sub
    End Class
End Namespace
