' Base for color providers. Subclasses supply GetSolutionColor and call OnSolutionColorsChanged
' with the affected solution indexes to raise SolutionColorsChanged, which ColorManager relays to
' its own listeners.
Imports System.Drawing

Namespace Visualization.Coloring
    Public MustInherit Class AbstractColorProvider
        Implements IColorProvider

        Public Event SolutionColorsChanged As IColorProvider.SolutionColorsChangedEventHandler Implements IColorProvider.SolutionColorsChanged

        Public MustOverride Function GetSolutionColor(ByVal solutionIndex As Integer) As Color Implements IColorProvider.GetSolutionColor

        Protected Sub OnSolutionColorsChanged(ByVal selections As IEnumerable(Of Integer))
            RaiseEvent SolutionColorsChanged(Me, selections)
        End Sub
    End Class
End Namespace
