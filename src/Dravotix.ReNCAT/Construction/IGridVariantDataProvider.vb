Imports Dravotix.ReNCAT.Model

Namespace Construction

    ''' <summary>
    ''' The changes applied to the base grid for one threat. Deactivated facilities are split into
    ''' grid and non-grid lists.
    ''' </summary>
    Public Interface IGridVariantDataProvider
        ReadOnly Property ReconnectedFacilities As IEnumerable(Of GridFacility)
        ReadOnly Property ReconnectedNonCriticalLoads As IEnumerable(Of PowerLine)
        ReadOnly Property DisabledSubgridLines As IEnumerable(Of PowerLine)
        ReadOnly Property DeactivatedGridFacilities As IEnumerable(Of GridFacility)
        ReadOnly Property DeactivatedNonGridFacilities As IEnumerable(Of NonGridFacility)
        ''' <summary>
        ''' The line that stands for one disabled subgrid, found by the subgrid's ID.
        ''' </summary>
        Function GetDisabledSubgridLine(subgridId As Integer) As PowerLine

    End Interface

End Namespace
