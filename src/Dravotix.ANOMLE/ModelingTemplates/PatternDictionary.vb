Imports System.Collections.Generic

Namespace ModelingTemplates
  ''' <summary>
  ''' This is a readonly dictionary-like data type we can use to
  ''' generate dictionaries out of key indices and a pattern for how
  ''' to generate the value.
  ''' </summary>
  Public Class PatternDictionary(Of KeyT, ValT)
    Implements IReadOnlyDictionary(Of KeyT, ValT)

    ''' <summary>
    ''' Constructs a PatternDictionary that returns the null value
    ''' for every key.
    ''' </summary>
    Public Sub New()
      ' No keys, yet the indexer still answers every key with the default value.
      _keys = {}
      _pattern = Function(t) Nothing
    End Sub
    ''' <summary>
    ''' Constructs a pattern dictionary consisting of the given keys
    ''' and values generated from the given pattern function.
    ''' </summary>
    ''' <param name="keys"></param>
    ''' <param name="pattern"></param>
    Public Sub New(keys As IEnumerable(Of KeyT), pattern As Func(Of KeyT, ValT))
      ' Keys are kept as given and never materialized. A lazy query is re-run by Keys, Values,
      ' Count and ContainsKey.
      _keys = keys
      _pattern = pattern
    End Sub

    Default Public ReadOnly Property Item(key As KeyT) As ValT Implements IReadOnlyDictionary(Of KeyT, ValT).Item
      Get
        ' The key set is never consulted, so keys outside Keys still get a pattern value.
        Return _pattern(key)
      End Get
    End Property

    ''' <summary>
    ''' Replaces keys and pattern together, as in d(keys) = Function(k) ...
    ''' </summary>
    Default Public WriteOnly Property Item(keys As IEnumerable(Of KeyT)) As Func(Of KeyT, ValT)
      Set(value As Func(Of KeyT, ValT))
        _keys = keys
        _pattern = value
      End Set
    End Property

    Public ReadOnly Property Keys As IEnumerable(Of KeyT) Implements IReadOnlyDictionary(Of KeyT, ValT).Keys
      Get
        Return _keys
      End Get
    End Property

    Public ReadOnly Property Values As IEnumerable(Of ValT) Implements IReadOnlyDictionary(Of KeyT, ValT).Values
      Get
        ' Values are computed lazily, so the pattern runs again on each enumeration.
        Return From i In _keys Select _pattern(i)
      End Get
    End Property

    Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, ValT)).Count
      Get
        ' Counting enumerates the keys each time.
        Return _keys.Count
      End Get
    End Property

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return GetEnumerator()
    End Function
    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of KeyT, ValT)) Implements IEnumerable(Of KeyValuePair(Of KeyT, ValT)).GetEnumerator
      Return _keys.Select(
        Function(key) New KeyValuePair(Of KeyT, ValT)(key, _pattern(key))).GetEnumerator()
    End Function

    Public Function ContainsKey(key As KeyT) As Boolean Implements IReadOnlyDictionary(Of KeyT, ValT).ContainsKey
      ' A linear scan using default equality.
      Return _keys.Contains(key)
    End Function

    ''' <summary>
    ''' Like the indexer, this ignores the key set. It returns False only when the pattern throws,
    ''' and any exception type is swallowed.
    ''' </summary>
    Public Function TryGetValue(key As KeyT, ByRef value As ValT) As Boolean Implements IReadOnlyDictionary(Of KeyT, ValT).TryGetValue
      Try
        value = _pattern(key)
        Return True
      Catch
        Return False
      End Try
    End Function

    Private _keys As IEnumerable(Of KeyT)
    Private _pattern As Func(Of KeyT, ValT)
  End Class
End Namespace
