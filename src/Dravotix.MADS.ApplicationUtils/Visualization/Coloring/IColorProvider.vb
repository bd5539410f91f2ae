Imports System.Drawing

Namespace Visualization.Coloring

''' <summary> Provides a color for each item in the population, determined by index </summary>
Public Interface IColorProvider

    ''' <summary> The value is guaranteed to be immutable </summary>
    ''' <param name="solutionIndex"> Solution index </param>
    ''' <returns> The specified solution's color </returns>
    Function GetSolutionColor(solutionIndex As Integer) As Color

    ''' <summary> Raised when the colors or some subset of the colors may have changed </summary>
    ''' <param name="sender">     The color provider </param>
    ''' <param name="selections"> The indices whose colors may have changed </param>
    Event SolutionColorsChanged(sender As IColorProvider, selections As IEnumerable(Of Integer))

End Interface
End Namespace
