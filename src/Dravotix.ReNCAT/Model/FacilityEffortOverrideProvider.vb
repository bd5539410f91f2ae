Imports Dravotix.ReNCAT.Burden

Namespace Model
    ''' <summary>
    ''' Supplies repair-effort overrides per facility category, chosen by how many facilities of
    ''' that category have a nonzero service scaling factor.
    ''' </summary>
    Public Class FacilityEffortOverrideProvider
        Implements IEffortVariationProvider(Of Facility)

        Private _overrides As New Dictionary(Of FacilityCategory, SortedList(Of Integer, EffortParameterPair))
        Private _model As Model

        Friend Sub New(model As Model)
            _model = model
        End Sub

        ''' <summary>
        ''' Calling again with the same category and countOrLess replaces the earlier pair instead
        ''' of adding a second one.
        ''' </summary>
        Friend Sub AddOverride(facilityCategory As FacilityCategory, countOrLess As Integer, zeroDistanceEffort As Double, effortPerFoot As Double)
            Dim sl As SortedList(Of Integer, EffortParameterPair) = Nothing
            If Not _overrides.TryGetValue(facilityCategory, sl) Then
                sl = New SortedList(Of Integer, EffortParameterPair)
                _overrides(facilityCategory) = sl
            End If
            sl(countOrLess) = New EffortParameterPair() With {.ZeroDistanceEffort = zeroDistanceEffort,
                                                              .EffortPerFoot = effortPerFoot}
        End Sub

        Public Structure EffortOverride
            Public Category As FacilityCategory
            Public CountOrLess As Integer
            Public ZeroDistanceEffort As Double
            Public EffortPerFoot As Double
        End Structure

        ''' <summary>
        ''' Within each category, entries come out in ascending CountOrLess order, because they are
        ''' read from the SortedList.
        ''' </summary>
        Public Function GetOverridesByCategory() As IEnumerable(Of EffortOverride)
            Return From kvp In _overrides
                   From override In kvp.Value
                   Select New EffortOverride() With {.Category = kvp.Key,
                                                     .CountOrLess = override.Key,
                                                     .ZeroDistanceEffort = override.Value.ZeroDistanceEffort,
                                                     .EffortPerFoot = override.Value.EffortPerFoot}
        End Function

        Private Structure EffortParameterPair
            Public ZeroDistanceEffort As Double
            Public EffortPerFoot As Double
        End Structure

        ''' <summary>
        ''' Precondition: category must already be a key in _overrides, or the indexer throws.
        ''' Returns the override with the smallest threshold that is &gt;= count, or Nothing when
        ''' count is above every threshold. Example: thresholds 2 and 5, count 3: BinarySearch
        ''' returns -2, and -2 Xor -1 = 1, which picks the entry keyed 5. Count 6 gives index 2 =
        ''' sl.Count, so the result is Nothing.
        ''' </summary>
        Private Function GetEffortForCount(category As FacilityCategory, count As Integer) As EffortParameterPair?
            Dim sl = _overrides(category)
            Dim iFound = sl.Keys.ToList.BinarySearch(count)
            If iFound >= 0 Then
                Return sl.Values(iFound)
            Else
                ' Xor -1 is the bitwise complement. It turns a negative miss result into the index
                ' of the next larger key.
                iFound = iFound Xor -1
                If iFound = sl.Count Then
                    Return Nothing
                Else
                    Return sl.Values(iFound)
                End If
            End If
        End Function


        Public Iterator Function GetEffortVariations(facilityStates As IFacilityStatusProvider(Of Facility)) As IEnumerable(Of IEffortVariationProvider(Of Facility).EffortVariation) Implements IEffortVariationProvider(Of Facility).GetEffortVariations
            ' With no overrides the sequence is empty, and the facility query below never runs.
            If _overrides.Count = 0 Then Exit Function
            '' We have at least one effort override.
            '' Any of our facilities without overrides will use their model-defined default
            ''  operations & responses efforts, so we don't emit an EffortVariation instance.
            '' When we emit an EffortVariation instance, we will use the applicable effort
            ''  override based on the total COUNT of facilities in the same category
            ''  and not based on the count of facilities that actually use the override.
            '' Without such an override, we don't emit an EffortVariation instance.

            ''First, build a table of the overridden EffortPair values for all Facilities
            ''based on category and count of facilities in that category

            Dim effortOverridesByCategory = _model.Domain.AllFacilities _
                .Where(Function(f) _overrides.ContainsKey(f.Category) AndAlso facilityStates.FacilityServiceScalingFactor(f) <> 0) _
                .GroupBy(Function(f) f.Category, Function(Category, e) New With {.Category = Category, .Count = e.Count}) _
                .ToDictionary(Function(cc) cc.Category,
                              Function(cc) GetEffortForCount(cc.Category, cc.Count))

            ''At this point, effortOverridesByCategory contains keys for any
            ''FacilityCategory values which have facilities which have overrides
            ''configured and keyed to our set of IFacilityStateProvider(Of Facility).
            ''At least one instance of the category has a rapairStatus not equal to zero,
            ''but we may have some instances with a rapairStatus equal to zero,
            ''because those facilites may have overriden values as a function of
            ''total count of facilities with that category.
            ''For all keys with null Values, there are no overrides,
            ''so don't try to emit EffortVariation instances for such keys.

            For Each f In _model.Domain.AllFacilities
                ' A Nothing value means the category's in-service count is above every configured
                ' threshold. Those facilities keep their default efforts.
                Dim effort As EffortParameterPair?
                If effortOverridesByCategory.TryGetValue(f.Category, effort) AndAlso effort.HasValue Then
                    Yield New IEffortVariationProvider(Of Facility).EffortVariation With {.Facility = f,
                                                    .ZeroDistanceEffort = effort.Value.ZeroDistanceEffort,
                                                    .EffortPerFoot = effort.Value.EffortPerFoot}
                End If
            Next
        End Function
    End Class
End Namespace
