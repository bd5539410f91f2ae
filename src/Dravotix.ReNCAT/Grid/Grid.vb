' Records one candidate grid design over a shared Domain: which lines are powered or hardened,
' which switches are closed, which facilities are in service, disconnected or activated, which
' non-critical loads are dropped, which line capacity upgrades apply, and which subgrids exist.
' Each state is a BitArray whose positions are the Domain's indexes for lines, switches or
' facilities, so every lookup goes through a Domain index method. The mutator methods build up the
' design, and the query members expose it through IGridDesign and IFacilityServiceContext.
' TotalCost sums the price of all these choices once and caches the result.
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Evaluation.Burden

Namespace Grid
    Friend Class Grid
        Implements IGridDesign

        ''' <summary>
        ''' Sized to every facility: grid facilities occupy the first GridFacilities.Count positions
        ''' and non-grid facilities follow, so non-grid facility i sits at position i plus
        ''' GridFacilities.Count.
        ''' </summary>
        Private ReadOnly _facilityInService As BitArray
        ''' <summary>
        ''' Covers grid facilities only, so it is indexed by a facility's position within
        ''' GridFacilities.
        ''' </summary>
        Private ReadOnly _facilityIsDisconnected As BitArray
        Private ReadOnly _facilityActivated As BitArray
        ''' <summary>
        ''' Set by GiveLinePower and cleared by RemoveLinePower or RemoveSubGrid;
        ''' FacilitiesWithoutSubGrid reads it through each facility's line.
        ''' </summary>
        Private ReadOnly _lineIsPowered As BitArray
        Private ReadOnly _lineIsHardened As BitArray
        Private ReadOnly _lineNonCritIsDisconnected As BitArray
        Private ReadOnly _switchIsClosed As BitArray
        Private ReadOnly _subGrids As New List(Of SubGrid)
        ''' <summary>
        ''' Holds at most one upgrade per line, since the line is the key; its cost enters TotalCost
        ''' and its capacity replaces the line's own in GetLineCapacity_kW.
        ''' </summary>
        Private ReadOnly _lineUpgrades As New Dictionary(Of PowerLine, LineUpgradeOption)
        ''' <summary>
        ''' Stays Nothing until TotalCost first computes a value or SetTotalCost stores one;
        ''' ClearTotalCost resets it.
        ''' </summary>
        Private _totalCost As Decimal?

        ''' <summary>
        ''' All flags start False: every line is unpowered and unhardened, every switch is open, and
        ''' no facility is in service, disconnected or activated.
        ''' </summary>
        Public Sub New(domain As Domain)
            _ModelDomain = domain
            _facilityInService = New BitArray(ModelDomain.TotalFacilityCount)
            _facilityIsDisconnected = New BitArray(ModelDomain.GridFacilities.Count)
            _facilityActivated = New BitArray(ModelDomain.GridFacilities.Count)
            _lineIsPowered = New BitArray(ModelDomain.PowerLines.Count)
            _lineIsHardened = New BitArray(ModelDomain.PowerLines.Count)
            _lineNonCritIsDisconnected = New BitArray(ModelDomain.PowerLines.Count)
            _switchIsClosed = New BitArray(ModelDomain.Switches.Count)
        End Sub

        Public ReadOnly Property ModelDomain As Domain

        Public ReadOnly Property SubGrids As IReadOnlyCollection(Of SubGrid)
            Get
                Return _subGrids
            End Get
        End Property
        ''' <summary>
        ''' Returns the same list as SubGrids, exposed with the interface element type.
        ''' </summary>
        Private ReadOnly Property IGridDesign_SubGrids As IReadOnlyCollection(Of ISubGrid) Implements IGridDesign.SubGrids
            Get
                Return SubGrids
            End Get
        End Property

        ''' <summary>
        ''' Sums eight parts: every switch's cost for its current state, disconnected grid
        ''' facilities, disconnected non-critical loads, generation added by the subgrids, hardened
        ''' lines, line upgrades, activated grid facilities and in-service non-grid facilities.
        ''' </summary>
        Public ReadOnly Property TotalCost As Decimal Implements IGridDesign.TotalCost
            Get
                ' The cached value is returned even if flags changed after it was stored, so
                ' callers that keep changing the design must call ClearTotalCost before reading
                ' this again.
                If Me._totalCost.HasValue Then
                    Return Me._totalCost.Value
                End If

                ' Cost incurred by opening switches.
                Dim cost = Enumerable.Range(0, ModelDomain.Switches.Count).Sum(Function(i) GetSwitchCost(i))
                ' Cost incurred by disconnecting facilities.
                cost += Enumerable.Range(0, ModelDomain.GridFacilities.Count) _
                    .Where(Function(i) _facilityIsDisconnected(i)) _
                    .Select(Function(i) ModelDomain.GridFacilities(i).DisconnectCost) _
                    .Sum()
                ' Cost incurred by disconnecting non-critical loads.
                cost += Enumerable.Range(0, ModelDomain.PowerLines.Count) _
                    .Where(Function(i) _lineNonCritIsDisconnected(i)) _
                    .Select(Function(i) ModelDomain.PowerLines(i).NonCriticalDisconnectCost) _
                    .Sum()
                ' Cost incurred by adding generation
                cost += Me.SubGrids.Sum(Function(subgrid) subgrid.NewlyAddedGenerationCost)
                ' Cost incurred by hardening lines.
                cost += Enumerable.Range(0, ModelDomain.PowerLines.Count) _
                    .Where(Function(i) _lineIsHardened(i)) _
                    .Select(Function(i) ModelDomain.PowerLines(i).HardeningCost.Value) _
                    .Sum()
                ' Cost incurred by upgrading line capacity.
                cost += Me._lineUpgrades.Values _
                    .Sum(Function(upg) upg.Cost)
                ' Cost incurred by activating generator grid facilities.
                cost += Enumerable.Range(0, ModelDomain.GridFacilities.Count) _
                    .Where(Function(i) _facilityActivated(i)) _
                    .Select(Function(i) ModelDomain.GridFacilities(i).ActivationCost) _
                    .Sum()
                ' Cost incurred by activating (deploying) non-grid facilities.
                cost += Enumerable.Range(0, ModelDomain.NonGridFacilities.Count) _
                    .Where(Function(i) _facilityInService(i + ModelDomain.GridFacilities.Count)) _
                    .Select(Function(i) ModelDomain.NonGridFacilities(i).ActivationCost) _
                    .Sum()
                ' Caching here lets later reads skip the full recount.
                Me._totalCost = cost

                Return cost
            End Get
        End Property

        ''' <summary>
        ''' Adding a subgrid does not power its lines; GiveLinePower is a separate call.
        ''' </summary>
        Public Sub AddSubGrid(subgrid As SubGrid)
            _subGrids.Add(subgrid)
        End Sub

        ''' <summary>
        ''' Power is cleared per line rather than counted per subgrid, so a line that another
        ''' subgrid also includes ends up unpowered too.
        ''' </summary>
        Public Sub RemoveSubGrid(subgrid As SubGrid)
            For Each line In subgrid.PowerLines
                RemoveLinePower(line)
            Next
            _subGrids.Remove(subgrid)
        End Sub

        Public Sub GiveLinePower(line As PowerLine)
            _lineIsPowered(ModelDomain.GetPowerLineIndex(line)) = True
        End Sub

        Public Sub HardenLine(line As PowerLine)
            _lineIsHardened(ModelDomain.GetPowerLineIndex(line)) = True
        End Sub

        ''' <summary>
        ''' A second upgrade for the same line replaces the first, so only the latest one is
        ''' charged.
        ''' </summary>
        Public Sub AddLineCapacityUpgrade(upgrade As LineUpgradeOption)
            Me._lineUpgrades(upgrade.Line) = upgrade
        End Sub

        Public Sub RemoveLinePower(line As PowerLine)
            _lineIsPowered(ModelDomain.GetPowerLineIndex(line)) = False
        End Sub

        ''' <summary>
        ''' The eligibility check runs before any flag changes, so a rejected line keeps its state.
        ''' </summary>
        Public Sub DisconnectLineNonCriticalLoad(line As PowerLine)
            If Not line.NonCriticalDisconnectEligible Then
                Throw New ArgumentException(
                    "Request to disconnect non-critical load for a line whose non-critical load is not disconnect-eligible.")
            End If
            _lineNonCritIsDisconnected(ModelDomain.GetPowerLineIndex(line)) = True
        End Sub

        Public Sub GiveFacilityPower(facility As GridFacility)
            _facilityInService(ModelDomain.GetFacilityIndex(facility)) = True
        End Sub

        Public Sub DisconnectFacility(facility As GridFacility)
            _facilityIsDisconnected(ModelDomain.GetFacilityIndex(facility)) = True
        End Sub

        Public Sub ActivateGridFacility(facility As GridFacility)
            _facilityActivated(ModelDomain.GetGlobalFacilityIndex(facility)) = True
        End Sub

        ''' <summary>
        ''' Marks a non-grid facility as deployed by setting its slot in the shared in-service
        ''' array, past the grid facilities.
        ''' </summary>
        Public Sub ActivateNonGridFacility(facility As NonGridFacility)
            _facilityInService(ModelDomain.GetGlobalFacilityIndex(facility)) = True
        End Sub

        Public Sub CloseSwitch([switch] As SimpleSwitch)
            _switchIsClosed(ModelDomain.GetSwitchIndex([switch])) = True
        End Sub

        ''' <summary>
        ''' Stores an externally computed cost, which TotalCost then returns without recounting.
        ''' </summary>
        Public Sub SetTotalCost(cost As Decimal)
            Me._totalCost = cost
        End Sub

        ''' <summary>
        ''' Forces the next TotalCost read to recount from the current flags.
        ''' </summary>
        Public Sub ClearTotalCost()
            Me._totalCost = Nothing
        End Sub

        Public Function LineHasPower(line As PowerLine) As Boolean
            Return _lineIsPowered(ModelDomain.GetPowerLineIndex(line))
        End Function

        Public Function IsLineNonCriticalLoadDisconnected(line As PowerLine) As Boolean Implements IGridDesign.IsLineNonCriticalLoadDisconnected
            Return _lineNonCritIsDisconnected(ModelDomain.GetPowerLineIndex(line))
        End Function

        ''' <summary>
        ''' Adds the critical load, the non-critical load unless it is dropped, and each connected
        ''' facility's load; for example, 10 kW critical, 5 kW non-critical and facilities of 3 kW
        ''' and 2 kW with the 2 kW one disconnected give 10 + 5 + 3 = 18 kW, or 13 kW if the
        ''' non-critical load is dropped.
        ''' </summary>
        Public Function GetLineEffectiveLoad_kW(line As PowerLine) As Double Implements IGridDesign.GetLineEffectiveLoad_kW
            Dim load = line.AdditionalCriticalLoad_kW

            ' Add non-critical load, which could hypothetically be more than 0 even when non-crit
            ' has been disconnected, if you wanted to deliberately disconnect only a portion of the
            ' load (e.g. only part of a city and not the whole city).
            If Not IsLineNonCriticalLoadDisconnected(line) Then
                load += line.NonCriticalLoad_kW
            End If

            ' Add in connected facilities on the line.
            For Each facility In ModelDomain.GetLineFacilities(line)
                If _facilityIsDisconnected(ModelDomain.GetFacilityIndex(facility)) Then
                    Continue For
                End If
                load += facility.Load_kW
            Next

            Return load
        End Function

        ''' <summary>
        ''' Searches subgrids in the order they were added and returns the first one that includes
        ''' the line, or Nothing when none does.
        ''' </summary>
        Public Function LineSubGrid(line As PowerLine) As SubGrid
            For Each subgrid In SubGrids
                If subgrid.IncludesPowerLine(line) Then Return subgrid
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' For each closed switch touching the line, yields the line on the switch's other side;
        ''' the query is lazy, so it reflects switch states at enumeration time.
        ''' </summary>
        Public Function LinesConnectedToLine(line As PowerLine) As IEnumerable(Of PowerLine) Implements IGridDesign.LinesConnectedToLine
            Return ModelDomain.GetLineSwitches(line) _
                .Where(Function([switch]) _switchIsClosed(ModelDomain.GetSwitchIndex([switch]))) _
                .Select(Function([switch]) If([switch].Line1 Is line, [switch].Line2, [switch].Line1))
        End Function

        Public ReadOnly Property AllLines As IEnumerable(Of PowerLine) Implements IGridDesign.AllLines
            Get
                Return ModelDomain.PowerLines
            End Get
        End Property

        ''' <summary>
        ''' Lazy: each enumeration rereads the current power flags.
        ''' </summary>
        Public ReadOnly Property LinesWithPower As IEnumerable(Of PowerLine)
            Get
                Return Enumerable.Range(0, ModelDomain.PowerLines.Count) _
                    .Where(Function(i) _lineIsPowered(i)) _
                    .Select(Function(i) ModelDomain.PowerLines(i))
            End Get
        End Property

        Public ReadOnly Property HardenedLines As IEnumerable(Of PowerLine)
            Get
                Return Enumerable.Range(0, ModelDomain.PowerLines.Count) _
                    .Where(Function(i) _lineIsHardened(i)) _
                    .Select(Function(i) ModelDomain.PowerLines(i))
            End Get
        End Property

        Public ReadOnly Property AllLineCapacityUpgrades As IEnumerable(Of LineUpgradeOption) Implements IGridDesign.AllLineCapacityUpgrades
            Get
                Return Me._lineUpgrades.Values
            End Get
        End Property

        ''' <summary>
        ''' An upgrade, when present, overrides the line's own capacity; without one, the line's
        ''' Capacity_kW is returned unchanged.
        ''' </summary>
        Public Function GetLineCapacity_kW(line As PowerLine) As Double? Implements IGridDesign.GetLineCapacity_kW
            Dim upgradeOption As LineUpgradeOption = Nothing
            If Not Me._lineUpgrades.TryGetValue(line, upgradeOption) Then
                Return line.Capacity_kW
            End If
            Return upgradeOption.Capacity
        End Function

        Public ReadOnly Property AllFacilities As IEnumerable(Of Facility) Implements IGridDesign.AllFacilities
            Get
                Return ModelDomain.AllFacilities
            End Get
        End Property

        ''' <summary>
        ''' Uses the global index, so it answers for both grid and non-grid facilities from the
        ''' shared in-service array.
        ''' </summary>
        Public Function IsFacilityInService(facility As Facility) As Boolean Implements IFacilityServiceContext.IsFacilityInService
            Return _facilityInService(ModelDomain.GetGlobalFacilityIndex(facility))
        End Function

        Public ReadOnly Property GridFacilities As IEnumerable(Of GridFacility) Implements IGridDesign.GridFacilities
            Get
                Return ModelDomain.GridFacilities
            End Get
        End Property

        ''' <summary>
        ''' Pairs each grid facility with its position, which equals its slot among the first
        ''' GridFacilities.Count entries of the in-service array.
        ''' </summary>
        Public ReadOnly Property PoweredFacilities As IEnumerable(Of GridFacility) Implements IGridDesign.PoweredFacilities
            Get
                Return ModelDomain.GridFacilities _
                    .Select(Function(f, i) (f, i)) _
                    .Where(Function(elem) _facilityInService(elem.Item2)) _
                    .Select(Function(elem) elem.Item1)
            End Get
        End Property

        Public Function IsFacilityDisconnected(facility As GridFacility) As Boolean Implements IGridDesign.IsFacilityDisconnected
            Return _facilityIsDisconnected(ModelDomain.GetFacilityIndex(facility))
        End Function

        ''' <summary>
        ''' Only a positive activation cost counts as requiring activation; a zero cost means the
        ''' facility is usable without it.
        ''' </summary>
        Public Function DoesGridFacilityRequireActivation(facility As GridFacility) As Boolean Implements IGridDesign.DoesGridFacilityRequireActivation
            Return facility.ActivationCost > 0.0D
        End Function

        Public Function IsGridFacilityActivated(facility As GridFacility) As Boolean Implements IGridDesign.IsGridFacilityActivated
            Return _facilityActivated(ModelDomain.GetFacilityIndex(facility))
        End Function

        Public Function FacilityIncursDisconnectCost(facility As GridFacility) As Boolean
            Return IsFacilityDisconnected(facility)
        End Function

        ''' <summary>
        ''' Decided by whether the facility's line is powered, not by a search of the subgrid list.
        ''' </summary>
        Public ReadOnly Property FacilitiesWithoutSubGrid As IEnumerable(Of GridFacility) Implements IGridDesign.FacilitiesWithoutSubGrid
            Get
                Return ModelDomain.GridFacilities _
                    .Where(Function(facility) Not _lineIsPowered(ModelDomain.GetPowerLineIndex(facility.Line)))
            End Get
        End Property

        Public ReadOnly Property NonGridFacilities As IEnumerable(Of NonGridFacility) Implements IGridDesign.NonGridFacilities
            Get
                Return ModelDomain.NonGridFacilities
            End Get
        End Property

        Public ReadOnly Property ActiveNonGridFacilities As IEnumerable(Of NonGridFacility) Implements IGridDesign.ActiveNonGridFacilities
            Get
                ' Offset of the first non-grid slot; with 3 grid facilities, non-grid facility 0
                ' is read from slot 3.
                Dim index = ModelDomain.GridFacilities.Count
                Return ModelDomain.NonGridFacilities _
                    .Select(Function(f, i) (f, i)) _
                    .Where(Function(elem) _facilityInService(elem.Item2 + index)) _
                    .Select(Function(elem) elem.Item1)
            End Get
        End Property

        Public Function IsSwitchClosed([switch] As SimpleSwitch) As Boolean Implements IGridDesign.IsSwitchClosed
            Return _switchIsClosed(ModelDomain.GetSwitchIndex([switch]))
        End Function

        ''' <summary>
        ''' A closed switch yields one group holding both of its lines; an open switch yields no
        ''' groups.
        ''' </summary>
        Public Function GetSwitchConnectedLines([switch] As SimpleSwitch) As IReadOnlyCollection(Of IReadOnlyCollection(Of PowerLine)) Implements IGridDesign.GetSwitchConnectedLines
            ' In a non-switch-nuanced ReNLP, a switch either closed or open.
            ' Closed switches correspond to both lines being connected at their interface.
            ' Open switches correspond to no two lines being connected at their interface.

            ' In future ReNLP versions where switches become more complex than simply closed/open,
            ' this function should change to return disjoint lists of connected lines at the switch.
            Return If(_switchIsClosed(ModelDomain.GetSwitchIndex([switch])),
                New IReadOnlyCollection(Of PowerLine)() {New PowerLine() {[switch].Line1, [switch].Line2}},
                New IReadOnlyCollection(Of PowerLine)() {})
        End Function

        Public Function GetSwitchCost([switch] As SimpleSwitch) As Decimal Implements IGridDesign.GetSwitchCost
            Return GetSwitchCost(ModelDomain.GetSwitchIndex([switch]))
        End Function

        ''' <summary>
        ''' Every switch carries a cost in either state, so an untouched open switch still adds its
        ''' CostWhenOpen to TotalCost.
        ''' </summary>
        Private Function GetSwitchCost(index As Integer) As Decimal
            If _switchIsClosed(index) Then
                Return ModelDomain.Switches(index).CostWhenClosed
            Else
                Return ModelDomain.Switches(index).CostWhenOpen
            End If
        End Function

        Public ReadOnly Property AllSwitches As IEnumerable(Of SimpleSwitch) Implements IGridDesign.AllSwitches
            Get
                Return ModelDomain.Switches
            End Get
        End Property
    End Class
End Namespace
