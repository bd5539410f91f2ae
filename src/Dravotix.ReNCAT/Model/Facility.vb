Imports Dravotix.MADS.GeoCoordinates
Imports System.Diagnostics

Namespace Model
''' <summary>
''' Base class for all facilities. Facilities are any entity or object which may provide services to its surrounding region. Facilities may be grid-dependent or not.
''' </summary>
<DebuggerDisplay("Name = {Name}, Category = {Category}")>
Public MustInherit Class Facility
    ''' <summary>
    ''' A Friend constructor on a MustInherit class means only types in this assembly can derive
    ''' from it. ActivationCost stays 0 unless a subclass sets it.
    ''' </summary>
    Friend Sub New(name As String, category As FacilityCategory, location As GeoCoordinate, tag As Object)
        Me.Name = name
        Me.Category = category
        ' The coordinate is stored as given, with no range check.
        Me.Coordinates = location
        Me.Tag = tag
    End Sub

    ''' <summary>
    ''' Gets or sets the name of this instance.
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Gets or sets the geospatial coordinates of this instance.
    ''' </summary>
    Public Property Coordinates As GeoCoordinate

    ''' <summary>
    ''' Gets or sets the <see cref="Facility.Category"/> of these facilities.
    ''' </summary>
    Public Property Category As FacilityCategory

    ''' <summary>
    ''' Gets or sets the cost to initiate construction of the facility.
    ''' </summary>
    Public Property ActivationCost As Decimal = 0.0D

    ''' <summary>
    ''' Gets or sets the custom data for the facility
    ''' </summary>
    Public Property Tag As Object
End Class
End Namespace
