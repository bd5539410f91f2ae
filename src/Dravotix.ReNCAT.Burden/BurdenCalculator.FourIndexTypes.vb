Imports System.Threading

''' <summary>
''' Calculates total burden of a facility scenario on the population, as well as additional burden
''' information.
''' </summary>
''' <typeparam name="FacilityT">Facility identifier type (e.g., Integer, String).</typeparam>
''' <typeparam name="FacilityCategoryT">Facility category type (e.g., Integer, String).</typeparam>
''' <typeparam name="PopulationBlockT">Population block identifier type (e.g., Integer,
''' String, MADS.GeoCoords.LatLon, MADS.GeoCoords.StateCounty, MADS.GeoCoords.UtmCoord).</typeparam>
''' <typeparam name="ServiceCategoryT">Service category type (e.g., Integer, String).</typeparam>
Public Class BurdenCalculator(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)
  Implements IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT)
  Implements IAggregateBurdenProvider(Of FacilityT)

  ''' <summary>
  ''' The model on which this calculator was based.  This is the model on which the calculator's
  ''' burden results are based.
  ''' </summary>
  ''' <returns>The underlying model</returns>
  Public ReadOnly Property Model As IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT)
  ''' <summary>
  ''' The effort variation provider used for this calculator, or <c>Nothing</c> if no such provider
  ''' is used.  (If an effort variation provider is used during burden calculations, then the
  ''' <see cref="BurdenCalculator"/> results may deviate from the <see cref="BurdenModel"/> results,
  ''' just as an effort variation <see cref="FacilityCombination"/> will deviate from its base
  ''' <see cref="BurdenScenario"/> combination.)
  ''' </summary>
  ''' <returns>The effort variation provider being used for this calculator</returns>
  Public ReadOnly Property EffortVariationProvider As IEffortVariationProvider(Of FacilityT)
  ''' <summary>
  ''' The custom distance provider used for this calculator, or <c>Nothing</c> if no such provider
  ''' is used.  (If a custom distance provider is used during burden calculations, then the
  ''' <see cref="BurdenCalculator"/> results may deviate from the <see cref="BurdenModel"/> results,
  ''' if it is not known that the custom distance provider behaves consistently with the model's
  ''' default distance provider.)
  ''' </summary>
  ''' <returns>The custom distance provider being used for this calculator</returns>
  Public ReadOnly Property DistanceProvider As IDistanceProvider(Of FacilityT, PopulationBlockT)
  ''' <summary>
  ''' The block service weight provider used for this calculator, or <c>Nothing</c> if the
  ''' model's default block service weights are being used instead.
  ''' </summary>
  ''' <returns>The block service weight being used for this calculator</returns>
  Public ReadOnly Property BlockServiceWeightProvider As IBlockServiceWeightProvider(Of PopulationBlockT, ServiceCategoryT)

  ''' <summary>
  ''' Internal constructor.
  ''' </summary>
  ''' <param name="model">The effective model on which the calculator's results will be based</param>
  ''' <param name="effortVariationProvider">An optional provider of facility effort variations from
  ''' the model to be used during burden calculations, or <c>Nothing</c> if no such variations
  ''' are to be used</param>
  ''' <param name="customDistanceProvider">An optional custom distance provider to use during
  ''' burden calculations instead of the model's default <see cref="ModelDistanceProvider"/>,
  ''' or <c>Nothing</c> if the model's default distance provider is to be used instead</param>
  ''' <param name="blockServiceWeights">Optional block service weights to use during burden
  ''' calculations instead of the model's default block service weights, or <c>Nothing</c> if
  ''' the model's default block service weights are to be used instead</param>
  Friend Sub New(model As IBurdenModel(Of FacilityT, FacilityCategoryT, PopulationBlockT, ServiceCategoryT),
                 effortVariationProvider As IEffortVariationProvider(Of FacilityT),
                 customDistanceProvider As IDistanceProvider(Of FacilityT, PopulationBlockT),
                 blockServiceWeights As IBlockServiceWeightProvider(Of PopulationBlockT, ServiceCategoryT))
    Me.Model = model
    Me.EffortVariationProvider = effortVariationProvider
    Me.DistanceProvider = If(customDistanceProvider,
                             ModelDistanceProvider.ForModel(Me.Model))
    Me.BlockServiceWeightProvider = If(blockServiceWeights,
                                       New DefaultBlockServiceWeightProvider(Of PopulationBlockT, ServiceCategoryT)())

    _orderedFacilities = model.Facilities.ToList()
    ' A duplicate facility makes ToDictionary throw ArgumentException.
    _facilityToIndex = Enumerable.Range(0,_orderedFacilities.Count).ToDictionary(Function(i) _orderedFacilities(i), Function(i) i)
    ' Blocks with zero weight or zero attainment factor get no index, so they appear in no
    ' matrix and add no burden. Indices run from 0 to count-1 in the model's enumeration order.
    ' A duplicate block makes ToDictionary throw.
    _blockToIndex = (From block In model.PopulationBlocks
                     Where model.GetBlockWeight(block) <> 0 AndAlso model.GetBlockAttainmentFactor(block) <> 0).Select(Function(block, i) (block, i)).ToDictionary(Function(item) item.block, Function(item) item.i)
    _blockCount   = _blockToIndex.Count()
    ' A duplicate service category makes ToDictionary throw ArgumentException.
    _serviceToIndex = model.ServiceCategories.Select(Function(service, i) (service, i)).ToDictionary(Function(item) item.service, Function(item) item.i)
    _serviceCount = _serviceToIndex.Count

    Dim sw(_serviceCount-1) As Double
    For Each pair in _serviceToIndex
      sw(pair.Value) = model.GetServiceWeight(pair.Key)
    Next
    _serviceWeights = sw

    _blockServiceWeights = New Dictionary(Of Integer, Double())()
    ' Per-block service weights come only from the caller's provider. The default provider
    ' stored in BlockServiceWeightProvider is not consulted here, so without a caller's provider
    ' each block uses the plain service weight.
    If (blockServiceWeights IsNot Nothing)
      For Each spair in _serviceToIndex
        If (blockServiceWeights.HasPerBlockWeightsForService(spair.Key))
          Dim arr(_blockToIndex.Count-1) As Double
          _blockServiceWeights(spair.Value) = arr
          For Each bpair In _blockToIndex
            arr(bpair.Value) = blockServiceWeights.GetBlockServiceWeight(bpair.Key,spair.Key)
          Next
        End If
      Next
    End If

    ReDim _serviceLevels(_orderedFacilities.Count-1)
    For f = 0 To _orderedFacilities.Count-1
      Dim facility = _orderedFacilities(f)
      ' These are precomputed once from the model's own effort coefficients. Effort variations
      ' are substituted per call on top of them.
      _serviceLevels(f) = CalcFacilityServiceLevels(facility,model.GetZeroDistanceEffort(facility),
                                                    model.GetDistanceEffortPerFoot(facility))
    Next
  End Sub

  ''' <summary>
  ''' Calculates total burden on the population for a given facility scenario.
  ''' </summary>
  ''' <param name="facilityStates">The facility combination for which to calculate burden
  ''' for each service and population block</param>
  ''' <returns>The total burden</returns>
  Public Function CalculateBurden(facilityStates As IFacilityStatusProvider(Of FacilityT)) As Double Implements IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT).CalculateBurden
    Dim serviceLevels = GetServiceLevelsForFacilityState(facilityStates)
    Dim blockServiceSum As Double = 0
    ' Facilities with a zero scaling factor are dropped rather than multiplied by zero. A
    ' service level can be PositiveInfinity, and 0 * Infinity is NaN, which would poison the
    ' sum.
    Dim scalingFactors = (
      From i In Enumerable.Range(0,_orderedFacilities.Count)
          Let scalingFactor = facilityStates.FacilityServiceScalingFactor(_orderedFacilities(i))
          Where scalingFactor <> 0
          Select (f:=i, scalingFactor)).ToList() 'f, scalingFactor
    For block = 0 To _blockCount-1
      For service = 0 To _serviceCount-1
        ' Each entry is 1 over the scaled sum of service levels across facilities. An infinite
        ' level makes the entry 0. An empty scaling list makes the sum 0 and the entry
        ' PositiveInfinity.
        blockServiceSum += 1 / scalingFactors.Sum(Function(f) serviceLevels(f.f)(block,service)*f.scalingFactor)
      Next
    Next
    Return blockServiceSum
  End Function

  ''' <summary>
  ''' Calculates the guaranteed minimum burden that will apply for the model regardless
  ''' of any facility combination.  This is equal to the total burden for a no-facility
  ''' facility combination (i.e., one in which <c>1-</c><see cref="BurdenModel.GetFacilityAttainmentFactor"/>
  ''' is 1.0 for all facilities), and unlike the results of <see cref="CalculateBurden"/>,
  ''' it is not affected by any <see cref="IEffortVariationProvider(Of FacilityT)">effort variations</see>.
  ''' </summary>
  ''' <returns>The blue-sky burden</returns>
  Public Function CalculateBlueSkyBurden() As Double Implements IBurdenProvider.CalculateBlueSkyBurden
    Return CalculateBurden(New BlueSkyFacilityStatusProvider(Of FacilityT)())
  End Function

  ''' <summary>
  ''' Calculates the total burden placed on a population block based on the given facility
  ''' combination.
  ''' </summary>
  ''' <param name="facilityStates">The facility combination</param>
  ''' <param name="block">The population block of interest</param>
  ''' <returns>The total burden on the block.  This is 1.0 for most non-zero-weight blocks.  It
  ''' is 0.0 for blocks with zero weight, and it is 0.0 for blocks with non-zero weight and
  ''' zero attainment factor.</returns>
  Public Function CalculateBlockBurden(facilityStates As IFacilityStatusProvider(Of FacilityT), block As PopulationBlockT) As Double Implements IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT).CalculateBlockBurden
    ' These checks must come before the index lookup below. Such blocks are absent from
    ' _blockToIndex, and the lookup would throw KeyNotFoundException.
    If Model.GetBlockWeight(block) = 0 Then
      Return 0
    End If
    If Model.GetBlockAttainmentFactor(block) = 0 Then
      Return 0
    End If

    Dim serviceLevels = GetServiceLevelsForFacilityState(facilityStates)
    Dim scalingFactors = (
      From i In Enumerable.Range(0,_orderedFacilities.Count)
          Let scalingFactor = facilityStates.FacilityServiceScalingFactor(_orderedFacilities(i))
          Where scalingFactor <> 0
          Select (f:=i, scalingFactor)).ToList() 'f, scalingFactor
    Dim b = _blockToIndex(block)
    Dim blockServiceSum As Double = 0
    For service = 0 To _serviceCount-1
      blockServiceSum += 1 / scalingFactors.Sum(Function(f) serviceLevels(f.f)(b,service)*f.scalingFactor)
    Next
    ' Each entry carries the block weight as a factor of its burden, so dividing here removes
    ' it. A weight of 2 and an entry sum of 30 give 15.
    blockServiceSum /= Model.GetBlockWeight(block)
    Return blockServiceSum
  End Function

  ''' <summary>
  ''' Calculates the total burden placed on a population block for the given service based on the given facility
  ''' combination.
  ''' </summary>
  ''' <param name="facilityStates">The facility combination</param>
  ''' <param name="block">The population block of interest</param>
  ''' <param name="service">The service category of interest</param>
  ''' <returns>The total burden on the block.  This is 1.0 for most non-zero-weight, non-zero-beta-weight blocks.  It
  ''' is 0.0 for blocks with zero weight or beta weight, and for blocks with zero attainment factor.</returns>
  Public Function CalculateBlockServiceBurden(facilityStates As IFacilityStatusProvider(Of FacilityT), block As PopulationBlockT, service As ServiceCategoryT) As Double Implements IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT).CalculateBlockServiceBurden
    ' Zero-attainment and zero-weight blocks must return before the _blockToIndex lookup, which
    ' would otherwise throw.
    If Model.GetBlockAttainmentFactor(block) = 0 Then
      Return 0
    End If
    Dim w_b As Double = Model.GetBlockWeight(block)
    If w_b = 0 Then
      Return 0
    End If
    Dim s = _serviceToIndex(service)
    Dim beta_s = _serviceWeights(s)
    If beta_s = 0 Then
      Return 0
    End If

    Dim serviceLevels = GetServiceLevelsForFacilityState(facilityStates)
    Dim scalingFactors = (
      From i In Enumerable.Range(0,_orderedFacilities.Count)
          Let scalingFactor = facilityStates.FacilityServiceScalingFactor(_orderedFacilities(i))
          Where scalingFactor <> 0
          Select (f:=i, scalingFactor))
    Dim b = _blockToIndex(block)
    ' Multiplying the sum by w_b * beta_s divides the burden by both weights. A per-block
    ' service weight, if any, stays in the result.
    Return 1 / (scalingFactors.Sum(Function(f) serviceLevels(f.f)(b,s)*f.scalingFactor) * w_b * beta_s)
  End Function

  ''' <summary>
  ''' Calculates the burden of a single facility on a given population block.
  ''' </summary>
  ''' <param name="block">The population block of interest</param>
  ''' <param name="facility">The facility of interest</param>
  ''' <returns>The effort required from the facility to achieve a service level for the block</returns>
  Public Function CalculateEffortToFacility(block As PopulationBlockT, facility As FacilityT) As Double Implements IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT).CalculateEffortToFacility
    ' This uses the model's effort coefficients, so effort variations are ignored, and the block
    ' weight is not applied. A zero attainment factor divides by zero.
    Dim zero_dist_effort As Double = Model.GetZeroDistanceEffort(facility)
    Dim dist_effort_per_ft As Double = Model.GetDistanceEffortPerFoot(facility)
    Dim dist As Double = DistanceProvider.GetDistanceBetween(facility, block)
    Return (zero_dist_effort + dist*dist_effort_per_ft) / Model.GetBlockAttainmentFactor(block)
  End Function

  ''' <summary>
  ''' Total burden for one service across all indexed blocks, with the service weight divided out.
  ''' A zero service weight returns 0 before any levels are computed.
  ''' </summary>
  Public Function CalculateServiceBurden(facilityStates As IFacilityStatusProvider(Of FacilityT), service As ServiceCategoryT) As Double Implements IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT).CalculateServiceBurden
    Dim s = _serviceToIndex(service)
    Dim beta_s = _serviceWeights(s)
    If beta_s = 0 Then
      Return 0
    End If

    Dim serviceLevels = GetServiceLevelsForFacilityState(facilityStates)
    Dim scalingFactors = (
      From i In Enumerable.Range(0,_orderedFacilities.Count)
          Let scalingFactor = facilityStates.FacilityServiceScalingFactor(_orderedFacilities(i))
          Where scalingFactor <> 0
          Select (f:=i, scalingFactor)).ToList() 'f, scalingFactor
    Dim serviceSum As Double = 0
    For block = 0 To _blockCount-1
      serviceSum += 1 / scalingFactors.Sum(Function(f) serviceLevels(f.f)(block,s)*f.scalingFactor)
    Next
    ' Only the global service weight is divided out; per-block service weights stay in the
    ' result.
    serviceSum /= beta_s
    Return serviceSum
  End Function

  ''' <summary>
  ''' Builds the per-block, per-service burden matrix, indexed by _blockToIndex and
  ''' _serviceToIndex, with block and service weights still included in each entry.
  ''' </summary>
  Public Function GetBurdenDetail(facilityStates As IFacilityStatusProvider(Of FacilityT)) As BurdenDetail(Of PopulationBlockT, ServiceCategoryT) Implements IBurdenProvider(Of FacilityT, PopulationBlockT, ServiceCategoryT).GetBurdenDetail
    Dim detail(_blockCount-1, _serviceCount-1) As Double
    Dim scalingFactors = (
      From i In Enumerable.Range(0,_orderedFacilities.Count)
          Let scalingFactor = facilityStates.FacilityServiceScalingFactor(_orderedFacilities(i))
          Where scalingFactor <> 0
          Select (f:=i, scalingFactor)).ToList() 'f, scalingFactor
    Dim serviceLevels = GetServiceLevelsForFacilityState(facilityStates)
    For block = 0 To _blockCount-1
      For service = 0 To _serviceCount-1
        Dim sum As Double = 0
        For Each m In scalingFactors
          sum += serviceLevels(m.f)(block,service)*m.scalingFactor
        Next
        detail(block,service) = 1 / sum
      Next
    Next
    ' This is built on the first call and reused after that. Its order follows the key
    ' enumeration of _blockToIndex.
    If _blockWeights Is Nothing Then
      _blockWeights = (From block In _blockToIndex.Keys Select Model.GetBlockWeight(block)).ToList()
    End If
    Return New BurdenDetail(Of PopulationBlockT, ServiceCategoryT)(_blockToIndex, _blockWeights,
                                                                   _serviceToIndex, _serviceWeights, detail)
  End Function

  ''' <summary>
  ''' Calculates total burden on the population for a given aggregate set of facility scenarios.
  ''' </summary>
  ''' <param name="scenarios">The weighted facility scenarios</param>
  ''' <returns>The aggregate burden</returns>
  Public Function CalculateAggregateBurden(scenarios As IEnumerable(Of (EventProbability As Double, FacilityStatus As IFacilityStatusProvider(Of FacilityT)))) As Double Implements IAggregateBurdenProvider(Of FacilityT).CalculateAggregateBurden
    ' Zero-probability scenarios are skipped without computing their burden. This saves work and
    ' stops an infinite burden from turning 0 * Infinity into NaN.
    Return scenarios.Sum(Function(scenario) If(scenario.EventProbability = 0,
                                               0,
                                               scenario.EventProbability * CalculateBurden(scenario.FacilityStatus)))
  End Function

#Region " Implementation "
  Private ReadOnly _serviceLevels As Double()(,)
  Private ReadOnly _serviceWeights As IReadOnlyList(Of Double)
  Private ReadOnly _effortCache As New Dictionary(Of IEffortVariationProvider(Of FacilityT).EffortVariation, Double(,))
  Private ReadOnly _effortCacheLock As New ReaderWriterLockSlim()

  Private ReadOnly _orderedFacilities As IReadOnlyList(Of FacilityT)
  Private ReadOnly _facilityToIndex As IReadOnlyDictionary(Of FacilityT, Integer)
  Private ReadOnly _blockToIndex As IReadOnlyDictionary(Of PopulationBlockT, Integer)
  Private _blockWeights As IReadOnlyList(Of Double)
  Private _blockServiceWeights As Dictionary(Of Integer, Double())
  Private ReadOnly _serviceToIndex As IReadOnlyDictionary(Of ServiceCategoryT, Integer)
  Private ReadOnly _serviceCount As Integer
  Private ReadOnly _blockCount As Integer

  ''' <summary>
  ''' Returns the per-facility service-level matrices for a state: the precomputed ones, with a
  ''' matrix substituted for each effort variation. The returned matrices may be shared, so
  ''' callers must only read them.
  ''' </summary>
  Private Function GetServiceLevelsForFacilityState(facilityStates As IFacilityStatusProvider(Of FacilityT)) As Double()(,)
    If EffortVariationProvider Is Nothing Then
      ' With no variation provider, the shared precomputed array is returned unchanged.
      Return _serviceLevels
    End If
    Dim result As Double()(,) = _serviceLevels
    Dim clonedResult As Boolean = False
    For Each variation In EffortVariationProvider.GetEffortVariations(facilityStates)
      If Not clonedResult Then
        ' Only the outer per-facility array is copied, so assigning result(f) below swaps in a
        ' varied matrix without altering _serviceLevels. The inner matrices stay shared and must
        ' not be written to. The copy is made only on the first variation, so a state with no
        ' variations gets the shared array itself.
        result = CType(_serviceLevels.Clone(), Double()(,))
        clonedResult = True
      End If
      _effortCacheLock.EnterReadLock()
      Dim serviceLevels As Double(,) = Nothing
      Try
        If Not _effortCache.TryGetValue(variation, serviceLevels) Then
          serviceLevels = Nothing
        End If
      Finally
        _effortCacheLock.ExitReadLock()
      End Try
      If serviceLevels Is Nothing Then
        ' This is computed outside any lock, so two threads that miss on the same variation may
        ' both compute it. The upgradeable lock below rechecks the cache and stores only the
        ' first result, while each caller still uses its own matrix.
        serviceLevels = CalcFacilityServiceLevels(variation.Facility,variation.ZeroDistanceEffort,variation.EffortPerFoot)
        ' Only one thread at a time can hold the upgradeable lock, which keeps the ContainsKey
        ' check and the write below together against other writers.
        _effortCacheLock.EnterUpgradeableReadLock()
        Try
          If Not _effortCache.ContainsKey(variation) Then
            _effortCacheLock.EnterWriteLock()
            Try
              _effortCache(variation) = serviceLevels
            Finally
              _effortCacheLock.ExitWriteLock()
            End Try
          End If
        Finally
          _effortCacheLock.ExitUpgradeableReadLock()
        End Try
      End If
      ' This throws KeyNotFoundException if a variation names a facility that is not in
      ' Model.Facilities.
      Dim f = _facilityToIndex(variation.Facility)
      result(f) = serviceLevels
    Next
    Return result
  End Function

  ''' <summary>
  ''' Builds one facility's [block, service] service-level matrix for the given effort
  ''' coefficients. Level = GetServiceLevel(category, service) * attainment / (blockWeight *
  ''' effort * beta), where beta is the service weight times any per-block service weight.
  ''' Example: weight 2, effort 10 + 500 ft * 0.01 = 15, attainment 0.5, level 3 and beta 1.5 give
  ''' 3 * 0.5 / 30 / 1.5 = 0.0333. That is a burden of 30 when this facility alone serves at
  ''' scaling 1.
  ''' </summary>
  Private Function CalcFacilityServiceLevels(facility As FacilityT, zero_dist_effort As Double, dist_effort_per_ft As Double) As Double(,)
    Dim data As Double(,) = New Double(_blockCount-1,_serviceCount-1) {}
    Dim category As FacilityCategoryT = Model.GetFacilityCategory(facility)
    For Each pair In _blockToIndex
      Dim block As PopulationBlockT = pair.Key
      Dim b As Integer = pair.Value
      Dim range As Double = Model.GetBlockWeight(block)
      If range <> 0 Then
        Dim dist = DistanceProvider.GetDistanceBetween(facility, block)
        Dim effort = zero_dist_effort + dist*dist_effort_per_ft
        range *= effort
      End If
      ' Every indexed block has nonzero weight, so this branch means zero effort. The infinite
      ' level makes the burden 0 wherever this facility has a nonzero scaling factor.
      If range = 0 Then
        For Each spair In _serviceToIndex
          data(b,spair.Value) = Double.PositiveInfinity
        Next
      Else
        range = Model.GetBlockAttainmentFactor(block) / range
        For Each spair In _serviceToIndex
          Dim s As Integer = spair.Value
          Dim beta_s As Double = _serviceWeights(s)
          If beta_s <> 0 AndAlso _blockServiceWeights.ContainsKey(s) Then
            beta_s *= _blockServiceWeights(s)(b)
          End If
          ' A zero combined weight also maps to PositiveInfinity, so the pair adds no burden
          ' instead of dividing by zero.
          data(b,spair.Value) = If(beta_s = 0 , Double.PositiveInfinity,
                                   Model.GetServiceLevel(category, spair.Key)*range/beta_s)
        Next
      End If
    Next
    Return data
  End Function

#End Region

End Class
