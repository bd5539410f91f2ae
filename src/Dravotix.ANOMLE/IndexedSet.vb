' Stores values in a dictionary addressed by key, with helpers that accept loosely typed keys and
' convert them through ConversionHelper.Convert. The non-generic IndexedSet supplies factories
' that box an index sequence and build a set whose members all start at ValueT's default. The two-
' and three-key subclasses store Tuple keys and build a tuple from separate arguments on each
' lookup. Enumerating through the generic interface yields values only, while the non-generic
' interface yields key/value pairs.
Option Strict On
Public Class IndexedSet
    Public Shared Function Create(Of KeyT, T)(index As IEnumerable(Of KeyT)) As IndexedSet(Of KeyT, T)
        ' Boxing the index selects the Object constructor, which converts each element back to
        ' KeyT; e.g. OfDoubles({1, 2}) yields keys 1 and 2, each mapped to 0.0.
        Return New IndexedSet(Of KeyT, T)(index.Cast(Of Object)())
    End Function


    Public Shared Function OfDoubles(Of KeyT)(index As IEnumerable(Of KeyT)) As IndexedSet(Of KeyT, Double)
        Return New IndexedSet(Of KeyT, Double)(index.Cast(Of Object)())
    End Function


    Public Shared Function OfIntegers(Of KeyT)(index As IEnumerable(Of KeyT)) As IndexedSet(Of KeyT, Integer)
        Return New IndexedSet(Of KeyT, Integer)(index.Cast(Of Object)())
    End Function
End Class

Public Class IndexedSet(Of KeyT, ValueT)
    Inherits IndexedSet
    Implements IReadOnlyCollection(Of ValueT)

    ''' <summary>
    ''' Holds every member; the widening conversion below exposes this same dictionary.
    ''' </summary>
    Private _setMembers As New Dictionary(Of KeyT, ValueT)

    Public Sub New()
    End Sub


    Public Sub New(params As IEnumerable(Of Object))
        For Each o In params
            ' Each element is converted to KeyT and added with ValueT's default. A repeated key
            ' throws from Dictionary.Add, and a failed conversion gives KeyT's default, which
            ' throws for a reference key type and can collide for a value key type.
            Dim k As KeyT = Dravotix.ANOMLE.ConversionHelper.Convert(Of KeyT)(o)
            _setMembers.Add(k, Nothing)
        Next
    End Sub


    Public Delegate Function PatternMethod(index As KeyT) As ValueT

    Public Sub New(index As IEnumerable(Of KeyT),
                   pattern As PatternMethod)
        For Each k In index
            _setMembers.Add(k, pattern(k))
        Next
    End Sub


    Public Sub Fill(Of IndexT)(index As IEnumerable(Of IndexT),
                               pattern As IndexedSet(Of IndexT, ValueT).PatternMethod)
        For Each i In index
            ' Each element is converted to KeyT for storage, but pattern receives the unconverted
            ' element, so values are computed from IndexT.
            _setMembers.Add(Dravotix.ANOMLE.ConversionHelper.Convert(Of KeyT)(i), pattern(i))
        Next
    End Sub


    Public Sub Fill(index As IEnumerable(Of KeyT), pattern As PatternMethod)
        For Each k In index
            _setMembers.Add(k, pattern(k))
        Next
    End Sub


    Default Public ReadOnly Property Item(index As KeyT) As ValueT
        Get
            ' A missing key throws KeyNotFoundException from the dictionary indexer.
            Return _setMembers(index)
        End Get
    End Property

    Default Public ReadOnly Property Item(param1 As Object,
                                  ParamArray param_array() As Object) As ValueT
        Get
            Dim k As KeyT
            ' A single argument is converted directly; several are first packed into one Object
            ' array, so a Tuple key can be built through its constructor. Example: set(3, "x")
            ' with a Tuple(Of Integer, String) key builds {3, "x"} and then Tuple(3, "x").
            If param_array.Length = 0 Then
                k = ConversionHelper.Convert(Of KeyT)(param1)
            Else
                Dim all_params(0 To param_array.Length) As Object
                all_params(0) = param1
                Array.Copy(param_array, 0, all_params, 1, param_array.Length)
                k = ConversionHelper.Convert(Of KeyT)(all_params)
            End If

            Return Item(k)
        End Get
    End Property

    Public Sub SetValue(key As KeyT,
                        value As Object)
        ' Inserts or overwrites; CType from Object fails at run time if value isn't convertible to
        ' ValueT.
        _setMembers(key) = CType(value, ValueT)
    End Sub


    Public Sub Add(item As KeyValuePair(Of KeyT, ValueT))
        ' Unlike Add(key, value), this overload goes through SetValue, so it replaces an existing
        ' entry instead of throwing.
        SetValue(item.Key, item.Value)
    End Sub


    Public Sub Add(key As KeyT,
                    value As ValueT)
        _setMembers.Add(key, value)
    End Sub


    Public Sub Clear()
        _setMembers.Clear()
    End Sub


    Public Function Contains(item As KeyValuePair(Of KeyT, ValueT)) As Boolean
        ' True only when the key exists and its stored value equals item.Value.
        Return _setMembers.Contains(item)
    End Function


    Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of ValueT).Count
        Get
            Return _setMembers.Count
        End Get
    End Property


    Public Function Remove(item As KeyValuePair(Of KeyT, ValueT)) As Boolean
        ' The cast reaches the pair-based Remove, which removes the entry only when both key and
        ' value match.
        Return DirectCast(_setMembers, ICollection(Of KeyValuePair(Of KeyT, ValueT))).Remove(item)
    End Function


    Public Function Remove(key As KeyT) As Boolean
        Return _setMembers.Remove(key)
    End Function


    Public Function ContainsKey(key As KeyT) As Boolean
        Return _setMembers.ContainsKey(key)
    End Function


    Public ReadOnly Property Keys As IReadOnlyCollection(Of KeyT)
        Get
            ' Returns the dictionary's live key collection, so later changes to the set show
            ' through it.
            Return _setMembers.Keys
        End Get
    End Property


    Public Function TryGetValue(key As KeyT,
                                ByRef value As ValueT) As Boolean
        Return _setMembers.TryGetValue(key, value)
    End Function


    Public ReadOnly Property Values As ICollection(Of ValueT)
        Get
            Return _setMembers.Values
        End Get
    End Property


    Public Function GetEnumerator() As Collections.Generic.IEnumerator(Of ValueT) _
                            Implements System.Collections.Generic.IEnumerable(Of ValueT).GetEnumerator
        ' Enumerates values only, in the dictionary's order.
        Return Values.GetEnumerator()
    End Function


    Public Shared Widening Operator CType(from As Dravotix.ANOMLE.IndexedSet(Of KeyT, ValueT)) _
                    As System.Collections.Generic.Dictionary(Of KeyT, ValueT)
        ' Returns the backing dictionary itself, not a copy, so writes through the result change
        ' this set.
        Return from._setMembers
    End Operator


#Region "IEnumerable(Of T)"

    Private Function GetEnumerator1() As Collections.IEnumerator _
                                      Implements Collections.IEnumerable.GetEnumerator
        ' Yields KeyValuePair entries, not the values that the generic enumerator yields.
        Return DirectCast(_setMembers.GetEnumerator(),
                          System.Collections.IEnumerator)
    End Function
#End Region


End Class

''' <summary>
''' Keys are Tuple(Of KeyT1, KeyT2). Tuple equality compares items, so a tuple built freshly for
''' each lookup finds the stored entry.
''' </summary>
Public Class IndexedSet(Of KeyT1, KeyT2, ValueT)
    Inherits IndexedSet(Of Tuple(Of KeyT1, KeyT2), ValueT)

    Default Public Overloads ReadOnly Property Item(key1 As KeyT1, key2 As KeyT2) As ValueT
        Get
            Return Item(Tuple.Create(Of KeyT1, KeyT2)(key1, key2))
        End Get
    End Property


    Public Overloads Sub Fill(Of IndexT)(index As IEnumerable(Of IndexT),
                               pattern As Func(Of KeyT1, KeyT2, ValueT))
        For Each i In index
            ' Each index element must convert to the tuple, e.g. a two-element array {1, "a"} or
            ' an object whose public properties match the tuple's items in order. A failed
            ' conversion gives Nothing, and reading k.Item1 then throws.
            Dim k As Tuple(Of KeyT1, KeyT2) =
                Dravotix.ANOMLE.ConversionHelper.Convert(Of Tuple(Of KeyT1, KeyT2))(i)
            ' Add(key, value) throws when the same tuple appears twice in the index.
            Add(k, pattern(k.Item1, k.Item2))
        Next
    End Sub


    Public Overloads Function TryGetValue(key1 As KeyT1, key2 As KeyT2, ByRef value As ValueT) As Boolean
        Return MyBase.TryGetValue(Tuple.Create(Of KeyT1, KeyT2)(key1, key2), value)
    End Function
End Class

''' <summary>
''' Uses the same scheme as the two-key set but with Tuple(Of KeyT1, KeyT2, KeyT3) keys, so each
''' Fill element must split into exactly three parts.
''' </summary>
Public Class IndexedSet(Of KeyT1, KeyT2, KeyT3, ValueT)
    Inherits IndexedSet(Of Tuple(Of KeyT1, KeyT2, KeyT3), ValueT)

    Default Public Overloads ReadOnly Property Item(key1 As KeyT1, key2 As KeyT2, key3 As KeyT3) As ValueT
        Get
            Return Item(Tuple.Create(Of KeyT1, KeyT2, KeyT3)(key1, key2, key3))
        End Get
    End Property


    Public Overloads Sub Fill(Of IndexT)(index As IEnumerable(Of IndexT),
                               pattern As Func(Of KeyT1, KeyT2, KeyT3, ValueT))
        For Each i In index
            Dim k As Tuple(Of KeyT1, KeyT2, KeyT3) =
                Dravotix.ANOMLE.ConversionHelper.Convert(Of Tuple(Of KeyT1, KeyT2, KeyT3))(i)
            Add(k, pattern(k.Item1, k.Item2, k.Item3))
        Next
    End Sub


    Public Overloads Function TryGetValue(key1 As KeyT1, key2 As KeyT2, key3 As KeyT3, ByRef value As ValueT) As Boolean
        ' Returns False and ValueT's default when the built tuple is absent, instead of throwing
        ' as Item does.
        Return MyBase.TryGetValue(Tuple.Create(Of KeyT1, KeyT2, KeyT3)(key1, key2, key3), value)
    End Function

End Class
