''' <summary>
''' Omitted implementation of facility status provider that looks for mobile facilities deployed per the
''' Bluesky model, calculating the scaling factor to adjust service capacity to account for deployment time.
''' </summary>
''' <remarks>It is anticipated that interested parties implement this and distribute it to others interested, or it
''' may be implemented by the client by implementing the IFacilityStatusProvider interface.</remarks>
Public Class BlueSkyFacilityStatusProvider(Of FacilityT)
    Implements IFacilityStatusProvider(Of FacilityT)
    Public Function FacilityServiceScalingFactor(facility As FacilityT) As Double Implements IFacilityStatusProvider(Of FacilityT).FacilityServiceScalingFactor
        ' Always returns 1, whatever facility is given, so every facility's service capacity
        ' is left at its full, unscaled value.
        Return 1
    End Function
End Class
