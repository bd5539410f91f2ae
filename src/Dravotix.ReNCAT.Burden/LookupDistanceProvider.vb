' Distance provider backed by a dictionary keyed on ordered location pairs. SetDistance must fill
' it before any lookup.
Imports System.Collections.Generic

Public Class LookupDistanceProvider(Of Location1T, Location2T)
    Implements IDistanceProvider(Of Location1T, Location2T)

    Dim _distances As Dictionary(Of (Location1T, Location2T), Double)

    Public Sub New()
        _distances = New Dictionary(Of (Location1T, Location2T), Double)()
    End Sub

    Public Sub SetDistance(loc1 As Location1T, loc2 As Location2T, distance As Double)
        ' Overwrites any earlier distance for the same pair. (a, b) and (b, a) are separate keys.
        _distances((loc1, loc2)) = distance
    End Sub

    Public Function GetDistanceBetween(loc1 As Location1T, loc2 As Location2T) As Double Implements IDistanceProvider(Of Location1T, Location2T).GetDistanceBetween
        ' A pair never set throws KeyNotFoundException, because no reverse-pair or default lookup
        ' is tried.
        Return Me._distances((loc1, loc2))
    End Function
End Class
