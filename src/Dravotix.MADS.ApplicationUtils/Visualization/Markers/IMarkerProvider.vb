Imports System.Drawing

Namespace Visualization.Markers

''' <summary> Provides a graphics image for a solution marker based by index.
''' Images returned by this interface are not cloned and must not be modified. </summary>
Public Interface IMarkerProvider

    ''' <summary> Retreives the marker for a given solution.  This may return Nothing to signify that the default image should be used. </summary>
    ''' <param name="solutionIndex"> Solution index </param>
    ''' <returns> The specified marker, or null. </returns>
    Function GetMarker(solutionIndex As Integer) As Image

End Interface
End Namespace
