Imports CsvHelper
Imports System.Globalization
Imports System.IO
Imports Dravotix.ReNCAT.Burden

Public Class CsvDistanceReader

    ''' <summary>
    ''' Reads distances from a CSV file and returns an
    ''' <see cref="IDistanceProvider(Of String, String)" />
    ''' representing the distances. Each line of the CSV file should have
    ''' the following content:
    ''' <code>
    ''' facility-name,population-block-name,distance
    ''' </code>
    ''' </summary>
    ''' <param name="path">The file to read the CSV data from</param>
    ''' <returns>An <see cref="IDistanceProvider(Of String, String)" /> 
    ''' containing the data from the file.</returns>
    ''' <remarks>
    ''' The names of the facility and population block in the file are the
    ''' names as they appear in the ID property of the respective items
    ''' in the input JSON file.
    ''' </remarks>
    Public Shared Function ReadDistanceCsv(path As String) _
        As IDistanceProvider(Of String, String)

        Dim result As New LookupDistanceProvider(Of String, String)

        ' InvariantCulture makes distances parse with '.' as the decimal separator whatever the
        ' machine locale.
        Using reader As New StreamReader(path), csv As New CsvReader(reader, CultureInfo.InvariantCulture, False)
            ' Every row is read as data, with no header handling, so a header line in the file
            ' would be treated as a facility/block pair.
            Do While csv.Read
                Dim facility As String = csv.GetField(0)
                Dim block As String = csv.GetField(1)
                ' A non-numeric third field throws, which ends the whole read rather than skipping
                ' the row.
                Dim distance As Double = csv.GetField(Of Double)(2)
                result.SetDistance(facility, block, distance)
            Loop
        End Using

        Return result
    End Function

End Class
