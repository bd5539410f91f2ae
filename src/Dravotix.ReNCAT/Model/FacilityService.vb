Imports System.Diagnostics

Namespace Model
''' <summary>
''' Represents a resource, service, or exchange necessary to entities in a region or localized social structure.
''' </summary>
<DebuggerDisplay("Name = {Name}")>
Public Class FacilityService
    ''' <summary>
    ''' Gets or sets any custom data for this service.
    ''' </summary>
    Public Property Tag As Object

    ''' <summary>
    ''' Gets or sets the name of this service.
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Gets or sets the weight applied when optimizing to meet the service's needs. 0 to n.
    ''' </summary>
    Public Property Weight As Double = 1.0
End Class
End Namespace
