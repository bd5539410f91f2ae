Namespace Construction

Public Class GridBuilder


    Private ReadOnly _domain As Model.Domain

    Public Sub New(domain As Model.Domain, newGeneratorOptions As Evaluation.IGenerationOptionProvider)
        Me._domain = domain
    End Sub

    Public Function BuildGridFromProviderData(provider As IGridDataProvider) As Grid.IGridDesign

        ' Returns the mutable Grid, exposed only as IGridDesign.
        Return BuildModifiableGridFromProviderData(provider)

    End Function

    Private Function BuildModifiableGridFromProviderData(provider As IGridDataProvider) As Grid.Grid

        Dim grid As New Grid.Grid(_domain)

        'Close all switches as in the provider
        For Each switch In _domain.Switches
            If provider.IsSwitchClosed(switch) Then
                grid.CloseSwitch(switch)
            End If
        Next

        'Set all grid facility power and activation states as in the provider
        For Each facility In _domain.GridFacilities
            ' Activation is applied independently of power state.
            If provider.IsFacilityActivated(facility) Then
                grid.ActivateGridFacility(facility)
            End If

            ' Being in service takes precedence, so the disconnected flag is applied only to
            ' facilities that are not in service.
            If provider.IsFacilityInService(facility) Then
                grid.GiveFacilityPower(facility)
            ElseIf provider.IsFacilityDisconnected(facility) Then
                grid.DisconnectFacility(facility)
            End If
        Next

        For Each facility In _domain.NonGridFacilities
            ' Non-grid facilities have no power or disconnect state; being in service only
            ' activates them.
            If provider.IsFacilityInService(facility) Then
                grid.ActivateNonGridFacility(facility)
            End If
        Next

        For Each upgrade In provider.GetLineCapacityUpgrades()

            grid.AddLineCapacityUpgrade(upgrade)

        Next

        Dim subgrid As Grid.SubGrid
        ' A count of 0 or more means the provider lists subgrids explicitly; a count of 0 then
        ' creates none and does not fall back. A negative count derives subgrids from the powered
        ' lines instead.
        If provider.SubGridCount >= 0 Then
            'With subgrid info from the provider, finish grid designation using the provider data
            For i = 0 To provider.SubGridCount - 1
                subgrid = New Grid.SubGrid(grid)

                For Each line In provider.GetSubGridLines(i)

                    grid.GiveLinePower(line) 'This is needed to create a copy of the line state map inside grid (as grid currently doesn't provide the ability to give grid feeds to pre-existing line states)
                    If provider.IsLineNonCriticalLoadDisconnected(line) Then
                        grid.DisconnectLineNonCriticalLoad(line)
                    End If
                    If provider.IsLineHardened(line) Then
                        grid.HardenLine(line)
                    End If

                    subgrid.AddPowerLine(line)
                Next

                grid.AddSubGrid(subgrid)
            Next
        Else
            ' In this branch, load and hardening state is applied only to powered lines. In the
            ' explicit branch every listed line is powered.
            For Each Line In _domain.PowerLines
                If provider.IsLinePowered(Line) Then
                    grid.GiveLinePower(Line)  'This is needed to create a copy of the line state map inside grid (as grid currently doesn't provide the ability to give grid feeds to pre-existing line states)
                    If provider.IsLineNonCriticalLoadDisconnected(Line) Then
                        grid.DisconnectLineNonCriticalLoad(Line)
                    End If
                    If provider.IsLineHardened(Line) Then
                        grid.HardenLine(Line)
                    End If

                End If
            Next

            Dravotix.ReNCAT.Grid.SubGridFinder.FindPoweredSubgrids(grid)
        End If

        'Add generation purchases to the grid
        For Each purchase In provider.GetGeneratorPurchases()
            ' Item1 is a line key, and the subgrid containing that line gains the capacity given
            ' by Item2 and Item3.
            Dim subgridToGrow = grid.LineSubGrid(purchase.Item1)
            subgridToGrow.AddGenerationCapacity(purchase.Item2, purchase.Item3)


        Next


        'Remove any subgrids that are identified as un-powered (because they have no generators in them),
        'unless they have been modified in some way (for the provider)

        Dim redundantSubgrids = grid.SubGrids.Where(Function(subg)
                                                        Return subg.OriginalPowerSources.Any <> True AndAlso subg.NewlyAddedGenerationCapacity_kW = 0
                                                    End Function).ToList()

        For Each redundantSubgrid In redundantSubgrids
            grid.RemoveSubGrid(redundantSubgrid)
        Next


        ' Cost is set only when the provider supplies one.
        If provider.TotalCost.HasValue Then
            grid.SetTotalCost(provider.TotalCost.Value)
        End If

        Return grid

    End Function

    Public Function BuildMultiGridFromProviderData(provider As IMultiGridDataProvider) As Grid.IMultiGridDesign


        Dim multiGrid = New Grid.MultiGrid()
        ' All variants are built over this one base grid instance.
        Dim grid = BuildModifiableGridFromProviderData(provider.BaseGridData)


        multiGrid.BaseGrid = grid

        ' Keyed by threat profile. Dictionary.Add throws ArgumentException on a duplicate key.
        Dim variants = New Dictionary(Of Model.IThreatProfile, Grid.IVariantGridDesign)(provider.Variations.Count)

        ' The same dictionary instance is filled below, so the multigrid sees every variant added.
        multiGrid.GridVariants = variants

        For Each variantEntry In provider.Variations
            Dim variantData = variantEntry.Value
            Dim [variant] = New Grid.GridVariant(grid)

            For Each disabledLineKey In variantData.DisabledSubgridLines
                Dim subgrid = grid.LineSubGrid(disabledLineKey)
                ' A line may have no subgrid, for example when its subgrid was removed as
                ' unpowered, so such keys are skipped.
                If subgrid IsNot Nothing Then
                    [variant].DisableSubgrid(subgrid)
                End If

            Next
            For Each reconnectedNonCriticalLoadKey In variantData.ReconnectedNonCriticalLoads
                [variant].ReconnectNonCriticalLoad(reconnectedNonCriticalLoadKey)
            Next

            For Each reconnectedFacilityKey In variantData.ReconnectedFacilities
                [variant].ReconnectFacility(reconnectedFacilityKey)
            Next

            For Each deactivatedFacilityKey In variantData.DeactivatedGridFacilities
                [variant].DeactivateFacility(deactivatedFacilityKey)
            Next

            ' Grid and non-grid facilities are deactivated through the same call.
            For Each deactivatedFacilityKey In variantData.DeactivatedNonGridFacilities
                [variant].DeactivateFacility(deactivatedFacilityKey)
            Next

            variants.Add(variantEntry.Key, [variant])
        Next

        Return multiGrid
    End Function


End Class
End Namespace
