' Assigns per-facility effort values from database settings that depend on how many facilities of
' a category are currently served. The constructor caches which categories have variation rows,
' and GetEffortVariations matches each category's served count against those rows.
Imports Dravotix.ReNCAT.Burden

Public Class DBEffortVariationProvider
    Implements IEffortVariationProvider(Of Integer)

    Private ReadOnly _variationTable As DBEngine.DBTable
    ''' <summary>
    ''' A set, so a category with several FacilityCount rows is visited once.
    ''' </summary>
    Private ReadOnly _varyingCategoryIDs As New HashSet(Of Integer)
    Private ReadOnly _facilitiesTable As DBEngine.DBTable

    Public Sub New(dataset As DBEngine.DBDataSet)
        _variationTable = dataset.tables("iCountVaryingEffort")
        _facilitiesTable = dataset.tables("iFacilities")

        For Each row In DbUtilities.ActiveRows(_variationTable)
            _varyingCategoryIDs.Add(CInt(row("FacilityCategoryID")))
        Next
    End Sub

    Public Iterator Function GetEffortVariations(facilityStates As IFacilityStatusProvider(Of Integer)) As IEnumerable(Of IEffortVariationProvider(Of Integer).EffortVariation) Implements IEffortVariationProvider(Of Integer).GetEffortVariations
        For Each category In _varyingCategoryIDs
            ' Served means active, in this category and with a nonzero scaling factor; the query
            ' is deferred, so Count and the later loop each re-run it against facilityStates.
            Dim servedFacilityIDs = DbUtilities.ActiveRows(_facilitiesTable).
                Where(Function(row) CInt(row("FacilityCategoryID")) = category AndAlso facilityStates.FacilityServiceScalingFactor(CInt(row("ID"))) <> 0).
                Select(Function(row) CType(row("ID"), Integer))
            Dim varyingFacilityCount = servedFacilityIDs.Count

            If varyingFacilityCount = 0 Then
                Continue For
            End If

            ' Only an exact count matches: with rows for counts 2 and 3, three served facilities
            ' use the count-3 row, while four yield nothing.
            Dim variation = DbUtilities.ActiveRows(_variationTable).
                FirstOrDefault(Function(row) CInt(row("FacilityCategoryID")) = category AndAlso
                                             CInt(row("FacilityCount")) = varyingFacilityCount)

            ' if there's no variation settings defined for this category, then we're done
            If variation Is Nothing Then
                Continue For
            End If

            ' Every served facility in the category gets the same two values.
            For Each facility In servedFacilityIDs
                Yield New IEffortVariationProvider(Of Integer).EffortVariation With {
                    .Facility = facility,
                    .EffortPerFoot = CDbl(variation("EffortPerFootDistance")),
                    .ZeroDistanceEffort = CDbl(variation("ZeroDistanceEffort"))
                }
            Next
        Next
    End Function
End Class
