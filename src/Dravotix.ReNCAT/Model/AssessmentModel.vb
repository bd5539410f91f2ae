Imports Dravotix.ANOMLE.SolverInterface
Imports Dravotix.ReNCAT.Burden
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.MADS.GeoCoordinates

Namespace Model
Public Class AssessmentModel
    ' This class is part of the Model package.  However, this class is distinct from the Model class itself in that 
    ' this class deals with objects that are ONLY used as part of the assessment process.

    Private ReadOnly _parent As Model

    ' Population data used for burden calculation.
    Private ReadOnly _blocks As New List(Of IPopulationBlock)

    ' Threats used to test grid.
    Private ReadOnly _threats As New List(Of IThreatProfile)

    ' Data related to what new generators can be purchased.
    Private ReadOnly _newGenerators As New DiscreteGeneratorOptions

    ' Data related to what power corridors and lots can be upgraded during the grid improvement process.
    Private ReadOnly _lineUpgrades As New LineUpgradeOptions

    ' This makes tracking facility properties easier.
    Private ReadOnly _facilityBurdenParameters As New FacilityBurdenParameterProvider

    ' The effort overrides make it so when a particular number of facilities occurs that the default effort is overriden with
    '   the effort level set for that count.
    Private ReadOnly _effortOverrides As FacilityEffortOverrideProvider

    ' Data related to the weights of each block for each service.
    Private ReadOnly _blockServiceWeights As New BlockServiceWeights

    Private _burdenCalculator As Evaluation.Burden.BurdenCalculator

    ''' <summary>
    ''' Nothing until LinearSolverFactory is set, and it can only be set from inside this library.
    ''' </summary>
    Private _solverFactory As Func(Of ISolver)

    ''' <summary>
    ''' Only code in this assembly can construct it, which ties each instance to one parent Model.
    ''' </summary>
    Friend Sub New(parent As Model)
        Me._parent = parent

        ' Dependent on the facilities and facility categories to be filled in.  That is why the effort overrides are created
        '   up here.
        Me._effortOverrides = New FacilityEffortOverrideProvider(parent)
    End Sub

    ''' <summary>
    ''' These are read-only views of the live lists, so callers see later additions but cannot add
    ''' through the interface.
    ''' </summary>
    Public ReadOnly Property PopulationBlocks As IReadOnlyCollection(Of IPopulationBlock)
        Get
            Return Me._blocks
        End Get
    End Property

    Public ReadOnly Property Threats As IReadOnlyCollection(Of IThreatProfile)
        Get
            Return Me._threats
        End Get
    End Property

    Public ReadOnly Property FacilityBurdenParameters As IFacilityBurdenParameterProvider
        Get
            Return Me._facilityBurdenParameters
        End Get
    End Property

    Public ReadOnly Property CountVaryingEffortProvider As FacilityEffortOverrideProvider
        Get
            Return Me._effortOverrides
        End Get
    End Property

    Public ReadOnly Property BlockServiceWeightProvider As IBlockServiceWeightProvider(Of IPopulationBlock, FacilityService)
        Get
            Return Me._blockServiceWeights
        End Get
    End Property

    Public ReadOnly Property NewGeneratorOptions As IGenerationOptionProvider
        Get
            Return Me._newGenerators
        End Get
    End Property

    Public ReadOnly Property LineUpgradeOptions As ILineUpgradeOptionProvider
        Get
            Return Me._lineUpgrades
        End Get
    End Property

    ''' <summary>
    ''' Returns the same lazily built calculator as BurdenDetailProvider, typed as the evaluation
    ''' interface.
    ''' </summary>
    Public ReadOnly Property EvaluationBurdenCalculator As IBurdenCalculator
        Get
            Return Me.BurdenDetailProvider
        End Get
    End Property

    Public ReadOnly Property BurdenDetailProvider As Evaluation.Burden.BurdenCalculator
        Get
            ' Lazy evaluation - prevents requirement that model data is established before BurdenCalculator is created.
            If Me._burdenCalculator Is Nothing Then
                ' The calculator is built on first access through either property and then reused.
                ' It is never rebuilt, so both properties return the same instance.
                Me._burdenCalculator = New Evaluation.Burden.BurdenCalculator(Me._parent)
            End If

            Return Me._burdenCalculator
        End Get
    End Property

    Public Property LinearSolverFactory() As Func(Of ISolver)
        ' Maybe should be an ISolverProvider from some library, but this seems simpler
        Get
            Return Me._solverFactory
        End Get
        Friend Set(value As Func(Of ISolver))
            Me._solverFactory = value
        End Set
    End Property

    ' From this point onwards, all the methods are internal.  This prevents outside code that is using this library from adding 
    '   data directly to the model.  Instead, the outside library must add data through functions on the Model object, at which
    '   point the data can be verified and added correctly.

    Friend Function AddPopulationBlock(name As String, centroid As GeoCoordinate, attainmentFactor As Double, weight As Double) As PopulationBlock
        ' Names are not checked for duplicates. Blocks are appended in call order.
        Dim block As New PopulationBlock(name, centroid, attainmentFactor, weight)
        Me._blocks.Add(block)
        Return block
    End Function

    Friend Function AddThreat(weight As Double, disabledFacilities As IEnumerable(Of Facility), disabledLines As IEnumerable(Of PowerLine), Optional tag As Object = Nothing) As ThreatProfile
        Dim result As New ThreatProfile With {
            .Weight = weight,
            .Tag = tag
        }
        ' UnionWith merges into the profile's sets, so a facility or line that is listed twice is
        ' still disabled only once.
        result.DisabledFacilities.UnionWith(disabledFacilities)
        result.DisabledPowerLines.UnionWith(disabledLines)
        Me._threats.Add(result)
        Return result
    End Function

    Friend Function AddNewGeneratorOption(name As String, cost As Decimal, capacity_kW As Double, tag As Object) As GeneratorOption
        Return Me._newGenerators.AddGeneratorOption(name, cost, capacity_kW, tag)
    End Function

    Friend Function AddPowerLineUpgradeOption(line As PowerLine, cost As Decimal, capacity_kW As Double, tag As Object) As LineUpgradeOption
        ' The option comes back as Object and may be Nothing. Nothing is passed through unchanged.
        ' Any other value must be a LineUpgradeOption, or DirectCast throws an
        ' InvalidCastException.
        Dim result As Object = Me._lineUpgrades.AddLineUpgradeOption(line, cost, capacity_kW, tag)
        If result Is Nothing Then Return Nothing
        Return DirectCast(result, LineUpgradeOption)
    End Function

    Friend Sub SetFacilityParameters(facility As Facility, zeroDistanceEffort As Double, effortPerFoot As Double)
        ' The provider adds rather than replaces, so setting parameters for the same facility a
        ' second time throws.
        Me._facilityBurdenParameters.SetBurdenParameters(facility, zeroDistanceEffort, effortPerFoot)
    End Sub

    Friend Sub AddFacilityCountEffortOverride(facilityCategory As FacilityCategory, count As Integer, zeroDistanceEffort As Double, effortPerFoot As Double)
        Me._effortOverrides.AddOverride(facilityCategory, count, zeroDistanceEffort, effortPerFoot)
    End Sub

    Friend Sub SetBlockServiceWeight(block As IPopulationBlock, service As FacilityService, weight As Double)
        Me._blockServiceWeights.SetBlockServiceWeight(block, service, weight)
    End Sub
End Class
End Namespace
