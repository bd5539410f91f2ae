' Shows how one solution's overall burden breaks down in a five-level tree grid: total, service
' category, population block, facility category providing the service, and powered facility. The
' grid is rebuilt from scratch for solution 0 when the form loads, and again whenever the solution
' grid's selection changes; an empty selection clears it. Values come from the results model and
' its burden calculator, applied to the solution's base grid.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports Dravotix.ReNCAT.Results, Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Evaluation.Burden

Public Class frmBurdenDetail
    Inherits ReadOnlyUIForm


    Private _state As OperationTargetState = New OperationTargetState
    Private _results As ResultsSet

    Sub New(results As ResultsSet)
        InitializeComponent()
        _results = results
    End Sub

    ''' <summary>
    ''' Setting the count to zero also removes the fixed header rows, which DisplaySolutionDetail
    ''' recreates on its next call.
    ''' </summary>
    Private Sub ClearBurdenGrid()
        BurdenDetailGrid.Rows.Count = 0
    End Sub

    ''' <summary>
    ''' Each data row is added with AddNode at its outline level, so it nests under the nearest
    ''' preceding row of a lower level, and the loop order builds the tree. With 2 services, 3
    ''' population blocks and 2 providing categories, the grid gets 1 + 2 + 6 + 12 = 21 data rows,
    ''' plus one row per matching facility under each category row.
    ''' </summary>
    Private Sub DisplaySolutionDetail(solution_index As Integer)
        Dim solution = _results.GetSolution(solution_index)
        Dim calculator As BurdenCalculator = _results.Model.AssessmentModel.BurdenDetailProvider
        Dim grid = Me.BurdenDetailGrid
        ' Redraw stays off while rows are built and is turned back on at the end.
        grid.Redraw = False
        grid.Rows.Count = 0
        ' The first five rows, one per outline level, label what each column means at that level
        ' and become fixed header rows below.
        With grid.Rows.AddNode(0).Row
            .Item(0) = "Total"
            .Item(1) = "Total Burden"
        End With
        With grid.Rows.AddNode(1).Row
            .Item(0) = "Service Category"
            .Item(1) = "Service Burden"
            .Item(2) = "Service Weight"
        End With
        With grid.Rows.AddNode(2).Row
            .Item(0) = "Population Block"
            .Item(1) = "Block Service Burden"
            .Item(2) = "Attainment Factor"
            .Item(3) = "Population"
        End With
        With grid.Rows.AddNode(3).Row
            .Item(0) = "Facility Category"
            .Item(1) = "Service Level"
        End With
        With grid.Rows.AddNode(4).Row
            .Item(0) = "Facility"
            .Item(1) = "Effort"
            .Item(2) = "Distance"
            .Node.Expanded = True
        End With
        grid.Rows.Fixed = 5

        ' Add the values
        With grid.Rows.AddNode(0).Row
            .Item(0) = "Overall Burden"
            .Item(1) = solution.Burden
            .Node.Expanded = True
        End With
        For Each service As FacilityService In _results.Model.Services.ServiceCategories
            Dim row As Row
            row = grid.Rows.AddNode(1).Row
            row.Item(0) = service.Name
            row.Item(1) = calculator.CalculateServiceBurden(solution.MultiGrid.BaseGrid, service)
            row.Item(2) = service.Weight
            ' Find the facility categories that provide this service
            Dim provideFacCats = (From fc As FacilityCategory In _results.Model.Domain.FacilityCategories
                               Where _results.Model.Services.GetBenefit(fc, service) <> 0).ToList()

            For Each pop As IPopulationBlock In _results.Model.AssessmentModel.PopulationBlocks
                row = grid.Rows.AddNode(2).Row
                row.Item(0) = pop.Name
                row.Item(1) = calculator.CalculateBlockServiceBurden(solution.MultiGrid.BaseGrid, pop, service)
                row.Item(2) = pop.AttainmentFactor
                ' Column 3, headed Population, holds the block's weight.
                row.Item(3) = pop.Weight
                For Each fc In provideFacCats
                    row = grid.Rows.AddNode(3).Row
                    row.Item(0) = fc.Name
                    row.Item(1) = _results.Model.Services.GetBenefit(fc, service)
                    ' Only powered facilities of the solution's base grid that belong to this
                    ' category are listed, each with its effort and its distance in feet from the
                    ' block centroid.
                    For Each fac In (From f As GridFacility In solution.MultiGrid.BaseGrid.PoweredFacilities
                                     Where f.Category Is fc)
                        row = grid.Rows.AddNode(4).Row
                        row.Item(0) = fac.Name
                        row.Item(1) = calculator.CalculateEffortToFacility(pop, fac)
                        row.Item(2) = pop.Centroid.DistanceToCoordinateInFeet(fac.Coordinates)
                    Next
                Next
            Next
        Next

        grid.AutoSizeCols(4)
        ' Called from deepest to shallowest, so level 1 is applied last.
        grid.Tree.Show(3)
        grid.Tree.Show(2)
        grid.Tree.Show(1)
        grid.Redraw = True

    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Solution 0 is shown before the selection handler is attached, so the grid is filled
        ' before the user selects anything.
        DisplaySolutionDetail(0)
        AddHandler Me.SolutionGrid.SelectionChanged, AddressOf Me.OnSolutionSelectionChanged
    End Sub
    Public Overrides ReadOnly Property Category As eFormCategory
        Get
            Return eFormCategory.Result
        End Get
    End Property

    ''' <summary>
    ''' The form is a grid-only result view whose chart options report fixed values; their setters
    ''' throw.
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
            Return _state
        End Get
    End Property

    Public Overrides Sub FindAndFocusRow(row As DBEngine.DBRow)
        Throw New NotImplementedException
    End Sub

    ''' <summary>
    ''' The menu, theme, sizing, clipboard, filter and selection commands are empty overrides here.
    ''' </summary>
    Public Overrides Sub UpdateMenu()
    End Sub

    Public Overrides Sub SetGridRedraw(redraw As Boolean)
    End Sub

    Public Overrides Sub AdjustThemeStyle()
    End Sub

    Public Overrides Sub AutoResizeColumns()
    End Sub

    Public Overrides Sub Copy()
    End Sub

    Public Overrides Sub FilterSelected()
    End Sub

    Public Overrides Sub RemoveFilters()
    End Sub

    Public Overrides Sub SelectAll()
    End Sub

    ''' <summary>
    ''' The first selected entity is taken as the solution index; any other selected entities are
    ''' ignored.
    ''' </summary>
    Private Sub OnSolutionSelectionChanged(sender As IEntitySelectionSource)
        Dim selection_index = sender.FirstSelectedEntity
        If selection_index Is Nothing Then
            ClearBurdenGrid()
            Return
        End If
        Dim index = CInt(selection_index)

        DisplaySolutionDetail(index)
    End Sub

End Class
