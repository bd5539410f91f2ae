''' <summary>
''' Single-index form of the burden calculator, in which all four type parameters of the base
''' calculator are IndexT. The constructor passes the model, effort variation provider, custom
''' distance provider and block service weights straight to the base constructor.
''' </summary>
Public Class BurdenCalculator(Of IndexT)
    Inherits BurdenCalculator(Of IndexT, IndexT, IndexT, IndexT)
    Implements IBurdenProvider(Of IndexT)

    Public Sub New(
            ByVal model As IBurdenModel(Of IndexT, IndexT, IndexT, IndexT),
            ByVal EffortVariationProvider As IEffortVariationProvider(Of IndexT),
            ByVal customDistanceProvider As IDistanceProvider(Of IndexT, IndexT),
            ByVal blockServiceWeights As IBlockServiceWeightProvider(Of IndexT, IndexT))
        MyBase.New(model, EffortVariationProvider, customDistanceProvider, blockServiceWeights)
    End Sub
End Class
