' Pairs one base grid design with one variant design per threat profile.
Imports Dravotix.ReNCAT.Model

Namespace Grid
    Public Interface IMultiGridDesign

        Property BaseGrid As IGridDesign

        Property GridVariants As IReadOnlyDictionary(Of IThreatProfile, IVariantGridDesign)

    End Interface
End Namespace
