' Writes the populationBlocks array, with one object per active row of iPopulationBlocks. The
' centroid columns map to latitude and longitude, and each optional field is passed as a nullable
' value.
Imports DBEngine

Namespace Json
Public Class PopulationBlockWriter

    Public Shared Sub WritePopulationBlocks(writer As EasyJsonWriter, db As DBDataSet)
        Dim rows = DbUtilities.ActiveRows(db.Tables("iPopulationBlocks"))

        writer.WriteStartArray()
        For Each row In rows
            writer.WriteStartObject()
            writer.WriteString("id", row("ID").ToString())
            writer.WriteStringUnlessNull("name", CStr(row("Name")))
            writer.WriteDoubleUnlessNull("latitude", CType(row("CentroidLatitude"), Double?))
            writer.WriteDoubleUnlessNull("longitude", CType(row("CentroidLongitude"), Double?))
            writer.WriteDoubleUnlessNull("attainmentFactor", CType(row("AttainmentFactor"), Double?))
            ' Population goes through the integer variant, so it is written as a whole number
            ' rather than a double.
            writer.WriteIntegerUnlessNull("population", CType(row("Population"), Integer?))
            writer.WriteEndObject()
        Next
        writer.WriteEndArray()
    End Sub

End Class
End Namespace
