Imports System.IO
Imports Newtonsoft.Json.Linq

''' <summary>
''' Runs BurdenCL's Main on small "ReNCAT Model" exports. Facilities and blocks share one point,
''' so without -d every distance is 0 and a facility's effort is its zeroDistanceEffort. Burden of
''' a block and service = population * weight / (attainment * sum over powered facilities of
''' level / effort).
''' </summary>
Public Class ProgramTests

    Private Shared Function ModelJson(facilities As String, blocks As String, Optional configurations As String = Nothing) As String
        Return "{""fileMetadata"":{""schemaName"":""ReNCAT Model"",""schemaVersion"":""1.0.0""}," &
               "  ""infrastructure"":{""lines"":[],""switches"":[],""powerSources"":[],""facilities"":[" & facilities & "]}," &
               "  ""serviceModel"":{""serviceLevels"":{""Food"":{""Store"":2}}}," &
               "  ""populationBlocks"":[" & blocks & "],""threats"":{}" &
               If(configurations Is Nothing, "", ",""gridConfigurations"":[" & configurations & "]") & "}"
    End Function

    Private Shared Function Facility(id As String, zeroDistanceEffort As Double, effortPerFoot As Double) As String
        Return FormattableString.Invariant($"{{""id"":""{id}"",""category"":""Store"",""latitude"":35,""longitude"":-106,""zeroDistanceEffort"":{zeroDistanceEffort},""effortPerFoot"":{effortPerFoot}}}")
    End Function

    Private Shared Function Block(id As String, attainment As Double, population As Integer) As String
        Return FormattableString.Invariant($"{{""id"":""{id}"",""latitude"":35,""longitude"":-106,""attainmentFactor"":{attainment},""population"":{population}}}")
    End Function

    Private Shared Function Configuration(name As String, ParamArray powered As String()) As String
        Return $"{{""id"":""{name}"",""name"":""{name}"",""poweredSubgrids"":[{{""facilities"":{{""powered"":[""{String.Join(""",""", powered)}""],""unpowered"":[]}}}}]}}"
    End Function

    ''' <summary>Writes the model to a temporary file, runs Main with the options, returns the output.</summary>
    Private Shared Function Run(json As String, ParamArray options As String()) As JObject
        Dim input = Path.GetTempFileName()
        Dim output = Path.GetTempFileName()
        Try
            File.WriteAllText(input, json)
            Global.BurdenCL.Program.Main(options.Concat({input, output}).ToArray())
            Return JObject.Parse(File.ReadAllText(output))
        Finally
            File.Delete(input)
            File.Delete(output)
        End Try
    End Function

    <Fact>
    Public Sub TwoGridConfigurationsGiveOneBurdenPerNamedScenario()
        ' Store levels 2/10 and 2/5. Block 10: population 10, attainment 1; block 20: population 20,
        ' attainment 0.5. Both on: 10 / 0.6 + 20 / (0.5 * 0.6) = 83.33; only "1": 10 / 0.2 + 20 / 0.1 = 250.
        Dim result = Run(ModelJson(Facility("1", 10, 0) & "," & Facility("2", 5, 0),
                                   Block("10", 1, 10) & "," & Block("20", 0.5, 20),
                                   Configuration("Both", "1", "2") & "," & Configuration("Only one", "1")))

        Assert.Equal(250 / 3, CDbl(result("Both")("overallBurden")), 9)
        Assert.Equal(250, CDbl(result("Only one")("overallBurden")), 9)
        Assert.Equal(250, CDbl(result("Only one")("overallServiceBurden")("Food")), 9)
        ' Per person: 200 / 20.
        Assert.Equal(10, CDbl(result("Only one")("populationBlockBurden")("20")("overallBurden")), 9)
    End Sub

    <Fact>
    Public Sub DistanceCsvReplacesCoordinateDistances()
        ' One facility, effort 10 + 0.01 per foot, alone in an export without configurations (one
        ' unnamed scenario, all in service). Coordinates give 0 ft: burden 10 * 10 / 2 = 50; the CSV
        ' gives 1000 ft: 10 * 20 / 2 = 100.
        Dim json = ModelJson(Facility("F", 10, 0.01), Block("B", 1, 10))
        Dim csv = Path.GetTempFileName()
        Try
            File.WriteAllText(csv, "F,B,1000" & vbLf)
            Assert.Equal(50, CDbl(Run(json)("overallBurden")), 9)
            Dim result = Run(json, "-d", csv)
            Assert.Equal(100, CDbl(result("overallBurden")), 9)
            Assert.Equal(1, CDbl(result("facilities")("F")))
        Finally
            File.Delete(csv)
        End Try
    End Sub

End Class
