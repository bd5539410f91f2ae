' Computes each solution's color by calling the supplied function with the index. Returning
' Color.Empty lets a ColorManager fall through to its next provider.
Imports System.Drawing

Namespace Visualization.Coloring
    Public Class DelegateColorProvider
        Inherits AbstractColorProvider

        Private _colorFunction As Func(Of Integer, Color)

        Public Sub New(ByVal color_function As Func(Of Integer, Color))
            _colorFunction = color_function
        End Sub

        Public Overrides Function GetSolutionColor(ByVal solutionIndex As Integer) As Color
            Return _colorFunction.Invoke(solutionIndex)
        End Function
    End Class
End Namespace
