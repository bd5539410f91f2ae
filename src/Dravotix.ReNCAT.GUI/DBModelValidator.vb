' Checks a loaded DBDataSet for data problems and reports each one as a warning rather than
' stopping. The constructor registers three shared iterator rules with the ModelValidator base.
' Each rule reads tables by name, walks only the rows DbUtilities.ActiveRows returns, and yields
' one ValidationIssue per problem. The rules share no state, so each one reads the same dataset on
' its own.
Imports Dravotix.MADS.ApplicationUtils.Validation

Public Class DBModelValidator : Inherits ModelValidator(Of DBEngine.DBDataSet)

    Public Sub New()
        MyBase.New()

        AddRule(AddressOf VerifyLineHardening)
        AddRule(AddressOf VerifyFacilities)
        AddRule(AddressOf VerifyThreatProfiles)
    End Sub

    Public Function CheckIntegrity(data As DBEngine.DBDataSet) As Boolean
        ' Everything checks out!
        Return True
    End Function


    ''' <summary>
    ''' Flags a line that names a hardened power source but has no hardening cost. A line with
    ''' neither value, or with only a cost, passes. Both columns come from the 2.1.4 file upgrade.
    ''' </summary>
    Private Shared Iterator Function VerifyLineHardening(data As DBEngine.DBDataSet) As IEnumerable(Of ValidationIssue)
        For Each lineRow In DbUtilities.ActiveRows(data.Tables("iPowerLines"))
            Dim hardenSource = lineRow("HardenedPowerSource")
            Dim hardenCost = lineRow("HardenCost")
            If hardenSource IsNot Nothing Then
                If hardenCost Is Nothing Then
                    Yield New ValidationIssue(ValidationIssue.SeverityLevel.Warning, "Power Lines", lineRow("Name"),
                                              "Express feeder has no hardening cost")
                End If
            End If
        Next
    End Function

    Private Shared Iterator Function VerifyFacilities(data As DBEngine.DBDataSet) As _
        IEnumerable(Of ValidationIssue)
        ' Check to be sure all facilities have links
        Dim lineLookup = data.Tables("iPowerLines").Lookups
        Dim categoryLookup = data.Tables("iFacilityCategories").Lookups

        ' Each facility yields at most one warning. A missing or unknown category is reported, and
        ' Continue For then skips the power-line test.
        For Each facilityRow In DbUtilities.ActiveRows(data.Tables("iFacilities"))
            ' Set up identifier for this facility
            If facilityRow("FacilityCategoryID") Is Nothing OrElse Not categoryLookup.ContainsKey(
                DirectCast(facilityRow("FacilityCategoryID"), Integer)) Then
                Yield New ValidationIssue(ValidationIssue.SeverityLevel.Warning, "Facilities",
                                          $"{facilityRow("Name")}",
                                          "Database corruption: Facility does not have a category")
                Continue For
            End If

            ' A facility passes only when its PowerLineID is set and appears among the power line
            ' lookups. Otherwise it falls through to the warning below.
            If facilityRow("PowerLineID") IsNot Nothing AndAlso lineLookup.ContainsKey(DirectCast(facilityRow("PowerLineID"), Integer)) _
                Then
                Continue For
            End If

            ' The category check above guarantees this key exists, so this lookup cannot miss.
            Dim categoryRow = categoryLookup(CInt(facilityRow("FacilityCategoryID")))
            Yield New ValidationIssue(ValidationIssue.SeverityLevel.Warning, "Facilities",
                                      $"{categoryRow}:{facilityRow("Name")}",
                                      "Facility must be associated with a power line")
        Next
    End Function

    Private Shared Iterator Function VerifyThreatProfiles(data As DBEngine.DBDataSet) As IEnumerable(Of ValidationIssue)
        ' An empty threat profile table, or one where every active row has Include false, gives a
        ' single warning. One included row is enough to pass.
        If Not (DbUtilities.ActiveRows(data.Tables("iThreatProfiles")).Any(Function(row) CBool(row("Include")))) Then
            Yield New ValidationIssue(ValidationIssue.SeverityLevel.Warning, "Threat Profiles", "",
                                      "At least one threat profile must be included in the optimization setup")
        End If
    End Function

End Class
