Imports System.Diagnostics
Imports Dravotix.MADS.GeoCoordinates

Namespace Model
''' <summary>
''' Represents a nongrid facility which is not connected to the power grid by any means, and is not able to be restored by this modeling. Facilities at nodes and not connected to the primary power distribution system do not have network paths to loads, generators, or power-related processing facilities such as power plants. Therefore paths to these facilities are not modelled in ReNCAT's power system models.
''' </summary>
<DebuggerDisplay("Name = {Name}, Category = {Category}")>
Public Class NonGridFacility
    Inherits Facility

    ''' <summary>
    ''' Non-grid facilities take no Line or load; only their activation cost is added to the base
    ''' data.
    ''' </summary>
    Friend Sub New(name As String, category As FacilityCategory, location As GeoCoordinate, activationCost As Decimal, Optional tag As Object = Nothing)
        MyBase.New(name, category, location, tag)
        ' This overrides the base default of 0. The caller must pass a nonnegative cost, which is
        ' stored as given.
        Me.ActivationCost = activationCost
    End Sub
End Class
End Namespace
