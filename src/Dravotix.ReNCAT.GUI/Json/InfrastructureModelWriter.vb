' Builds the infrastructure object from the active rows of the database tables. It writes four
' arrays (lines, switches, power sources and facilities), then generator purchase options. It adds
' line upgrade options and a variableEffort object only when their tables have active rows. Each
' per-row writer emits one object with a string id and passes optional columns as nullable values
' to the UnlessNull methods. Facility, upgrade and effort rows turn stored IDs into names through
' Lookups on related tables, so the output carries readable names beside the references.
Imports DBEngine
Imports Newtonsoft.Json

Namespace Json
''' <summary>
''' Writes the facilities and assets to a JSON file.
''' </summary>
Public Class InfrastructureModelWriter

    Public Shared Sub WriteInfrastructure(writer As EasyJsonWriter, db As DBDataSet)
        writer.WriteStartObject()

        ' These four arrays are always written, even when a table has no active rows, in which
        ' case the array is empty.
        writer.WriteStartArray("lines")
        For Each row In DbUtilities.ActiveRows(db.Tables("iPowerLines"))
            WritePowerLine(writer, row)
        Next
        writer.WriteEndArray()

        writer.WriteStartArray("switches")
        For Each row In DbUtilities.ActiveRows(db.Tables("iSimpleSwitches"))
            WriteSwitch(writer, row)
        Next
        writer.WriteEndArray()

        writer.WriteStartArray("powerSources")
        For Each row In DbUtilities.ActiveRows(db.Tables("iPowerSources"))
            WritePowerSource(writer, row)
        Next
        writer.WriteEndArray()

        writer.WriteStartArray("facilities")
        For Each row In DbUtilities.ActiveRows(db.Tables("iFacilities"))
            WriteFacility(writer, row, db)
        Next
        writer.WriteEndArray()

        ' Unlike the sections that follow, generatorPurchaseOptions is written unconditionally.
        writer.WritePropertyName("generatorPurchaseOptions")
        WriteGeneratorPurchaseOptions(writer, db)

        ' When there are no active upgrade rows, the property name is skipped along with the
        ' value, so the key is absent rather than an empty array.
        If DbUtilities.ActiveRows(db.Tables("iPowerLineUpgrades")).Any Then
            writer.WritePropertyName("lineCapacityUpgradeOptions")
            WriteLineCapacityUpgradeOptions(writer, db)
        End If

        ' WritePropertyName is not needed here, because WriteVaryingEffort opens its own named
        ' object.
        If DbUtilities.ActiveRows(db.Tables("iCountVaryingEffort")).Any Then
            WriteVaryingEffort(writer, db)
        End If

        writer.WriteEndObject()
    End Sub

    Public Shared Sub WritePowerLine(writer As EasyJsonWriter, row As DBRow)
        writer.WriteStartObject()
        writer.WriteString("id", row("ID").ToString())
        writer.WriteStringUnlessNull("name", CStr(row("Name")))
        writer.WriteDoubleUnlessNull("nonCriticalLoad_kW", CType(row("NonCriticalLoad"), Double?))
        ' disconnectEligible is converted to a plain Boolean rather than a nullable one, so it is
        ' written on every line object, unlike the optional fields around it.
        writer.WriteBoolean("disconnectEligible", CType(row("DisconnectEligible"), Boolean))
        writer.WriteDecimalUnlessNull("disconnectCost", CType(row("DisconnectCost"), Decimal?))
        writer.WriteDoubleUnlessNull("additionalNonDisconnectedLoad", CType(row("AdditionalLoad"), Double?))
        writer.WriteDecimalUnlessNull("hardenCost", CType(row("HardenCost"), Decimal?))
        writer.WriteStringUnlessNull("hardenedPowerSource", CStr(row("HardenedPowerSource")))
        writer.WriteDoubleUnlessNull("capacity_kW", CType(row("Capacity"), Double?))
        writer.WriteEndObject()
    End Sub

    Public Shared Sub WriteSwitch(writer As EasyJsonWriter, row As DBRow)
        writer.WriteStartObject()
        writer.WriteString("id", row("ID").ToString())
        writer.WriteStringUnlessNull("name", CStr(row("Name")))
        ' A switch refers to the two lines it joins by their stored IDs, which are written as
        ' strings.
        writer.WriteStringUnlessNull("line1", CStr(row("PowerLineID1")))
        writer.WriteStringUnlessNull("line2", CStr(row("PowerLineID2")))
        writer.WriteDecimalUnlessNull("closedCost", CType(row("ClosedCost"), Decimal?))
        writer.WriteDecimalUnlessNull("openCost", CType(row("OpenCost"), Decimal?))
        writer.WriteEndObject()
    End Sub

    Public Shared Sub WritePowerSource(writer As EasyJsonWriter, row As DBRow)
        writer.WriteStartObject()
        writer.WriteString("id", row("ID").ToString())
        writer.WriteStringUnlessNull("name", CStr(row("Name")))
        writer.WriteDoubleUnlessNull("capacity_kW", CType(row("Capacity"), Double?))
        writer.WriteStringUnlessNull("line", CStr(row("PowerLineID")))
        writer.WriteEndObject()
    End Sub

    Public Shared Sub WriteFacility(writer As EasyJsonWriter, row As DBRow, db As DBDataSet)
        writer.WriteStartObject()
        writer.WriteString("id", row("ID").ToString())
        writer.WriteStringUnlessNull("name", CStr(row("Name")))

        ' The category ID is converted with CInt and resolved to its name, so every facility needs
        ' a category that Lookups can find.
        Dim categoryID = CInt(row("FacilityCategoryID"))
        Dim categoryName = CStr(db.Tables("iFacilityCategories").Lookups(categoryID)("Name"))
        writer.WriteString("category", categoryName)

        writer.WriteStringUnlessNull("line", CStr(row("PowerLineID")))
        writer.WriteDoubleUnlessNull("latitude", CType(row("Latitude"), Double?))
        writer.WriteDoubleUnlessNull("longitude", CType(row("Longitude"), Double?))
        writer.WriteDoubleUnlessNull("load_kW", CType(row("Load"), Double?))
        writer.WriteDoubleUnlessNull("zeroDistanceEffort", CType(row("ZeroDistanceEffort"), Double?))
        writer.WriteDoubleUnlessNull("effortPerFoot", CType(row("EffortPerFootDistance"), Double?))
        ' The facility table stores this flag in CanDisconnect, while power lines use
        ' DisconnectEligible. Both are written under the same JSON key.
        writer.WriteBoolean("disconnectEligible", CBool(row("CanDisconnect")))
        writer.WriteDecimalUnlessNull("disconnectCost", CType(row("DisconnectCost"), Decimal?))
        writer.WriteEndObject()
    End Sub

    Public Shared Sub WriteGeneratorPurchaseOptions(writer As EasyJsonWriter, db As DBDataSet)
        writer.WriteStartObject()

        writer.WriteStartArray("discrete")
        For Each generator In DbUtilities.ActiveRows(db.Tables("iDiscreteGenerators"))
            WriteDiscreteGeneratorPurchaseOption(writer, generator)
        Next
        writer.WriteEndArray()

        ' Only the first active continuous generator row supplies the cost per kW, and any further
        ' rows are not read.
        If DbUtilities.ActiveRows(db.Tables("iContinuousGenerators")).Any Then
            Dim firstRow = DbUtilities.ActiveRows(db.Tables("iContinuousGenerators")).First()
            writer.WriteDecimalUnlessNull("continuousCostPer_kW", CType(firstRow("CostPerKw"), Decimal?))
        End If
        writer.WriteEndObject()
    End Sub

    Public Shared Sub WriteDiscreteGeneratorPurchaseOption(writer As EasyJsonWriter, row As DBRow)
        writer.WriteStartObject()
        writer.WriteString("id", row("ID").ToString())
        writer.WriteStringUnlessNull("name", CStr(row("Name")))
        writer.WriteDoubleUnlessNull("capacity_kW", CType(row("Capacity"), Double?))
        writer.WriteDecimalUnlessNull("cost", CType(row("Cost"), Decimal?))
        writer.WriteEndObject()
    End Sub

    Public Shared Sub WriteLineCapacityUpgradeOptions(writer As EasyJsonWriter, db As DBDataSet)
        writer.WriteStartArray()
        For Each upgrade In DbUtilities.ActiveRows(db.Tables("iPowerLineUpgrades"))
            WriteLineCapacityUpgradeOption(writer, upgrade)
        Next
        writer.WriteEndArray()
    End Sub

    Public Shared Sub WriteLineCapacityUpgradeOption(writer As EasyJsonWriter, row As DBRow)
        ' The raw line ID is used twice: written as the line reference and converted with CInt to
        ' find the line row through the upgrade row's own dataset, which supplies lineName.
        Dim lineId = row("PowerLineID")
        Dim line = row.Table.DataSet.Tables("iPowerLines").Lookups(CInt(lineId))

        writer.WriteStartObject()
        writer.WriteString("id", row("ID").ToString())
        writer.WriteString("line", lineId.ToString())
        writer.WriteStringUnlessNull("lineName", CStr(line("Name")))
        writer.WriteDoubleUnlessNull("capacity_kW", CType(row("Capacity"), Double?))
        writer.WriteDecimalUnlessNull("cost", CType(row("UpgradeCost"), Decimal?))
        writer.WriteEndObject()
    End Sub

    Public Shared Sub WriteVaryingEffort(writer As EasyJsonWriter, db As DBDataSet)
        writer.WriteStartObject("variableEffort")

        ' Rows are grouped by facility category ID, and the groups are sorted by that ID. Category
        ' arrays therefore appear in ascending ID order, not in name order.
        Dim rowGroups = DbUtilities.ActiveRows(db.Tables("iCountVaryingEffort")).GroupBy(
            Function(row) CInt(row("FacilityCategoryID")),
            Function(CategoryID, Rows) New With {CategoryID, .CountRows = Rows}).OrderBy(
                Function(c) c.CategoryID)

        For Each rowGroup In rowGroups
            Dim categoryName = CStr(db.Tables("iFacilityCategories").Lookups(rowGroup.CategoryID)("Name"))
            ' Within a category, entries are sorted by FacilityCount ascending. For example,
            ' stored counts 10, 2 and 5 are written as countOrLess 2, 5, then 10.
            Dim groupRows = rowGroup.CountRows.OrderBy(Function(row) CInt(row("FacilityCount")))
            writer.WriteStartArray(categoryName)

            For Each row In groupRows
                writer.WriteStartObject()
                ' These values are converted with CInt and CDbl and written with WriteNumber, so
                ' every effort row must have all three columns filled.
                writer.WriteNumber("countOrLess", CInt(row("FacilityCount")))
                writer.WriteNumber("zeroDistanceEffort", CDbl(row("ZeroDistanceEffort")))
                writer.WriteNumber("effortPerFoot", CDbl(row("EffortPerFootDistance")))

                writer.WriteEndObject()
            Next

            writer.WriteEndArray()

        Next
        writer.WriteEndObject()
    End Sub

End Class
End Namespace
