''' <summary>
''' Gives a distance between a location of one type and a location of another.
''' </summary>
Public Interface IDistanceProvider(Of Location1T, Location2T)
    Function GetDistanceBetween(ByVal loc1 As Location1T, ByVal loc2 As Location2T) As Double
End Interface
