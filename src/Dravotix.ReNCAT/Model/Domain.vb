Imports Dravotix.MADS.GeoCoordinates

Namespace Model
''' <summary>
''' The complete domain of elements and objects in ReNCAT models.
''' </summary>
Public Class Domain
    ''' <summary>
    ''' Mapping from all PowerLines to their corresponding indices (0, 1, ... n-1) in <seealso cref="PowerLines"/>
    ''' </summary>
    Private ReadOnly _allPowerLines As New List(Of PowerLine)
    ''' <summary>
    ''' Each value equals the line's position in _allPowerLines. Nothing is ever removed, so indices
    ''' stay stable and stay parallel to solution arrays.
    ''' </summary>
    Private ReadOnly _powerLineIndices As New Dictionary(Of PowerLine, Integer)

    ''' <summary>
    ''' Mapping from all Switches to their corresponding indices (0, 1, ... n-1) in <seealso cref="Switches"/>
    ''' </summary>
    Private ReadOnly _allSwitches As New List(Of SimpleSwitch)
    ''' <summary>
    ''' Each value equals the switch's position in _allSwitches and is kept append-only like the
    ''' power line indices.
    ''' </summary>
    Private ReadOnly _switchIndices As New Dictionary(Of SimpleSwitch, Integer)

    Private ReadOnly _facilityCategories As New List(Of FacilityCategory)
    Private ReadOnly _gridFacilities As New List(Of GridFacility)
    ''' <summary>
    ''' Grid facility to position in _gridFacilities, written once when the facility is added.
    ''' </summary>
    Private ReadOnly _gridFacilityIndices As New Dictionary(Of GridFacility, Integer)
    Private ReadOnly _nonGridFacilities As New List(Of NonGridFacility)
    ''' <summary>
    ''' Non-grid facility to position in _nonGridFacilities, written once when the facility is
    ''' added.
    ''' </summary>
    Private ReadOnly _nonGridFacilityIndices As New Dictionary(Of NonGridFacility, Integer)
    ''' <summary>
    ''' Power sources keep only their order of addition and have no index map.
    ''' </summary>
    Private ReadOnly _allPowerSources As New List(Of PowerSource)

    ''' <summary>
    ''' AddPowerLine creates these per-line lists, so any line used by a switch or facility must
    ''' have been added through AddPowerLine, or the lookup throws KeyNotFoundException.
    ''' </summary>
    Private ReadOnly _lineSwitches As New Dictionary(Of PowerLine, List(Of SimpleSwitch))
    Private ReadOnly _lineFacilities As New Dictionary(Of PowerLine, List(Of GridFacility))

    Shared Sub New()
        ' The default is a zero-size box at (0, 0), not Nothing. A default domain therefore grows
        ' from the origin. For example, a first facility at (35, 250) gives the box (0, 0) to (35,
        ' 250).
        _DefaultDomainExtents = New GeoCoordinateBox(New GeoCoordinate(0, 0), New GeoCoordinate(0, 0))
    End Sub


    ''' <summary>
    ''' Initializes a new domain with default domain extents.
    ''' </summary>
    Public Sub New()
        ' All default domains start from the same shared box. Growing the extents replaces
        ' _Extents with a new box, so the shared default is left as it is.
        Me.New(DefaultDomainExtents)
    End Sub

    ''' <summary>
    ''' Initializes a new domain containing all facilities within the given extents
    ''' </summary>
    ''' <param name="extents">Initialized extents. If not provided, domain extents are the encapsulating bounds of all facilities when added to the domain.</param>
    Public Sub New(extents As GeoCoordinateBox)
        ' Passing Nothing lets the first facility added set the extents to its own point.
        _Extents = extents
    End Sub

    ''' <summary>
    ''' Gets the domain extents: the maximum bounds in latitude and longtitde of all facilities in this object.
    ''' </summary>
    ''' <returns>Extents. Nothing only if domain is initialized to have no extents but no facilities exist in the domain.</returns>
    ''' <remarks>
    ''' If domain extents are not specified at initialization, then extents are determined by the maximum latitude and longitude coordinates specified by facilities added to the domain.</remarks>
    Public ReadOnly Property Extents As GeoCoordinateBox

    ''' <summary>
    ''' Gets the extents default value for domains in this model type.
    ''' </summary>
    Private Shared ReadOnly Property DefaultDomainExtents As GeoCoordinateBox

#Region "Facility Readonly"
    ''' <summary>
    ''' Gets all Facility Categories currently defined
    ''' </summary>
    Public ReadOnly Property FacilityCategories As IReadOnlyCollection(Of FacilityCategory)
        Get
            Return _facilityCategories
        End Get
    End Property

    ''' <summary>
    ''' Gets all facilities: Grid and NonGrid facilities.
    ''' </summary>
    ''' <returns>All facility instances. Facility instances are treated by ReNCAT as undivisible entities.</returns>
    ''' <remarks>This collection may be enumerated repeatedly if required. The collection does not support the removal or addition of any elements during iteration.</remarks>
    Public ReadOnly Property AllFacilities As IEnumerable(Of Facility)
        Get
            ' Grid facilities come first, then non-grid ones, which matches the numbering in
            ' GetGlobalFacilityIndex. The sequence is lazy and reflects later additions.
            Return Enumerable.Concat(Of Facility)(GridFacilities, NonGridFacilities)
        End Get
    End Property

    ''' <summary>
    ''' Gets all facilities connected to primary power distribution lines, and the only class of facilities which may be connected to the power system.
    ''' </summary>
    ''' <returns>Collection of grid facilities at distribution nodes in ReNCAT's power system model. </returns>
    ''' <remarks>This collection may be enumerated repeatedly if required. The collection does not support the removal or addition of any elements during iteration.</remarks>
    Public ReadOnly Property GridFacilities As IReadOnlyList(Of GridFacility)
        Get
            Return _gridFacilities
        End Get
    End Property

    ''' <summary>
    ''' Gets the index of the given Grid Facility within <see cref="GridFacilities"/> for access into arrays or lists which are parallel to <see cref="GridFacilities"/>, namely in cases of solution values (optimization model decision variable values).
    ''' </summary>
    ''' <param name="facility">Grid Facility whose indices to get. Must be a Grid Facility within this instance.</param>
    Public Function GetFacilityIndex(facility As GridFacility) As Integer
        ' Throws KeyNotFoundException for a facility that was not added to this domain.
        Return _gridFacilityIndices(facility)
    End Function

    ''' <summary>
    ''' Gets all facilities at nodes, but not connected to the majority power system: NonGrid Facilities. Facilities at nodes and not connected to the primary power distribution system do not have network paths to loads, generators, or power-related processing facilities such as power plants. Therefore paths to these facilities are not modelled in ReNCAT's power system models.
    ''' </summary>
    ''' <returns>Collection of nongrid facilities in ReNCAT's model. </returns>
    ''' <remarks>This collection may be enumerated repeatedly if required. The collection does not support the removal or addition of any elements during iteration.</remarks>
    Public ReadOnly Property NonGridFacilities As IReadOnlyList(Of NonGridFacility)
        Get
            Return _nonGridFacilities
        End Get
    End Property

    ''' <summary>
    ''' Gets the index of the given Non-Grid Facility within <see cref="NonGridFacilities"/> for access into arrays or lists which are parallel to <see cref="NonGridFacilities"/>, namely in cases of solution values (optimization model decision variable values).
    ''' </summary>
    ''' <param name="facility">Nongrid Facility whose indices to get. Must be a Nongrid Facility within this instance.</param>
    Public Function GetNonGridFacilityIndex(facility As NonGridFacility) As Integer
        ' Throws KeyNotFoundException for a facility that was not added to this domain.
        Return _nonGridFacilityIndices(facility)
    End Function

    ''' <summary>
    ''' Gets the total number of Facilities, including both grid and nongrid facilities
    ''' </summary>
    ''' <remarks>Total facilities equals the sum of Grid Facility count and Nongrid facility count.</remarks>
    Public ReadOnly Property TotalFacilityCount As Integer
        Get
            Return _gridFacilities.Count + _nonGridFacilities.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets the index of the given Facility for access into arrays or lists which are parallel to <see cref="AllFacilities"/>, namely in cases of solution values (optimization model decision variable values).
    ''' </summary>
    ''' <param name="facility">Facility whose index to get. Must be a Facility within this instance.</param>
    ''' <remarks>Index 
    ''' <para>0 to (<see cref="GridFacilities"/>.Count - 1) are for grid facilities, and</para>
    ''' <para><see cref="GridFacilities"/>.Count to (<see cref="TotalFacilityCount"/> - 1) are for nongrid facilities.</para>
    ''' </remarks>
    Public Function GetGlobalFacilityIndex(facility As Facility) As Integer
        ' The category's RequiresGrid flag, not the runtime type, picks the index range. The
        ' facility's type must match that flag, or DirectCast throws InvalidCastException. For
        ' example, with 3 grid facilities, the non-grid facility at index 1 gets global index 4.
        If facility.Category.RequiresGrid Then
            Return GetFacilityIndex(DirectCast(facility, GridFacility))
        Else
            Return GridFacilities.Count + GetNonGridFacilityIndex(DirectCast(facility, NonGridFacility))
        End If
    End Function

#End Region

#Region "Power System"
    ''' <summary>
    ''' All power generators in the system.
    ''' </summary>
    Public ReadOnly Property PowerSources As IReadOnlyCollection(Of PowerSource)
        Get
            Return _allPowerSources
        End Get
    End Property

    ''' <summary>
    ''' All power lines and their loads in the system.
    ''' </summary>
    ''' <returns>Collection of all power lines </returns>
    ''' <remarks>This collection may be enumerated repeatedly if required. The collection does not support the removal or addition of any elements during iteration.</remarks>
    Public ReadOnly Property PowerLines As IReadOnlyList(Of PowerLine)
        Get
            Return _allPowerLines
        End Get
    End Property

    ''' <summary>
    ''' Gets the index of the given Power Line within <see cref="PowerLines"/> for access into arrays or lists which are parallel to <see cref="PowerLines"/>, namely in cases of solution values (optimization model decision variable values).
    ''' </summary>
    ''' <param name="line">Power Line whose indices to get. Must be a Power Line within this instance.</param>
    Public Function GetPowerLineIndex(line As PowerLine) As Integer
        ' Throws KeyNotFoundException for a line that was not added to this domain.
        Return _powerLineIndices(line)
    End Function

    ''' <summary>
    ''' All switches allowing connectivity between the defined power lines.
    ''' </summary>
    ''' <returns>Collection of all power switches </returns>
    ''' <remarks>This collection may be enumerated repeatedly if required. The collection does not support the removal or addition of any elements during iteration.</remarks>
    Public ReadOnly Property Switches As IReadOnlyList(Of SimpleSwitch)
        Get
            Return _allSwitches
        End Get
    End Property

    ''' <summary>
    ''' Gets the index of the given Switch within <see cref="Switches"/> for access into arrays or lists which are parallel to <see cref="Switches"/>, namely in cases of solution values (optimization model decision variable values).
    ''' </summary>
    ''' <param name="switch">Switch whose indices to get. Must be a Switch within this instance.</param>
    Public Function GetSwitchIndex(switch As SimpleSwitch) As Integer
        ' Throws KeyNotFoundException for a switch that was not added to this domain.
        Return _switchIndices(switch)
    End Function

    ''' <summary>
    ''' Gets all Switches attached to the given <see cref="PowerLine"/> by enumerating across <see cref="Switches"/> and testing equality between <see cref="PowerLine"/> arguments given to the <see cref="SimpleSwitch"/> constructor and the given <paramref name="line"/>.
    ''' </summary>
    ''' <param name="line">Line whose switches to get.</param>
    ''' <returns>Collection of switches attached to the given line.</returns>
    ''' <remarks>This collection may be enumerated repeatedly if required. The collection does not support the removal or addition of any elements during iteration.</remarks>
    Public Function GetLineSwitches(line As PowerLine) As IEnumerable(Of SimpleSwitch)
        ' Returns the live per-line list that AddSimpleSwitch fills, not a scan of Switches. It
        ' throws for a line that was not added here.
        Return _lineSwitches(line)
    End Function

    ''' <summary>
    ''' Gets all grid facilities attached to the given power line.
    ''' </summary>
    ''' <param name="line">Line whose connected grid facilities to get.</param>
    ''' <returns>Collection of grid facilities attached to the given line.</returns>
    ''' <remarks>This collection may be enumerated repeatedly if required. The collection does not support the removal or addition of any elements during iteration.</remarks>
    Public Function GetLineFacilities(line As PowerLine) As IEnumerable(Of GridFacility)
        ' Returns the live per-line list that AddFacility fills. It throws for a line that was not
        ' added here.
        Return _lineFacilities(line)
    End Function

#End Region

#Region "Modifiers"
    ''' <summary>
    ''' Adds a new Facility Category to the Domain.
    ''' </summary>
    ''' <param name="name">Name of the Facility Category</param>
    ''' <param name="requiresGrid">State of whether Facilities of this category require a grid</param>
    ''' <returns>Newly created FacilityCategory created from the given name and RequiresGrid</returns>
    ''' <seealso cref="FacilityCategory.RequiresGrid"/>
    Friend Function AddFacilityCategory(name As String, requiresGrid As Boolean) As FacilityCategory
        ' No check for duplicate names, and the category is not tied to any BenefitMap entry.
        Dim cat As New FacilityCategory(name, requiresGrid)
        _facilityCategories.Add(cat)
        Return cat
    End Function

    ''' <summary>
    ''' Adds the given Facility to the Domain
    ''' </summary>
    ''' <param name="name">Name of the new facility</param>
    ''' <param name="category">Facility Category</param>
    ''' <param name="latitude">Latitude, from -90 to +90 degrees.</param>
    ''' <param name="longitude">Longitude, from 0 to 360 degrees</param>
    ''' <param name="line">Power Line at which facility is located</param>
    ''' <param name="load_kW">Load, in kW, of facility active.</param>
    Friend Function AddFacility(name As String, category As FacilityCategory, latitude As Double, longitude As Double, line As PowerLine, load_kW As Double) As GridFacility
        ' Line and Load_kW are set through the initializer because the GridFacility constructor
        ' does not take them.
        Dim f As New GridFacility(name, category, New GeoCoordinate(latitude, longitude)) With {.Line = line, .Load_kW = load_kW}
        ' The index is the count before the Add, so it equals the new position, with the first
        ' facility at 0.
        _gridFacilityIndices(f) = _gridFacilities.Count
        _gridFacilities.Add(f)
        ' The line must already have its list from AddPowerLine.
        _lineFacilities(f.Line).Add(f)
        IncorporateCoordinateIntoExtents(f.Coordinates)
        Return f
    End Function

    ''' <summary>
    ''' Adds the given Non-Grid Facility to the Domain
    ''' </summary>
    ''' <param name="name">Name of the new facility</param>
    ''' <param name="category">Facility Category</param>
    ''' <param name="latitude">Latitude, from -90 to +90 degrees.</param>
    ''' <param name="longitude">Longitude, from 0 to 360 degrees</param>
    ''' <param name="activationCost">Cost to deceide to build the facility. Value must be nonnegative.</param>
    Friend Function AddNonGridFacility(name As String, category As FacilityCategory, latitude As Double, longitude As Double, activationCost As Decimal) As NonGridFacility
        Dim f As New NonGridFacility(name, category, New GeoCoordinate(latitude, longitude), activationCost)
        ' The count before the Add becomes the new facility's position in the non-grid list.
        _nonGridFacilityIndices(f) = _nonGridFacilities.Count
        _nonGridFacilities.Add(f)
        IncorporateCoordinateIntoExtents(f.Coordinates)
        Return f
    End Function

    ''' <summary>
    ''' Extends the extents of this instance to include the given coordinate. If extents themselves are not specified at initilization, they are initialized to the extents of the first facility added.
    ''' </summary>
    ''' <param name="coords">Coordinate to include</param>
    Private Sub IncorporateCoordinateIntoExtents(coords As GeoCoordinate)
        ' Extents is Nothing only when the domain was constructed with Nothing.
        If Extents Is Nothing Then
            _Extents = New GeoCoordinateBox(coords, coords)
        Else
            ' Longitudes are compared as plain numbers with no wrap-around, so points at 1 and 359
            ' give a box spanning 1 to 359. The box is rebuilt only when the point lies outside
            ' it.
            If coords.Longitude < Extents.WestMostLongitude OrElse
                coords.Latitude < Extents.SouthMostLatitude OrElse
                coords.Longitude > Extents.EastMostLongitude OrElse
                coords.Latitude > Extents.NorthMostLatitude Then
                ' GeoCoordinate takes latitude first; the southwest corner is passed first, then
                ' the northeast. For example, the box (10, 20) to (30, 40) plus the point (35, 15)
                ' becomes (10, 15) to (35, 40).
                _Extents = New GeoCoordinateBox(New GeoCoordinate(Math.Min(coords.Latitude, Me.Extents.SouthMostLatitude), Math.Min(coords.Longitude, Me.Extents.WestMostLongitude)),
                                                New GeoCoordinate(Math.Max(coords.Latitude, Me.Extents.NorthMostLatitude), Math.Max(coords.Longitude, Me.Extents.EastMostLongitude)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a new power generator to the Power System.
    ''' </summary>
    ''' <param name="name">Name of the power generator.</param>
    ''' <param name="capacity_kW">Generation capacity, in kilowatts.</param>
    ''' <param name="poweredLine">Power line to which the generator is connected.</param>
    ''' <param name="tag">(optional) Custom data for the power generator</param>
    ''' <returns>Instance of the PowerGenerator. Note power sources are not managed indexed, nor does the Domain capture nor check for source uniqueness on a line.</returns>
    Friend Function AddPowerSource(name As String, capacity_kW As Double, poweredLine As PowerLine, Optional tag As Object = Nothing) As PowerSource
        ' Sources are not indexed or deduplicated. poweredLine is stored without checking that it
        ' belongs to this domain.
        Dim ps As New PowerSource() With {.Name = name, .AssociatedLine = poweredLine, .GenerationCapacity_kW = capacity_kW, .Tag = tag}
        _allPowerSources.Add(ps)
        Return ps
    End Function

    ''' <summary>
    ''' Adds a new power line to the Power System.
    ''' </summary>
    ''' <param name="name">Name of the power line.</param>
    ''' <param name="criticalLoad_kW">Minimum load, when powered, for the connection of the line. Critical Load is considered inelastic and must be met always.</param>
    ''' <param name="nonCriticalLoad_kW">Load in addition to criticalLoad_kW, if connected on this line. CriticalLoad is considered inelastic and can be disconnected.</param>
    ''' <returns>The newly created PowerLine</returns>
    Friend Function AddPowerLine(name As String, criticalLoad_kW As Double, nonCriticalLoad_kW As Double) As PowerLine
        ' criticalLoad_kW is stored as AdditionalCriticalLoad_kW. Non-critical disconnect always
        ' starts ineligible, whatever the caller intends.
        Dim pl As New PowerLine() With {.Name = name, .AdditionalCriticalLoad_kW = criticalLoad_kW, .NonCriticalLoad_kW = nonCriticalLoad_kW, .NonCriticalDisconnectEligible = False}
        _powerLineIndices(pl) = _allPowerLines.Count
        _allPowerLines.Add(pl)
        ' Empty per-line lists are created here so that AddSimpleSwitch and AddFacility can append
        ' without checking for a key.
        _lineSwitches(pl) = New List(Of SimpleSwitch)
        _lineFacilities(pl) = New List(Of GridFacility)

        Return pl
    End Function

    ''' <summary>
    ''' Adds a new switch to the Power System.
    ''' </summary>
    ''' <param name="name">Name of the switch.</param>
    ''' <param name="line1">First line that this switch connects</param>
    ''' <param name="line2">Second line that this switch connects</param>
    ''' <param name="costWhenClosed">Cost of the switch in the closed state.</param>
    ''' <param name="costWhenOpen">Cost of the switch in the open state.</param>
    ''' <returns>The new switch</returns>
    Friend Function AddSimpleSwitch(name As String, line1 As PowerLine, line2 As PowerLine, costWhenClosed As Decimal, costWhenOpen As Decimal) As SimpleSwitch
        Dim sw As New SimpleSwitch(line1, line2, costWhenClosed, costWhenOpen) With {.Name = name}
        _switchIndices(sw) = _allSwitches.Count
        _allSwitches.Add(sw)
        ' The switch is listed on both lines. If Line1 and Line2 are the same line, it appears
        ' twice in that line's list.
        _lineSwitches(sw.Line1).Add(sw)
        _lineSwitches(sw.Line2).Add(sw)
        Return sw
    End Function

#End Region
End Class
End Namespace
