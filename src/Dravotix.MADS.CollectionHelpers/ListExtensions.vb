Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

''' <summary> Extensions on IList(Of T) used by the step functions. </summary>
Public Module ListExtensions

    ''' <summary> A read-only view that follows later changes of the list. </summary>
    <Extension>
    Public Function AsReadOnlyList(Of T)(list As IList(Of T)) As IReadOnlyList(Of T)
        Return New ReadOnlyCollection(Of T)(list)
    End Function

    ''' <summary>
    ''' Searches a list sorted by Comparer(Of T).Default. Like List.BinarySearch, it returns the
    ''' index of item, or the bitwise complement of the index where item would be inserted.
    ''' </summary>
    <Extension>
    Public Function BinarySearch(Of T)(list As IList(Of T), item As T) As Integer
        Dim keyComparer = Comparer(Of T).Default
        Dim low = 0
        Dim high = list.Count - 1
        While low <= high
            Dim middle = low + (high - low) \ 2
            Dim order = keyComparer.Compare(list(middle), item)
            If order = 0 Then Return middle
            If order < 0 Then
                low = middle + 1
            Else
                high = middle - 1
            End If
        End While
        Return Not low
    End Function

End Module
