Imports C1.Win.C1FlexGrid

''' <summary>
''' The editing grid: shows the rows and columns of an IEntityView, one row per row key and one
''' column per column definition under a fixed caption row, and carries every Edit command out
''' through the view. Cells changed in the grid (typed, pasted or filled) are written to the view;
''' the view's events bring its changes back into the grid.
''' </summary>
Public Class EntityGrid
    Inherits C1FlexGrid
    Implements IOperationTarget, IEntitySelectionSource

    ''' <summary>
    ''' WithEvents lets the Handles _view.* clauses follow whichever view is assigned, so replacing
    ''' the view stops events from the old one.
    ''' </summary>
    Private WithEvents _view As IEntityView
    Private ReadOnly _clipboard As New GridClipboardAdaptor()
    ''' <summary>
    ''' Holds the column keys this grid filtered through FilterSelected, one entry per column, so
    ''' RemoveFilters clears only those filters.
    ''' </summary>
    Private ReadOnly _gridFilters As New List(Of Object)
    Private _contextMenu As ContextMenuBuilder
    ' Set while the grid itself writes cells, so those writes are not sent back to the view.
    Private _loading As Boolean

    Public Event SelectionChanged(sender As IEntitySelectionSource) Implements IEntitySelectionSource.SelectionChanged
    Public Event OperationStateChanged(sender As IOperationTarget) Implements IOperationTarget.OperationStateChanged

    ''' <summary>
    ''' A new grid has one fixed caption row and no columns until a view is set. CellRange selection
    ''' allows the rectangular selections used by Delete and the Fill commands.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Rows.Count = 1
        Me.Rows.Fixed = 1
        Me.Cols.Count = 0
        Me.Cols.Fixed = 0
        Me.SelectionMode = SelectionModeEnum.CellRange
        Me.AllowDragging = AllowDraggingEnum.None
        ' An optional style string from GlobalVariables is applied to the grid's styles.
        If Not String.IsNullOrEmpty(GlobalVariables.gGridStyleInput) Then Me.Styles.ParseString(GlobalVariables.gGridStyleInput)
    End Sub

    ''' <summary>
    ''' The view shown. Setting it reloads the grid; Nothing empties it.
    ''' </summary>
    Public Property View As IEntityView
        Get
            Return _view
        End Get
        Set(value As IEntityView)
            _view = value
            ' Filter keys belong to the previous view, so they are dropped before the new one
            ' loads.
            _gridFilters.Clear()
            ' Before the handle exists, OnHandleCreated builds the menu instead, so the menu is
            ' not built twice.
            If IsHandleCreated Then AttachContextMenu()
            LoadView()
        End Set
    End Property

    ''' <summary>
    ''' The view's own operations may be added after the grid is made, so the context menu is built
    ''' once the grid is shown.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        AttachContextMenu()
    End Sub

    Private Sub AttachContextMenu()
        ' The previous menu builder is disposed before a new one replaces it. With no view the
        ' grid has no context menu.
        If _contextMenu IsNot Nothing Then _contextMenu.Dispose()
        _contextMenu = If(_view Is Nothing, Nothing, New ContextMenuBuilder(Me))
        Me.ContextMenuStrip = If(_contextMenu Is Nothing, Nothing, _contextMenu.TargetContextMenu)
    End Sub

#Region "Loading"

    Private Sub LoadView()
        ' _loading suppresses OnCellChanged while the grid fills its own cells, and Redraw is off
        ' so the grid does not repaint for each cell. The Finally block restores both even if the
        ' view throws.
        _loading = True
        Me.Redraw = False
        Try
            If _view Is Nothing Then
                Me.Rows.Count = Me.Rows.Fixed
                Me.Cols.Count = 0
                Return
            End If
            Dim columns = _view.Columns
            ' Any group name adds a second fixed row: row 0 holds group names, row 1 holds
            ' captions, and data starts at row 2. Otherwise captions are in row 0 and data starts
            ' at row 1.
            Dim grouped = columns.Any(Function(col) Not String.IsNullOrEmpty(col.GroupName))
            Me.Rows.Count = 0
            Me.Rows.Fixed = If(grouped, 2, 1)
            Me.Cols.Count = columns.Count
            Me.Cols.Frozen = _view.FixedColumnCount
            Me.ExtendLastCol = _view.ExtendFinalColumn
            For c = 0 To columns.Count - 1
                Dim def = columns(c)
                Dim col = Me.Cols(c)
                ' The column key is kept in UserData; LoadRow, OnCellChanged, SetCell and
                ' FilterSelected read it from there. A column with no key is never filled or
                ' written.
                col.UserData = def.Key
                col.Visible = def.Visible
                ' A cell is editable only if the column allows it, the view allows modification
                ' and the column is not a separator.
                col.AllowEditing = def.AllowEditing AndAlso _view.CanModifyEntities AndAlso Not def.IsSeparator
                col.DataType = If(def.DataType, GetType(Object))
                col.Format = def.Format
                col.DataMap = def.DataMap
                ' Drop-down choices become the grid's "|"-separated combo list.
                col.ComboList = If(def.DropDownList Is Nothing, Nothing, String.Join("|", def.DropDownList))
                If def.IsSeparator Then col.Width = 8
                If grouped Then Me(0, c) = def.GroupName
                Me(Me.Rows.Fixed - 1, c) = def.Caption
            Next
            LoadRows()
        Finally
            Me.Redraw = True
            _loading = False
        End Try
        ' These events are raised only after a load with a view completes. When the view is
        ' Nothing, the Return inside Try skips them.
        RaiseEvent SelectionChanged(Me)
        RaiseEvent OperationStateChanged(Me)
    End Sub

    Private Sub LoadRows()
        Dim keys = _view.RowKeys.ToArray()
        ' Without a comparer, rows keep the order the view returns its keys in.
        If _view.SortingComparer IsNot Nothing Then Array.Sort(keys, _view.SortingComparer)
        Me.Rows.Count = Me.Rows.Fixed + keys.Length
        For i = 0 To keys.Length - 1
            Dim r = Me.Rows.Fixed + i
            ' The row key is kept in UserData; FindRow and every edit map grid rows back to
            ' entities through it.
            Me.Rows(r).UserData = keys(i)
            LoadRow(r)
        Next
    End Sub

    Private Sub LoadRow(r As Integer)
        Dim rkey = Me.Rows(r).UserData
        For c = 0 To Me.Cols.Count - 1
            Dim ckey = Me.Cols(c).UserData
            If ckey IsNot Nothing Then Me(r, c) = _view.GetCellValue(rkey, ckey)
        Next
        Dim style = If(_view.StyleProvider Is Nothing, DisplayStyle.Normal, _view.StyleProvider.ProvideStyle(rkey))
        ' GrayedOut and Highlight map to the grid's named styles. Any other value clears the row
        ' style back to the default.
        Me.Rows(r).Style = If(style = DisplayStyle.GrayedOut, Me.Styles("GrayedOut"),
                              If(style = DisplayStyle.Highlight, Me.Styles("Highlight"), Nothing))
    End Sub

    ''' <summary>
    ''' The search is linear over data rows only. It returns -1 for a key that is not shown, for
    ''' example a row hidden by a filter.
    ''' </summary>
    Private Function FindRow(rkey As Object) As Integer
        For r = Me.Rows.Fixed To Me.Rows.Count - 1
            If Object.Equals(Me.Rows(r).UserData, rkey) Then Return r
        Next
        Return -1
    End Function

    Private Function FindCol(ckey As Object) As Integer
        For c = 0 To Me.Cols.Count - 1
            If Object.Equals(Me.Cols(c).UserData, ckey) Then Return c
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Any change to rows or columns rebuilds the whole grid, then reselects the old top-left cell
    ''' clamped into range. For example, a selection at row 10 with 5 data rows and 1 fixed row
    ''' moves to row 5.
    ''' </summary>
    Private Sub Reload() Handles _view.VisibleEntitiesChanged, _view.EntityAdded, _view.EntityDeleted,
                                 _view.ColumnAdded, _view.ColumnDeleted, _view.ColumnModified
        Dim sel = Me.Selection
        LoadView()
        If Me.Rows.Count > Me.Rows.Fixed AndAlso Me.Cols.Count > 0 Then
            Me.Select(Math.Min(Math.Max(sel.TopRow, Me.Rows.Fixed), Me.Rows.Count - 1), Math.Min(Math.Max(sel.LeftCol, 0), Me.Cols.Count - 1))
        End If
    End Sub

    Private Sub OnEntityModified(view As IEntityView, rkey As Object) Handles _view.EntityModified
        Dim r = FindRow(rkey)
        ' A change to a row the grid does not show is ignored.
        If r < 0 Then Return
        _loading = True
        Try
            LoadRow(r)
        Finally
            _loading = False
        End Try
    End Sub

    Private Sub OnCellModified(view As IEntityView, rkey As Object, ckey As Object) Handles _view.CellModified
        ' A single cell change reloads its whole row, which also refreshes the row style.
        OnEntityModified(view, rkey)
    End Sub

    Private Sub OnStylesChanged(view As IEntityView) Handles _view.StylesChanged
        _loading = True
        Try
            For r = Me.Rows.Fixed To Me.Rows.Count - 1
                LoadRow(r)
            Next
        Finally
            _loading = False
        End Try
    End Sub

#End Region

#Region "Editing"

    Private Sub OnBeforeEdit(sender As Object, e As RowColEventArgs) Handles Me.BeforeEdit
        ' Editing is cancelled in fixed rows, in non-editable columns, or when the view's
        ' BeforeModifyEntity returns False.
        If _view Is Nothing OrElse e.Row < Me.Rows.Fixed OrElse Not Me.Cols(e.Col).AllowEditing OrElse Not _view.BeforeModifyEntity() Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' A cell the user or the clipboard changed is written to the view; a value the view refuses,
    ''' or can't take, is put back and the reason shown.
    ''' </summary>
    Private Sub OnCellChanged(sender As Object, e As RowColEventArgs) Handles Me.CellChanged
        If _loading OrElse _view Is Nothing OrElse e.Row < Me.Rows.Fixed Then Return
        Dim rkey = Me.Rows(e.Row).UserData
        Dim ckey = Me.Cols(e.Col).UserData
        If ckey Is Nothing Then Return
        Dim value = Me(e.Row, e.Col)
        ' A cleared cell is sent as Nothing, not as an empty string.
        If TypeOf value Is String AndAlso String.IsNullOrEmpty(CStr(value)) Then value = Nothing
        Dim accepted As Boolean
        Try
            ' BeforeAcceptEdit is asked only when the view says the edit requires approval.
            accepted = Not _view.EditRequiresApproval(rkey, ckey) OrElse _view.BeforeAcceptEdit(rkey, ckey, value)
            If accepted Then
                ' Even a single typed value is wrapped in a modification set, so it forms its own
                ' undo step.
                _view.BeginModificationSet()
                Try
                    accepted = _view.SetCellValue(rkey, ckey, value)
                Finally
                    _view.EndModificationSet()
                End Try
            End If
        Catch ex As Exception
            accepted = False
            MessageBox.Show(Me, ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' A refused or failed edit reloads the row from the view, which puts the old value back in
        ' the cell.
        If Not accepted Then OnEntityModified(_view, rkey)
    End Sub

    Private Sub OnAfterSelChange(sender As Object, e As RangeEventArgs) Handles Me.AfterSelChange
        RaiseEvent SelectionChanged(Me)
        RaiseEvent OperationStateChanged(Me)
    End Sub

    ''' <summary>
    ''' Runs an edit of several cells or rows as one undo step, after the view allows editing.
    ''' </summary>
    Private Sub ModifyAsOneStep(edit As Action)
        ' Returns without running the edit if the view cannot be modified or BeforeModifyEntity
        ' declines.
        If _view Is Nothing OrElse Not _view.CanModifyEntities OrElse Not _view.BeforeModifyEntity() Then Return
        _view.BeginModificationSet()
        Try
            edit()
        Finally
            _view.EndModificationSet()
        End Try
    End Sub

    Private ReadOnly Property SelectedDataRows As IEnumerable(Of Integer)
        Get
            Dim sel = Me.Selection
            ' Clamps the selection below the fixed rows and drops hidden rows. For example, TopRow
            ' 0, BottomRow 3 and 1 fixed row give Range(1, 3), which is rows 1 to 3. A selection
            ' only in fixed rows gives count 0.
            Return Enumerable.Range(Math.Max(sel.TopRow, Me.Rows.Fixed), Math.Max(0, sel.BottomRow - Math.Max(sel.TopRow, Me.Rows.Fixed) + 1)).
                Where(Function(r) r < Me.Rows.Count AndAlso Me.Rows(r).Visible)
        End Get
    End Property

    Private ReadOnly Property SelectedEditableCols As IEnumerable(Of Integer)
        Get
            Dim sel = Me.Selection
            ' Only visible, editable columns inside the selection count, so Delete and the Fill
            ' commands skip read-only columns.
            Return Enumerable.Range(Math.Max(sel.LeftCol, 0), Math.Max(0, sel.RightCol - Math.Max(sel.LeftCol, 0) + 1)).
                Where(Function(c) c < Me.Cols.Count AndAlso Me.Cols(c).Visible AndAlso Me.Cols(c).AllowEditing)
        End Get
    End Property

    Private Sub SetCell(r As Integer, c As Integer, value As Object)
        ' Writes straight to the view, with no approval check. The grid cell changes only when the
        ' view reports the change back through its events.
        _view.SetCellValue(Me.Rows(r).UserData, Me.Cols(c).UserData, value)
    End Sub

    Public Sub AddEntity() Implements IOperationTarget.AddEntity
        AddEntities(1)
    End Sub

    Public Sub AddMultipleEntities() Implements IOperationTarget.AddMultipleEntities
        ' The count comes from the user; a count of zero or less makes AddEntities do nothing.
        AddEntities(UI.Utilities.GetMultiEntityAddCount(_view.EntityNamePlural))
    End Sub

    Private Function AddEntities(count As Integer) As List(Of Object)
        Dim added As New List(Of Object)
        If count <= 0 OrElse _view Is Nothing OrElse Not _view.CanAddRemoveEntities OrElse Not _view.BeforeAddEntities() Then Return added
        _view.BeginModificationSet()
        Try
            For i = 1 To count
                added.Add(_view.AddNewEntity())
            Next
        Finally
            _view.EndModificationSet()
        End Try
        ' The last added row is selected in the current column, or column 0 if there is none. If
        ' that row is filtered out, the selection stays where it was.
        Dim r = FindRow(added.Last())
        If r >= 0 Then Me.Select(r, Math.Max(0, Me.Col))
        Return added
    End Function

    Public Sub DeleteEntity() Implements IOperationTarget.DeleteEntity
        If _view Is Nothing OrElse Not _view.CanAddRemoveEntities Then Return
        ' Row keys are collected before any deletion, because the view's delete events rebuild the
        ' grid and move row indices.
        Dim rkeys = SelectedDataRows.Select(Function(r) Me.Rows(r).UserData).ToList()
        If rkeys.Count = 0 OrElse Not _view.BeforeDeleteEntities(rkeys) Then Return
        _view.BeginModificationSet()
        Try
            For Each rkey In rkeys
                _view.DeleteEntity(rkey)
            Next
        Finally
            _view.EndModificationSet()
        End Try
    End Sub

    Public Sub Duplicate() Implements IOperationTarget.Duplicate
        If _view Is Nothing OrElse Not _view.CanAddRemoveEntities OrElse Not _view.BeforeAddEntities() Then Return
        Dim sources = SelectedDataRows.Select(Function(r) Me.Rows(r).UserData).ToList()
        ' Copies every editable column except sort-order ones. _view.Columns is indexed by grid
        ' column, which matches because LoadView creates one grid column per definition in order.
        Dim editable = Enumerable.Range(0, Me.Cols.Count).Where(Function(c) Me.Cols(c).AllowEditing AndAlso Not _view.Columns(c).IsSortOrder).Select(Function(c) Me.Cols(c).UserData).ToList()
        _view.BeginModificationSet()
        Try
            For Each source In sources
                Dim copy = _view.AddNewEntity()
                For Each ckey In editable
                    _view.SetCellValue(copy, ckey, _view.GetCellValue(source, ckey))
                Next
            Next
        Finally
            _view.EndModificationSet()
        End Try
    End Sub

    Public Sub Cut() Implements IOperationTarget.Cut
        ' Cut clears the selected cells through Delete; it does not remove rows.
        Copy()
        Delete()
    End Sub

    Public Sub Copy() Implements IOperationTarget.Copy
        _clipboard.CopySelectionToClipboard(Me)
    End Sub

    Public Sub CopyAllWithColumnHeaders()
        _clipboard.CopyFullGridToClipboard(Me)
    End Sub

    Public Sub Paste() Implements IOperationTarget.Paste
        ModifyAsOneStep(Sub() _clipboard.PasteFromClipboard(Me))
    End Sub

    ''' <summary>
    ''' Adds one new row for each clipboard row and pastes the clipboard into them.
    ''' </summary>
    Public Sub PasteAsNew() Implements IOperationTarget.PasteAsNew
        ' ClipboardReader counts every clipboard line, blank ones included, so one new entity is
        ' added per line.
        Dim count = New ClipboardReader().RowCount
        If count = 0 OrElse _view Is Nothing OrElse Not _view.CanAddRemoveEntities OrElse Not _view.BeforeAddEntities() Then Return
        Dim leftCol = Math.Max(0, Me.Selection.LeftCol)
        _view.BeginModificationSet()
        Try
            ' All entities are added first, and the ToList forces this. Their rows are then looked
            ' up, and any not shown are dropped. For example, three clipboard lines creating rows
            ' 7 to 9 give a selection of rows 7 to 9 in the left column, where the paste starts.
            Dim rows = Enumerable.Range(0, count).Select(Function(i) _view.AddNewEntity()).ToList().Select(Function(k) FindRow(k)).Where(Function(r) r >= 0).ToList()
            If rows.Count > 0 Then
                Me.Select(rows.Min(), leftCol, rows.Max(), leftCol, False)
                _clipboard.PasteFromClipboard(Me)
            End If
        Finally
            _view.EndModificationSet()
        End Try
    End Sub

    ''' <summary>
    ''' Clears the selected editable cells; a view that stores cells as entities removes them.
    ''' </summary>
    Public Sub Delete() Implements IOperationTarget.Delete
        Dim rows = SelectedDataRows.ToList()
        Dim cols = SelectedEditableCols.ToList()
        If rows.Count = 0 OrElse cols.Count = 0 Then Return
        ModifyAsOneStep(Sub()
                            ' The view first removes cell entities for the selected rows and
                            ' columns, then each selected cell is set to Nothing, all as one step.
                            _view.DeleteCellEntities(rows.Select(Function(r) Me.Rows(r).UserData).ToList(), cols.Select(Function(c) Me.Cols(c).UserData).ToList())
                            For Each r In rows
                                For Each c In cols
                                    SetCell(r, c, Nothing)
                                Next
                            Next
                        End Sub)
    End Sub

    Public Sub FillDown() Implements IOperationTarget.FillDown
        Dim rows = SelectedDataRows.ToList()
        ModifyAsOneStep(Sub() Fill(rows, SelectedEditableCols.ToList(), True, True))
    End Sub

    Public Sub FillUp() Implements IOperationTarget.FillUp
        ' Reversed so the bottom row is the source and its values are copied upward.
        Dim rows = SelectedDataRows.Reverse().ToList()
        ModifyAsOneStep(Sub() Fill(rows, SelectedEditableCols.ToList(), True, False))
    End Sub

    Public Sub FillRight() Implements IOperationTarget.FillRight
        ModifyAsOneStep(Sub() Fill(SelectedDataRows.ToList(), SelectedEditableCols.ToList(), False, True))
    End Sub

    Public Sub FillLeft() Implements IOperationTarget.FillLeft
        ' Reversed so the rightmost selected column is the source for FillLeft.
        ModifyAsOneStep(Sub() Fill(SelectedDataRows.ToList(), SelectedEditableCols.Reverse().ToList(), False, False))
    End Sub

    ''' <summary>
    ''' Copies the first row's (or column's) values of the selection over the others, in the order
    ''' given.
    ''' </summary>
    Private Sub Fill(rows As List(Of Integer), cols As List(Of Integer), alongRows As Boolean, forward As Boolean)
        ' The first row or column in the given order is the source. For example, FillDown over
        ' rows 2 to 5 in column 3 writes the value of (2, 3) into rows 3, 4 and 5.
        If rows.Count = 0 OrElse cols.Count = 0 Then Return
        If alongRows Then
            For Each c In cols
                ' The source value is read from the grid cell, not from the view.
                Dim value = Me(rows(0), c)
                For Each r In rows.Skip(1)
                    SetCell(r, c, value)
                Next
            Next
        Else
            For Each r In rows
                Dim value = Me(r, cols(0))
                For Each c In cols.Skip(1)
                    SetCell(r, c, value)
                Next
            Next
        End If
    End Sub

    Public Sub SelectAll() Implements IOperationTarget.SelectAll
        If Me.Rows.Count > Me.Rows.Fixed AndAlso Me.Cols.Count > 0 Then
            Me.Select(Me.Rows.Fixed, 0, Me.Rows.Count - 1, Me.Cols.Count - 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Shows only the rows whose value in the selected column equals the selected cell's.
    ''' </summary>
    Public Sub FilterSelected() Implements IOperationTarget.FilterSelected
        ' Needs a current cell in a data row and a valid column.
        If _view Is Nothing OrElse Me.Row < Me.Rows.Fixed OrElse Me.Col < 0 Then Return
        Dim ckey = Me.Cols(Me.Col).UserData
        If ckey Is Nothing Then Return
        Dim value = _view.GetCellValue(Me.Rows(Me.Row).UserData, ckey)
        ' The column key is recorded only once, however many times that column is filtered.
        If Not _gridFilters.Contains(ckey) Then _gridFilters.Add(ckey)
        _view.SetValueEqualsFilter(ckey, value)
    End Sub

    Public Sub RemoveFilters() Implements IOperationTarget.RemoveFilters
        ' The list is copied and emptied before the view's filters are cleared, so the grid keeps
        ' no record of them afterwards.
        Dim filtered = _gridFilters.ToList()
        _gridFilters.Clear()
        For Each ckey In filtered
            _view.ClearColumnFilter(ckey)
        Next
    End Sub

    Public Sub FindAndFocusRow(rkey As Object)
        Dim r = FindRow(rkey)
        If r >= 0 Then
            ' The found row is selected in the current column and the grid takes focus. A key that
            ' is not shown does nothing.
            Me.Select(r, Math.Max(0, Me.Col))
            Me.Focus()
        End If
    End Sub

#End Region

#Region "State"

    Public ReadOnly Property OperationState As IOperationTargetState Implements IOperationTarget.OperationState
        Get
            Dim state As New OperationTargetState()
            ' With no view, the new state is returned without any flag set here.
            If _view Is Nothing Then Return state
            Dim hasRows = SelectedDataRows.Any()
            Dim canEdit = _view.CanModifyEntities
            Dim canAdd = _view.CanAddRemoveEntities
            state.EntityName = _view.EntityName
            state.EntityNamePlural = _view.EntityNamePlural
            ' Copy and Select All are offered whenever a view exists, even with no data rows.
            state.CanCopy = True
            state.CanSelectAll = True
            state.CanFilterSelected = hasRows
            state.CanRemoveFilters = _gridFilters.Count > 0
            state.CanAddEntity = canAdd
            state.CanAddMultipleEntities = canAdd
            ' Delete and Duplicate need add/remove rights and at least one visible selected data
            ' row. Paste as New needs only add rights, because it checks the clipboard when it
            ' runs.
            state.CanDeleteEntity = canAdd AndAlso hasRows
            state.CanDuplicate = canAdd AndAlso hasRows
            state.CanPasteAsNew = canAdd
            ' Cell-level edits need modify rights and a selected data row.
            state.CanPaste = canEdit AndAlso hasRows
            state.CanDelete = canEdit AndAlso hasRows
            state.CanFillDown = canEdit AndAlso hasRows
            state.CanFillUp = canEdit AndAlso hasRows
            state.CanFillRight = canEdit AndAlso hasRows
            state.CanFillLeft = canEdit AndAlso hasRows
            Return state
        End Get
    End Property

    Public ReadOnly Property NonStandardOperations As IEnumerable(Of OperationDescriptor) Implements IOperationTarget.NonStandardOperations
        Get
            Return If(_view Is Nothing, Enumerable.Empty(Of OperationDescriptor)(), _view.NonStandardOperations)
        End Get
    End Property

    Public ReadOnly Property SelectedEntities As ICollection(Of Object) Implements IEntitySelectionSource.SelectedEntities
        Get
            ' Keys come in top-to-bottom order, with hidden rows and fixed rows left out.
            Return SelectedDataRows.Select(Function(r) Me.Rows(r).UserData).ToList()
        End Get
    End Property

    Public ReadOnly Property FirstSelectedEntity As Object Implements IEntitySelectionSource.FirstSelectedEntity
        Get
            ' Returns Nothing when no visible data row is selected.
            Return SelectedDataRows.Select(Function(r) Me.Rows(r).UserData).FirstOrDefault()
        End Get
    End Property

#End Region

End Class
