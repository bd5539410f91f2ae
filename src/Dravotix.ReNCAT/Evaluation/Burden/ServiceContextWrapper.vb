Imports Dravotix.ReNCAT.Burden
Imports Dravotix.ReNCAT.Model

Namespace Evaluation.Burden
    ''' <summary>
    ''' Used to wrap an <see cref="IFacilityServiceContext"/> implementation for use in burden calculating logic
    ''' </summary>
    Public Class ServiceContextWrapper
        Implements IFacilityStatusProvider(Of Facility)

        ''' <summary>
        ''' Provides access to a <see cref="IFacilityServiceContext"/> for use in burden calculating logic
        ''' </summary>
        Public Sub New(facilityServiceStates As IFacilityServiceContext)
            Me.FacilityServiceStates = facilityServiceStates
        End Sub


        ''' <summary>
        ''' Settable, so one wrapper can be pointed at another context. State is read only when a
        ''' factor is requested.
        ''' </summary>
        Public Property FacilityServiceStates As IFacilityServiceContext

        ''' <summary>
        ''' Calculates the fraction of a facility's full service that is currently being provided to the grid. In this simple model,
        ''' power availability is a boolean state and so the effective service scaling factor is 0 if the facility is not
        ''' in service and 1 if the facility is in service.
        ''' </summary>
        ''' <param name="facility"></param>
        ''' <returns>A value from 0 to 1 representing the current level of service the facility is providing as a fraction of the facility's full service.</returns>
        Public Function FacilityServiceScalingFactor(facility As Facility) As Double Implements IFacilityStatusProvider(Of Model.Facility).FacilityServiceScalingFactor
            ' Only 0 or 1 is ever returned. A facility counts either fully or not at all, never
            ' partly.
            Return If(FacilityServiceStates.IsFacilityInService(facility), 1, 0)
        End Function

    End Class
End Namespace
