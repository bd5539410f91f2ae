' Colors solutions by inclusion: an index whose flag in the supplied flag set is false gets
' Color.Empty, and any other index gets the color from GetColorIgnoreFiltering, which by default
' is the single color given to the constructor. Flag changes are passed on as color-change
' notifications for the same indices.
Imports System.Drawing
Imports Dravotix.MADS.ApplicationUtils.FlagSets

Namespace Visualization.Coloring

    Public Class FilteringColorProvider
        Inherits AbstractColorProvider

        Dim WithEvents _flags As IFlagSetReader

        Public Sub New(inclusionFlags As IFlagSetReader, color As Color)
            Me.Color = color
            _flags = inclusionFlags
        End Sub

        Public Overrides Function GetSolutionColor(solutionIndex As Integer) As Color
            If Not _flags(solutionIndex) Then
                Return Color.Empty
            Else
                Return GetColorIgnoreFiltering(solutionIndex)
            End If
        End Function

        ''' <summary>
        ''' Subclasses override this to vary the color per index, while GetSolutionColor still
        ''' applies the filter first.
        ''' </summary>
        Protected Overridable Function GetColorIgnoreFiltering(solutionIndex As Integer) As Color
            Return Me.Color
        End Function

        Protected Property Color As Color

        Private Sub _flags_FlagStatesChanged(sender As Dravotix.MADS.ApplicationUtils.FlagSets.IFlagSetReader, changedIndices As System.Collections.Generic.IEnumerable(Of Integer)) Handles _flags.FlagStatesChanged
            OnSolutionColorsChanged(changedIndices)
        End Sub
    End Class

End Namespace
