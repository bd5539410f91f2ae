' Maps keys to linear expressions through a pattern function instead of stored values, so each
' indexer read builds its expression on demand. The one-key template holds an index sequence and a
' pattern, which Fill and the write-only indexer always replace together. The two- and three-key
' subclasses key the base on a Tuple, pack their separate keys into one, and unpack it again for
' the pattern. The non-generic class hands out a fresh empty expression.
Imports System.Collections.Generic

Namespace ModelingTemplates
  Public Class ExpressionTemplate
    Public Shared ReadOnly Property NullExpression() As LinearExpression
      Get
        Return New LinearExpression
      End Get
    End Property
  End Class

  Public Class ExpressionTemplate(Of KeyT)
    Public Sub New()
      ' With no arguments, the template has no indices, and every key maps to a new empty
      ' expression.
      _indices = {}
      _pattern = DoNothingExpressionPattern
    End Sub
    Public Sub New(indices As IEnumerable(Of KeyT), pattern As Func(Of KeyT, LinearExpression))
      _indices = indices
      _pattern = pattern
    End Sub

    ''' <summary>
    ''' Builds a new LinearExpression on each call, so callers of the default pattern never share
    ''' one instance.
    ''' </summary>
    Public Shared DoNothingExpressionPattern As Func(Of KeyT, LinearExpression) = Function(t) New LinearExpression()

    Default Public ReadOnly Property Item(i As KeyT) As LinearExpression
      Get
        ' Nothing is cached, so two reads of the same key run the pattern twice and return
        ' separate results.
        Return _pattern(i)
      End Get
    End Property
    Default Public ReadOnly Property Item(ByVal param1 As Object, ParamArray param_array As Object()) As LinearExpression
      Get
        Dim t As KeyT
        ' A single argument is converted straight to KeyT. Several arguments are packed with
        ' param1 first, so (3, "a") becomes {3, "a"}, and the array as a whole is converted.
        If param_array.Length = 0 Then
          t = ConversionHelper.Convert(Of KeyT)(param1)
        Else
          ' VB sizes arrays by upper bound, so this gives param_array.Length + 1 slots, which
          ' leaves room for param1 in slot 0.
          Dim param_arr(param_array.Length) As Object
          param_arr(0) = param1
          Array.Copy(param_array, 0, param_arr, 1, param_array.Length)
          t = ConversionHelper.Convert(Of KeyT)(param_arr)
        End If
        Return Me(t)
      End Get
    End Property
    Default Public WriteOnly Property Item(index As IEnumerable(Of KeyT)) As Func(Of KeyT, LinearExpression)
      Set(value As Func(Of KeyT, LinearExpression))
        _indices = index
        _pattern = value
      End Set
    End Property
    Public Sub Fill(index As IEnumerable(Of KeyT), pattern As Func(Of KeyT, LinearExpression))
      _indices = index
      _pattern = pattern
    End Sub

    Private _indices As IEnumerable(Of KeyT)
    Private _pattern As Func(Of KeyT, LinearExpression)
  End Class

  Public Class ExpressionTemplate(Of KeyT1, KeyT2)
    Inherits ExpressionTemplate(Of Tuple(Of KeyT1, KeyT2))
    Public Sub New()
    End Sub
    Default Public Overloads ReadOnly Property Item(key1 As KeyT1, key2 As KeyT2) As LinearExpression
      Get
        ' Packing the keys into a tuple routes the lookup to the base indexer and its pattern.
        Return Me(Tuple.Create(key1, key2))
      End Get
    End Property
    ' Make a selector that goes over the hassle of interpreting a given
    ' index as a tuple.
    Public Shadows Sub Fill(Of IndexT)(index As IEnumerable(Of IndexT), pattern As Func(Of KeyT1, KeyT2, LinearExpression))
      ' Select converts each index element lazily, and the wrapper splits the tuple back into the
      ' two keys.
      MyBase.Fill(
        index.Select(Function(i) ConversionHelper.Convert(Of Tuple(Of KeyT1, KeyT2))(i)),
        Function(t) pattern(t.Item1, t.Item2))
    End Sub
  End Class
  Public Class ExpressionTemplate(Of KeyT1, KeyT2, KeyT3)
    Inherits ExpressionTemplate(Of Tuple(Of KeyT1, KeyT2, KeyT3))
    Public Sub New()
    End Sub
    Default Public Overloads ReadOnly Property Item(key1 As KeyT1, key2 As KeyT2, key3 As KeyT3) As LinearExpression
      Get
        Return Me(Tuple.Create(key1, key2, key3))
      End Get
    End Property
    ' Make a selector that goes over the hassle of interpreting a given
    ' index as a tuple.
    Public Shadows Sub Fill(Of IndexT)(index As IEnumerable(Of IndexT), pattern As Func(Of KeyT1, KeyT2, KeyT3, LinearExpression))
      MyBase.Fill(
        index.Select(Function(i) ConversionHelper.Convert(Of Tuple(Of KeyT1, KeyT2, KeyT3))(i)),
        Function(t) pattern(t.Item1, t.Item2, t.Item3))
    End Sub
  End Class
End Namespace
