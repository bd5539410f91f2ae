' Builds a read-only view of one solution's grid from a data set. The view covers the grid's
' subgrids, which facilities are powered, disconnected or activated, and which lines are hardened
' or have non-critical load disconnected. The constructor does the set work once, filtering active
' rows of several tables by the solution's GridID. The Is... methods then answer by set lookup.
' Subgrids, line upgrades, switch states and variant data are deferred sequences that build new
' wrapper objects, passing this instance and the data set, each time they are enumerated.
Imports Dravotix.ReNCAT.Burden

Friend Class DBSolutionData
    Private ReadOnly _dataSet As DBEngine.DBDataSet
    Private ReadOnly _solutionRow As DBEngine.DBRow
    Private ReadOnly _subgridIDs As List(Of Integer)
    Private ReadOnly _disconnectedFacilityIDs As HashSet(Of Integer)
    Private ReadOnly _poweredFacilityIDs As HashSet(Of Integer)
    Private ReadOnly _lineNonCritDisconnected As HashSet(Of Integer)
    Private ReadOnly _lineHardened As HashSet(Of Integer)
    Private ReadOnly _activatedFacilityIDs As HashSet(Of Integer)
    Private _SolutionID As Integer
    Private _VariantData As IEnumerable(Of DBGridVariantData)

    Sub New(
       solutionRow As DBEngine.DBRow,
        dataSet As DBEngine.DBDataSet,
        threatIDs As IEnumerable(Of Integer))

        _dataSet = dataSet
        _solutionRow = solutionRow
        _SolutionID = CInt(solutionRow("ID"))

        ' gid keeps the raw GridID value from the solution row, and every table filter below
        ' compares against it.
        Dim gid = solutionRow("GridID")
        Dim sgRows = dataSet.Tables("oSubGrids").ActiveRows.Where(
            Function(r) CInt(r("ParentGridID")) = gid)
        _subgridIDs = sgRows.Select(Function(r) CInt(r("ID"))).ToList()

        ' Keeps only the line links whose subgrid belongs to this grid. Their LineIDs form the set
        ' used to decide which facilities are powered.
        Dim sgLines = dataSet.Tables("oSubGridLines").ActiveRows.Where(
            Function(r) _subgridIDs.Contains(DirectCast(r("SubGridID"), Integer)))
        Dim sgLineIDs = New HashSet(Of Integer)(
            sgLines.Select(Function(r) CInt(r("LineID"))))

        _disconnectedFacilityIDs = New HashSet(Of Integer)(
            dataSet.Tables("oGridFacilityConnection").ActiveRows.Where(
                Function(r) DirectCast(r("GridID"), Integer) = gid AndAlso CBool(r("IsDisconnected"))) _
                    .Select(Function(r) CInt(r("FacilityID"))))

        _poweredFacilityIDs = New HashSet(Of Integer)(
            dataSet.Tables("iFacilities").ActiveRows.Where(
                Function(r) sgLineIDs.Contains(DirectCast(r("PowerLineID"), Integer)) AndAlso
                    Not _disconnectedFacilityIDs.Contains(DirectCast(r("ID"), Integer))) _
                    .Select(Function(r) DirectCast(r("ID"), Integer)))

        _lineNonCritDisconnected = New HashSet(Of Integer)(
            dataSet.Tables("oGridNonCriticalConnection").ActiveRows.Where(
                Function(r) DirectCast(r("GridID"), Integer) = gid AndAlso CBool(r("IsDisconnected"))) _
                    .Select(Function(r) CInt(r("LineID"))))

        _lineHardened = New HashSet(Of Integer)(
            dataSet.Tables("oGridLineHardening").ActiveRows.Where(
                Function(r) DirectCast(r("GridID"), Integer) = gid) _
                    .Select(Function(r) CInt(r("LineID"))))

        ' Activated facilities come from two sources: non-grid investments, and grid facility
        ' connections flagged IsActivated. The HashSet absorbs an ID that appears in both.
        _activatedFacilityIDs = New HashSet(Of Integer)(
            dataSet.Tables("oNonGridInvestments").ActiveRows.Where(
                Function(r) DirectCast(r("GridID"), Integer) = gid) _
                    .Select(Function(r) CInt(r("NonGridFacilityID"))))

        _activatedFacilityIDs.UnionWith(
            dataSet.Tables("oGridFacilityConnection").ActiveRows.Where(
                Function(r) DirectCast(r("IsActivated"), Boolean) AndAlso DirectCast(r("GridID"), Integer) = gid) _
                    .Select(Function(r) CInt(r("FacilityID"))))

        ' Select is deferred, so threatIDs is re-enumerated on every pass over VariantData. Each
        ' pass creates fresh DBGridVariantData objects.
        _VariantData = threatIDs.Select(
            Function(tID) New DBGridVariantData(Me, tID, _dataSet))
    End Sub

    Public ReadOnly Property SolutionID As Integer
        Get
            Return _SolutionID
        End Get
    End Property
    Public ReadOnly Property GridID As Integer
        Get
            ' Read from the row on each call rather than taken from the cached gid.
            Return CInt(_solutionRow("GridID"))
        End Get
    End Property

    Public ReadOnly Property SolutionName As String
        Get
            Return $"Solution {SolutionID}"
        End Get
    End Property

    Public ReadOnly Property TotalCost As Decimal
        Get
            Return CDec(_solutionRow("Cost"))
        End Get
    End Property

    Public ReadOnly Property SubgridIDs As IReadOnlyList(Of Integer)
        Get
            Return _subgridIDs
        End Get
    End Property

    ''' <summary>
    ''' Each enumeration constructs a new DBSubgridData per subgrid ID, in the order the subgrids
    ''' were found.
    ''' </summary>
    Public ReadOnly Property Subgrids As IEnumerable(Of DBSubgridData)
        Get
            Return _subgridIDs.Select(Function(subgridID) New DBSubgridData(Me, subgridID, _dataSet))
        End Get
    End Property

    ''' <summary>
    ''' The answers here and in the four lookups below reflect the tables as they stood when this
    ''' object was constructed.
    ''' </summary>
    Public Function IsFacilityPowered(facilityID As Integer) As Boolean
        Return _poweredFacilityIDs.Contains(facilityID)
    End Function

    Public Function IsFacilityDisconnected(facilityID As Integer) As Boolean
        Return _disconnectedFacilityIDs.Contains(facilityID)
    End Function

    Public Function IsFacilityActivated(facilityID As Integer) As Boolean
        Return _activatedFacilityIDs.Contains(facilityID)
    End Function

    Public Function IsLineNonCriticalDisconnected(lineID As Integer) As Boolean
        Return _lineNonCritDisconnected.Contains(lineID)
    End Function

    Public Function IsLineHardened(lineID As Integer) As Boolean
        Return _lineHardened.Contains(lineID)
    End Function

    Public ReadOnly Property LineCapacityUpgrades As IEnumerable(Of DBEngine.DBRow)
        Get
            ' Lookups is indexed by upgrade ID. Each oGridLineUpgrades row for this grid yields
            ' the matching iPowerLineUpgrades row.
            Dim gulLookup = _dataSet.Tables("iPowerLineUpgrades").Lookups
            Return _dataSet.Tables("oGridLineUpgrades").ActiveRows.Where(
                Function(r) DirectCast(r("GridID"), Integer) = GridID) _
                    .Select(Function(r) gulLookup(DirectCast(r("LineUpgradeID"), Integer)))
        End Get
    End Property

    Public ReadOnly Property SwitchStates As IEnumerable(Of DBSwitchState)
        Get
            Dim switches = _dataSet.Tables("iSimpleSwitches")
            ' Each row's integer GridID is widened to Double for the comparison with this value.
            Dim solutionGridID As Double = CDbl(_solutionRow("GridID"))
            Return _dataSet.Tables("oGridSimpleSwitchStates").ActiveRows.Where(
                Function(row) DirectCast(row("GridID"), Integer) = solutionGridID) _
                    .Select(Function(row) New DBSwitchState(
                        CInt(row("SwitchID")),
                        CBool(row("IsClosed"))))
        End Get
    End Property

    ''' <summary>
    ''' A new provider bound to this solution is returned on every access.
    ''' </summary>
    Public ReadOnly Property FacilityStates As IFacilityStatusProvider(Of Integer)
        Get
            Return New DBFacilityStateProvider(Me, _dataSet)
        End Get
    End Property

    Public ReadOnly Property VariantData As IEnumerable(Of DBGridVariantData)
        Get
            Return _VariantData
        End Get
    End Property
End Class
