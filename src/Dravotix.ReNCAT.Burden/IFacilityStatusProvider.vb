''' <summary>
''' Gives a Double scaling factor for a facility's service.
''' </summary>
Public Interface IFacilityStatusProvider(Of FacilityT)

    Function FacilityServiceScalingFactor(ByVal facility As FacilityT) As Double
End Interface
