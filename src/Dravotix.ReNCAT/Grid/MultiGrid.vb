' Holds a base grid design and its per-threat-profile variants in two settable properties, with no
' other logic.
Imports Dravotix.ReNCAT.Model

Namespace Grid
    Friend Class MultiGrid
        Implements IMultiGridDesign

        Public Property BaseGrid As IGridDesign Implements IMultiGridDesign.BaseGrid

        Public Property GridVariants As IReadOnlyDictionary(Of IThreatProfile, IVariantGridDesign) Implements IMultiGridDesign.GridVariants

    End Class
End Namespace
