' Builds a mixed-integer optimization model of a power grid under a set of threat profiles. Index
' sets are first derived from the domain: facilities, lines and switches, each crossed with every
' threat. Decision variables are then registered on an ANOMLE model, the cost terms are summed
' into a minimized objective, and constraints are added that link facility service, line power,
' switch state, flow direction and line capacity. Variable collections and lookup tables are kept
' in class fields as well as in the returned model.
Imports Dravotix.ANOMLE
Imports Dravotix.ANOMLE.SolverInterface
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Evaluation

Namespace Grid
    Partial Public Class GridSolver
        Implements IDisposable

#Region "Base Model"

        ''' <summary>
        ''' Per-threat operational variables (facEnabled, lineHasPower, flows, disconnections) get
        ''' one copy per scenario. Investment decisions (isSwitchClosed, genPurchases,
        ''' lineIsHardened, lineHasCapacity and the incur* flags) are keyed without a threat, so a
        ''' single choice must serve every scenario at once.
        ''' </summary>
        Private Function BuildBaseSolverModel(domain As Domain, genPurchaseOptions As IGenerationOptionProvider, lineUpgrades As ILineUpgradeOptionProvider, threats As IEnumerable(Of IThreatProfile)) As ANOMLE.Model
            Dim solver As New ANOMLE.Model
            _generationOptions = genPurchaseOptions

            ' Total demand on the grid is the sum of facility loads plus each line's non-critical
            ' and additional critical load. For example, facilities of 100 and 50 kW on one line
            ' carrying 30 kW non-critical and 20 kW additional critical load give 200 kW. An empty
            ' domain gives 0.
            generatorRequired_kW = domain.GridFacilities.Sum(Function(f) f.Load_kW) +
                domain.PowerLines.Sum(Function(L) L.NonCriticalLoad_kW) +
                domain.PowerLines.Sum(Function(L) L.AdditionalCriticalLoad_kW)


            ' Only a strictly positive activation cost counts, so facilities costing zero get no
            ' activation variable and no objective term.
            Dim facilitiesWithActivationCost = domain.AllFacilities.Where(Function(f) f.ActivationCost > 0.0D)

            ' Covers every facility, not only grid facilities, because facEnabled is keyed by
            ' these pairs. With 3 facilities and 2 threats there are 6 pairs.
            Dim keyFacilityThreatPairs = domain.AllFacilities.SelectMany(Function(f) threats, Function(f, t) (f, t))
            ' Limited to grid facilities, whose Line is used below to tie service to line power.
            Dim facilityThreatPairs = domain.GridFacilities.
                SelectMany(Function(f) threats, Function(f, t) (f, t))
            Dim lineThreatPairs = domain.PowerLines.
                SelectMany(Function(L) threats, Function(L, t) (L, t))
            Dim switchThreatPairs = domain.Switches.SelectMany(Function(s) threats, Function(s, t) (s, t))

            ' A line must be both eligible and carry nonzero non-critical load, so an eligible
            ' line with no such load gets no disconnect variables.
            Dim disconnectEligibleLines = domain.PowerLines.
                Where(Function(L) L.NonCriticalDisconnectEligible AndAlso L.NonCriticalLoad_kW <> 0)
            Dim disconnectEligibleFacilities = domain.GridFacilities.
                Where(Function(f) f.DisconnectEligible)
            Dim hardenableLines = domain.PowerLines.
                Where(Function(L) L.CanBeHardened)
            ' Only lines with a known capacity get capacity options and per-end outflow variables.
            Dim lineCapacitiesAvailable = domain.PowerLines.
                Where(Function(L) L.Capacity_kW.HasValue) '(there's some overlap here with hardenable)

            ' Each capacitated line starts with a zero-cost option at its current capacity, so
            ' keeping the line as it is becomes one choosable option. A 100 kW line offered 80,
            ' 150 and 200 kW upgrades ends up with [100 (cost 0), 150, 200].
            upgradeCapacitiesFor = New Dictionary(Of PowerLine, List(Of LineUpgradeOption))
            For Each L In lineCapacitiesAvailable
                Dim makeableUpgrades As New List(Of LineUpgradeOption) From {
                    New LineUpgradeOption(L, 0D, L.Capacity_kW.Value)
                }
                For Each opt In lineUpgrades.GetLineUpgradeOptions(L)
                    ' The test is strict, so an offer equal to the current capacity is dropped as
                    ' a duplicate of the baseline, and smaller offers are dropped too.
                    If opt.Capacity > L.Capacity_kW Then
                        makeableUpgrades.Add(opt)
                    End If
                Next
                upgradeCapacitiesFor(L) = makeableUpgrades
            Next

            ' Each triple is (end line, switch, threat) for a switch end whose line has a
            ' capacity. Line1 is in first position here and Line2 in the next set, so a switch
            ' with both ends capacitated yields two triples per threat.
            Dim swFromLine1Set = switchThreatPairs.
                Where(Function(st) st.Item1.Line1.Capacity_kW.HasValue).
                Select(Function(st) (st.Item1.Line1, st.Item1, st.Item2))
            Dim swFromLine2Set = switchThreatPairs.
                Where(Function(st) st.Item1.Line2.Capacity_kW.HasValue).
                Select(Function(st) (st.Item1.Line2, st.Item1, st.Item2))
            Dim swVarsSet = swFromLine1Set.Union(swFromLine2Set)


            'Add all variables.

            facEnabled = solver.AddVars(Of (Facility, IThreatProfile))(
                "facEnabled",
                DecisionDomain.Binary,
                keyFacilityThreatPairs,
                0, Double.MaxValue,
                Function(ft) $"#{ft.Item1.Name}-{ft.Item2.Tag}"
            )
            ' There is one open/closed choice per switch that holds in every threat scenario.
            isSwitchClosed = solver.AddVars(Of SimpleSwitch)(
                "isSwitchClosed",
                DecisionDomain.Binary,
                domain.Switches,
                0, Double.MaxValue,
                Function(s) $"#{s.Line1.Name}#{s.Line2.Name}"
            )
            ' An integer count of units bought for each purchase option on each line, with no
            ' finite upper bound.
            genPurchases = solver.AddVars(Of (PowerLine, GeneratorOption))(
                "genPurchases",
                DecisionDomain.Integer,
                domain.PowerLines.SelectMany(Function(L) OptionsToPurchaseFor(L), Function(L, g) (L, g)),
                0, Double.MaxValue,
                Function(s) $"#{s.Item1.Name}-{s.Item2.GenerationCapacity}"
            )
            lineDisconnected = solver.AddVars(Of (PowerLine, IThreatProfile))(
                "lineDisconnected",
                DecisionDomain.Binary,
                disconnectEligibleLines.
                    SelectMany(Function(L) threats, Function(L, t) (L, t)),
                0, Double.MaxValue,
                Function(p) $"#{p.Item1.Name}-{p.Item2.Tag}"
            )
            ' The once-only cost flag is kept apart from per-threat disconnection; the constraint
            ' at 225 makes it at least every threat's lineDisconnected value, so the cost is paid
            ' once however many threats use the disconnection.
            incurLineDiscCost = solver.AddVars(Of PowerLine)(
                "incurLineDiscCost",
                DecisionDomain.Binary,
                disconnectEligibleLines,
                0, Double.MaxValue,
                Function(L) $"#{L.Name}"
            )
            isFacDisconnected = solver.AddVars(Of (GridFacility, IThreatProfile))(
                "isFacDisconnected",
                DecisionDomain.Binary,
                disconnectEligibleFacilities.
                SelectMany(Function(f) threats, Function(f, t) (f, t)),
                0, Double.MaxValue,
                Function(p) $"#{p.Item1.Name}-{p.Item2.Tag}"
            )
            ' Plays the same once-only cost role for facilities; it is bounded below by
            ' isFacDisconnected at 212.
            incurFacDiscCost = solver.AddVars(Of GridFacility)(
                "incurFacDiscCost",
                DecisionDomain.Binary,
                disconnectEligibleFacilities,
                0, Double.MaxValue,
                Function(f) $"#{f.Name}"
            )
            ' Bounded below by facEnabled under every threat (218), so activation is charged once
            ' if the facility runs in any scenario.
            incurFacActivationCost = solver.AddVars(Of Facility)(
                "incurFacActivationCost",
                DecisionDomain.Binary,
                facilitiesWithActivationCost,
                0, Double.MaxValue,
                Function(f) $"#{f.Name}"
            )
            lineHasPower = solver.AddVars(Of (PowerLine, IThreatProfile))(
                "lineHasPower",
                DecisionDomain.Binary,
                lineThreatPairs,
                0, Double.MaxValue,
                Function(lt) $"#{lt.Item1.Name}-{lt.Item2.Tag}"
            )
            lineIsHardened = solver.AddVars(Of PowerLine)(
                "lineIsHardened",
                DecisionDomain.Binary,
                hardenableLines,
                0, Double.MaxValue,
                Function(L) $"#{L.Name}"
            )
            ' Signed flow through a switch: positive values run from Line1 toward Line2 and
            ' negative values the reverse, as the outflow bounds at 246 and 247 show.
            flowAcross = solver.AddVars(Of (SimpleSwitch, IThreatProfile))(
                "flowBetween",
                DecisionDomain.Continuous,
                switchThreatPairs,
                Double.MinValue, Double.MaxValue,
                Function(p) $"#{p.Item1.Line1.Name}-{p.Item1.Line2.Name}-{p.Item2.Tag}"
            )
            ' Non-negative flow leaving one end line through a switch; the label names the other
            ' end.
            outFlow = solver.AddVars(Of (PowerLine, SimpleSwitch, IThreatProfile))(
                "outFlow",
                DecisionDomain.Continuous,
                swVarsSet,
                0, Double.MaxValue,
                Function(e) $"#{e.Item1.Name}-{If(e.Item2.Line1 Is e.Item1, e.Item2.Line2.Name, e.Item2.Line1.Name)}-{e.Item3.Tag}"
            )
            ' Includes the baseline option for each line, so choosing "no upgrade" is itself a
            ' binary variable.
            lineHasCapacity = solver.AddVars(Of LineUpgradeOption)(
                "lineHasCapacity",
                DecisionDomain.Binary, upgradeCapacitiesFor.Values.SelectMany(Function(optList) optList, Function(optList, capOpt) capOpt),
                0, Double.MaxValue,
                Function(cOpt) $"#{cOpt.Line.Name}-{cOpt.Capacity}kW"
            )

            'compute deterministic portion of objective expressions
            Dim switchCostExpressions = From s In domain.Switches
                                        Select CType(isSwitchClosed(s), ExpressionTerm) * System.Convert.ToDouble(s.CostWhenClosed) +
                                          (1 - CType(isSwitchClosed(s), ExpressionTerm)) * System.Convert.ToDouble(s.CostWhenOpen)
            ' Each disconnection cost term uses the once-only flag, not the per-threat variable.
            Dim lineDisconnectCostExpressions = From L In disconnectEligibleLines
                                                Select CType(incurLineDiscCost(L), ExpressionTerm) * System.Convert.ToDouble(L.NonCriticalDisconnectCost)
            Dim facDisconnectCostExpressions = From f In disconnectEligibleFacilities
                                               Select CType(incurFacDiscCost(f), ExpressionTerm) * System.Convert.ToDouble(f.DisconnectCost)
            Dim purchaseExpressions = From L In domain.PowerLines
                                      From g In OptionsToPurchaseFor(L)
                                      Select CType(genPurchases((L, g)), ExpressionTerm) * System.Convert.ToDouble(g.Cost)
            Dim hardeningExpressions = From L In hardenableLines
                                       Select CType(lineIsHardened(L), ExpressionTerm) * System.Convert.ToDouble(L.HardeningCost.Value)
            Dim capacityUpgradeExpressions = From opt In lineUpgrades.GetAllUpgradeOptions
                                             Where opt.Capacity > opt.Line.Capacity_kW
                                             Select CType(lineHasCapacity(opt), ExpressionTerm) * System.Convert.ToDouble(opt.Cost)
            Dim activationCostExpressions = From f In facilitiesWithActivationCost
                                            Select CType(incurFacActivationCost(f), ExpressionTerm) * System.Convert.ToDouble(f.ActivationCost)


            ' Every term is an investment or fixed charge. Switch terms use x·closedCost +
            ' (1−x)·openCost, so an open switch costs CostWhenOpen and a closed one
            ' CostWhenClosed.
            Dim objExpressions = switchCostExpressions.Concat(lineDisconnectCostExpressions).
                Concat(facDisconnectCostExpressions).
                Concat(purchaseExpressions).
                Concat(hardeningExpressions).
                Concat(capacityUpgradeExpressions).
                Concat(activationCostExpressions)


            ' Purchased generation per line is Σ count × unit capacity; 2 units of 50 kW plus 1 of
            ' 100 kW give 200 kW. A line with no options gets an empty sum.
            Dim purchasedCapacityByLine = domain.PowerLines.ToDictionary(
                Function(L) L,
                Function(L) (From g In OptionsToPurchaseFor(L)
                             Select CType(genPurchases((L, g)), ExpressionTerm) * System.Convert.ToDouble(g.GenerationCapacity)).Sum
            )
            ' Maps each (line, threat) key to its line's purchased capacity, so every threat sees
            ' the same value.
            PowerEntranceCapacity = New DefaultValueDictionary(Of (PowerLine, IThreatProfile), LinearExpression)(
                Function(line) purchasedCapacityByLine(line.Item1))
            ' One entry per line-threat pair, built by FacilityHasPower.
            FacilityPowerStatus = lineThreatPairs.ToDictionary(
                Function(lt) lt,
                Function(lt) FacilityHasPower(lt.Item1, lt.Item2))
            Dim FacilityLoad_Lost = New DefaultValueDictionary(Of (PowerLine, IThreatProfile), LinearExpression)(
                Function(line) 1 - purchasedCapacityByLine(line.Item1))


            ' A facility can run only if its line has power under that threat.
            solver.AddConstraints(facilityThreatPairs,
                             Function(ft) CType(facEnabled(ft), ExpressionTerm) <= lineHasPower((ft.f.Line, ft.t)))
            ' A powered line forces its facility on unless an eligible facility is disconnected.
            ' With power 1 and disconnect 1 the bound is 0, and 206 then forces the facility off.
            solver.AddConstraints(facilityThreatPairs,
                             Function(ft) CType(facEnabled(ft), ExpressionTerm) >= If(ft.f.DisconnectEligible,
                                                    CType(lineHasPower((ft.f.Line, ft.t)), ExpressionTerm) - isFacDisconnected(ft),
                                                    CType(CType(lineHasPower((ft.f.Line, ft.t)), ExpressionTerm), LinearExpression)))

            solver.AddConstraints(disconnectEligibleFacilities.SelectMany(Function(f) threats, Function(f, t) (f, t)),
                Function(ft) CType(facEnabled(ft), ExpressionTerm) <= 1 - CType(isFacDisconnected(ft), ExpressionTerm))

            ' Disconnection is only allowed where the line actually has power.
            solver.AddConstraints(disconnectEligibleFacilities.SelectMany(Function(f) threats, Function(f, t) (f, t)),
                Function(ft) CType(isFacDisconnected(ft), ExpressionTerm) <= lineHasPower((ft.f.Line, ft.t)))

            solver.AddConstraints(disconnectEligibleFacilities.SelectMany(Function(f) threats, Function(f, t) (f, t)),
                Function(ft) CType(incurFacDiscCost(ft.f), ExpressionTerm) >= isFacDisconnected(ft))

            ' One EastWestAreConnected constraint per eligible facility, built from its
            ' EastWestDistance_m.
            solver.AddConstraints(disconnectEligibleFacilities,
                 Function(f) EastWestAreConnected(f, f.EastWestDistance_m))

            solver.AddConstraints(facilitiesWithActivationCost.SelectMany(Function(f) threats, Function(f, t) (f, t)),
                Function(ft) CType(incurFacActivationCost(ft.f), ExpressionTerm) >= facEnabled(ft))

            solver.AddConstraints(facilitiesWithActivationCost, Function(f) Facility_IsActivated(f))

            ' Line disconnection, like facility disconnection, is allowed only while the line is
            ' powered.
            solver.AddConstraints(disconnectEligibleLines.SelectMany(Function(L) threats, Function(L, t) (L, t)),
                             Function(lt) CType(lineDisconnected(lt), ExpressionTerm) <= lineHasPower(lt))
            solver.AddConstraints(disconnectEligibleLines.SelectMany(Function(L) threats, Function(L, t) (L, t)),
                 Function(lt) CType(incurLineDiscCost(lt.Item1), ExpressionTerm) >= lineDisconnected(lt))
            solver.AddConstraints(disconnectEligibleLines, Function(L) LineIsEitherDisconnectedOrUpgraded(L))

            ' Flow bounds and line balance come from helpers, one constraint per switch-threat or
            ' line-threat pair.
            solver.AddConstraints(switchThreatPairs, Function(st) SwitchFlowBound_1(st))
            solver.AddConstraints(switchThreatPairs, Function(st) SwitchFlowBound_2(st))
            solver.AddConstraints(lineThreatPairs, Function(lt) LineBalance_1(lt))
            solver.AddConstraints(lineThreatPairs, Function(lt) LineBalance_2(lt))

            ' When the switch is closed and Line2 is powered, the bound is 1+1−1=1, so Line1 must
            ' be powered; 236 mirrors this. An open switch gives a bound of at most 0, which
            ' imposes nothing.
            solver.AddConstraints(switchThreatPairs,
                Function(st) CType(lineHasPower((st.Item1.Line1, st.Item2)), ExpressionTerm) >= CType(isSwitchClosed(st.Item1), ExpressionTerm) + lineHasPower((st.Item1.Line2, st.Item2)) - 1)
            solver.AddConstraints(switchThreatPairs,
                Function(st) CType(lineHasPower((st.Item1.Line2, st.Item2)), ExpressionTerm) >= CType(isSwitchClosed(st.Item1), ExpressionTerm) + lineHasPower((st.Item1.Line1, st.Item2)) - 1)
            ' A facility disabled by a threat is fixed off in that scenario; the key (f, t) must
            ' be one of the facEnabled pairs.
            solver.AddConstraints(threats.SelectMany(Function(t) t.DisabledFacilities,
                        Function(t, f) CType(facEnabled((f, t)), ExpressionTerm) = 0))
            ' A disabled line can stay powered only if it is hardenable and hardened; otherwise
            ' its power is fixed at 0.
            solver.AddConstraints(threats.SelectMany(Function(t) t.DisabledPowerLines, Function(t, L) (L, t)),
                        Function(lt) If(lt.Item1.CanBeHardened,
                                        CType(lineHasPower(lt), ExpressionTerm) <= lineIsHardened(lt.Item1),
                                        CType(lineHasPower(lt), ExpressionTerm) = 0))
            solver.AddConstraints(hardenableLines, Function(L) LineIsHardenedOnceOnly(L))

            ' From the Line1 end, outflow covers positive flowAcross; from the Line2 end (247), it
            ' covers negative flowAcross.
            solver.AddConstraints(swFromLine1Set, Function(e) CType(outFlow(e), ExpressionTerm) >= flowAcross((e.Item2, e.Item3)))
            solver.AddConstraints(swFromLine2Set, Function(e) CType(outFlow(e), ExpressionTerm) >= 0 - CType(flowAcross((e.Item2, e.Item3)), ExpressionTerm))

            solver.AddConstraints(swVarsSet, Function(e) LineFlowToggle_1(e))

            ' Registered after the outflow constraints but before the FlowCapacity constraints
            ' that follow.
            flowIsPositive = solver.AddVars(Of (SimpleSwitch, IThreatProfile))(
                "flowIsPositive",
                DecisionDomain.Binary,
                switchThreatPairs,
                0, Double.MaxValue,
                Function(p) $"#{p.Item1.Name}-{p.Item2.Tag}"
            )

            solver.AddConstraints(
                flowAcross.Keys.Select(Function(st) FlowCapacity_1(st))
            )
            solver.AddConstraints(
                flowAcross.Keys.Select(Function(st) FlowCapacity_2(st))
            )
            solver.AddConstraints(
                swFromLine2Set.Select(Function(e) LineCapacity(e))
            )
            solver.AddConstraints(
                swFromLine1Set.Select(Function(st) GlobalCarryCapacity(st))
            )

            ' Applies only when both ends have capacity: the net of the two outflows equals the
            ' signed flow. flowAcross = 40 is met by outflows 40 and 0.
            solver.AddConstraints(flowAcross.Keys.
                             Where(Function(st) st.Item1.Line1.Capacity_kW.HasValue AndAlso st.Item1.Line2.Capacity_kW.HasValue).
                             Select(Function(st) CType(outFlow((st.Item1.Line1, st.Item1, st.Item2)), ExpressionTerm) - outFlow((st.Item1.Line2, st.Item1, st.Item2)) = CType(flowAcross(st), ExpressionTerm)))

            ' If the far end has no capacity, this outflow is fixed at 0; with 246 this keeps
            ' flowAcross at or below 0 for that switch.
            solver.AddConstraints(swFromLine1Set.
                            Where(Function(Lst) Not Lst.Item2.Line2.Capacity_kW.HasValue).
                            Select(Function(Lst) CType(outFlow(Lst), ExpressionTerm) = 0))


            ' The mirror case: 247 then keeps flowAcross at or above 0.
            solver.AddConstraints(swFromLine2Set.
                            Where(Function(Lst) Not Lst.Item2.Line1.Capacity_kW.HasValue).
                            Select(Function(Lst) CType(outFlow(Lst), ExpressionTerm) = 0))

            solver.AddConstraints(
                lineCapacitiesAvailable,
                 Function(L) LineHasOneCapacity(L))

            ' Power on a capacitated line under a threat is bounded by the binary of the option
            ' returned by lowestUpgradeCapacityFor.
            solver.AddConstraints(
                lineCapacitiesAvailable.SelectMany(Function(L) threats, Function(L, t) (L, t)),
                Function(lt) CType(lineHasPower(lt), ExpressionTerm) <= lineHasCapacity(lowestUpgradeCapacityFor(lt.Item1))
                )

            ' Minimizes total cost over all the fixed cost terms gathered above.
            solver.SetObjective(OptimizationSense.Minimize, objExpressions.Sum)
            solver.Bookmark()
            Return solver
        End Function

#End Region

    End Class

End Namespace
