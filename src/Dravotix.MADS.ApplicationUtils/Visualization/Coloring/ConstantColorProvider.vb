' Gives the same color for every solution index. The color is fixed at construction, and the class
' itself never raises SolutionColorsChanged.
Imports System.Drawing

Namespace Visualization.Coloring
    Public Class ConstantColorProvider
        Inherits AbstractColorProvider

        Private _color As Color

        Public Sub New(ByVal color As Color)
            _color = color
        End Sub

        Public Overrides Function GetSolutionColor(ByVal solutionIndex As Integer) As Color
            Return _color
        End Function
    End Class
End Namespace
