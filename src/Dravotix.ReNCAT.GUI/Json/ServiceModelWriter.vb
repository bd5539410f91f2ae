' Writes the serviceModel object in two parts. serviceLevels maps each service name to an object
' of facility category names and their positive benefit levels. scalingFactors lists the services
' whose weight is not 1, and the object is left out when there are none.
Imports DBEngine
Imports Newtonsoft.Json

Namespace Json
''' <summary>
''' Save the service model to a JSON file.
''' </summary>
Public Class ServiceModelWriter

#Region "JSON Output"

    Public Shared Sub WriteServiceModel(writer As EasyJsonWriter, db As DBDataSet)
        writer.WriteStartObject()

        Dim serviceTable = db.Tables("iFacilityServices")
        Dim facilityCategoryTable = db.Tables("iFacilityCategories")
        ' Benefit rows with a level of zero or less are dropped before grouping, so a service with
        ' no positive level gets no entry at all. The groups keep the order in which each service
        ' ID first appears.
        Dim benefitRowsByService = DbUtilities.ActiveRows(db.Tables("iBenefitMap")).
            Where(Function(row) CDbl(row("BenefitLevel")) > 0).
            GroupBy(Function(row) CInt(row("ServiceID")), Function(ServiceID, Rows) New With {ServiceID, Rows})

        writer.WriteStartObject("serviceLevels")

        For Each serviceGroup In benefitRowsByService
            Dim serviceName = CStr(serviceTable.Lookups(serviceGroup.ServiceID)("Name"))
            writer.WriteStartObject(serviceName)
            For Each row In serviceGroup.Rows
                Dim categoryName = CStr(facilityCategoryTable.Lookups(CInt(row("FacilityCategoryID")))("Name"))
                writer.WriteNumber(categoryName, CDbl(row("BenefitLevel")))
            Next
            writer.WriteEndObject()
        Next
        writer.WriteEndObject()

        ' A weight of 1 is treated as the default and not written. For example, weights of 1, 0.5
        ' and 2 produce two entries.
        Dim serviceWeights = DbUtilities.ActiveRows(serviceTable).Where(Function(row) row("Weight") IsNot Nothing AndAlso CDbl(row("Weight")) <> 1)
        If serviceWeights.Any Then
            writer.WriteStartObject("scalingFactors")
            For Each row In serviceWeights
                writer.WriteNumber(CStr(row("Name")), CDbl(row("Weight")))
            Next
            writer.WriteEndObject()
        End If

        writer.WriteEndObject()
    End Sub

#End Region

End Class
End Namespace
