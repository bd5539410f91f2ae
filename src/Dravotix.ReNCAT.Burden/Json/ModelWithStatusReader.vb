Imports System.IO
Imports System.Text
Imports Dravotix.MADS.GeoCoordinates
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Json
''' <summary>
''' Reads the "ReNCAT Model" JSON that the main window's File > Export writes, and builds from it a
''' burden model keyed by the "id" strings of the file, with its facility-status scenarios.
''' </summary>
''' <remarks>
''' Each entry of "gridConfigurations" is one scenario, named by its "name" (its "id" when it has
''' none): facilities listed as powered in its powered subgrids are in service (factor 1), all
''' others are not (factor 0). A file without grid configurations holds a single unnamed scenario
''' with every facility in service. Variable effort is not part of the burden model and is not
''' read.
''' </remarks>
Public Class ModelWithStatusReader

    ''' <summary>
    ''' Reads the whole stream into one JObject first, then fills a JsonBurdenModel section by
    ''' section (facilities, services, population blocks) and builds one status provider per
    ''' scenario. Returns the model with the scenarios in file order. Each object is keyed by its
    ''' "id" string. A repeated id is added to the id list again, while the dictionaries keep the
    ''' later entry's values.
    ''' </summary>
    Public Shared Function BuildFromJson(stream As Stream) As (IBurdenModel(Of String), IReadOnlyCollection(Of (String, IFacilityStatusProvider(Of String))))
        Dim root As JObject
        ' leaveOpen: the caller disposes the stream it passed.
        Using reader As New StreamReader(stream, Encoding.UTF8, True, 1024, True),
              json As New JsonTextReader(reader) With {.DateParseHandling = DateParseHandling.None}
            ' DateParseHandling.None keeps date-like strings as plain strings. Without it, an id
            ' or name that looks like a date would be parsed as a date and read back by Value(Of
            ' String) in another format.
            root = JObject.Load(json)
        End Using

        Dim model As New JsonBurdenModel()

        ' Each facility entry must be a JSON object, because the loop casts every element to
        ' JObject.
        For Each facility As JObject In root("infrastructure")("facilities")
            Dim id = facility.Value(Of String)("id")
            model.FacilityIds.Add(id)
            model.FacilityCategory(id) = facility.Value(Of String)("category")
            model.FacilityCoordinates(id) = New GeoCoordinate(facility.Value(Of Double)("latitude"), facility.Value(Of Double)("longitude"))
            model.ZeroDistanceEffort(id) = facility.Value(Of Double)("zeroDistanceEffort")
            model.EffortPerFoot(id) = facility.Value(Of Double)("effortPerFoot")
        Next

        ' serviceLevels is {service: {facility category: level}}; a pair not listed has level 0.
        Dim serviceModel = root("serviceModel")
        For Each service As JProperty In serviceModel("serviceLevels")
            model.Services.Add(service.Name)
            For Each level As JProperty In service.Value
                ' The key is (facility category, service), the same order that GetServiceLevel
                ' takes. For example, {"Water": {"Hospital": 0.5}} stores
                ' ServiceLevels(("Hospital", "Water")) = 0.5.
                model.ServiceLevels((level.Name, service.Name)) = CDbl(level.Value)
            Next
        Next
        ' Only weights other than 1 are exported.
        If serviceModel("scalingFactors") IsNot Nothing Then
            ' A service not listed here keeps weight 1, which GetServiceWeight supplies when the
            ' lookup fails.
            For Each weight As JProperty In serviceModel("scalingFactors")
                model.ServiceWeights(weight.Name) = CDbl(weight.Value)
            Next
        End If

        ' A block's population is stored separately from its attainment factor; GetBlockWeight
        ' returns the population.
        For Each block As JObject In root("populationBlocks")
            Dim id = block.Value(Of String)("id")
            model.BlockIds.Add(id)
            model.BlockCentroid(id) = New GeoCoordinate(block.Value(Of Double)("latitude"), block.Value(Of Double)("longitude"))
            model.BlockAttainment(id) = block.Value(Of Double)("attainmentFactor")
            model.BlockPopulation(id) = block.Value(Of Double)("population")
        Next

        Dim scenarios As New List(Of (String, IFacilityStatusProvider(Of String)))
        If root("gridConfigurations") Is Nothing Then
            ' The single scenario without grid configurations has the empty string as its name.
            scenarios.Add(("", New BlueSkyFacilityStatusProvider(Of String)()))
        Else
            For Each configuration As JObject In root("gridConfigurations")
                Dim status As New PoweredFacilityStatusProvider()
                ' A configuration without "poweredSubgrids", or a subgrid without
                ' "facilities"/"powered", counts as powering nothing, so every facility in that
                ' scenario gets factor 0.
                For Each subgrid As JObject In If(configuration("poweredSubgrids"), New JArray())
                    For Each facility In If(subgrid("facilities")?("powered"), New JArray())
                        ' Ids are collected into a HashSet, so a facility listed as powered in
                        ' several subgrids is counted once.
                        status.Powered.Add(CStr(facility))
                    Next
                Next
                ' The scenario name falls back to the configuration's "id" when "name" is missing.
                scenarios.Add((If(configuration.Value(Of String)("name"), configuration.Value(Of String)("id")), status))
            Next
        End If

        Return (model, scenarios)
    End Function

    ''' <summary>
    ''' Scaling factor 1 for the facilities a grid configuration powers, 0 for all others.
    ''' </summary>
    Private Class PoweredFacilityStatusProvider
        Implements IFacilityStatusProvider(Of String)

        ''' <summary>
        ''' Filled by BuildFromJson before the provider is returned. Matching is by exact,
        ''' case-sensitive id string.
        ''' </summary>
        Public ReadOnly Powered As New HashSet(Of String)

        Public Function FacilityServiceScalingFactor(facility As String) As Double Implements IFacilityStatusProvider(Of String).FacilityServiceScalingFactor
            ' Lookup is all-or-nothing: a facility is either fully in service (1) or out of
            ' service (0), with no partial factor.
            Return If(Powered.Contains(facility), 1, 0)
        End Function
    End Class

    ''' <summary>
    ''' The model read from the file. A block's weight is its population.
    ''' </summary>
    Private Class JsonBurdenModel
        Implements IBurdenModel(Of String)

        ''' <summary>
        ''' Facility and block ids keep file order in the lists. The dictionaries below map each id
        ''' to that object's values.
        ''' </summary>
        Public ReadOnly FacilityIds As New List(Of String)
        Public ReadOnly FacilityCategory As New Dictionary(Of String, String)
        Public ReadOnly FacilityCoordinates As New Dictionary(Of String, GeoCoordinate)
        Public ReadOnly ZeroDistanceEffort As New Dictionary(Of String, Double)
        Public ReadOnly EffortPerFoot As New Dictionary(Of String, Double)
        Public ReadOnly Services As New List(Of String)
        ''' <summary>
        ''' Keyed by (facility category, service). A pair missing from the file has no entry and
        ''' reads as level 0.
        ''' </summary>
        Public ReadOnly ServiceLevels As New Dictionary(Of (String, String), Double)
        Public ReadOnly ServiceWeights As New Dictionary(Of String, Double)
        Public ReadOnly BlockIds As New List(Of String)
        Public ReadOnly BlockCentroid As New Dictionary(Of String, GeoCoordinate)
        Public ReadOnly BlockAttainment As New Dictionary(Of String, Double)
        Public ReadOnly BlockPopulation As New Dictionary(Of String, Double)

        Public ReadOnly Property Facilities As IEnumerable(Of String) Implements IBurdenModel(Of String).Facilities
            Get
                Return FacilityIds
            End Get
        End Property

        Public ReadOnly Property FacilityCategories As IEnumerable(Of String) Implements IBurdenModel(Of String).FacilityCategories
            Get
                ' Several facilities share a category, so the category list is the distinct set of
                ' the stored values.
                Return FacilityCategory.Values.Distinct()
            End Get
        End Property

        Public ReadOnly Property PopulationBlocks As IEnumerable(Of String) Implements IBurdenModel(Of String).PopulationBlocks
            Get
                Return BlockIds
            End Get
        End Property

        Public ReadOnly Property ServiceCategories As IEnumerable(Of String) Implements IBurdenModel(Of String).ServiceCategories
            Get
                Return Services
            End Get
        End Property

        Public Function GetFacilityCoordinates(facility As String) As GeoCoordinate Implements IBurdenModel(Of String).GetFacilityCoordinates
            ' An id that was not in the file throws KeyNotFoundException, as do the other
            ' dictionary-backed getters.
            Return FacilityCoordinates(facility)
        End Function

        Public Function GetZeroDistanceEffort(facility As String) As Double Implements IBurdenModel(Of String).GetZeroDistanceEffort
            Return ZeroDistanceEffort(facility)
        End Function

        Public Function GetDistanceEffortPerFoot(facility As String) As Double Implements IBurdenModel(Of String).GetDistanceEffortPerFoot
            Return EffortPerFoot(facility)
        End Function

        Public Function GetFacilityCategory(facility As String) As String Implements IBurdenModel(Of String).GetFacilityCategory
            Return FacilityCategory(facility)
        End Function

        Public Function GetBlockWeight(block As String) As Double Implements IBurdenModel(Of String).GetBlockWeight
            Return BlockPopulation(block)
        End Function

        Public Function GetBlockCentroid(block As String) As GeoCoordinate Implements IBurdenModel(Of String).GetBlockCentroid
            Return BlockCentroid(block)
        End Function

        Public Function GetBlockAttainmentFactor(block As String) As Double Implements IBurdenModel(Of String).GetBlockAttainmentFactor
            Return BlockAttainment(block)
        End Function

        Public Function GetServiceLevel(facilityType As String, serviceType As String) As Double Implements IBurdenModel(Of String).GetServiceLevel
            Dim level As Double
            ' Falls back to 0.0 for a category/service pair the file did not list.
            Return If(ServiceLevels.TryGetValue((facilityType, serviceType), level), level, 0.0)
        End Function

        Public Function GetServiceWeight(serviceType As String) As Double Implements IBurdenModel(Of String).GetServiceWeight
            Dim weight As Double
            ' Falls back to 1.0 because the file exports only weights other than 1.
            Return If(ServiceWeights.TryGetValue(serviceType, weight), weight, 1.0)
        End Function
    End Class

End Class
End Namespace
