''' <summary>
''' LINQ extensions just for making expressions and constraints.
''' NOTE: these are likely not the ones you are looking for.
''' </summary>
Public Module ExpressionExtensions
  ''' <summary>
  ''' Each selector overload projects the source and passes it to the sequence overload below that
  ''' matches the projected type. Select is lazy, so the selector runs once per element while the
  ''' sum loops.
  ''' </summary>
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(Of TSource)(ByVal source As IEnumerable(Of TSource), ByVal selector As Func(Of TSource, LinearExpression)) As LinearExpression
    Return Sum(source.Select(selector))
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(Of TSource)(ByVal source As IEnumerable(Of TSource), ByVal selector As Func(Of TSource, ExpressionTerm)) As LinearExpression
    Return Sum(source.Select(selector))
  End Function
  ''' <summary>
  ''' These take a source that is already made of expressions. They follow the same projection
  ''' pattern.
  ''' </summary>
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal source As IEnumerable(Of LinearExpression), ByVal selector As Func(Of LinearExpression, LinearExpression)) As LinearExpression
    Return Sum(source.Select(selector))
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal source As IEnumerable(Of LinearExpression), ByVal selector As Func(Of LinearExpression, ExpressionTerm)) As LinearExpression
    Return Sum(source.Select(selector))
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal source As IEnumerable(Of ExpressionTerm), ByVal selector As Func(Of ExpressionTerm, LinearExpression)) As LinearExpression
    Return Sum(source.Select(selector))
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal source As IEnumerable(Of ExpressionTerm), ByVal selector As Func(Of ExpressionTerm, ExpressionTerm)) As LinearExpression
    Return Sum(source.Select(selector))
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal source As IEnumerable(Of LinearExpression)) As LinearExpression
    ' The sum starts from an empty expression, so an empty source gives an empty expression, not
    ' Nothing. Elements are added with the LinearExpression + operator in enumeration order, so
    ' {x, 2y} becomes (empty + x) + 2y.
    Dim rtn As LinearExpression = New LinearExpression()
    For Each iExpr In source
      rtn += iExpr
    Next
    Return rtn
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal source As IEnumerable(Of ExpressionTerm)) As LinearExpression
    ' This works like the LinearExpression sum, but each ExpressionTerm is added to the running
    ' expression.
    Dim rtn As LinearExpression = New LinearExpression()
    For Each iExpr In source
      rtn += iExpr
    Next
    Return rtn
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal ints As IEnumerable(Of Integer)) As Integer
    ' The numeric overloads defer to Enumerable.Sum, so they keep LINQ behaviour: an empty
    ' sequence gives 0, and Integer or Decimal overflow throws OverflowException.
    Return Enumerable.Sum(ints)
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal dbls As IEnumerable(Of Double)) As Double
    Return Enumerable.Sum(dbls)
  End Function
  <Runtime.CompilerServices.Extension()>
  Public Function Sum(ByVal decs As IEnumerable(Of Decimal)) As Decimal
    Return Enumerable.Sum(decs)
  End Function
End Module
