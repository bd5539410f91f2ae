Imports ChartFX.WinForms

''' <summary> Helpers for the scatter plot's chart </summary>
Friend Module ChartUtil

    ''' <summary>
    ''' Sets the axis to show min..max with 5% of the span spare at each end (or 5% of the value, or
    ''' 1, when the span is 0). An empty range (min above max, nothing visible) leaves the axis as it is.
    ''' </summary>
    Public Sub AutoScaleAxis(chart As Chart, min As Double, max As Double, axis As Axis)
        If min > max Then Return
        Dim pad = (max - min) * 0.05
        If pad = 0 Then pad = If(min = 0, 1, Math.Abs(min) * 0.05)
        axis.Min = min - pad
        axis.Max = max + pad
    End Sub

    ''' <summary> The rectangle with corners pt1 and pt2, whichever way it was dragged </summary>
    Public Function GetNormalizedRectangle(pt1 As Point, pt2 As Point) As Rectangle
        Return Rectangle.FromLTRB(Math.Min(pt1.X, pt2.X), Math.Min(pt1.Y, pt2.Y), Math.Max(pt1.X, pt2.X), Math.Max(pt1.Y, pt2.Y))
    End Function

End Module
