' Builds a ReNCAT Model from records that the caller identifies by its own keys of type KeyT. Each
' Add method creates the object in the Model's domain, services or assessment model, and stores
' the caller's key in the object's Tag. Most Add methods also record the object in a per-kind
' dictionary so that later calls can refer to it by key. Because of those lookups, calls must
' follow dependency order. Power lines come before the sources, switches, facilities, threats and
' upgrades that name them. Facility categories come before facilities, benefit levels and count
' overrides. Service categories come before benefit levels and block weights.
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.Model
Imports Dravotix.MADS.GeoCoordinates

Namespace Construction

    ''' <summary>
    ''' Each kind of object has its own dictionary, so a line and a facility may share a key. Adding
    ''' the same key twice within one kind makes Dictionary.Add throw, and looking up an unknown key
    ''' makes the indexer throw KeyNotFoundException.
    ''' </summary>
    Public Class ModelBuilder(Of KeyT)
        ''' <summary>
        ''' Mapping of powerline keys to PowerLine
        ''' </summary>
        Dim _lineByKey As New Dictionary(Of KeyT, PowerLine)

        ''' <summary>
        ''' Mapping of power source keys to PowerSource
        ''' </summary>
        Dim _generatorByKey As New Dictionary(Of KeyT, PowerSource)

        ''' <summary>
        ''' Mapping of keys to facility categories when they are created.
        ''' </summary>
        Dim _facilityCategories As New Dictionary(Of KeyT, FacilityCategory)

        ''' <summary>
        ''' Mapping of geocoded facilities keys to GridFacility
        ''' </summary>
        Dim _facilityByKey As New Dictionary(Of KeyT, GridFacility)

        ''' <summary>
        ''' Non-grid facilities are kept apart from grid ones so that AddThreat and
        ''' SetNonGridFacilityBurdenParameters can look them up separately.
        ''' </summary>
        Dim _nonGridFacilityByKey As New Dictionary(Of KeyT, NonGridFacility)

        ''' <summary>
        ''' Mapping of service keys to FacilityService
        ''' </summary>
        Dim _servicesByKey As New Dictionary(Of KeyT, FacilityService)

        ''' <summary>
        ''' AddPopulationBlock does not fill this map; SetBlockServiceWeight fills it from the
        ''' blocks' Tag values on its first call.
        ''' </summary>
        Dim _blocksByKey As New Dictionary(Of KeyT, PopulationBlock)

        ''' <summary>
        ''' One Model per builder; every call writes into this same instance, which the Model
        ''' property exposes.
        ''' </summary>
        Dim _Model As New Model.Model
        ReadOnly Property Model As Model.Model
            Get
                Return _Model
            End Get
        End Property

        ''' <summary>
        ''' An omitted critical load becomes 0 through GetValueOrDefault, while hardening cost and
        ''' capacity stay Nothing when omitted. The disconnect cost is written only when
        ''' disconnectEligible is True; for example, passing False with a cost of 500 leaves the
        ''' line's cost unset.
        ''' </summary>
        Public Function AddPowerLine(key As KeyT, name As String, nonCriticalLoad_kW As Double, disconnectEligible As Boolean, disconnectCost As Decimal, Optional hardeningCost As Decimal? = Nothing, Optional criticalLoad_kW As Double? = Nothing, Optional capacity_kW As Double? = Nothing) As PowerLine
            Dim line = Me.Model.Domain.AddPowerLine(name, criticalLoad_kW.GetValueOrDefault(), nonCriticalLoad_kW)
            line.Tag = key
            line.HardeningCost = hardeningCost
            If disconnectEligible Then
                line.NonCriticalDisconnectEligible = True
                line.NonCriticalDisconnectCost = disconnectCost
            End If
            line.Capacity_kW = capacity_kW
            Me._lineByKey.Add(key, line)
            Return line
        End Function

        ''' <summary>
        ''' The attached power line must already have been added under attachedPowerLineKey.
        ''' </summary>
        Public Function AddPowerSource(key As KeyT, name As String, capacity_kW As Double, attachedPowerLineKey As KeyT) As PowerSource
            Dim line = Me._lineByKey(attachedPowerLineKey)
            Dim generator = Me.Model.Domain.AddPowerSource(name, capacity_kW, line, Nothing)
            generator.Tag = key
            Me._generatorByKey.Add(key, generator)
            Return generator
        End Function
        ''' <summary>
        ''' Switches are not recorded in any dictionary, so no later builder call can refer to a
        ''' switch by key; the key lives only in its Tag.
        ''' </summary>
        Public Function AddSimpleSwitch(key As KeyT, name As String, lineKey1 As KeyT, lineKey2 As KeyT, closedCost As Decimal, openCost As Decimal) As SimpleSwitch
            Dim line1 As PowerLine = _lineByKey(lineKey1)
            Dim line2 As PowerLine = Me._lineByKey(lineKey2)
            Dim switch = Me.Model.Domain.AddSimpleSwitch(name, line1, line2, closedCost, openCost)
            switch.Tag = key
            Return switch
        End Function

        ''' <summary>
        ''' The requiresGrid flag chosen here decides whether the category can be used with
        ''' AddFacility or with AddNonGridFacility.
        ''' </summary>
        Public Function AddFacilityCategory(key As KeyT, name As String, requiresGrid As Boolean) As FacilityCategory
            Dim category = Me.Model.Domain.AddFacilityCategory(name, requiresGrid)
            Me._facilityCategories.Add(key, category)
            category.Tag = key
            Return category
        End Function

        ''' <summary>
        ''' The category check runs before the line lookup and before the domain call, so a category
        ''' that does not require grid power throws before anything is added.
        ''' </summary>
        Public Function AddFacility(key As KeyT, name As String, facilityCategoryKey As KeyT, latitude As Double, longitude As Double, powerLineKey As KeyT, load_kW As Double, disconnectEligible As Boolean, disconnectCost As Decimal, activationCost As Decimal) As GridFacility
            Dim category = _facilityCategories(facilityCategoryKey)
            If Not category.RequiresGrid Then Throw New ArgumentException("Facility's category must require grid power")
            Dim line = _lineByKey(powerLineKey)
            Dim facility = Me.Model.Domain.AddFacility(name, category, latitude, longitude, line, load_kW)
            facility.DisconnectEligible = disconnectEligible
            facility.DisconnectCost = disconnectCost
            facility.ActivationCost = activationCost
            Me._facilityByKey.Add(key, facility)
            facility.Tag = key
            Return facility
        End Function

        ''' <summary>
        ''' This is the mirror of AddFacility: the category must not require grid, and the facility
        ''' gets no power line or load.
        ''' </summary>
        Public Function AddNonGridFacility(key As KeyT, name As String, facilityCategoryKey As KeyT, latitude As Double, longitude As Double, activationCost As Decimal) As NonGridFacility
            Dim category = _facilityCategories(facilityCategoryKey)
            If category.RequiresGrid Then Throw New ArgumentException("NonGridFacility's category must not require grid power")
            Dim facility = Me.Model.Domain.AddNonGridFacility(name, category, latitude, longitude, activationCost)
            Me._nonGridFacilityByKey.Add(key, facility)
            facility.Tag = key
            Return facility
        End Function

        ''' <summary>
        ''' The weight is set after the category is registered, on the returned object.
        ''' </summary>
        Public Function AddServiceCategory(key As KeyT, name As String, weight As Double) As FacilityService
            Dim serviceCategory = Me.Model.Services.AddServiceCategory(name)
            _servicesByKey.Add(key, serviceCategory)
            serviceCategory.Tag = key
            serviceCategory.Weight = weight
            Return serviceCategory
        End Function

        ''' <summary>
        ''' Both keys must already be registered: the facility category through AddFacilityCategory
        ''' and the service through AddServiceCategory.
        ''' </summary>
        Public Sub SetBenefitLevel(facilityCategoryKey As KeyT, serviceCategoryKey As KeyT, level As Double)
            Dim facilityCategory = _facilityCategories(facilityCategoryKey)
            Dim serviceCategory = _servicesByKey(serviceCategoryKey)
            Me.Model.Services.SetBenefitLevel(facilityCategory, serviceCategory, level)
        End Sub

        ''' <summary>
        ''' The block is not stored in _blocksByKey here; its Tag is what SetBlockServiceWeight
        ''' later uses as the key.
        ''' </summary>
        Function AddPopulationBlock(key As KeyT, name As String, latitude As Double, longitude As Double, attainmentFactor As Double, weight As Double) As PopulationBlock
            Dim block = Me.Model.AssessmentModel.AddPopulationBlock(name, New GeoCoordinate(latitude, longitude), attainmentFactor, weight)
            block.Tag = key
            Return block
        End Function

        ''' <summary>
        ''' Grid and non-grid facilities are cast to Facility and merged with Union, which drops
        ''' repeated entries.
        ''' </summary>
        Public Function AddThreat(key As KeyT, weight As Double, disabledGridFacilities As IEnumerable(Of KeyT), disabledNonGridFacilities As IEnumerable(Of KeyT), disabledPowerLines As IEnumerable(Of KeyT)) As IThreatProfile
            ' Both LINQ queries are deferred, so key lookups run only when AddThreat or later code
            ' enumerates them; an unknown key throws at that point rather than here.
            Dim fDisabled As IEnumerable(Of Facility) =
                (From fKey In disabledGridFacilities Select DirectCast(_facilityByKey(fKey), Facility)).Union(
                    From fKey In disabledNonGridFacilities Select DirectCast(_nonGridFacilityByKey(fKey), Facility))
            Dim lDisabled = From lKey In disabledPowerLines Select Me._lineByKey(lKey)
            Return Me.Model.AssessmentModel.AddThreat(weight, fDisabled, lDisabled, key)
        End Function

        ''' <summary>
        ''' Unlike the other Add methods, the name comes before the key here, and the option is not
        ''' tied to any existing object in the builder's maps.
        ''' </summary>
        Public Function AddNewPowerSourceOption(name As String, key As KeyT, cost As Decimal, capacity_kW As Double) As GeneratorOption
            Return Me.Model.AssessmentModel.AddNewGeneratorOption(name, cost, capacity_kW, key)
        End Function

        ''' <summary>
        ''' The upgrade targets an already added power line, found by powerLineKey.
        ''' </summary>
        Public Function AddLineCapacityUpgrade(key As KeyT, powerLineKey As KeyT, cost As Decimal, capacity_kW As Double) As LineUpgradeOption
            Return Me.Model.AssessmentModel.AddPowerLineUpgradeOption(_lineByKey(powerLineKey), cost, capacity_kW, key)
        End Function

        ''' <summary>
        ''' The key must belong to a facility added through AddFacility; non-grid keys go through
        ''' SetNonGridFacilityBurdenParameters.
        ''' </summary>
        Public Sub SetGridFacilityBurdenParameters(facilityKey As KeyT, zeroDistanceEffort As Double, effortPerFoot As Double)
            Me.Model.AssessmentModel.SetFacilityParameters(_facilityByKey(facilityKey), zeroDistanceEffort, effortPerFoot)
        End Sub

        Public Sub SetNonGridFacilityBurdenParameters(facilityKey As KeyT, zeroDistanceEffort As Double, effortPerFoot As Double)
            Me.Model.AssessmentModel.SetFacilityParameters(Me._nonGridFacilityByKey(facilityKey), zeroDistanceEffort, effortPerFoot)
        End Sub

        ''' <summary>
        ''' The override applies to a facility category rather than to a single facility, identified
        ''' by the category key.
        ''' </summary>
        Public Sub AddFacilityCountEffortOverride(facilityCategoryKey As KeyT, count As Int32, zeroDistanceEffort As Double, effortPerFoot As Double)
            Me.Model.AssessmentModel.AddFacilityCountEffortOverride(_facilityCategories(facilityCategoryKey), count, zeroDistanceEffort, effortPerFoot)
        End Sub

        ''' <summary>
        ''' The block map is built only when it is empty, from every block the assessment model
        ''' holds at that moment, keyed by Tag. All population blocks must therefore be added before
        ''' the first call. For example, after blocks keyed A, B and C are added, the first call
        ''' fills three entries.
        ''' </summary>
        Public Sub SetBlockServiceWeight(blockKey As KeyT, serviceKey As KeyT, weight As Double)
            If _blocksByKey.Count = 0 Then
                For Each block As PopulationBlock In Me.Model.AssessmentModel.PopulationBlocks
                    Me._blocksByKey.Add(block.Tag, block)
                Next
            End If
            Me.Model.AssessmentModel.SetBlockServiceWeight(_blocksByKey(blockKey), _servicesByKey(serviceKey), weight)
        End Sub

        ''' <summary>
        ''' Allows consumers to swap out the linear solver strategy used by
        ''' the optimization process.
        ''' </summary>
        ''' <param name="factory">The factory used to create solvers. NOT NULL.</param>
        Public Sub SetLinearSolverFactory(factory As Func(Of ANOMLE.SolverInterface.ISolver))
            ' A null factory throws before the assignment, so the factory already set on the
            ' assessment model stays in place.
            If factory Is Nothing Then Throw New Exception("Linear solver factory must not be null")
            Me.Model.AssessmentModel.LinearSolverFactory = factory
        End Sub
    End Class

End Namespace
