Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Namespace Json
''' <summary>
''' Writes burden results as JSON. Each configuration's burden is an object
''' {overallBurden, overallServiceBurden {service: value},
''' populationBlockBurden {block: {overallBurden, serviceBurden {service: value}}}}.
''' </summary>
Public Class BurdenWriter

    ''' <summary>
    ''' Writes the burden of the single scenario, followed by "facilities": the service scaling
    ''' factor of each facility in that scenario.
    ''' </summary>
    Public Shared Sub WriteConfigurationBurden(stream As Stream, model As IBurdenModel(Of String), burdens As BurdenCalculator(Of String), facilities As IFacilityStatusProvider(Of String))
        Using writer = CreateWriter(stream)
            writer.WriteStartObject()
            WriteBurdenProperties(writer, model, burdens.GetBurdenDetail(facilities))

            writer.WritePropertyName("facilities")
            writer.WriteStartObject()
            For Each facility In model.Facilities
                writer.WritePropertyName(facility)
                writer.WriteValue(facilities.FacilityServiceScalingFactor(facility))
            Next
            writer.WriteEndObject()

            writer.WriteEndObject()
        End Using
    End Sub

    ''' <summary>
    ''' Writes one object with a burden object for each scenario, keyed by the scenario's name.
    ''' </summary>
    Public Shared Sub WriteConfigurationBurdens(stream As Stream, model As IBurdenModel(Of String), burdens As BurdenCalculator(Of String), scenarios As IReadOnlyCollection(Of (String, IFacilityStatusProvider(Of String))))
        Using writer = CreateWriter(stream)
            writer.WriteStartObject()
            For Each scenario In scenarios
                writer.WritePropertyName(scenario.Item1)
                writer.WriteStartObject()
                WriteBurdenProperties(writer, model, burdens.GetBurdenDetail(scenario.Item2))
                writer.WriteEndObject()
            Next
            writer.WriteEndObject()
        End Using
    End Sub

    ''' <summary>
    ''' UTF-8 without a byte-order mark; the caller's stream stays open, and disposing the writer
    ''' flushes it.
    ''' </summary>
    Private Shared Function CreateWriter(stream As Stream) As JsonTextWriter
        Dim text As New StreamWriter(stream, New UTF8Encoding(False), 1024, True)
        Return New JsonTextWriter(text) With {.Formatting = Formatting.Indented}
    End Function

    Private Shared Sub WriteBurdenProperties(writer As JsonWriter, model As IBurdenModel(Of String), burden As BurdenDetail(Of String, String))
        writer.WritePropertyName("overallBurden")
        writer.WriteValue(burden.CalculateTotalBurden())

        writer.WritePropertyName("overallServiceBurden")
        writer.WriteStartObject()
        For Each service In model.ServiceCategories
            writer.WritePropertyName(service)
            writer.WriteValue(burden.CalculateServiceBurden(service))
        Next
        writer.WriteEndObject()

        writer.WritePropertyName("populationBlockBurden")
        writer.WriteStartObject()
        For Each block In model.PopulationBlocks
            writer.WritePropertyName(block)
            writer.WriteStartObject()
            writer.WritePropertyName("overallBurden")
            writer.WriteValue(burden.CalculateBlockBurden(block))
            writer.WritePropertyName("serviceBurden")
            writer.WriteStartObject()
            For Each service In model.ServiceCategories
                writer.WritePropertyName(service)
                writer.WriteValue(burden.CalculateBlockServiceBurden(block, service))
            Next
            writer.WriteEndObject()
            writer.WriteEndObject()
        Next
        writer.WriteEndObject()
    End Sub

End Class
End Namespace
