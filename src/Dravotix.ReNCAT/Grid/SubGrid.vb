' Groups a set of power lines from a parent Grid and works out what they contain, their load,
' their generation and their cost. When a line is added, its facilities are sorted into powered
' and unpowered lists using the parent's disconnect state at that moment, and the power sources
' tied to that line are collected. Purchased generators are recorded separately, with running
' capacity and cost totals. The load and cost properties are recalculated from the parent each
' time they are read. The line-filter properties re-run against the parent each time they are
' enumerated.
Imports Dravotix.ReNCAT.Model

Namespace Grid
Friend Class SubGrid
    Implements ISubGrid

    'Class representing a subset of Grid. SubGrid is populated (after construction) by SubGridFinder

    Private _Parent As Grid
    ''' <summary>
    ''' A HashSet makes Add return False for a line that is already present. AddPowerLine relies on
    ''' this so it does not add that line's facilities and sources a second time.
    ''' </summary>
    Private ReadOnly _lines As New HashSet(Of PowerLine)
    Private ReadOnly _sources As New List(Of PowerSource)
    Private ReadOnly _connectedFacilities As New List(Of GridFacility)
    Private ReadOnly _disconnectedFacilities As New List(Of GridFacility)

    ''' <summary>
    ''' Maps each purchased generator option to its total unit count. AddGenerationCapacity updates
    ''' it together with the two totals below.
    ''' </summary>
    Private _generatorPurchases As New Dictionary(Of GeneratorOption, Integer)
    Private _addedGenerationCapacity_kW As Double
    Private _additionalGenerationCost As Decimal

    Public Sub New(parentGrid As Grid)
        Me._Parent = parentGrid
    End Sub

    Public ReadOnly Property Parent As Grid
        Get
            Return Me._Parent
        End Get
    End Property

    ''' <summary>
    ''' The facility split is a snapshot of the parent's state when this is called. If a facility's
    ''' disconnect state changes later, the two lists are not updated.
    ''' </summary>
    Public Sub AddPowerLine(line As PowerLine)
        ' Add to the subgrids line list
        If Me._lines.Add(line) Then

            ' For all facilities on the power line, split them into disconnected or connected facilities
            For Each lineFacility In Me.Parent.ModelDomain.GetLineFacilities(line)
                If Me.Parent.IsFacilityDisconnected(lineFacility) Then
                    Me._disconnectedFacilities.Add(lineFacility)
                Else
                    Me._connectedFacilities.Add(lineFacility)
                End If
            Next

            ' For all power sources, add those associated with the power line to the power source list
            For Each src In Me.Parent.ModelDomain.PowerSources
                ' Compares by reference with Is, so only the same PowerLine instance counts as a
                ' match.
                If src.AssociatedLine Is line Then
                    ' If this power source is associated with the power line attached as a new power source.
                    Me._sources.Add(src)
                End If
            Next
        End If
    End Sub

    Public Sub AddPowerLines(lines As IEnumerable(Of PowerLine))
        ' Add all the power lines using previously defined logic
        For Each line In lines
            Me.AddPowerLine(line)
        Next
    End Sub

    ''' <summary>
    ''' Units are added to any earlier purchase of the same option. For example, two calls with a
    ''' 250 kW, 1000-cost option (2 units, then 1 unit) give 3 units, 750 kW and 3000 cost. The
    ''' units value is not checked, so a negative count lowers all three.
    ''' </summary>
    Public Sub AddGenerationCapacity(generator As GeneratorOption, units As Integer)
        ' Add the specified generation capacity
        Dim currentUnits As Integer = 0
        If Me._generatorPurchases.TryGetValue(generator, currentUnits) Then
            Me._generatorPurchases(generator) = currentUnits + units
        Else
            Me._generatorPurchases(generator) = units
        End If

        Me._addedGenerationCapacity_kW += generator.GenerationCapacity * units
        Me._additionalGenerationCost += generator.Cost * units
    End Sub

    Public ReadOnly Property PowerLines As IReadOnlyCollection(Of PowerLine) Implements ISubGrid.PowerLines
        Get
            Return Me._lines
        End Get
    End Property

    Public ReadOnly Property OriginalPowerSources As IReadOnlyCollection(Of PowerSource) Implements ISubGrid.OriginalPowerSources
        Get
            Return Me._sources
        End Get
    End Property

    Public ReadOnly Property PoweredFacilities As IReadOnlyCollection(Of GridFacility) Implements ISubGrid.PoweredFacilities
        Get
            Return Me._connectedFacilities
        End Get
    End Property

    Public ReadOnly Property UnpoweredFacilities As IReadOnlyCollection(Of GridFacility) Implements ISubGrid.UnpoweredFacilities
        Get
            Return Me._disconnectedFacilities
        End Get
    End Property

    Public Function IncludesPowerLine(line As PowerLine) As Boolean Implements ISubGrid.IncludesPowerLine
        Return Me._lines.Contains(line)
    End Function

    ''' <summary>
    ''' Counts the extra critical load of every line plus the load of powered facilities only.
    ''' Unpowered facilities add nothing to this total.
    ''' </summary>
    Public ReadOnly Property CriticalLoad_kW As Double Implements ISubGrid.CriticalLoad_kW
        Get
            ' (sum additional line load from power lines)
            ' (sum load from facilities)
            Return Me._lines.Sum(Function(line) line.AdditionalCriticalLoad_kW) + Me._connectedFacilities.Sum(Function(f) f.Load_kW)
        End Get
    End Property

    Public ReadOnly Property EffectiveLoad_kW As Double Implements ISubGrid.EffectiveLoad_kW
        Get
            ' Each line's effective load comes from the parent Grid, so the result follows the
            ' parent's current state.
            Return Me._lines.Sum(Function(line) Parent.GetLineEffectiveLoad_kW(line))
        End Get
    End Property

    ''' <summary>
    ''' Purchased capacity plus the rated capacity of the original sources.
    ''' </summary>
    Public ReadOnly Property TotalGenerationCapacity_kW As Double Implements ISubGrid.TotalGenerationCapacity_kW
        Get
            ' For example, 500 kW purchased plus original sources of 200 kW and 300 kW gives 1000
            ' kW.
            Dim result = Me._addedGenerationCapacity_kW
            result += Me._sources.Sum(Function(gen) gen.GenerationCapacity_kW)

            Return result
        End Get
    End Property

    Public ReadOnly Property NewlyAddedGenerationCapacity_kW As Double Implements ISubGrid.NewlyAddedGenerationCapacity_kW
        Get
            Return Me._addedGenerationCapacity_kW
        End Get
    End Property

    Public ReadOnly Property NewlyAddedGenerationCost As Decimal Implements ISubGrid.NewlyAddedGenerationCost
        Get
            Return Me._additionalGenerationCost
        End Get
    End Property

    Public ReadOnly Property LinesWithDisconnectableLoads As IEnumerable(Of PowerLine)
        Get
            ' Lists the lines that are eligible to have their non-critical load disconnected.
            ' CostToDisconnectNonCriticalLineLoads does not use this list.
            Return Me._lines.Where(Function(line) line.NonCriticalDisconnectEligible)
        End Get
    End Property

    Public ReadOnly Property CostToDisconnectNonCriticalLineLoads As Decimal Implements ISubGrid.CostToDisconnectNonCriticalLineLoads
        Get
            ' Charges only for lines the parent currently marks as disconnected, not for every
            ' line that is eligible.
            Return Me.LinesWithDisconnectedNonCriticalLoads.Sum(Function(line) line.NonCriticalDisconnectCost)
        End Get
    End Property

    Public ReadOnly Property CostToDisconnectFacilityLoads As Decimal Implements ISubGrid.CostToDisconnectFacilityLoads
        Get
            ' Uses the facility lists that were sorted when the lines were added.
            Return Me.UnpoweredFacilities.Sum(Function(unpoweredFacility) unpoweredFacility.DisconnectCost)
        End Get
    End Property

    Public ReadOnly Property TotalCost As Decimal Implements ISubGrid.TotalCost
        Get
            ' For example, line disconnects costing 100, generators costing 3000 and facility
            ' disconnects costing 50 give a total of 3150.
            Return Me.CostToDisconnectNonCriticalLineLoads + Me.NewlyAddedGenerationCost + Me.CostToDisconnectFacilityLoads
        End Get
    End Property

    Public ReadOnly Property LinesWithDisconnectedNonCriticalLoads As IEnumerable(Of PowerLine) Implements ISubGrid.LinesWithDisconnectedNonCriticalLoads
        Get
            ' This is a lazy Where, so the parent is queried again each time the result is
            ' enumerated.
            Return Me._lines.Where(Function(line) Me.Parent.IsLineNonCriticalLoadDisconnected(line))
        End Get
    End Property

    Public ReadOnly Property HardenedLines As IEnumerable(Of PowerLine) Implements ISubGrid.HardenedLines
        Get
            Return Me._lines.Where(Function(line) Me.Parent.HardenedLines.Contains(line))
        End Get
    End Property

    Public ReadOnly Property NewlyAddedGenerators As IEnumerable(Of (GeneratorOption, Integer)) Implements ISubGrid.NewlyAddedGenerators
        Get
            ' Returns one (option, units) tuple for each distinct generator option purchased.
            Return Me._generatorPurchases.Select(Function(kvp) (kvp.Key, kvp.Value))
        End Get
    End Property
End Class
End Namespace
