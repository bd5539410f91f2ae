Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Visualization.Coloring

Public Class GradientColorProvider

    Inherits AbstractColorProvider

    Dim _low As Double
    Dim _high As Double
    Dim _func As Func(Of Integer, Double?)

    Private Shared ReadOnly ColorSegmentCount As Integer
    Private Shared ReadOnly GradientColors As Color()

    Sub New(rangeStart As Double, rangeEnd As Double, valueFunc As Func(Of Integer, Double?))
        If rangeEnd < rangeStart Then
            _low = -rangeStart
            _high = -rangeEnd
            _func = Function(i As Integer) As Double?
                        Return -valueFunc(i)
                    End Function
        Else
            _low = rangeStart
            _high = rangeEnd
            _func = valueFunc
        End If
    End Sub

    Shared Sub New()
        GradientColors = New Color() {Color.Crimson, Color.Red, Color.Yellow, Color.Lime, Color.Cyan, Color.Blue, Color.Navy}
        ColorSegmentCount = GradientColors.Length - 1
    End Sub

    Public Overrides Function GetSolutionColor(solutionIndex As Integer) As Color
        Dim v As Double? = _func.Invoke(solutionIndex)
        If v Is Nothing Then
            Return Color.Empty
        Else
            Dim norm As Double?
            If v <= _low Then
                norm = 0
            ElseIf v >= _high Then
                norm = 1
            Else
                norm = (v - _low) / (_high - _low)
            End If
            Return InterpolatedColor(norm)
        End If
    End Function


    Public Shared Function InterpolatedColor(norm As Double) As Color
        norm *= ColorSegmentCount
        Dim c1 = CInt(Math.Floor(norm))
        Dim c2 = Math.Min((c1 + 1), ColorSegmentCount)
        norm -= c1
        Return InterpolateColors(GradientColors(c1), GradientColors(c2), norm)
    End Function


    Private Shared Function InterpolateColors(color1 As Color, color2 As Color, t As Double) As Color
        Dim alpha = InterpolateValue(color1.A, color2.A, t)
        Dim red = InterpolateValue(color1.R, color2.R, t)
        Dim green = InterpolateValue(color1.G, color2.G, t)
        Dim blue = InterpolateValue(color1.B, color2.B, t)
        Return Color.FromArgb(CInt(alpha), CInt(red), CInt(green), CInt(blue))
    End Function

    Private Shared Function InterpolateValue(v1 As Double, v2 As Double, t As Double) As Double
        Return v1 + (t * (v2 - v1))
    End Function
End Class

End Namespace
