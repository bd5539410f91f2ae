Imports Dravotix.ANOMLE
Imports Dravotix.ReNCAT.Evaluation
Imports Dravotix.ReNCAT.Model

Namespace Grid
    Partial Public Class GridSolver

#Region "Model data shared by the constraint templates"

        ''' <summary>
        ''' The generator options that can be bought for any line.
        ''' </summary>
        Private _generationOptions As IGenerationOptionProvider

        ''' <summary>
        ''' All load of the domain (facilities, critical and non-critical line loads). No flow in a
        ''' solution needs to exceed it, so it bounds the flows of the switch and line constraints.
        ''' </summary>
        Private generatorRequired_kW As Double

        ''' <summary>
        ''' For each line with a capacity, its capacity options: the free current capacity first,
        ''' then the strictly larger upgrades.
        ''' </summary>
        Private upgradeCapacitiesFor As Dictionary(Of PowerLine, List(Of LineUpgradeOption))

        ''' <summary>
        ''' Generation bought for the line, per threat. The stored expressions are shared, so they
        ''' are copied before any arithmetic (LinearExpression operators change their operands).
        ''' </summary>
        Private PowerEntranceCapacity As DefaultValueDictionary(Of (PowerLine, IThreatProfile), LinearExpression)

        ''' <summary>
        ''' Load of the line's enabled facilities, per threat (see <see cref="FacilityHasPower"/>).
        ''' </summary>
        Private FacilityPowerStatus As Dictionary(Of (PowerLine, IThreatProfile), LinearExpression)

        ''' <summary>
        ''' 1 when the flow across the switch runs from Line1 to Line2, 0 when it runs the other way.
        ''' </summary>
        Private flowIsPositive As IndexedSet(Of (SimpleSwitch, IThreatProfile), DecisionVariable)

#End Region

#Region "Expression templates"

        ''' <summary>
        ''' Generator options that can be bought for the line. Every option is offered on every line.
        ''' </summary>
        Private Function OptionsToPurchaseFor(line As PowerLine) As IEnumerable(Of GeneratorOption)
            Return _generationOptions.GetGenerationOptions()
        End Function

        ''' <summary>
        ''' The load drawn by the line's facilities under the threat: each facility's load while it
        ''' is enabled.
        ''' </summary>
        Private Function FacilityHasPower(line As PowerLine, threat As IThreatProfile) As LinearExpression
            Return (From f In _rencatData.GetLineFacilities(line)
                    Select CType(facEnabled((f, threat)), ExpressionTerm) * f.Load_kW).Sum
        End Function

        ''' <summary>
        ''' The effective capacity of a line with capacity options: the current capacity while its
        ''' free option is held, raised to an upgrade's capacity when that upgrade is bought.
        ''' </summary>
        Private Function CapacityOf(line As PowerLine) As LinearExpression
            Dim lowest = lowestUpgradeCapacityFor(line)
            Return (From opt In upgradeCapacitiesFor(line)
                    Select CType(lineHasCapacity(opt), ExpressionTerm) * If(opt = lowest, opt.Capacity, opt.Capacity - lowest.Capacity)).Sum
        End Function

        ''' <summary>
        ''' Net flow leaving the line through its switches under the threat (a positive switch flow
        ''' leaves Line1 and enters Line2).
        ''' </summary>
        Private Function NetOutFlow(line As PowerLine, threat As IThreatProfile) As LinearExpression
            Return (From s In _rencatData.GetLineSwitches(line)
                    Select CType(flowAcross((s, threat)), ExpressionTerm) * If(s.Line1 Is line, 1.0, -1.0)).Sum
        End Function

        ''' <summary>
        ''' The option holding the line's current capacity at no cost; upgrades are all larger.
        ''' </summary>
        Private Function lowestUpgradeCapacityFor(line As PowerLine) As LineUpgradeOption
            Return upgradeCapacitiesFor(line).OrderBy(Function(opt) opt.Capacity).First()
        End Function

#End Region

#Region "Constraint templates"

        ''' <summary>
        ''' The disconnect cost is owed only if the facility is disconnected under some threat. The
        ''' line runs on through the facility's east and west sides (distance_m apart) whether it is
        ''' disconnected or not, so a disconnection never splits the line.
        ''' </summary>
        Private Function EastWestAreConnected(facility As GridFacility, distance_m As Double) As ConstraintExpression
            Return CType(incurFacDiscCost(facility), ExpressionTerm) <= (From t In _threats Select CType(isFacDisconnected((facility, t)), ExpressionTerm)).Sum
        End Function

        ''' <summary>
        ''' The activation cost is owed only if the facility is enabled under some threat.
        ''' </summary>
        Private Function Facility_IsActivated(facility As Facility) As ConstraintExpression
            Return CType(incurFacActivationCost(facility), ExpressionTerm) <= (From t In _threats Select CType(facEnabled((facility, t)), ExpressionTerm)).Sum
        End Function

        ''' <summary>
        ''' A line's non-critical load is either disconnected or the line's capacity upgraded, not both.
        ''' </summary>
        Private Function LineIsEitherDisconnectedOrUpgraded(line As PowerLine) As ConstraintExpression
            Dim choices As LinearExpression = CType(incurLineDiscCost(line), ExpressionTerm)
            If upgradeCapacitiesFor.ContainsKey(line) Then
                Dim lowest = lowestUpgradeCapacityFor(line)
                For Each opt In upgradeCapacitiesFor(line).Where(Function(o) o <> lowest)
                    choices += lineHasCapacity(opt)
                Next
            End If
            Return choices <= 1.0
        End Function

        ''' <summary>
        ''' An open switch carries no flow from Line1 to Line2.
        ''' </summary>
        Private Function SwitchFlowBound_1(st As (SimpleSwitch, IThreatProfile)) As ConstraintExpression
            Return CType(flowAcross(st), ExpressionTerm) <= CType(isSwitchClosed(st.Item1), ExpressionTerm) * generatorRequired_kW
        End Function

        ''' <summary>
        ''' An open switch carries no flow from Line2 to Line1.
        ''' </summary>
        Private Function SwitchFlowBound_2(st As (SimpleSwitch, IThreatProfile)) As ConstraintExpression
            Return CType(flowAcross(st), ExpressionTerm) >= CType(isSwitchClosed(st.Item1), ExpressionTerm) * -generatorRequired_kW
        End Function

        ''' <summary>
        ''' A powered line's load (its enabled facilities, its critical load and its non-critical load
        ''' unless disconnected) is met by its own sources, the generation bought for it and the net
        ''' flow into it.
        ''' </summary>
        Private Function LineBalance_1(lt As (PowerLine, IThreatProfile)) As ConstraintExpression
            Dim line = lt.Item1
            Dim supply As New LinearExpression()
            supply += PowerEntranceCapacity(lt)
            supply += _rencatData.PowerSources.Where(Function(p) p.AssociatedLine Is line).Sum(Function(p) p.GenerationCapacity_kW)
            supply -= NetOutFlow(line, lt.Item2)

            Dim demand As New LinearExpression()
            demand += FacilityPowerStatus(lt)
            demand += CType(lineHasPower(lt), ExpressionTerm) * (line.AdditionalCriticalLoad_kW + line.NonCriticalLoad_kW)
            If line.NonCriticalDisconnectEligible AndAlso line.NonCriticalLoad_kW <> 0 Then
                demand -= CType(lineDisconnected(lt), ExpressionTerm) * line.NonCriticalLoad_kW
            End If
            Return supply >= demand
        End Function

        ''' <summary>
        ''' A line without power passes no power on through its switches.
        ''' </summary>
        Private Function LineBalance_2(lt As (PowerLine, IThreatProfile)) As ConstraintExpression
            Return NetOutFlow(lt.Item1, lt.Item2) <= CType(lineHasPower(lt), ExpressionTerm) * generatorRequired_kW
        End Function

        ''' <summary>
        ''' Hardening is bought once and holds under every threat.
        ''' </summary>
        Private Function LineIsHardenedOnceOnly(line As PowerLine) As ConstraintExpression
            Return CType(lineIsHardened(line), ExpressionTerm) <= 1.0
        End Function

        ''' <summary>
        ''' Power leaves a line end only through a closed switch.
        ''' </summary>
        Private Function LineFlowToggle_1(e As (PowerLine, SimpleSwitch, IThreatProfile)) As ConstraintExpression
            Return CType(outFlow(e), ExpressionTerm) <= CType(isSwitchClosed(e.Item2), ExpressionTerm) * generatorRequired_kW
        End Function

        ''' <summary>
        ''' Flow from Line1 to Line2 only when the flow is marked positive.
        ''' </summary>
        Private Function FlowCapacity_1(st As (SimpleSwitch, IThreatProfile)) As ConstraintExpression
            Return CType(flowAcross(st), ExpressionTerm) <= CType(flowIsPositive(st), ExpressionTerm) * generatorRequired_kW
        End Function

        ''' <summary>
        ''' Flow from Line2 to Line1 only when the flow is not marked positive.
        ''' </summary>
        Private Function FlowCapacity_2(st As (SimpleSwitch, IThreatProfile)) As ConstraintExpression
            Return CType(flowAcross(st), ExpressionTerm) >= CType(flowIsPositive(st), ExpressionTerm) * generatorRequired_kW - generatorRequired_kW
        End Function

        ''' <summary>
        ''' Power leaving the line through one switch is within the line's capacity.
        ''' </summary>
        Private Function LineCapacity(e As (PowerLine, SimpleSwitch, IThreatProfile)) As ConstraintExpression
            Return CType(outFlow(e), ExpressionTerm) <= CapacityOf(e.Item1)
        End Function

        ''' <summary>
        ''' All power the line carries out through its switches is within the line's capacity.
        ''' </summary>
        Private Function GlobalCarryCapacity(e As (PowerLine, SimpleSwitch, IThreatProfile)) As ConstraintExpression
            Dim line = e.Item1
            Dim carried = (From k In outFlow.Keys
                           Where k.Item1 Is line AndAlso k.Item3 Is e.Item3
                           Select CType(outFlow(k), ExpressionTerm)).Sum
            Return carried <= CapacityOf(line)
        End Function

        ''' <summary>
        ''' At most one upgrade is bought, and only on top of the line's current capacity.
        ''' </summary>
        Private Function LineHasOneCapacity(line As PowerLine) As ConstraintExpression
            Dim lowest = lowestUpgradeCapacityFor(line)
            Return (From opt In upgradeCapacitiesFor(line)
                    Where opt <> lowest
                    Select CType(lineHasCapacity(opt), ExpressionTerm)).Sum <= CType(lineHasCapacity(lowest), ExpressionTerm)
        End Function

#End Region

    End Class
End Namespace
