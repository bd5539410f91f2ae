''' <summary>
''' An input or result screen holding one EntityGrid over a view. Every Edit and View command the
''' main window sends is carried out by the grid that last had the focus.
''' </summary>
Public Class frmSingleEntityGrid
    Inherits UIForm

    ''' <summary>
    ''' Grids are made by AddGrid, which picks the first one as active and hooks each grid's Enter
    ''' event to make it active. Assigning ActiveGrid raises OnOperationStateChanged, and the
    ''' WithEvents field relays the active grid's own state changes the same way. Category depends
    ''' on whether the view in Grid can modify entities. The chart options are fixed at off, and
    ''' their setters throw NotImplementedException.
    ''' </summary>
    Private WithEvents _activeGrid As EntityGrid

    ''' <summary>
    ''' Me.New runs first so the client size is set before the grid is added. Because _activeGrid is
    ''' still Nothing here, the grid assigned to Grid also becomes the active one.
    ''' </summary>
    Public Sub New(view As IEntityView)
        Me.New()
        Me.Text = view.Caption
        Me.Grid = AddGrid(view, Me)
    End Sub

    Protected Sub New()
        MyBase.New()
        Me.ClientSize = New Drawing.Size(800, 500)
    End Sub

    ''' <summary>The grid that shows the view.</summary>
    Public Property Grid As EntityGrid

    ''' <summary>
    ''' Creates a grid for the view, filling the given container; the first grid made is the
    ''' active one.
    ''' </summary>
    Protected Function AddGrid(view As IEntityView, container As Control) As EntityGrid
        Dim grid As New EntityGrid() With {.Dock = DockStyle.Fill}
        container.Controls.Add(grid)
        grid.View = view
        ' The lambda captures this grid, so entering any added grid makes it active and, through
        ' the setter, raises OnOperationStateChanged.
        AddHandler grid.Enter, Sub() ActiveGrid = grid
        ' Setting the field directly skips the setter, so no state-change notification is raised
        ' for the first grid.
        If _activeGrid Is Nothing Then _activeGrid = grid
        Return grid
    End Function

    Protected Property ActiveGrid As EntityGrid
        Get
            Return _activeGrid
        End Get
        Set(value As EntityGrid)
            ' Because _activeGrid is WithEvents, assigning it moves the OperationStateChanged
            ' handler from the old grid to the new one. Only the active grid's state changes reach
            ' OnGridStateChanged.
            _activeGrid = value
            OnOperationStateChanged()
        End Set
    End Property

    Private Sub OnGridStateChanged(sender As IOperationTarget) Handles _activeGrid.OperationStateChanged
        OnOperationStateChanged()
    End Sub

    Public Overrides ReadOnly Property Category As eFormCategory
        Get
            ' Grid must be set before Category is read. A view that can modify entities counts as
            ' Input, which FileSave in the main window keeps open after a save.
            Return If(Grid.View.CanModifyEntities, eFormCategory.Input, eFormCategory.Result)
        End Get
    End Property

    ''' <summary>
    ''' Only GridOnly is supported, so this setter and the chart setters below throw
    ''' NotImplementedException when assigned.
    ''' </summary>
    Public Overrides Property ResultViewType As eResultViewStyle
        Get
            Return eResultViewStyle.GridOnly
        End Get
        Set(value As eResultViewStyle)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides ReadOnly Property ResultViewAllow As eResultViewStyle
        Get
            Return eResultViewStyle.GridOnly
        End Get
    End Property

    Public Overrides ReadOnly Property CanStackChart As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Property StackSeries As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowChart3D As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowChartClustered As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowLegend As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides Property ShowChartToolbar As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Overrides ReadOnly Property OperationState As IOperationTargetState
        Get
            ' OperationState and the command methods below read _activeGrid, which stays Nothing
            ' until AddGrid has run once.
            Return _activeGrid.OperationState
        End Get
    End Property

    Public Overrides Sub FindAndFocusRow(row As DBEngine.DBRow)
        ' The grid locates the row by the value of its "ID" column, not by the row object.
        _activeGrid.FindAndFocusRow(row("ID"))
    End Sub

    Public Overrides Sub UpdateMenu()
        OnOperationStateChanged()
    End Sub

    ''' <summary>
    ''' SetGridRedraw and AdjustThemeStyle act on every grid under the form, while AutoResizeColumns
    ''' sizes only the active grid.
    ''' </summary>
    Public Overrides Sub SetGridRedraw(redraw As Boolean)
        For Each entityGrid In Me.Grids
            entityGrid.Redraw = redraw
        Next
    End Sub

    Public Overrides Sub AdjustThemeStyle()
        For Each entityGrid In Me.Grids
            entityGrid.Styles.ParseString(GlobalVariables.gGridStyleInput)
        Next
    End Sub

    Public Overrides Sub AutoResizeColumns()
        _activeGrid.AutoSizeCols()
    End Sub

    Private ReadOnly Property Grids As IEnumerable(Of EntityGrid)
        Get
            Return FindGrids(Me)
        End Get
    End Property

    ''' <summary>
    ''' Depth-first walk in which a grid is yielded before its own child controls are searched, so
    ''' grids nested in panels or splitters are found. Each enumeration walks the control tree
    ''' again.
    ''' </summary>
    Private Shared Iterator Function FindGrids(parent As Control) As IEnumerable(Of EntityGrid)
        For Each child As Control In parent.Controls
            If TypeOf child Is EntityGrid Then Yield DirectCast(child, EntityGrid)
            For Each entityGrid In FindGrids(child)
                Yield entityGrid
            Next
        Next
    End Function

    Public Overrides Sub AddEntity()
        _activeGrid.AddEntity()
    End Sub

    Public Overrides Sub AddMultipleEntities()
        _activeGrid.AddMultipleEntities()
    End Sub

    Public Overrides Sub Copy()
        _activeGrid.Copy()
    End Sub

    Public Overrides Sub Cut()
        _activeGrid.Cut()
    End Sub

    Public Overrides Sub Delete()
        _activeGrid.Delete()
    End Sub

    Public Overrides Sub DeleteEntity()
        _activeGrid.DeleteEntity()
    End Sub

    Public Overrides Sub Duplicate()
        _activeGrid.Duplicate()
    End Sub

    Public Overrides Sub FillDown()
        _activeGrid.FillDown()
    End Sub

    Public Overrides Sub FillLeft()
        _activeGrid.FillLeft()
    End Sub

    Public Overrides Sub FillRight()
        _activeGrid.FillRight()
    End Sub

    Public Overrides Sub FillUp()
        _activeGrid.FillUp()
    End Sub

    Public Overrides Sub FilterSelected()
        _activeGrid.FilterSelected()
    End Sub

    Public Overrides Sub PasteAsNew()
        _activeGrid.PasteAsNew()
    End Sub

    Public Overrides Sub Paste()
        _activeGrid.Paste()
    End Sub

    Public Overrides Sub RemoveFilters()
        _activeGrid.RemoveFilters()
    End Sub

    Public Overrides Sub SelectAll()
        _activeGrid.SelectAll()
    End Sub
End Class
