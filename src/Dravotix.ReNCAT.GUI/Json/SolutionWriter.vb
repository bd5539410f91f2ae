' Serializes one solution as a JSON object with its id, cost, burden, powered subgrids, switch
' states and any line capacity upgrades. Every section is read from the solution's base grid.
' WriteSolution opens and closes the object and calls the private writers in turn; each writer
' emits one complete object, so they must be called between the array start and end calls.
' Generator names are looked up by tag in the iDiscreteGenerators table of the data set.
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Results
Imports Newtonsoft.Json

Namespace Json
''' <summary>
''' Writes the applied solution of the given ReNCAT model to an EasyJsonWriter object.
''' </summary>
Public Class SolutionWriter

    ''' <summary>
    ''' Writes the given solution as a JSON object
    ''' </summary>
    ''' <param name="writer">EasyJsonWriter to write the solution to</param>
    ''' <param name="db">Data set holding the model's input tables</param>
    Public Shared Sub WriteSolution(writer As EasyJsonWriter, db As DBEngine.DBDataSet, model As Model.Model, solution As Solution, solutionIndex As Integer)
        writer.WriteStartObject()

        ' The id is written as text, while the name repeats the index, e.g. index 3 gives id "3"
        ' and name "Solution 3".
        writer.WriteString("id", solutionIndex.ToString())
        writer.WriteString("name", $"Solution {solutionIndex}")

        writer.WriteNumber("totalCost", solution.Cost)

        writer.WritePropertyName("burden")
        ' WriteBurden starts its own object, which becomes the value of the "burden" property
        ' written just above.
        BurdenWriter.WriteBurden(writer, model, solution.MultiGrid.BaseGrid)

        writer.WriteStartArray("poweredSubgrids")
        For Each subgrid In solution.MultiGrid.BaseGrid.SubGrids
            WriteSubGrid(writer, db, subgrid)
        Next
        writer.WriteEndArray()

        writer.WriteStartArray("switches")
        For Each switch In solution.MultiGrid.BaseGrid.AllSwitches
            WriteSwitchState(writer, switch, solution.MultiGrid.BaseGrid.IsSwitchClosed(switch))
        Next
        writer.WriteEndArray()

        ' The whole property is left out when there are no upgrades, rather than written as an
        ' empty array.
        If solution.MultiGrid.BaseGrid.AllLineCapacityUpgrades.Any() Then
            writer.WriteStartArray("lineCapacityUpgrades")
            For Each upgrade In solution.MultiGrid.BaseGrid.AllLineCapacityUpgrades
                WriteLineCapacityUpgrade(writer, upgrade)
            Next
            writer.WriteEndArray()
        End If
        writer.WriteEndObject()
    End Sub

    Private Shared Sub WriteSubGrid(writer As EasyJsonWriter, db As DBEngine.DBDataSet, subgrid As ReNCAT.Grid.ISubGrid)
        writer.WriteStartObject()

        writer.WriteStartArray("powerLines")
        For Each line In subgrid.PowerLines
            writer.WriteValue(line.Tag.ToString())
        Next
        writer.WriteEndArray()

        writer.WriteStartObject("facilities")

        writer.WriteStartArray("powered")
        For Each fac In subgrid.PoweredFacilities
            writer.WriteValue(fac.Tag.ToString())
        Next
        writer.WriteEndArray()

        writer.WriteStartArray("unpowered")
        For Each fac In subgrid.UnpoweredFacilities
            writer.WriteValue(fac.Tag.ToString())
        Next
        writer.WriteEndArray()

        writer.WriteEndObject() ' end facilities object

        writer.WriteNumber("effectiveLoad_kW", subgrid.EffectiveLoad_kW)
        writer.WriteNumber("criticalLoad_kW", subgrid.CriticalLoad_kW)
        writer.WriteNumber("nonCriticalDisconnectCost", subgrid.CostToDisconnectNonCriticalLineLoads)
        writer.WriteNumber("facilityDisconnectCost", subgrid.CostToDisconnectFacilityLoads)

        ' The tag of each purchased generator is used as the row key in this table to find its
        ' name.
        Dim generatorTable As DBEngine.DBTable = db.Tables("iDiscreteGenerators")
        Dim newGensCost As Decimal = 0.0D
        Dim newGenCapacity As Double = 0.0

        If subgrid.NewlyAddedGenerators.Any() Then
            writer.WriteStartArray("purchasedGenerators")
            For Each pair In subgrid.NewlyAddedGenerators
                ' Item1 is the generator option and Item2 the number bought; the tag must convert
                ' to Integer.
                Dim genId As Integer = CInt(pair.Item1.Tag)
                Dim genRow = generatorTable.Lookups(genId)
                writer.WriteStartObject()
                writer.WriteString("id", genId.ToString())
                writer.WriteStringUnlessNull("name", CType(genRow("Name"), String))
                writer.WriteNumber("quantity", pair.Item2)
                writer.WriteEndObject()

                ' Totals are weighted by quantity, e.g. two generators costing 500 with 100 kW
                ' capacity each add 1000 to the cost and 200 kW to the capacity.
                newGensCost += pair.Item1.Cost * pair.Item2
                newGenCapacity += pair.Item1.GenerationCapacity * pair.Item2
            Next
            writer.WriteEndArray()
        End If

        ' Both totals are written even when nothing was bought, in which case they are zero.
        writer.WriteNumber("newGenerationCapacity", newGenCapacity)
        writer.WriteNumber("newGenerationCost", newGensCost)

        writer.WriteEndObject()
    End Sub

    Private Shared Sub WriteSwitchState(writer As EasyJsonWriter, switch As SimpleSwitch, switchIsClosed As Boolean)
        writer.WriteStartObject()

        ' The tag is converted to Integer first, then to its text form.
        writer.WriteString("id", CType(CInt(switch.Tag), String))
        writer.WriteStringUnlessNull("name", switch.Name)
        writer.WriteString("state", If(switchIsClosed, "Closed", "Open"))
        ' The reported cost follows the state, so a closed switch reports CostWhenClosed and an
        ' open one CostWhenOpen.
        writer.WriteNumber("cost", If(switchIsClosed, switch.CostWhenClosed, switch.CostWhenOpen))

        writer.WriteEndObject()
    End Sub

    Private Shared Sub WriteLineCapacityUpgrade(writer As EasyJsonWriter, upgrade As LineUpgradeOption)
        Dim line = upgrade.Line

        writer.WriteStartObject()

        ' The null-conditional call gives Nothing when the upgrade has no tag, and that Nothing is
        ' passed on.
        writer.WriteStringUnlessNull("upgradeOption", upgrade.Tag?.ToString)
        writer.WriteString("line", CType(line.Tag, String))
        writer.WriteStringUnlessNull("lineName", line.Name)
        ' The capacity is written as a string, unlike the cost, which is written as a number.
        writer.WriteString("capacity_kW", CType(upgrade.Capacity, String))
        writer.WriteNumber("cost", upgrade.Cost)

        writer.WriteEndObject()
    End Sub

End Class
End Namespace
