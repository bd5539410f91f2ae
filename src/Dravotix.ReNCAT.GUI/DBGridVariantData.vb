Imports dbu = Dravotix.ReNCAT.GUI.DbUtilities

''' <summary>
''' Derived data for a grid variant (parent grid + threat pairing) calculated
''' from the GUI DB.
''' </summary>
Friend Class DBGridVariantData
    Private ReadOnly _dataSet As DBEngine.DBDataSet
    Private ReadOnly _parentGridID As Integer
    Private ReadOnly _deactivatedNonGridIDs As New List(Of Integer)
    Private _ThreatID As Integer

    ''' <summary>
    ''' Creates a new dataset that stores all the derived values
    ''' for the grid and threat in the given dataset.
    ''' </summary>
    Public Sub New(parent As DBSolutionData, threatID As Integer,
                   dataSet As DBEngine.DBDataSet)
        _parentGridID = parent.GridID
        _dataSet = dataSet
        _ThreatID = threatID

        ' These are non-grid facilities with an investment recorded for the parent grid, across
        ' all threats.
        Dim defaultDisabledFacilityIDs =
                New HashSet(Of Integer)(From row In dbu.ActiveRows(_dataSet.Tables("oNonGridInvestments"))
                                        Where CInt(row("GridID")) = _parentGridID
                                        Select CInt(row("NonGridFacilityID")))
        ' Only invested facilities that this threat also excludes are deactivated. This list is
        ' filled once here, while the other properties rerun their queries on every enumeration.
        ' Duplicate exclusion rows give duplicate IDs.
        _deactivatedNonGridIDs.AddRange(From row In dbu.ActiveRows(_dataSet.Tables("iThreatNonGridFacilityExclusions"))
                                        Where CInt(row("ThreatProfileID")) = _ThreatID AndAlso
                                              defaultDisabledFacilityIDs.Contains(row("FacilityID"))
                                        Select DirectCast(row("FacilityID"), Integer))
    End Sub

    ''' <summary>
    ''' Gets the ID of the threat for this grid variant.
    ''' </summary>
    Public ReadOnly Property ThreatID As Integer
        Get
            Return _ThreatID
        End Get
    End Property

    ''' <summary>
    ''' Gets the IDs of the subgrids that are disabled separate from
    ''' the parent grid.
    ''' </summary>
    Public ReadOnly Property DisabledSubgridIDs As IEnumerable(Of Integer)
        Get
            ' Deferred query filtered on both grid and threat. Each enumeration rereads
            ' oDisabledSubGrids.
            Return From row In dbu.ActiveRows(_dataSet.Tables("oDisabledSubGrids"))
                   Where CInt(row("GridID")) = _parentGridID AndAlso
                         CInt(row("ThreatProfileID")) = ThreatID
                   Select CInt(row("SubGridID"))
        End Get
    End Property

    ''' <summary>
    ''' Gets IDs of non-critical PowerLines that were reconnected during
    ''' solving all disconnected subgrids resulting from this configuration.
    ''' </summary>
    Public ReadOnly Property ReconnectedNonCriticalLineIDs As IEnumerable(Of Integer)
        Get
            ' Like DisabledSubgridIDs, this is re-evaluated on each enumeration for this grid and
            ' threat.
            Return From row In dbu.ActiveRows(_dataSet.Tables("oReconnectedNonCritLoads"))
                   Where CInt(row("GridID")) = _parentGridID AndAlso
                         CInt(row("ThreatProfileID")) = ThreatID
                   Select CInt(row("LineID"))
        End Get
    End Property

    ''' <summary>
    ''' Gets IDs of Facilities that are reconnected by account of a 
    ''' PowerLine being powered by already-built Generators.
    ''' </summary>
    Public ReadOnly Property ReconnectedFacilityIDs As IEnumerable(Of Integer)
        Get
            ' Same grid-and-threat filter. An empty result means no facilities were reconnected
            ' for this variant.
            Return From row In dbu.ActiveRows(_dataSet.Tables("oReconnectedFacilities"))
                   Where CInt(row("GridID")) = _parentGridID AndAlso
                         CInt(row("ThreatProfileID")) = ThreatID
                   Select CInt(row("FacilityID"))
        End Get
    End Property

    ''' <summary>
    ''' Gets the IDs of inactive NonGridFacilities.
    ''' </summary>
    Public ReadOnly Property DeactivatedNonGridFacilityIDs As IEnumerable(Of Integer)
        Get
            Return _deactivatedNonGridIDs
        End Get
    End Property

End Class
