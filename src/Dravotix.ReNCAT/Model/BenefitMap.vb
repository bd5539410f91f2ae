Namespace Model
''' <summary>
''' Maps (Facility Category, Service Category) pairs to benefit values.
''' </summary>
''' <seealso cref="FacilityCategory"/>
''' <seealso cref="FacilityService"/>
Public Class BenefitMap
    ''' <summary>
    ''' Initializes a new, empty, instance ready to be filled with FacilityCategories paired with FacilityServices and benefit levels.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Outer key is the facility category instance and the inner map holds only nonzero benefits,
    ''' so a missing pair always reads as zero. FacilityCategory does not override Equals, so two
    ''' categories with the same name are separate keys.
    ''' </summary>
    Private ReadOnly _benefitMap As New Dictionary(Of FacilityCategory, Dictionary(Of FacilityService, Double))
    ''' <summary>
    ''' Services in the order they were added. Nothing here checks names, so duplicates are allowed.
    ''' </summary>
    Private ReadOnly _allServices As New List(Of FacilityService)

    ''' <summary>
    ''' Adds a new Service Category to the Benefit Map.
    ''' </summary>
    ''' <param name="name">Name of the Service Category</param>
    ''' <returns>Newly created ServiceCategory created from the given name.</returns>
    ''' <remarks>By default, the benefit level all unspecified Facility Categories for the service category is zero-valued</remarks>
    Friend Function AddServiceCategory(name As String) As FacilityService
        ' Every call creates a new instance, so calling twice with one name gives two distinct
        ' services.
        Dim svc As New FacilityService() With {.Name = name}
        _allServices.Add(svc)
        Return svc
    End Function

    ''' <summary>
    ''' Gets all registered Service Categories in this Benefit Map
    ''' </summary>
    Public ReadOnly Property ServiceCategories As IReadOnlyCollection(Of FacilityService)
        Get
            ' This is the live list, so callers see services added later.
            Return _allServices
        End Get
    End Property

    ''' <summary>
    ''' Gets the benefit level of the given Service Category to the given Facility Category
    ''' </summary>
    ''' <param name="facilityCategory">Facility Category</param>
    ''' <param name="serviceCategory">Service Category</param>
    ''' <returns>Benefit level</returns>
    ''' <remarks>By default, unspecified pairings have a benefit of zero.</remarks>
    Public Function GetBenefit(facilityCategory As FacilityCategory, serviceCategory As FacilityService) As Double
        ' An unknown category gives zero instead of throwing, the same as a known category without
        ' that service.
        If Not _benefitMap.ContainsKey(facilityCategory) Then
            Return 0.0
        End If
        Dim result As Double = 0.0
        If _benefitMap(facilityCategory).TryGetValue(serviceCategory, result) Then
            Return result
        Else
            Return 0.0
        End If
    End Function

    ''' <summary>
    ''' Gets the benefit levels of all services to the given facility.
    ''' </summary>
    ''' <param name="facilityCategory">Facility category whose service benefits to get.</param>
    ''' <returns>All Service Categories and their corresponding benefit level to the given facility.</returns>
    Public Function GetBenefitsOfCategory(facilityCategory As FacilityCategory) As IEnumerable(Of (ServiceCategory As FacilityService, Benefit As Double))
        ' A category with no nonzero benefit gives an empty sequence.
        If Not _benefitMap.ContainsKey(facilityCategory) Then
            Return {}
        End If
        Dim fctDict = _benefitMap(facilityCategory)
        ' Only nonzero pairings appear, because zeros are never stored. The Select is lazy over
        ' the live inner dictionary, so changing this category's benefits while enumerating
        ' throws.
        Return fctDict.Select(Function(kvp) (kvp.Key, kvp.Value))
    End Function

    ''' <summary>
    ''' Sets the benefit level of the given Service Category to the given Facility Category
    ''' </summary>
    ''' <param name="facilityType">Facility Category</param>
    ''' <param name="serviceType">Service Category</param>
    ''' <param name="level">Benefit Level</param>
    ''' <remarks>Setting a benefit level to zero is the same as clearing the benefit mapping.</remarks>
    Friend Sub SetBenefitLevel(facilityType As FacilityCategory, serviceType As FacilityService, level As Double)
        ' Zero is stored as absence, so no inner dictionary ever holds a zero value. The
        ' comparison is exact, so a tiny nonzero value such as 1E-17 is still stored.
        If level = 0.0 Then
            If _benefitMap.ContainsKey(facilityType) Then
                Dim fctDict = _benefitMap(facilityType)
                If fctDict.ContainsKey(serviceType) Then
                    fctDict.Remove(serviceType)
                    ' An emptied inner dictionary is dropped, so ContainsKey on the outer map
                    ' means the category has at least one nonzero benefit.
                    If fctDict.Count = 0 Then
                        _benefitMap.Remove(facilityType)
                    End If
                End If
            End If
        Else
            If Not _benefitMap.ContainsKey(facilityType) Then
                _benefitMap.Add(facilityType, New Dictionary(Of FacilityService, Double))
            End If
            ' This overwrites any existing level. Negative levels are stored as given.
            _benefitMap(facilityType)(serviceType) = level
        End If
    End Sub
End Class
End Namespace
