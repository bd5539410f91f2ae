#Region "Imports"

Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Model

#End Region

Namespace Grid
Partial Public Class GridSolver

#Region "Public Properties"

    ''' <summary>
    ''' Class that represents the results obtained from a grid repair optimization solution
    ''' </summary>
    Partial Private Class BaseGridResults
        Implements IGridDataProvider

        ''' <summary>
        ''' Returns true if the given <see cref="PowerLine"/> is connected to a working <see cref="PowerSource"/>, else false.
        ''' Note that power line is lost if it's disconnected or if all associated power sources are not working.
        ''' </summary>
        Public Function IsLinePowered(line As PowerLine) As Boolean Implements IGridDataProvider.IsLinePowered
            ' Returns true if the line is powered under any threat, and false when there are no
            ' threats. Values above 0.5 are read as 1 to absorb solver tolerance on binary
            ' variables.
            Return (From threat In _parent._threats
                   Where _dvarVals(_parent.lineHasPower((line, threat))) > 0.5).Any()
        End Function

        ''' <summary>
        ''' Returns all line capacity upgrades performed, paired with their associated upgrade options
        ''' </summary>
        ''' <returns></returns>
        Public Function GetLineCapacityUpgrades() As IEnumerable(Of LineUpgradeOption) Implements IGridDataProvider.GetLineCapacityUpgrades
            ' Keys and Values are zipped by position, so this depends on the dictionary
            ' enumerating both in the same order. An option counts as an upgrade only if its
            ' capacity exceeds the line's current Capacity_kW, so choosing the existing rating is
            ' not reported.
            Return From upgPair In _parent.lineHasCapacity.Keys.Zip(_parent.lineHasCapacity.Values, Function(upgOption, dvar) (upgOption, dvar))
                   Where _dvarVals(upgPair.Item2) > 0.5 AndAlso upgPair.Item1.Capacity > upgPair.Item1.Line.Capacity_kW
                   Select upgPair.Item1
        End Function

        ''' <summary>
        ''' Returns true if the given <see cref="GridFacility"/> is disconnected, else false.
        ''' </summary>
        Public Function IsFacilityDisconnected(facility As GridFacility) As Boolean Implements IGridDataProvider.IsFacilityDisconnected
            ' Facilities that are not eligible for disconnection report false without their
            ' decision value being read.
            Return facility.DisconnectEligible AndAlso _dvarVals(_parent.incurFacDiscCost(facility)) > 0.5
        End Function

        ''' <summary>
        ''' True if switch is closed, else false
        ''' </summary>
        Public Function IsSwitchClosed([switch] As SimpleSwitch) As Boolean Implements IGridDataProvider.IsSwitchClosed
            Return _dvarVals(_parent.isSwitchClosed([switch])) > 0.5
        End Function

#Region "IGridDataProvider Subgrid General Handling"
        'NOTE: These can be removed by reincorporating them into the base class, and have the initial IGrid use the base class when calling
        'opposed to IGridDataProvider

        ''' <summary>
        ''' Number of subgrids
        ''' </summary>
        Public ReadOnly Property SubGridCount As Integer Implements IGridDataProvider.SubGridCount
            Get
                ' Base results carry no subgrid breakdown. -1 marks this, and GetSubGridLines
                ' returns an empty set for any index.
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' All lines contained within subgrid
        ''' </summary>
        Public Function GetSubGridLines(subgridIndex As Integer) As IEnumerable(Of PowerLine) Implements IGridDataProvider.GetSubGridLines
            Return New PowerLine() {}
        End Function

#End Region

        ''' <summary>
        ''' Returns all line generator purchases, as a triplet of <see cref="PowerLine"/>,  
        ''' <see cref="GeneratorOption"/> purchased, and number purchased, and total cost
        ''' </summary>
        ''' <returns></returns>
        Public Iterator Function GetGeneratorPurchases() As IEnumerable(Of (PowerLine, GeneratorOption, Integer, Decimal)) Implements IGridDataProvider.GetGeneratorPurchases
            For Each pair In _parent.genPurchases.Keys
                Dim dvar = _parent.genPurchases(pair)
                ' CInt rounds to the nearest integer, so a solver value such as 1.9999 becomes 2
                ' generators, and anything below 0.5 becomes 0 and is skipped.
                Dim value As Integer = CInt(_dvarVals(dvar))
                If value > 0 Then
                    ' This holds the unit cost, so a count of 2 at a cost of 1500 yields a total
                    ' of 3000.
                    Dim unitCost As Decimal = pair.Item2.Cost
                    Yield (pair.Item1, pair.Item2, value, unitCost * value)
                End If
            Next
        End Function

    End Class

    ''' <summary>
    ''' Class that represents and handles decision variable values associated
    ''' with results obtained from the grid repair optimization solution, that
    ''' are variant (e.g. threat specific), for the given threat.
    ''' </summary>
    Private Class VariantGridResults
        Implements IGridVariantDataProvider

        Private _parent As GridSolver
        Private _threat As IThreatProfile
        Private ReadOnly _dvarVals As IReadOnlyDictionary(Of Dravotix.ANOMLE.DecisionVariable, Double)

        ''' <summary>
        ''' Each instance reads the shared decision values through a single threat.
        ''' </summary>
        Sub New(gridSolver As GridSolver, decisionValues As IReadOnlyDictionary(Of Dravotix.ANOMLE.DecisionVariable, Double), threat As IThreatProfile)
            MyBase.New()
            Me._parent = gridSolver
            Me._threat = threat
            Me._dvarVals = decisionValues
        End Sub

        ''' <summary>
        ''' Gets all re-connected facilities as a result of grid repair optimization solution
        ''' </summary>
        Public ReadOnly Property ReconnectedFacilities As IEnumerable(Of GridFacility) Implements IGridVariantDataProvider.ReconnectedFacilities
            Get
                ' Reconnected means the disconnect cost was incurred overall, yet the facility is
                ' not disconnected under this threat.
                Return From facility In _parent.incurFacDiscCost.Keys Where _dvarVals(_parent.incurFacDiscCost(facility)) > 0.5 AndAlso _dvarVals(_parent.isFacDisconnected((facility, _threat))) < 0.5
            End Get
        End Property

        ''' <summary>
        ''' Gets all reconnected non-critical loads associated with reconnected facilities as a result of grid repair optimization solution
        ''' </summary>
        Public ReadOnly Property ReconnectedNonCriticalLoads As IEnumerable(Of PowerLine) Implements IGridVariantDataProvider.ReconnectedNonCriticalLoads
            Get
                ' Same rule as facilities: the disconnect cost was paid, but the line is not
                ' disconnected under this threat.
                Return From line In _parent.incurLineDiscCost.Keys Where _dvarVals(_parent.incurLineDiscCost(line)) > 0.5 AndAlso _dvarVals(_parent.lineDisconnected((line, _threat))) < 0.5
            End Get
        End Property

        ''' <summary>
        ''' Gets all re-activated facilities as a result of grid repair optimization solution.
        ''' </summary>
        Public ReadOnly Property DeactivatedGridFacilities As IEnumerable(Of GridFacility) Implements IGridVariantDataProvider.DeactivatedGridFacilities
            Get
                ' Facilities with zero activation cost are filtered out before their activation
                ' variable is read. The list holds facilities whose activation was paid for but
                ' which are not enabled under this threat.
                Return From f In _parent._rencatData.GridFacilities Where f.ActivationCost > 0.0D AndAlso _dvarVals(_parent.incurFacActivationCost(f)) > 0.5 AndAlso _dvarVals(_parent.facEnabled((f, _threat))) < 0.5
            End Get
        End Property

        ''' <summary>
        ''' Gets all re-activated facilities as a result of grid repair optimization solution.
        ''' </summary>
        Public ReadOnly Property DeactivatedNonGridFacilities As IEnumerable(Of NonGridFacility) Implements IGridVariantDataProvider.DeactivatedNonGridFacilities
            Get
                ' Reported only if the facility is off under this threat but on under at least one
                ' threat. A facility that is off under every threat is not listed.
                Return From f In _parent._rencatData.NonGridFacilities Where _dvarVals(_parent.facEnabled((f, _threat))) < 0.5 AndAlso (From tt In _parent._threats Where _dvarVals(_parent.facEnabled((f, tt))) > 0.5).Any
            End Get
        End Property

        ''' <summary>
        ''' Gets all lines that have their traditional power support included, but are not supported do to
        ''' additional upstream requirements (e.g. a generator or PowerSource being required but not available)
        ''' </summary>
        Public ReadOnly Property DisabledSubgridLines As IEnumerable(Of PowerLine) Implements IGridVariantDataProvider.DisabledSubgridLines
            Get
                ' Lists lines that are unpowered under this threat but powered under some other
                ' threat. Lines that are never powered are excluded.
                Return From line In _parent._rencatData.PowerLines Where _dvarVals(_parent.lineHasPower((line, _threat))) < 0.5 AndAlso (From tt In _parent._threats Where _dvarVals(_parent.lineHasPower((line, tt))) > 0.5).Any()
            End Get
        End Property

        ''' <summary>
        ''' The solver gives its disabled lines no IDs of their own, so the ID is the position in
        ''' <see cref="DisabledSubgridLines"/>.
        ''' </summary>
        Public Function GetDisabledSubgridLine(subgridId As Integer) As PowerLine Implements IGridVariantDataProvider.GetDisabledSubgridLine
            Return DisabledSubgridLines.ElementAt(subgridId)
        End Function

    End Class

#End Region

End Class
End Namespace
