Imports dbu = Dravotix.ReNCAT.GUI.DbUtilities

''' <summary>
''' Derived values for Subgrids calculated from GUI DB.
''' </summary>
Friend Class DBSubgridData

    Private _parent As DBSolutionData
    Private _dataSet As DBEngine.DBDataSet
    Private _ID As Integer
    Private _PowerLineIDs As IEnumerable(Of Integer)
    Private _PoweredFacilityIDs As IEnumerable(Of Integer)
    Private _UnpoweredFacilityIDs As IEnumerable(Of Integer)

    ''' <summary>
    ''' Creates a new data instance that stores all the derived values
    ''' for the subgrid in the given dataset.
    ''' </summary>
    Public Sub New(parent As DBSolutionData, subgridID As Integer,
                   dataSet As DBEngine.DBDataSet)
        _parent = parent
        _ID = subgridID
        _dataSet = dataSet

        ' Initialize PowerLines and Facilities
        Dim lineIDs As List(Of Integer) =
            (From lineRow In dbu.ActiveRows(_dataSet.Tables("oSubGridLines"))
             Where CInt(lineRow("SubGridID")) = subgridID
             Select CInt(lineRow("LineID"))).
                ToList()
        ' BinarySearch below is only valid on a sorted list. Without this sort, facilities on
        ' member lines could be missed.
        lineIDs.Sort()
        _PowerLineIDs = lineIDs

        ' Grouping on a Boolean gives at most two groups, and the descending order puts the
        ' powered group first. Facilities on lines outside this subgrid are ignored.
        Dim facilityGroups =
            (From r In dbu.ActiveRows(_dataSet.Tables("iFacilities"))
             Where lineIDs.BinarySearch(CInt(r("PowerLineID"))) >= 0
             Select fID = CInt(r("ID"))
             Group By IsPowered = Not parent.IsFacilityDisconnected(fID) Into FacilityIDs = Group).
                OrderByDescending(Function(c) c.IsPowered).
                ToList()

        ' A group may be absent, so each side checks the flag rather than trusting the position.
        ' Example: if every facility is disconnected, the single group is both index 0 and Last,
        ' so the powered list is empty and the unpowered list takes that group. No facilities at
        ' all gives two empty lists.
        _PoweredFacilityIDs = If(facilityGroups.Count > 0 AndAlso facilityGroups(0).IsPowered,
            facilityGroups(0).FacilityIDs, {})
        _UnpoweredFacilityIDs = If(facilityGroups.Count > 0 AndAlso Not facilityGroups.Last.IsPowered,
            facilityGroups.Last.FacilityIDs, {})
    End Sub

    ''' <summary>
    ''' Gets the ID of this subgrid.
    ''' </summary>
    Public ReadOnly Property ID As Integer
        Get
            Return _ID
        End Get
    End Property

    ''' <summary>
    ''' Gets the IDs for the PowerLines that are members 
    ''' of this subgrid.
    ''' </summary>
    Public ReadOnly Property PowerLineIDs As IEnumerable(Of Integer)
        Get
            Return _PowerLineIDs
        End Get
    End Property

    ''' <summary>
    ''' Gets the IDs for the Facilities that are powered in this
    ''' subgrid.
    ''' </summary>
    Public ReadOnly Property PoweredFacilityIDs As IEnumerable(Of Integer)
        Get
            Return _PoweredFacilityIDs
        End Get
    End Property

    ''' <summary>
    ''' Gets the IDs for the Facilities that become disconnected in
    ''' this subgrid.
    ''' </summary>
    Public ReadOnly Property UnpoweredFacilityIDs As IEnumerable(Of Integer)
        Get
            Return _UnpoweredFacilityIDs
        End Get
    End Property

    ''' <summary>
    ''' Gets the additional load in this subgrid from critical
    ''' and non-critical PowerLines, in kW.
    ''' </summary>
    Public ReadOnly Property EffectiveLoad_kW As Double
        Get
            Dim tPowerLines = _dataSet.Tables("iPowerLines")
            Dim result As Double = 0.0
            ' AdditionalLoad always counts. NonCriticalLoad counts only while the line's
            ' non-critical load is not disconnected. Example: AdditionalLoad 10, NonCriticalLoad 5
            ' and one powered facility of 20 give 35 kW, or 30 kW once the non-critical load is
            ' disconnected.
            For Each line In PowerLineIDs
                Dim r = tPowerLines.Lookups(line)
                result += CDbl(r("AdditionalLoad"))
                If Not _parent.IsLineNonCriticalDisconnected(line) Then
                    result += CDbl(r("NonCriticalLoad"))
                End If
            Next
            Dim tIFacilities = _dataSet.Tables("iFacilities")
            ' Only powered facilities add load. Disconnected ones feed FacilityDisconnectCost
            ' instead.
            For Each fID In PoweredFacilityIDs
                result += CDbl(tIFacilities.Lookups(fID)("Load"))
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets the additional load in this subgrid from only critical
    ''' PowerLines, in kW.
    ''' </summary>
    Public ReadOnly Property CriticalLoad_kW As Double
        Get
            Dim tPowerLines = _dataSet.Tables("iPowerLines")
            Dim result As Double = 0.0
            ' Same as EffectiveLoad_kW, except NonCriticalLoad is never added, whatever the line's
            ' disconnection state.
            For Each line In PowerLineIDs
                Dim r = tPowerLines.Lookups(line)
                result += CDbl(r("AdditionalLoad"))
            Next
            Dim tIFacilities = _dataSet.Tables("iFacilities")
            For Each fID In PoweredFacilityIDs
                result += CDbl(tIFacilities.Lookups(fID)("Load"))
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets the total cost of disconnecting non-critical PowerLines
    ''' in this subgrid.
    ''' </summary>
    Public ReadOnly Property NonCriticalDisconnectCost As Decimal
        Get
            Dim tPowerLines = _dataSet.Tables("iPowerLines")
            Dim result As Decimal = 0.0D
            For Each line In PowerLineIDs
                If _parent.IsLineNonCriticalDisconnected(line) Then
                    result += CDec(tPowerLines.Lookups(line)("DisconnectCost"))
                End If
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets the total cost of disconnecting Facilities in this subgrid.
    ''' </summary>
    Public ReadOnly Property FacilityDisconnectCost As Decimal
        Get
            Dim tIFacilities = _dataSet.Tables("iFacilities")
            Dim result As Decimal = 0.0D
            For Each factID As Integer In UnpoweredFacilityIDs
                result += CDec(tIFacilities.Lookups(factID)("DisconnectCost"))
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets the generators already purchased in this subgrid.
    ''' Each item represents and invetment in one generator type
    ''' made by account of one subgrid.
    ''' </summary>
    Public ReadOnly Property GeneratorPurchases As IEnumerable(Of (GeneratorID As Integer, Quantity As Integer))
        Get
            ' This is a deferred query. It runs again on every enumeration, so callers see the
            ' rows in oGenPurchases as they are at that time.
            Return From row In dbu.ActiveRows(_dataSet.Tables("oGenPurchases"))
                   Where CInt(row("SubGridID")) = ID
                   Select (CInt(row("GeneratorID")), CInt(row("Quantity")))
        End Get
    End Property

End Class
