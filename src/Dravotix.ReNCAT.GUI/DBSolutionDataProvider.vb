' Presents one stored solution, made of a database row and its data set, through the grid-provider
' interfaces, translating between model objects and the integer IDs each object carries in its
' Tag. The constructor builds the solution data from the row, the data set and the threats' Tag
' IDs, then caches each subgrid's line IDs. Queries about a model object convert its Tag to an
' integer and ask the solution data. Results that go the other way resolve IDs back to domain
' objects by linear scans that match Tags. Variations pairs the threats with the per-threat
' variant data by position.
Imports DBEngine
Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Model

Public Class DBSolutionDataProvider
  Implements IGridDataProvider
  Implements IMultiGridDataProvider

  Private ReadOnly _dataSet As DBDataSet
  Private ReadOnly _domain As Domain
  Private ReadOnly _solData As DBSolutionData
  ''' <summary>
  ''' One line-ID list per subgrid, in the order of the solution's Subgrids; index i is treated as
  ''' the subgrid whose ID is SubgridIDs(i). IsLinePowered binary-searches these lists, which only
  ''' works when each list is in ascending order.
  ''' </summary>
  Private ReadOnly _subgridLineIDs As List(Of List(Of Integer))
  Private ReadOnly _threats As IReadOnlyCollection(Of IThreatProfile)

  ''' <summary>
  ''' Per-threat view of the solution that reads the parent's private domain and solution data to
  ''' turn stored IDs into domain objects.
  ''' </summary>
  Private Class DBGridVariantDataProvider
    Implements IGridVariantDataProvider

    Public ReadOnly Property Parent As DBSolutionDataProvider
    Public ReadOnly Property Data As DBGridVariantData

    Public Sub New(parent As DBSolutionDataProvider, data As DBGridVariantData)
      Me.Parent = parent
      Me.Data = data
    End Sub

    ReadOnly Property ReconnectedFacilities As IEnumerable(Of GridFacility) Implements IGridVariantDataProvider.ReconnectedFacilities
      Get
        ' Lazy query that is re-run on each enumeration; First throws InvalidOperationException if
        ' no grid facility has a matching Tag.
        Return Data.ReconnectedFacilityIDs.Select(Function(fid) Parent._domain.GridFacilities.Where(Function(f) CInt(f.Tag) = fid).First)
      End Get
    End Property

    ReadOnly Property ReconnectedNonCriticalLoads As IEnumerable(Of PowerLine) Implements IGridVariantDataProvider.ReconnectedNonCriticalLoads
      Get
        Return Data.ReconnectedNonCriticalLineIDs.Select(Function(lineID) Parent._domain.PowerLines.Where(Function(L) CInt(L.Tag) = lineID).First)
      End Get
    End Property

    ReadOnly Property DisabledSubgridLines As IEnumerable(Of PowerLine) Implements IGridVariantDataProvider.DisabledSubgridLines
      Get
        ' Finds the index whose SubgridIDs entry equals the disabled ID and returns that subgrid's
        ' first line as its representative, e.g. SubgridIDs {7, 9} with disabled {9} gives index 1
        ' and the first line of subgrid 1.
        Return Data.DisabledSubgridIDs.Select(Function(subgID) Enumerable.Range(0, Parent.SubGridCount).Where(Function(i) Parent._solData.SubgridIDs(i) = subgID).Select(Function(i) Parent.GetSubGridLines(i).First).First)
      End Get
    End Property

    ReadOnly Property DeactivatedGridFacilities As IEnumerable(Of GridFacility) Implements IGridVariantDataProvider.DeactivatedGridFacilities
      Get
        Return Enumerable.Empty(Of GridFacility)()
      End Get
    End Property

    ReadOnly Property DeactivatedNonGridFacilities As IEnumerable(Of NonGridFacility) Implements IGridVariantDataProvider.DeactivatedNonGridFacilities
      Get
        ' DirectCast needs the Tag to be a boxed Integer exactly, while the other lookups use
        ' CInt, which also converts.
        Return Data.DeactivatedNonGridFacilityIDs.Select(Function(facID) Parent._domain.NonGridFacilities.Where(Function(f) DirectCast(f.Tag, Integer) = facID).First)
      End Get
    End Property

    ''' <summary>
    ''' Single-ID form of the DisabledSubgridLines lookup; it throws if the ID matches no subgrid or
    ''' that subgrid has no lines.
    ''' </summary>
    Private Function IGridVariantDataProvider_GetDisabledSubgridLine(subgID As Integer) As PowerLine Implements IGridVariantDataProvider.GetDisabledSubgridLine
      Return Enumerable.Range(0, Parent.SubGridCount).Where(Function(i) Parent._solData.SubgridIDs(i) = subgID).Select(Function(i) Parent.GetSubGridLines(i).First).First
    End Function
  End Class

  Public Sub New(domain As Model.Domain, solutionRow As DBRow, dataSet As DBDataSet, threats As IReadOnlyCollection(Of IThreatProfile))
    _dataSet = dataSet
    _domain = domain
    _threats = threats
    ' Threat IDs are passed in the same order as _threats, which Variations later relies on when
    ' pairing by position.
    _solData = New DBSolutionData(solutionRow, dataSet, threats.Select(Function(t) CInt(t.Tag)))

    Dim capacity As Integer = _solData.SubgridIDs.Count
    _subgridLineIDs = New List(Of List(Of Integer))(capacity)
    For Each sg As DBSubgridData In _solData.Subgrids
      _subgridLineIDs.Add(sg.PowerLineIDs.ToList)
    Next
  End Sub

  ReadOnly Property TotalCost As Decimal? Implements IGridDataProvider.TotalCost
    Get
      Return _solData.TotalCost
    End Get
  End Property

  Public Function IsLinePowered(line As PowerLine) As Boolean Implements IGridDataProvider.IsLinePowered
    Dim lineID = CInt(line.Tag)
    ' True if the line's ID is found in any subgrid: a linear pass over subgrids with a binary
    ' search inside each.
    Return _subgridLineIDs.Any(Function(subList) subList.BinarySearch(lineID) >= 0)
  End Function

  ReadOnly Property SubGridCount As Integer Implements IGridDataProvider.SubGridCount
    Get
      Return _solData.SubgridIDs.Count
    End Get
  End Property

  ''' <summary>
  ''' Iterator, so nothing is read until enumeration; it yields one tuple per purchase, with the
  ''' subgrid's first line, the option, the quantity and the total cost.
  ''' </summary>
  Private Iterator Function GetGeneratorPurchases() As IEnumerable(Of (PowerLine, GeneratorOption, Integer, Decimal)) Implements IGridDataProvider.GetGeneratorPurchases
    Dim table As DBTable = _dataSet.Tables("iDiscreteGenerators")
    For Each sg As DBSubgridData In _solData.Subgrids
      ' The subgrid's first line stands for the whole subgrid; First throws if the subgrid has no
      ' lines.
      Dim lineID As Integer = sg.PowerLineIDs.First
      Dim line As PowerLine = LineFromLineID(lineID)
      For Each purchase In sg.GeneratorPurchases
        Dim genRow As DBRow = table.Lookups(purchase.GeneratorID)
        Dim cost# = CDbl(genRow("Cost"))
        Dim generatorOption As New GeneratorOption(CStr(genRow("Name")), CDec(cost), CDbl(genRow("Capacity")), genRow("ID"))

        ' Total is unit cost times quantity, computed in Double then converted, e.g. cost 1500 and
        ' quantity 3 give 4500.
        Yield (line, generatorOption, purchase.Quantity, CDec(cost * purchase.Quantity))
      Next
    Next
  End Function

  ReadOnly Property BaseGridData As IGridDataProvider Implements IMultiGridDataProvider.BaseGridData
    Get
      Return Me
    End Get
  End Property

  ReadOnly Property Variations As IReadOnlyDictionary(Of IThreatProfile, IGridVariantDataProvider) Implements IMultiGridDataProvider.Variations
    Get
      ' Builds a new dictionary and new variant providers on every get. Zip stops at the shorter
      ' sequence, and a repeated threat makes ToDictionary throw ArgumentException.
      Return _threats.Zip(_solData.VariantData, Function(t, vdata) (t, vdata)).ToDictionary(Function(kvp) kvp.Item1, Function(kvp) CType(New DBGridVariantDataProvider(Me, kvp.Item2), IGridVariantDataProvider))
    End Get
  End Property

  Public Function IsFacilityInService(facility As Facility) As Boolean Implements IGridDataProvider.IsFacilityInService
    ' Facilities that need the grid are in service when powered; others when activated.
    If facility.Category.RequiresGrid Then
      Return _solData.IsFacilityPowered(CInt(facility.Tag))
    Else
      Return _solData.IsFacilityActivated(CInt(facility.Tag))
    End If
  End Function

  Public Function IsLineNonCriticalLoadDisconnected(line As PowerLine) As Boolean Implements IGridDataProvider.IsLineNonCriticalLoadDisconnected
    Return _solData.IsLineNonCriticalDisconnected(CInt(line.Tag))
  End Function

  Public Function IsLineHardened(line As PowerLine) As Boolean Implements IGridDataProvider.IsLineHardened
    Return _solData.IsLineHardened(CInt(line.Tag))
  End Function

  Public Function GetLineCapacityUpgrades() As IEnumerable(Of LineUpgradeOption) Implements IGridDataProvider.GetLineCapacityUpgrades
    ' DirectCast requires the row to hold exactly Integer, Decimal and Double values in these
    ' columns.
    Return _solData.LineCapacityUpgrades.Select(Function(upgRow) New LineUpgradeOption(LineFromLineID(DirectCast(upgRow("PowerLineID"), Integer)), DirectCast(upgRow("UpgradeCost"), Decimal), DirectCast(upgRow("Capacity"), Double), upgRow("ID")))
  End Function

  Public Function IsFacilityDisconnected(facility As GridFacility) As Boolean Implements IGridDataProvider.IsFacilityDisconnected
    Return _solData.IsFacilityDisconnected(CInt(facility.Tag))
  End Function

  Public Function IsFacilityActivated(facility As Facility) As Boolean Implements IGridDataProvider.IsFacilityActivated
    Return _solData.IsFacilityActivated(CInt(facility.Tag))
  End Function

  Public Function IsSwitchClosed(switch As SimpleSwitch) As Boolean Implements IGridDataProvider.IsSwitchClosed
    Dim switchID = CInt(switch.Tag)
    ' Throws if the solution holds no state for this switch ID.
    Return _solData.SwitchStates.First(Function(state) state.SwitchID = switchID).Closed
  End Function

  Public Function GetSubGridLines(subgridIndex As Integer) As IEnumerable(Of PowerLine) Implements IGridDataProvider.GetSubGridLines
    ' An out-of-range index returns an empty sequence instead of throwing.
    If subgridIndex < 0 OrElse subgridIndex >= _solData.SubgridIDs.Count Then
      Return {}
    Else
      Return _subgridLineIDs(subgridIndex).Select(Function(lineID) LineFromLineID(lineID))
    End If
  End Function

  Private Function LineFromLineID(lineID As Integer) As PowerLine
    ' Linear scan of all power lines; throws if none has this ID.
    Return _domain.PowerLines.Where(Function(L) CInt(L.Tag) = lineID).First
  End Function

End Class
