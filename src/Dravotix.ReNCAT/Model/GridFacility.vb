Imports Dravotix.MADS.GeoCoordinates
Imports System.Diagnostics

Namespace Model
''' <summary>
''' Represents a grid facility whose on-site utility power is attached to a power line in the region's power system.
''' </summary>
<DebuggerDisplay("Name = {Name}, Category = {Category}")>
Public Class GridFacility
    Inherits Facility

    ''' <summary>
    ''' Line and Load_kW are not constructor arguments, so a facility built outside
    ''' Domain.AddFacility has a Nothing Line until it is set. Reassigning Line later does not move
    ''' the facility between Domain's per-line lists.
    ''' </summary>
    Friend Sub New(name As String, category As FacilityCategory, location As GeoCoordinate, Optional tag As Object = Nothing)
        MyBase.New(name, category, location, tag)
    End Sub

    ''' <summary>
    ''' Gets or sets whether or not this facility's connection to the grid can be disconnected in the process of isolating failures or hardening the power system
    ''' </summary>
    Public Property DisconnectEligible As Boolean = False

    ''' <summary>
    ''' Gets or sets the cost, per unit, to disconnect this facility from the grid.
    ''' </summary>
    Public Property DisconnectCost As Decimal

    ''' <summary>
    ''' Gets or sets the power load required by this facility in the base state of operation.
    ''' </summary>
    Public Property Load_kW As Double

    ''' <summary>
    ''' Gets or sets the power line to which this facility is connected.
    ''' </summary>
    Public Property Line As PowerLine

    ''' <summary>
    ''' Gets or sets the distance, in meters, between the points where the line enters and leaves
    ''' this facility's connection on its east and west sides. 0 when not given.
    ''' </summary>
    Public Property EastWestDistance_m As Double

End Class
End Namespace
