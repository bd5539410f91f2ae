' Holds a base grid design and layers a threat-specific variant over it by recording overrides in
' hash sets and keeping a running cost reduction. Each mutating call adds an entry to a set, and
' adds that entry's cost to the reduction only when the entry is new, so repeating a call changes
' nothing. Queries answer from the base grid, filtered or extended by these sets, and TotalCost
' subtracts the accumulated reduction from the base total. Reconnecting a facility or line outside
' a disabled subgrid also records it on a ModifiedSubGrid wrapper, created on first use. SubGrids
' returns that wrapper in place of the original, so per-subgrid loads and costs reflect the
' change.
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Evaluation.Burden

Namespace Grid
    Friend Class GridVariant
        Implements IVariantGridDesign

        Private ReadOnly _baseGrid As Grid
        ''' <summary>
        ''' Subgrids switched off entirely in this variant; lines in them report zero effective load
        ''' and their facilities are out of service.
        ''' </summary>
        Private ReadOnly _disabledSubGrids As New HashSet(Of SubGrid)
        ''' <summary>
        ''' One wrapper per base subgrid that has had a facility or line reconnected; entries are
        ''' dropped when that subgrid is later disabled.
        ''' </summary>
        Private ReadOnly _replacedSubGrids As New Dictionary(Of SubGrid, ModifiedSubGrid)
        Private ReadOnly _reconnectedFacilities As New HashSet(Of GridFacility)
        Private ReadOnly _reconnectedNonCritLoads As New HashSet(Of PowerLine)
        Private ReadOnly _deactivatedFacilities As New HashSet(Of Facility)
        ''' <summary>
        ''' Sum of every cost removed from the base total; each set entry contributes its cost once,
        ''' and a later reconnect can subtract an activation cost back out.
        ''' </summary>
        Private _myCostReductions As Decimal = 0D

        Public Sub New(baseGrid As Grid)
            _baseGrid = baseGrid

            ' Deactivate all non-critical generation
            For Each f In baseGrid.GridFacilities
                ' Only generation that has an activation cost, is activated in the base grid and
                ' is also disconnected there is credited; for example, such a facility with
                ' ActivationCost 500 starts the variant with a reduction of 500.
                If f.ActivationCost > 0D AndAlso
                   baseGrid.IsGridFacilityActivated(f) AndAlso
                   baseGrid.IsFacilityDisconnected(f) Then
                    _deactivatedFacilities.Add(f)
                    _myCostReductions += f.ActivationCost
                End If
            Next
        End Sub

        Public Sub DisableSubgrid(subgrid As SubGrid)
            ' The whole body runs only the first time a subgrid is disabled, so its newly added
            ' generation cost is never credited twice.
            If _disabledSubGrids.Add(subgrid) Then
                ' Remove reconnect info
                If _replacedSubGrids.ContainsKey(subgrid) Then
                    _replacedSubGrids.Remove(subgrid)
                End If

                ' All (original and previously added) disconnected loads become reconnected
                For Each f In subgrid.UnpoweredFacilities
                    If _reconnectedFacilities.Add(f) Then
                        _myCostReductions += f.DisconnectCost
                    End If
                Next

                ' All powered generation can be deactivated (including anything which was using reconnected facility load)
                For Each f In subgrid.PoweredFacilities
                    If f.ActivationCost > 0D AndAlso _deactivatedFacilities.Add(f) Then
                        _myCostReductions += f.ActivationCost
                    End If
                Next

                ' All non-critical line load disconnects are reconnected
                For Each line In subgrid.LinesWithDisconnectedNonCriticalLoads
                    If _reconnectedNonCritLoads.Add(line) Then
                        _myCostReductions += line.NonCriticalDisconnectCost
                    End If
                Next

                ' Hardened lines are credited only if the base grid disconnects their non-critical
                ' load, and lines already credited by the previous loop are skipped by Add.
                For Each line In subgrid.HardenedLines
                    If _baseGrid.IsLineNonCriticalLoadDisconnected(line) AndAlso _reconnectedNonCritLoads.Add(line) Then
                        _myCostReductions += line.NonCriticalDisconnectCost
                    End If
                Next

                ' All newly added generation is eliminated
                _myCostReductions += subgrid.NewlyAddedGenerationCost
            End If
        End Sub


        Public Sub ReconnectFacility(facility As GridFacility)
            ' Example: a facility with DisconnectCost 200 that was deactivated with ActivationCost
            ' 500 changes the reduction by 200 - 500 = -300, so TotalCost rises by 300.
            If _reconnectedFacilities.Add(facility) Then
                _myCostReductions += facility.DisconnectCost

                ' Assume that (if facility is a DG) that this also reduces need for generation capacity
                If _deactivatedFacilities.Contains(facility) Then
                    _deactivatedFacilities.Remove(facility)
                    _myCostReductions -= facility.ActivationCost
                End If

                ' The null-conditional skips the wrapper when the facility's subgrid is disabled;
                ' the variant-level set above still records the reconnection either way.
                EnsureSubgridReplacement(facility.Line)?.ReconnectFacility(facility)
            End If
        End Sub


        Public Sub ReconnectNonCriticalLoad(line As PowerLine)
            If _reconnectedNonCritLoads.Add(line) Then
                _myCostReductions += line.NonCriticalDisconnectCost
                ' As with facilities, a line in a disabled subgrid is recorded here but not on any
                ' wrapper.
                EnsureSubgridReplacement(line)?.ReconnectLine(line)
            End If
        End Sub

        Public Sub DeactivateFacility(facility As Facility)
            ' Unlike ReconnectFacility, this does not touch subgrid wrappers, and it credits the
            ' activation cost without checking whether it is positive.
            If _deactivatedFacilities.Add(facility) Then
                _myCostReductions += facility.ActivationCost
            End If
        End Sub

        Private Function EnsureSubgridReplacement(line As PowerLine) As ModifiedSubGrid
            ' Enumerable.First throws InvalidOperationException if no base subgrid includes the
            ' line, so callers must pass lines that belong to some subgrid.
            Dim subg = _baseGrid.SubGrids.First(Function(sg) sg.IncludesPowerLine(line))

            If _disabledSubGrids.Contains(subg) Then
                Return Nothing
            Else
                Dim mod_subg As ModifiedSubGrid = Nothing

                ' Reuses an existing wrapper so that successive reconnections in the same subgrid
                ' accumulate on one object.
                If Not _replacedSubGrids.TryGetValue(subg, mod_subg) Then
                    mod_subg = New ModifiedSubGrid(subg)
                    _replacedSubGrids(subg) = mod_subg
                End If

                Return mod_subg
            End If
        End Function


        Public ReadOnly Property BaseGrid As IGridDesign Implements IVariantGridDesign.BaseGrid
            Get
                Return _baseGrid
            End Get
        End Property

        Public ReadOnly Property DisabledSubGrids As IReadOnlyCollection(Of ISubGrid) Implements IVariantGridDesign.DisabledSubGrids
            Get
                ' Returns the live set rather than a copy, so callers see subgrids disabled
                ' afterwards.
                Return _disabledSubGrids
            End Get
        End Property

        Public ReadOnly Property ReconnectedFacilities As IReadOnlyCollection(Of GridFacility) Implements IVariantGridDesign.ReconnectedFacilities
            Get
                Return _reconnectedFacilities
            End Get
        End Property

        Public ReadOnly Property ReconnectedNonCriticalLoads As IReadOnlyCollection(Of PowerLine) Implements IVariantGridDesign.ReconnectedNonCriticalLoads
            Get
                Return _reconnectedNonCritLoads
            End Get
        End Property

        Public ReadOnly Property DeactivatedFacilities As IReadOnlyCollection(Of Facility) Implements IVariantGridDesign.DeactivatedFacilities
            Get
                Return _deactivatedFacilities
            End Get
        End Property

        Public ReadOnly Property SubGrids As IReadOnlyCollection(Of ISubGrid) Implements IVariantGridDesign.SubGrids
            Get
                ' Builds a new list on each call: disabled subgrids are left out and any subgrid
                ' with a wrapper is replaced by it, keeping the base order.
                Return _baseGrid.SubGrids.
                    Where(Function(subg) Not _disabledSubGrids.Contains(subg)).
                    Select(Function(subg) As ISubGrid
                               If Not _replacedSubGrids.ContainsKey(subg) Then
                                   Return subg
                               Else
                                   Return _replacedSubGrids(subg)
                               End If
                           End Function).ToList()
            End Get
        End Property

        ''' <summary>
        ''' Wraps one base subgrid and adjusts its figures for the facilities and lines reconnected
        ''' in this variant: reconnected facilities move from unpowered to powered, their load and
        ''' reconnected line load are added, and their disconnect costs are taken off the cost
        ''' totals. Generation capacity, new generators and hardened lines pass straight through
        ''' from the parent.
        ''' </summary>
        Private Class ModifiedSubGrid
            Implements ISubGrid

            Private ReadOnly _reconnectedFacilities As New HashSet(Of GridFacility)
            Private ReadOnly _reconnectedLines As New HashSet(Of PowerLine)

            Public Sub New(parentSubGrid As ISubGrid)
                Me.Parent = parentSubGrid
            End Sub

            Public ReadOnly Property Parent As ISubGrid

            Public Sub ReconnectFacility(facility As GridFacility)
                _reconnectedFacilities.Add(facility)
            End Sub

            Public Sub ReconnectLine(line As PowerLine)
                _reconnectedLines.Add(line)
            End Sub

            Public ReadOnly Property PowerLines As IReadOnlyCollection(Of PowerLine) Implements ISubGrid.PowerLines
                Get
                    Return Parent.PowerLines
                End Get
            End Property

            Public ReadOnly Property OriginalPowerSources As IReadOnlyCollection(Of PowerSource) Implements ISubGrid.OriginalPowerSources
                Get
                    Return Parent.OriginalPowerSources
                End Get
            End Property

            Public ReadOnly Property PoweredFacilities As IReadOnlyCollection(Of GridFacility) Implements ISubGrid.PoweredFacilities
                Get
                    ' Builds a new list each call, so later reconnections on this wrapper show in
                    ' the next read.
                    Return Parent.PoweredFacilities.Concat(_reconnectedFacilities).ToList()
                End Get
            End Property

            Public ReadOnly Property UnpoweredFacilities As IReadOnlyCollection(Of GridFacility) Implements ISubGrid.UnpoweredFacilities
                Get
                    Return (From f In Parent.UnpoweredFacilities
                            Where Not _reconnectedFacilities.Contains(f)).ToList()
                End Get
            End Property

            Public ReadOnly Property NewlyAddedGenerationCapacity_kW As Double Implements ISubGrid.NewlyAddedGenerationCapacity_kW
                Get
                    Return Parent.NewlyAddedGenerationCapacity_kW
                End Get
            End Property

            Public ReadOnly Property NewlyAddedGenerationCost As Decimal Implements ISubGrid.NewlyAddedGenerationCost
                Get
                    Return Parent.NewlyAddedGenerationCost
                End Get
            End Property

            Public ReadOnly Property LinesWithDisconnectedNonCriticalLoads As IEnumerable(Of PowerLine) Implements ISubGrid.LinesWithDisconnectedNonCriticalLoads
                Get
                    ' Lines reconnected on this wrapper are filtered out lazily, so the result
                    ' tracks later ReconnectLine calls while it is being enumerated.
                    Return Parent.LinesWithDisconnectedNonCriticalLoads().
                        Where(Function(L) Not _reconnectedLines.Contains(L))
                End Get
            End Property

            Public ReadOnly Property HardenedLines As IEnumerable(Of PowerLine) Implements ISubGrid.HardenedLines
                Get
                    Return Parent.HardenedLines()
                End Get
            End Property

            Public ReadOnly Property CostToDisconnectNonCriticalLineLoads As Decimal Implements ISubGrid.CostToDisconnectNonCriticalLineLoads
                Get
                    ' Example: a parent cost of 1000 with one reconnected line whose
                    ' NonCriticalDisconnectCost is 150 gives 850.
                    Return Parent.CostToDisconnectNonCriticalLineLoads - _reconnectedLines.Sum(Function(L) L.NonCriticalDisconnectCost)
                End Get
            End Property

            Public ReadOnly Property CostToDisconnectFacilityLoads As Decimal Implements ISubGrid.CostToDisconnectFacilityLoads
                Get
                    Return Parent.CostToDisconnectFacilityLoads - _reconnectedFacilities.Sum(Function(f) f.DisconnectCost)
                End Get
            End Property

            Public ReadOnly Property NewlyAddedGenerators As IEnumerable(Of (GeneratorOption, Integer)) Implements ISubGrid.NewlyAddedGenerators
                Get
                    Return Parent.NewlyAddedGenerators
                End Get
            End Property

            Public ReadOnly Property CriticalLoad_kW As Double Implements ISubGrid.CriticalLoad_kW
                Get
                    ' Reconnected facility load counts as critical load, while reconnected
                    ' non-critical line load does not.
                    Return Parent.CriticalLoad_kW + _reconnectedFacilities.Sum(Function(f) f.Load_kW)
                End Get
            End Property

            Public ReadOnly Property EffectiveLoad_kW As Double Implements ISubGrid.EffectiveLoad_kW
                Get
                    ' Example: parent effective load 400 kW, one reconnected facility of 50 kW and
                    ' one reconnected line with 30 kW non-critical load gives 480 kW.
                    Return Parent.EffectiveLoad_kW + _reconnectedFacilities.Sum(Function(f) f.Load_kW) + _reconnectedLines.Sum(Function(L) L.NonCriticalLoad_kW)
                End Get
            End Property

            Public ReadOnly Property TotalGenerationCapacity_kW As Double Implements ISubGrid.TotalGenerationCapacity_kW
                Get
                    Return Parent.TotalGenerationCapacity_kW
                End Get
            End Property

            Public ReadOnly Property TotalCost As Decimal Implements ISubGrid.TotalCost
                Get
                    ' Both reconnection kinds lower the subgrid's total, matching the two
                    ' cost-to-disconnect properties above.
                    Return Parent.TotalCost - _reconnectedFacilities.Sum(Function(f) f.DisconnectCost) - _reconnectedLines.Sum(Function(L) L.NonCriticalDisconnectCost)
                End Get
            End Property

            Public Function IncludesPowerLine(line As PowerLine) As Boolean Implements ISubGrid.IncludesPowerLine
                Return Parent.IncludesPowerLine(line)
            End Function
        End Class

        Public ReadOnly Property TotalCost As Decimal Implements IVariantGridDesign.TotalCost
            Get
                ' Example: a base total of 10000 with 1200 of accumulated reductions gives 8800.
                Return _baseGrid.TotalCost - _myCostReductions
            End Get
        End Property

        Public ReadOnly Property AllLines As IEnumerable(Of PowerLine) Implements IVariantGridDesign.AllLines
            Get
                Return _baseGrid.AllLines
            End Get
        End Property

        Public ReadOnly Property GridFacilities As IEnumerable(Of GridFacility) Implements IVariantGridDesign.GridFacilities
            Get
                Return _baseGrid.GridFacilities
            End Get
        End Property

        Public ReadOnly Property PoweredFacilities As IEnumerable(Of GridFacility) Implements IVariantGridDesign.PoweredFacilities
            Get
                ' Evaluated lazily, so the sets are read when the caller enumerates, not when the
                ' property is read; facilities whose line lies in a disabled subgrid are dropped.
                Return _baseGrid.PoweredFacilities.Concat(_reconnectedFacilities).
                    Where(Function(f) (Not _disabledSubGrids.Any(Function(subg) subg.IncludesPowerLine(f.Line))))
            End Get
        End Property

        Public ReadOnly Property FacilitiesWithoutSubGrid As IEnumerable(Of GridFacility) Implements IVariantGridDesign.FacilitiesWithoutSubGrid
            Get
                Return _baseGrid.FacilitiesWithoutSubGrid
            End Get
        End Property

        Public ReadOnly Property AllSwitches As IEnumerable(Of SimpleSwitch) Implements IVariantGridDesign.AllSwitches
            Get
                Return _baseGrid.AllSwitches
            End Get
        End Property

        Public ReadOnly Property AllFacilities As IEnumerable(Of Facility) Implements IVariantGridDesign.AllFacilities
            Get
                Return _baseGrid.AllFacilities
            End Get
        End Property

        Public ReadOnly Property NonGridFacilities As IEnumerable(Of NonGridFacility) Implements IVariantGridDesign.NonGridFacilities
            Get
                Return _baseGrid.NonGridFacilities
            End Get
        End Property

        Public ReadOnly Property ActiveNonGridFacilities As IEnumerable(Of NonGridFacility) Implements IVariantGridDesign.ActiveNonGridFacilities
            Get
                ' Only non-grid facilities can be removed here; grid facilities deactivated in
                ' this variant are reflected through IsFacilityInService and the cost instead.
                Return _baseGrid.ActiveNonGridFacilities.Where(Function(f) Not _deactivatedFacilities.Contains(f))
            End Get
        End Property

        Public ReadOnly Property AllLineCapacityUpgrades As IEnumerable(Of LineUpgradeOption) Implements IVariantGridDesign.AllLineCapacityUpgrades
            Get
                Return _baseGrid.AllLineCapacityUpgrades
            End Get
        End Property

        Public Function IsLineNonCriticalLoadDisconnected(line As PowerLine) As Boolean Implements IVariantGridDesign.IsLineNonCriticalLoadDisconnected
            ' A line counts as disconnected only if the base grid disconnects it and this variant
            ' has not reconnected it.
            Return (Not _reconnectedNonCritLoads.Contains(line)) AndAlso _baseGrid.IsLineNonCriticalLoadDisconnected(line)
        End Function

        Public Function GetLineEffectiveLoad_kW(line As PowerLine) As Double Implements IVariantGridDesign.GetLineEffectiveLoad_kW
            ' Every line inside a disabled subgrid reports zero load, whatever the base grid says.
            If _disabledSubGrids.Any(Function(subg) subg.IncludesPowerLine(line)) Then
                Return 0.0
            Else
                Return _baseGrid.GetLineEffectiveLoad_kW(line)
            End If
        End Function

        Public Function GetLineCapacity_kW(line As PowerLine) As Double? Implements IVariantGridDesign.GetLineCapacity_kW
            Return _baseGrid.GetLineCapacity_kW(line)
        End Function

        Public Function LinesConnectedToLine(line As PowerLine) As IEnumerable(Of PowerLine) Implements IVariantGridDesign.LinesConnectedToLine
            Return _baseGrid.LinesConnectedToLine(line)
        End Function

        Public Function IsFacilityDisconnected(facility As GridFacility) As Boolean Implements IVariantGridDesign.IsFacilityDisconnected
            ' Mirrors IsLineNonCriticalLoadDisconnected: a reconnection in this variant overrides
            ' the base grid's disconnection.
            Return (Not _reconnectedFacilities.Contains(facility)) AndAlso _baseGrid.IsFacilityDisconnected(facility)
        End Function

        ''' <summary>
        ''' Activation state and switches are not overridden by the variant, so these return base
        ''' answers even for facilities deactivated here.
        ''' </summary>
        Public Function DoesGridFacilityRequireActivation(facility As GridFacility) As Boolean Implements IGridDesign.DoesGridFacilityRequireActivation
            Return _baseGrid.DoesGridFacilityRequireActivation(facility)
        End Function

        Public Function IsGridFacilityActivated(facility As GridFacility) As Boolean Implements IGridDesign.IsGridFacilityActivated
            Return _baseGrid.IsGridFacilityActivated(facility)
        End Function

        Public Function IsSwitchClosed(switch As SimpleSwitch) As Boolean Implements IGridDesign.IsSwitchClosed
            Return _baseGrid.IsSwitchClosed(switch)
        End Function

        Public Function GetSwitchConnectedLines(switch As SimpleSwitch) As IReadOnlyCollection(Of IReadOnlyCollection(Of PowerLine)) Implements IGridDesign.GetSwitchConnectedLines
            Return _baseGrid.GetSwitchConnectedLines(switch)
        End Function

        Public Function GetSwitchCost(switch As SimpleSwitch) As Decimal Implements IGridDesign.GetSwitchCost
            Return _baseGrid.GetSwitchCost(switch)
        End Function

        Public Function IsFacilityInService(facility As Facility) As Boolean Implements IFacilityServiceContext.IsFacilityInService
            ' DirectCast throws InvalidCastException if a facility whose category requires the
            ' grid is not a GridFacility.
            If facility.Category.RequiresGrid Then
                Dim f = DirectCast(facility, GridFacility)
                ' A grid facility is in service if the base grid serves it or this variant
                ' reconnected it, but never when its line lies in a disabled subgrid; deactivation
                ' does not affect grid facilities here.
                Return (_baseGrid.IsFacilityInService(facility) OrElse _reconnectedFacilities.Contains(f)) AndAlso
                    Not _disabledSubGrids.Any(Function(subg) subg.IncludesPowerLine(f.Line))
            Else
                ' Non-grid facilities are in service only if the base grid serves them and this
                ' variant has not deactivated them.
                Return _baseGrid.IsFacilityInService(facility) AndAlso
                    Not _deactivatedFacilities.Contains(facility)
            End If
        End Function
    End Class
End Namespace
