''' <summary>
''' A common entry point for explicit creation of burden calculator instances.
''' </summary>
Public Class BurdenCalculator
    ''' <summary>
    ''' The private constructor means callers cannot create this class; they reach calculators only
    ''' through its shared factory functions.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a calculator for a model whose facilities, facility categories, population blocks and
    ''' service categories each have their own type, passing Nothing as the effort variation
    ''' provider. An omitted distance provider or block service weight provider is also passed on as
    ''' Nothing.
    ''' </summary>
    Public Shared Function FromModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)(model As IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT),
                                                        Optional customDistanceProvider As IDistanceProvider(Of FacilityT, PopulationBlockT) = Nothing,
                                                        Optional blockServiceWeights As IBlockServiceWeightProvider(Of PopulationBlockT, ServiceCategoryT) = Nothing) As BurdenCalculator(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)
        Return New BurdenCalculator(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)(model,
                                                        Nothing,
                                                        customDistanceProvider,
                                                        blockServiceWeights)
    End Function

    ''' <summary>
    ''' Single-index overload for models where facilities, blocks and both kinds of category share
    ''' one index type. It returns the single-type calculator rather than the four-type one.
    ''' </summary>
    Public Shared Function FromModel(Of IndexT)(model As IBurdenModel(Of IndexT),
                                                        Optional customDistanceProvider As IDistanceProvider(Of IndexT, IndexT) = Nothing,
                                                        Optional blockServiceWeights As IBlockServiceWeightProvider(Of IndexT, IndexT) = Nothing) As BurdenCalculator(Of IndexT)
        Return New BurdenCalculator(Of IndexT)(model,
                                            Nothing,
                                            customDistanceProvider,
                                            blockServiceWeights)
    End Function

    ''' <summary>
    ''' Same as the four-type FromModel, except the caller must supply an effort variation provider,
    ''' which the constructor receives in place of Nothing.
    ''' </summary>
    Public Shared Function FromModelAndVariationProvider(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)(model As IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT),
                                                        effortVariationProvider As IEffortVariationProvider(Of FacilityT),
                                                        Optional customDistanceProvider As IDistanceProvider(Of FacilityT, PopulationBlockT) = Nothing,
                                                        Optional blockServiceWeights As IBlockServiceWeightProvider(Of PopulationBlockT, ServiceCategoryT) = Nothing) As BurdenCalculator(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)
        Return New BurdenCalculator(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)(model,
                                                        effortVariationProvider,
                                                        customDistanceProvider,
                                                        blockServiceWeights)
    End Function

    ''' <summary>
    ''' Single-index counterpart of the variation-provider factory, with the same argument order as
    ''' the four-type version.
    ''' </summary>
    Public Shared Function FromModelAndVariationProvider(Of IndexT)(model As IBurdenModel(Of IndexT),
                                                        effortVariationProvider As IEffortVariationProvider(Of IndexT),
                                                        Optional customDistanceProvider As IDistanceProvider(Of IndexT, IndexT) = Nothing,
                                                        Optional blockServiceWeights As IBlockServiceWeightProvider(Of IndexT, IndexT) = Nothing) As BurdenCalculator(Of IndexT)
        Return New BurdenCalculator(Of IndexT)(model,
                                            effortVariationProvider,
                                            customDistanceProvider,
                                            blockServiceWeights)
    End Function

    ''' <summary>
    ''' Adapts a provider whose three type arguments are all IndexT to the single-index provider
    ''' interface.
    ''' </summary>
    Friend Shared Function AsCommonIndexProvider(Of IndexT)(provider As IBurdenProvider(Of IndexT, IndexT, IndexT)) As IBurdenProvider(Of IndexT)
        ' A provider that already implements the single-index interface is returned as the same
        ' object, so no wrapper is added. TypeOf on Nothing is False, so a Nothing provider goes
        ' on to the wrapper constructor.
        If TypeOf (provider) Is IBurdenProvider(Of IndexT) Then
            Return DirectCast(provider, IBurdenProvider(Of IndexT))
        End If
        ' Each call with a provider that lacks the single-index interface creates a new wrapper
        ' object, so two calls with the same provider return different objects.
        Return New WrappedSingleIndexBurdenProvider(Of IndexT)(provider)
    End Function

    ''' <summary>
    ''' Adapts a four-parameter model to the single-index model interface in the same way as
    ''' AsCommonIndexProvider: it casts when the model already implements that interface and wraps
    ''' it otherwise.
    ''' </summary>
    Friend Shared Function AsCommonIndexModel(Of IndexT)(model As IBurdenModel(Of IndexT, IndexT, IndexT, IndexT)) As IBurdenModel(Of IndexT)
        If TypeOf (model) Is IBurdenModel(Of IndexT) Then
            Return DirectCast(model, IBurdenModel(Of IndexT))
        End If
        Return New WrappedSingleIndexBurdenModel(Of IndexT)(model)
    End Function
End Class
