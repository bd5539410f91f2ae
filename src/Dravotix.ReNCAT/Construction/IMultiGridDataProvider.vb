' Pairs one base grid's data with one variant data provider per threat profile.
Imports Dravotix.ReNCAT.Model

Namespace Construction

    Public Interface IMultiGridDataProvider
        ReadOnly Property BaseGridData As IGridDataProvider
        ReadOnly Property Variations As IReadOnlyDictionary(Of IThreatProfile, IGridVariantDataProvider)
    End Interface
End Namespace
