' Builds a grid screen whose rows are facilities and whose editable columns are user-added
' inclusion sets, each headed by the burden computed for that set. Grid facilities use their
' positive IDs as row keys and non-grid facilities use negated IDs. Inclusion-set columns use
' negative keys, which is how edits, deletions and reads tell them from the two fixed database
' columns. Each set is a per-facility Boolean dictionary: toggling a cell updates it, recomputes
' the burden through FacilityStatusProvider, and rewrites the column caption.
Imports Dravotix.ReNCAT.Burden
Imports Dravotix.ReNCAT.GUI.DBEntityUI
Imports Dravotix.ReNCAT.GUI.Legacy

Namespace Screens
    Friend Module BurdenCalculatorScreen
        Public Function CreateForm(dataset As DBEngine.DBDataSet) As UIForm
            Dim view As New View(dataset)
            Return New frmSingleEntityGrid(view)
        End Function

        Private Class View
            Inherits AbstractEntityView

            ''' <summary>
            ''' Inclusion-set keys start here and count down (-1, -2, ...), so they stay negative
            ''' and can be told apart by sign.
            ''' </summary>
            Private Const InitialInclusionSetIndex As Integer = -1

            Private ReadOnly _data As DBEngine.DBDataSet
            Private ReadOnly _facTable As DBEngine.DBTable
            Private ReadOnly _nonGridFacTable As DBEngine.DBTable
            ''' <summary>
            ''' Key that the next inclusion set will take; AddNewInclusionSet decrements it after
            ''' each use.
            ''' </summary>
            Private _nextFlagSetIndex As Object = InitialInclusionSetIndex

            ''' <summary>
            ''' Outer key is the inclusion-set column key; inner key is the signed facility row key;
            ''' True means the facility is included.
            ''' </summary>
            Private ReadOnly _inclusionFlags As New Dictionary(Of Integer, Dictionary(Of Integer, Boolean))

            Private ReadOnly _calculator As IBurdenProvider(Of Integer)

            Public Sub New(dataset As DBEngine.DBDataSet)
                ' The base view gets the fixed columns first; the fields below must be assigned
                ' before AddNewInclusionSet, which reads both tables and the calculator.
                MyBase.New(InitialColumns(dataset))
                _data = dataset
                _facTable = _data.Tables("iFacilities")
                _nonGridFacTable = _data.Tables("iNonGridFacilities")

                Dim model = New DBBurdenModel(dataset)
                Dim variationProvider = New DBEffortVariationProvider(dataset)
                _calculator = BurdenCalculator.FromModelAndVariationProvider(Of Integer)(model, variationProvider, Nothing, Nothing)

                ' The screen opens with one set in which every active facility is included.
                AddNewInclusionSet()

                ' Matches the two columns yielded by InitialColumns.
                Me.FixedColumnCount = 2
                Me.CanEditWithResults = True
                Me.EntityName = "Power Scenario"
                Me.ExtendFinalColumn = False
            End Sub

            Public Overrides Sub BeginModificationSet()
            End Sub

            Public Overrides Sub EndModificationSet()
            End Sub

            Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
                Get
                    'return both grid and non-grid facility IDs, negated in the latter case
                    Return _
                        DbUtilities.ActiveRows(_facTable).Select(Function(row) CObj(row("ID"))).Concat(
                            DbUtilities.ActiveRows(_nonGridFacTable).Select(Function(row) CObj(-CType(row("ID"), Integer))))
                End Get
            End Property

            Public Overrides Sub DeleteEntity(rkey As Object)
            End Sub

            Public Overrides Sub DeleteCellEntities(rkeys As IReadOnlyCollection(Of Object), ckeys As IReadOnlyCollection(Of Object))
                For Each ckey In ckeys
                    ' Only inclusion-set columns (negative keys) are removed; the fixed columns
                    ' are left in place.
                    If CType(ckey, Integer) < 0 Then
                        Dim inclusionSetIndex = CType(ckey, Integer)
                        ' The flags are dropped together with the column, so the key is not looked
                        ' up again.
                        _inclusionFlags.Remove(inclusionSetIndex)
                        Dim col = GetColumn(ckey)
                        Me.RemoveColumnDef(col)
                    End If
                Next
            End Sub

            Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
                Dim facility = CType(rkey, Integer)
                Dim inclusionSetIndex = CType(ckey, Integer)
                If CType(ckey, Integer) > 0 Then
                    ' A negative row key is a non-grid facility; it is negated back to its table
                    ' ID, e.g. row key -7 reads non-grid ID 7.
                    Dim row = If(facility > 0, _facTable.Lookups(facility), _nonGridFacTable.Lookups(-facility))
                    Return row(inclusionSetIndex)
                Else
                    ' Inclusion-set cells come from the flag dictionary rather than the database.
                    Return _inclusionFlags(inclusionSetIndex)(facility)
                End If
            End Function

            Public Overrides Function SetCellValue(rkey As Object, ckey As Object, value As Object) As Boolean
                Dim inclusionSetIndex = CType(ckey, Integer)
                ' Non-negative keys are the fixed columns, so edits to them are refused.
                If inclusionSetIndex >= 0 Then Return False
                _inclusionFlags(inclusionSetIndex)(CType(rkey, Integer)) = CType(value, Boolean)
                ' The whole set is recomputed, not just the changed facility, and the caption then
                ' shows the new total; OnColumnModified makes the grid pick up the new header.
                Dim newBurden = CalculateBurden(inclusionSetIndex)
                DirectCast(GetColumn(ckey), ColumnDefBase).Caption = newBurden.ToString()
                OnColumnModified(ckey)
                Return True
            End Function

            ''' <summary>
            ''' With the counter at -3, the new column gets key -3 and the counter moves to -4; the
            ''' set starts with all active facilities included, and its caption shows that set's
            ''' burden.
            ''' </summary>
            Private Sub AddNewInclusionSet()
                Dim index = _nextFlagSetIndex
                _nextFlagSetIndex -= 1
                _inclusionFlags.Add(CType(index, Integer), New Dictionary(Of Integer, Boolean))
                IncludeAllFacilitiesInSet(_inclusionFlags(CType(index, Integer)))
                Dim col As New ColumnDefBase() With {
                    .Caption = CStr(CalculateBurden(CType(index, Integer))),
                    .DataType = GetType(Boolean),
                    .Key = index
                }
                AddColumnDef(col)
            End Sub

            Private Function CalculateBurden(inclusionSetIndex As Integer) As Double
                ' A fresh provider wraps the live dictionary on each call, so the latest flags are
                ' always used.
                Return _calculator.CalculateBurden(New FacilityStatusProvider(_inclusionFlags(inclusionSetIndex)))
            End Function

            Public Overrides Function AddNewEntity() As Object
                AddNewInclusionSet()
                Return True
            End Function

            Protected Overrides Function CreateDefaultSorter() As IComparer
                Dim gridSort As New MultiColumnRowComparer(_facTable, {"FacilityCategoryID", "SortOrder"})
                Dim nonGridSort As New MultiColumnRowComparer(_nonGridFacTable, {"FacilityCategoryID", "SortOrder"})
                ' Rows with different signs are ordered by descending key, which places grid
                ' facilities (positive) before non-grid ones. For example, f1 = 3 and f2 = -4
                ' gives -4.CompareTo(3) = -1, so 3 comes first. Rows in the same table are ordered
                ' by category, then SortOrder.
                Return Comparer(Of Integer).Create(Function(f1 As Integer, f2 As Integer) As Integer
                                                       If (f1 > 0) <> (f2 > 0) Then
                                                           Return f2.CompareTo(f1)
                                                       ElseIf f1 > 0 Then
                                                           Return gridSort.Compare(f1, f2)
                                                       Else
                                                           ' Negated back to table IDs before the comparer
                                                           ' looks up rows.
                                                           Return nonGridSort.Compare(-f1, -f2)
                                                       End If
                                                   End Function)
            End Function

            ''' <summary>
            ''' Only active rows are flagged, using the same signed keys as RowKeys.
            ''' </summary>
            Public Sub IncludeAllFacilitiesInSet(flags As Dictionary(Of Integer, Boolean))
                For Each row In DbUtilities.ActiveRows(_facTable)
                    flags(CInt(row("ID"))) = True
                Next
                For Each row In DbUtilities.ActiveRows(_nonGridFacTable)
                    flags(-CInt(row("ID"))) = True
                Next
            End Sub

            ''' <summary>
            ''' Yields the category and name columns of the grid facility table; these become the
            ''' two fixed columns.
            ''' </summary>
            Public Shared Iterator Function InitialColumns(dataset As DBEngine.DBDataSet) As IEnumerable(Of IEntityView.Column)
                Dim facTable = dataset.Tables("iFacilities")
                For Each name In New String() {"FacilityCategoryID", "Name"}
                    Dim dbcol = facTable.Columns(name)
                    Yield New TableEntityView.DBColumnDef(dbcol)
                Next
            End Function
        End Class

        ''' <summary>
        ''' Exposes a flag dictionary to the burden calculator as per-facility service scaling.
        ''' </summary>
        Private Class FacilityStatusProvider
            Implements IFacilityStatusProvider(Of Integer)

            Private ReadOnly _flags As IReadOnlyDictionary(Of Integer, Boolean)

            Public Sub New(flags As IReadOnlyDictionary(Of Integer, Boolean))
                _flags = flags
            End Sub

            Public Function FacilityServiceScalingFactor(facility As Integer) As Double Implements IFacilityStatusProvider(Of Integer).FacilityServiceScalingFactor
                ' An excluded facility counts as fully out of service (0.0), and an included one
                ' as full service (1.0).
                If Not _flags(facility) Then Return 0.0
                Return 1.0
            End Function
        End Class
    End Module
End Namespace
