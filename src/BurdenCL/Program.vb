Imports Dravotix.ReNCAT.Burden
Imports Dravotix.ReNCAT.Burden.Json
Imports System.IO

''' <summary>
''' Arguments are positional and consumed in a fixed order: an optional -d pair, then the input
''' path, then the output path. numArgsConsumed carries the position from one step to the next.
''' </summary>
Module Program

    Sub Main(args As String())

        ' If the user requested help, print it and quit.
        If DisplayHelp(args) Then
            Return
        End If

        ' Look for an option to specify an external CSV file containing distance data,
        ' rather than calculating the data from coordinates specified in the model JSON.
        Dim numArgsConsumed = 0
        ' Nothing here means no -d option was given. The option is recognised only before the
        ' input path; placed later, it would be taken as a file name. Errors reading the CSV are
        ' not caught here.
        Dim distances As IDistanceProvider(Of String, String) =
            GetDistanceProvider(args, numArgsConsumed)

        ' If the input file was named on the command line, open it and return the stream.
        ' Otherwise, we want to read JSON input from standard input.
        Dim inputStream As Stream = GetInputStream(args, numArgsConsumed)
        ' Nothing only when a named input file failed to open; the message has already gone to
        ' stderr.
        If inputStream Is Nothing Then
            Return
        End If

        ' Build a burden model and list of facilities/service providers (AKA a scenario)
        ' from the JSON input, then close the input.
        Dim modelAndScenarios = ModelWithStatusReader.BuildFromJson(inputStream)
        ' The output is opened only after the input has been read. An input that fails to open or
        ' parse therefore ends the run before FileMode.Create can truncate an existing output
        ' file.
        inputStream.Dispose()

        Dim model As IBurdenModel(Of String) = modelAndScenarios.Item1
        Dim scenarios As IReadOnlyCollection(Of (String, IFacilityStatusProvider(Of String))) =
            modelAndScenarios.Item2

        ' If the user specified an output file name, create it on success or return on
        ' failure. Otherwise, we write to standard output.
        Dim outputStream As Stream = GetOutputStream(args, numArgsConsumed)
        If outputStream Is Nothing Then
            Return
        End If

        ' Calculate now. Does not matter if we calculate before or after model validation
        Dim burdens As BurdenCalculator(Of String) =
                BurdenCalculator.FromModel(Of String)(model, distances, Nothing)

        ' If the input contains more than one scenario, output an object with
        ' one configuration burden value for each scenario. Otherwise, write
        ' a JSON with configuration burden values and the facility info value
        ' for the single facility/service scenario in the input.
        If scenarios.Count = 1 AndAlso scenarios.First.Item1 = "" Then
            ' Reached only when the sole scenario has an empty name. A single named scenario takes
            ' the Else branch and gets the per-scenario output shape.
            BurdenWriter.WriteConfigurationBurden(outputStream, model, burdens, scenarios.First.Item2)
        Else
            BurdenWriter.WriteConfigurationBurdens(outputStream, model, burdens, scenarios)
        End If

        ' Disposing flushes buffered data to the output file; skipping it could leave the file
        ' short.
        outputStream.Dispose()

    End Sub

    ''' <summary>
    ''' Outputs usage and command-line option information to the console, if and only if
    ''' the user requested it using the -h or --help option.
    ''' </summary>
    ''' <param name="args">Command line arguments</param>
    ''' <returns>True if and only if the user requested help</returns>
    ''' <remarks>
    ''' If help output was requested, then this method returns True, and the caller should
    ''' immediately exit.
    ''' </remarks>
    Private Function DisplayHelp(args As String()) As Boolean

        ' Help is recognised only as the first argument; "-h" anywhere else is treated as a file
        ' name.
        If args.Length > 0 AndAlso (args(0) = "-h" OrElse args(0) = "--help") Then
            Console.WriteLine("BurdenCL Command Line Usage:")
            Console.WriteLine("  BurdenCL [-h|--help] [-d|--distance-csv <distance-filename.csv>] [<input.json>] [<output.json>]")
            Console.WriteLine()
            Console.WriteLine("  Calculates burden values for a set of JSON input, generating results as JSON output")
            Console.WriteLine()
            Console.WriteLine("  Command-Line Options")
            Console.WriteLine("  --------------------")
            Console.WriteLine()
            Console.WriteLine("     -h, --help : Print this command syntax help, then quit.")
            Console.WriteLine("                  If help is printed, the burden calculation won't run.")
            Console.WriteLine()
            Console.WriteLine("     -d, --distance-csv <filename.csv> : Read distances from the specified CSV file.")
            Console.WriteLine("                  If this option is not included, distances are calculated using")
            Console.WriteLine("                  facility and population block coordinates in the input JSON.")
            Console.WriteLine("                  See the description of the CSV file format below.")
            Console.WriteLine()
            Console.WriteLine("     <input.json>: The path to the JSON file holding input data. If not specified,")
            Console.WriteLine("                   input JSON is read from stdin.")
            Console.WriteLine()
            Console.WriteLine("     <output.json>: The path to a file to write the results to in JSON format. If not")
            Console.WriteLine("                    specified, results are printed to stdout. Note that you cannot")
            Console.WriteLine("                    specify an output file unless you also specify an input file.")
            Console.WriteLine()
            Console.WriteLine("  Format of the CSV distance file")
            Console.WriteLine("  -------------------------------")
            Console.WriteLine()
            Console.WriteLine("    Distances are normally calculated as the straight-line distance between a facility")
            Console.WriteLine("    and a population block, using coordinates found in the model input. Alternative")
            Console.WriteLine("    distance calculations can be used by providing a CSV file containing pre-calculated")
            Console.WriteLine("    distances, specified with the ""-d"" command line option. The CSV file must have a")
            Console.WriteLine("    row for each possible pairing of a facility with a population block. Each row must")
            Console.WriteLine("    be in the following format:")
            Console.WriteLine()
            Console.WriteLine("        facility-name,population-block-name,distance")
            Console.WriteLine()
            Console.WriteLine("    Names must match the names found in the ""id"" fields in the input. The file must be")
            Console.WriteLine("    in valid CSV format, with no header row.")
            Console.WriteLine()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' If the user specified a distance file on the command line, read it and return
    ''' an <see cref="IDistanceProvider(Of String, String)" /> representing the data
    ''' found in the file. Otherwise, return Nothing.
    ''' </summary>
    ''' <param name="args">Array of command line arguments</param>
    ''' <param name="numArgsConsumed">A reference to the number of command line arguments
    ''' already consumed</param>
    ''' <returns>A distance provider, or Nothing if no distance file is specified.</returns>
    Private Function GetDistanceProvider(args As String(),
                                         ByRef numArgsConsumed As Integer) _
        As IDistanceProvider(Of String, String)

        ' Both the flag and its value must be present. A trailing "-d" with nothing after it is
        ' not treated as an option and would be opened as the input file.
        If args.Length >= numArgsConsumed + 2 Then
            If args(numArgsConsumed) = "-d" OrElse args(numArgsConsumed) = "--distance-csv" Then
                Dim path As String = args(numArgsConsumed + 1)
                numArgsConsumed += 2
                Return CsvDistanceReader.ReadDistanceCsv(path)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' If the user specified an input file on the command line, open it and return
    ''' an input <see cref="Stream" /> representing the file. Otherwise, return a
    ''' stream representing standard input.
    ''' </summary>
    ''' <param name="args">Array of command line arguments</param>
    ''' <param name="numArgsConsumed">A reference to the number of command line arguments
    ''' already consumed</param>
    ''' <returns>An open stream to read input; Nothing if the input file open failed</returns>
    Private Function GetInputStream(args As String(),
                                    ByRef numArgsConsumed As Integer) As Stream

        If args.Length > numArgsConsumed Then
            Try
                Dim path As String = args(numArgsConsumed)
                ' The count advances before the open is attempted. That is harmless because the
                ' caller stops when Nothing is returned.
                numArgsConsumed += 1
                Return File.OpenRead(path)
            Catch ex As Exception
                ' Errors go to stderr so they never mix with JSON written to stdout.
                Console.Error.WriteLine($"Error reading input: {ex.Message}")
            End Try
            ' Reached only when opening the file threw.
            Return Nothing
        Else
            ' With no positional argument left, input is read from stdin until end of stream.
            Return Console.OpenStandardInput()
        End If
    End Function

    ''' <summary>
    ''' If the user specified an output file name on the command line, create it, 
    ''' and return an output <see cref="Stream" /> representing the file. Otherwise,
    ''' return a stream representing standard output.
    ''' </summary>
    ''' <param name="args">Array of command line arguments.</param>
    ''' <param name="numArgsConsumed">A reference to the number of command line arguments
    ''' already consumed</param>
    ''' <returns>An open output stream for writing; Nothing if the output file could not
    ''' be created or opened</returns>
    Private Function GetOutputStream(args As String(),
                                     ByRef numArgsConsumed As Integer) As Stream

        ' An output path can only follow an input path; a single positional argument is always the
        ' input. Arguments after the output path are ignored.
        If args.Length > numArgsConsumed Then
            Try
                Dim path As String = args(numArgsConsumed)
                numArgsConsumed += 1
                ' FileMode.Create truncates an existing file. FileShare.None keeps other handles
                ' from opening it while results are written.
                Return New FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None)
            Catch ex As Exception
                Console.Error.WriteLine($"Unable to write to output file: {ex.Message}")
            End Try
            Return Nothing
        Else
            Return Console.OpenStandardOutput()
        End If
    End Function

End Module
