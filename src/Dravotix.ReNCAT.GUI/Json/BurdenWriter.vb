' Writes the burden of a facility state as one JSON object: the total burden, a per-service object
' and a per-population-block object, each block holding its own total and per-service burden. The
' services are iterated twice in the same order, so service names appear as keys in both objects.
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Newtonsoft.Json

Namespace Json
''' <summary>
''' Writes burden results
''' </summary>
Friend Class BurdenWriter

    Public Shared Sub WriteBurden(writer As EasyJsonWriter, model As Model.Model, facilityStates As IFacilityServiceContext)
        ' Every later number is computed from this one burden detail, so all figures describe the
        ' same facility states.
        Dim burden = model.AssessmentModel.BurdenDetailProvider.GetBurdenDetail(facilityStates)

        writer.WriteStartObject()

        writer.WriteNumber("overallBurden", burden.CalculateTotalBurden())

        writer.WriteStartObject("overallServiceBurden")
        For Each service In model.Services.ServiceCategories
            writer.WriteNumber(service.Name, burden.CalculateServiceBurden(service))
        Next
        writer.WriteEndObject()

        writer.WriteStartObject("populationBlockBurden")
        For Each block In model.AssessmentModel.PopulationBlocks

            ' The block tag becomes the JSON key, so two blocks whose tags give the same text
            ' would yield duplicate keys.
            writer.WriteStartObject(block.Tag.ToString())
            writer.WriteNumber("overallBurden", burden.CalculateBlockBurden(block))

            writer.WriteStartObject("serviceBurden")
            For Each service In model.Services.ServiceCategories
                writer.WriteNumber(service.Name, burden.CalculateBlockServiceBurden(block, service))
            Next
            writer.WriteEndObject()

            writer.WriteEndObject()
        Next
        writer.WriteEndObject() ' population block burden

        writer.WriteEndObject() ' overall object
    End Sub

End Class
End Namespace
