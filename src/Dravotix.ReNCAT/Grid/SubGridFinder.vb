Namespace Grid
Friend Class SubGridFinder
    ' Class that handles finding subgrids

    ''' <summary>
    ''' Finds the subgrids of all powered lines in the grid.  Automatically creates the subgrids and adds the lines
    ''' </summary>
    Public Shared Function FindPoweredSubgrids(grid As Grid) As IReadOnlyCollection(Of SubGrid)
        ' A line is marked here once it is placed in a subgrid, so each powered line ends up in
        ' exactly one subgrid.
        Dim visitedLines As New HashSet(Of Model.PowerLine)
        Dim linesLeftToCheck As New HashSet(Of Model.PowerLine)

        ' For all lines with power
        For Each line In grid.LinesWithPower
            If visitedLines.Add(line) Then

                ' Create a new subgrid
                Dim newSubgrid As New SubGrid(grid)

                ' Add the line to the ones left to check
                linesLeftToCheck.Add(line)
                ' Flood fill: the subgrid grows through connected powered lines until none are
                ' left unvisited.
                While linesLeftToCheck.Any
                    ' Take a line off the list and connect it to the subgrid
                    Dim currentLine = linesLeftToCheck.First
                    linesLeftToCheck.Remove(currentLine)
                    newSubgrid.AddPowerLine(currentLine)

                    ' For all lines connected to the current line,
                    For Each connectedLine In grid.LinesConnectedToLine(currentLine)
                        ' A line is marked when it is queued, not when it is processed, so it is
                        ' never queued twice. Unpowered neighbours are not followed, which splits
                        ' the grid at them.
                        If grid.LineHasPower(connectedLine) AndAlso visitedLines.Add(connectedLine) Then
                            ' Add that line to the ones left to check if it has not been encountered yet
                            linesLeftToCheck.Add(connectedLine)
                        End If
                    Next
                End While

                ' Add the subgrid to the grid
                grid.AddSubGrid(newSubgrid)
            End If
        Next

        ' Return the value of the stored subgrids
        Return grid.SubGrids
    End Function
End Class
End Namespace
