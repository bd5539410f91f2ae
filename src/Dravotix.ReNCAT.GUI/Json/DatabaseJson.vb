' Serializes the database, and any results, into one JSON object through a chain of three
' WriteAllRencatData overloads. The stream overload wraps the stream in a UTF-8 StreamWriter, the
' TextWriter overload wraps that in an EasyJsonWriter, and the last overload writes the top-level
' sections in a fixed order. Each section is handed to its own writer class, which writes the
' value after the property name set here.
Imports System.IO
Imports System.Text
Imports DBEngine
Imports Newtonsoft.Json

Namespace Json
''' <summary>
''' Provides methods for saving a ReNCAT DB to a JSON file.
''' </summary>
Public Class RencatJsonWriter

    Public Shared Sub WriteAllRencatData(stream As Stream, db As DBDataSet, results As Results.ResultsSet)
        ' The encoding writes no byte-order mark and throws on invalid characters instead of
        ' replacing them. leaveOpen keeps the caller's stream open when the StreamWriter is
        ' disposed at the end of the Using block.
        Using writer = New StreamWriter(stream, New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True),
                                        bufferSize:=1024, leaveOpen:=True)
            WriteAllRencatData(writer, db, results)
        End Using
    End Sub

    Public Shared Sub WriteAllRencatData(destination As TextWriter, db As DBDataSet, results As Results.ResultsSet)
        Using writer = New EasyJsonWriter(destination)
            WriteAllRencatData(writer, db, results)
        End Using
    End Sub

    Public Shared Sub WriteAllRencatData(writer As EasyJsonWriter, db As DBDataSet, results As Results.ResultsSet)
        writer.WriteStartObject()
        writer.WritePropertyName("fileMetadata")
        MetadataWriter.WriteFileMetadata(writer)
        writer.WritePropertyName("infrastructure")
        InfrastructureModelWriter.WriteInfrastructure(writer, db)
        writer.WritePropertyName("serviceModel")
        ServiceModelWriter.WriteServiceModel(writer, db)
        writer.WritePropertyName("populationBlocks")
        PopulationBlockWriter.WritePopulationBlocks(writer, db)
        writer.WritePropertyName("threats")
        ThreatWriter.WriteThreats(writer, db)

        ' The gridConfigurations property is left out entirely when results is Nothing or
        ' HasResults is False.
        If results IsNot Nothing AndAlso results.HasResults Then
            writer.WritePropertyName("gridConfigurations")
            ResultsWriter.WriteResults(writer, db, results)
        End If

        writer.WriteEndObject()
    End Sub
End Class

''' <summary>
''' This is a StreamWriter subclass with the same constructor arguments, and its Dispose override
''' passes straight to the base class.
''' </summary>
Friend Class MyTextWriterWrapper
    Inherits StreamWriter

    Public Sub New(stream As Stream, encoding As Encoding, buffersize As Integer, leaveOpen As Boolean)
        MyBase.New(stream, encoding, buffersize, leaveOpen)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

End Class

Friend Class ResultsWriter

    Public Shared Sub WriteResults(writer As EasyJsonWriter, db As DBDataSet, results As Results.ResultsSet)
        writer.WriteStartArray()

        ' Each design is paired with its zero-based position in AllDesigns, and that position is
        ' passed to SolutionWriter. For example, the third design gets index 2.
        Dim solutionsWithIndices = results.AllDesigns.Select(Function(sol As Results.Solution, i As Integer) (sol, i))
        For Each solutionWithIndex In solutionsWithIndices
            SolutionWriter.WriteSolution(writer, db, results.Model, solutionWithIndex.Item1, solutionWithIndex.Item2)
        Next

        writer.WriteEndArray()
    End Sub

End Class
End Namespace
