' Extends IGridDesign with a link back to its base design and read-only lists of the disabled
' subgrids, reconnected facilities and loads, and deactivated facilities.
Imports System.Collections.Immutable
Imports Dravotix.ReNCAT.Model

Namespace Grid

    Public Interface IVariantGridDesign
        Inherits IGridDesign
        ReadOnly Property BaseGrid As IGridDesign

        ReadOnly Property DisabledSubGrids As IReadOnlyCollection(Of ISubGrid)


        ReadOnly Property ReconnectedFacilities As IReadOnlyCollection(Of GridFacility)
        ReadOnly Property ReconnectedNonCriticalLoads As IReadOnlyCollection(Of PowerLine)
        ReadOnly Property DeactivatedFacilities As IReadOnlyCollection(Of Facility)

    End Interface

End Namespace
