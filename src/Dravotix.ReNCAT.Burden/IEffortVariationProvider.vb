' Contract that takes facility statuses and yields effort variations. Each variation pairs a
' facility with its zero-distance effort and its effort per foot.
Imports System.Collections.Generic

Public Interface IEffortVariationProvider(Of FacilityT)

    Structure EffortVariation
        Dim Facility As FacilityT
        Dim ZeroDistanceEffort As Double
        Dim EffortPerFoot As Double
    End Structure

    Function GetEffortVariations(ByVal facilityStates As IFacilityStatusProvider(Of FacilityT)) _
      As IEnumerable(Of EffortVariation)
End Interface
