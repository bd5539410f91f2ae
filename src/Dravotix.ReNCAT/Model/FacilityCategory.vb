Imports System.Diagnostics

Namespace Model
''' <summary>
''' Represents a category of facility whose impact on the surrounding area can be characterized as a unit.
''' </summary>
<DebuggerDisplay("Name={Name}")>
Public Class FacilityCategory
    ''' <summary>
    ''' Gets or sets the name of this category.
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Gets or sets any custom data for this category.
    ''' </summary>
    Public Property Tag As Object

    ''' <summary>
    ''' Gets or sets whether or not facilities of this category require a grid-based power supply (True), or not (False)
    ''' </summary>
    Public Property RequiresGrid As Boolean

    ''' <summary>
    ''' Initializes a new Facility Category
    ''' </summary>
    ''' <param name="name">Name of the category, to be identified for analysis.</param>
    ''' <param name="requiresGrid">Whether or not facilities of this category require a grid-based power supply (True), or not (False)</param>
    ''' <param name="tag">(Optional) custom data for the category.</param>
    Public Sub New(name As String, requiresGrid As Boolean, Optional tag As Object = Nothing)
        ' Nothing checks the name for uniqueness. Lookups elsewhere key on this instance, not on
        ' its name.
        Me.Name = name
        ' Domain.GetGlobalFacilityIndex decides which index range and cast to use from this flag.
        ' Changing it after facilities exist makes that method cast them to the other type and
        ' throw.
        Me.RequiresGrid = requiresGrid
        Me.Tag = tag
    End Sub
End Class
End Namespace
