Imports dbu = Dravotix.ReNCAT.GUI.DbUtilities

''' <summary>
''' A facility state provider that is linked to the state of a DBSolutionData instance.
''' </summary>
Friend Class DBFacilityStateProvider
    Implements Burden.IFacilityStatusProvider(Of Integer)

    Private _allPoweredFacilityIDs As HashSet(Of Integer)

    ''' <summary>
    ''' Creates a new facility state provider that reads state information from the passed solution.
    ''' </summary>
    Public Sub New(solution As DBSolutionData, dataSet As DBEngine.DBDataSet)
        Dim activeSubgridIDs As List(Of Integer) = solution.SubgridIDs.ToList()
        ' Sorted so the BinarySearch filter below finds every active subgrid.
        activeSubgridIDs.Sort()
        Dim tSubGridLines = dataSet.Tables("oSubGridLines")
        Dim poweredLineIDs As List(Of Integer) =
            dbu.ActiveRows(tSubGridLines).
                Where(Function(row) activeSubgridIDs.BinarySearch(CInt(row("SubGridID"))) >= 0).
                Select(Function(row) CInt(row("LineID"))).
                ToList()
        ' Sorted for the BinarySearch in the facility filter.
        poweredLineIDs.Sort()
        ' Built once here, so later changes to the solution are not reflected. A facility counts
        ' as powered only if its line is in an active subgrid and it is not itself disconnected.
        _allPoweredFacilityIDs = New HashSet(Of Integer)(
            dbu.ActiveRows(dataSet.Tables("iFacilities")).
                Where(Function(row) poweredLineIDs.BinarySearch(CInt(row("PowerLineID"))) >= 0 AndAlso
                                    Not solution.IsFacilityDisconnected(CInt(row("ID")))).
                Select(Function(row) CInt(row("ID"))))
    End Sub

    ''' <summary>
    ''' Calculates the current service scaling factor for the given facility, between 0 and 1.
    ''' </summary>
    Public Function FacilityServiceScalingFactor(facility As Integer) As Double  _
        Implements Burden.IFacilityStatusProvider(Of Integer).FacilityServiceScalingFactor

        ' Service is all-or-nothing. Any ID outside the set, including an unknown one, gives 0.
        If Not _allPoweredFacilityIDs.Contains(facility) Then
            Return 0.0
        End If
        Return 1.0
    End Function
End Class
