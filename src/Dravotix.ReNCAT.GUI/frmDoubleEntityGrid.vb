''' <summary>
''' A screen with two grids side by side: the left view, usually the categories, and the right
''' view, whose rows the left selection can filter.
''' </summary>
Public Class frmDoubleEntityGrid
    Inherits frmSingleEntityGrid

    Private ReadOnly _filters As New List(Of SelectionViewFilter)

    Public Sub New(leftView As IEntityView, rightView As IEntityView)
        MyBase.New()
        Me.Text = rightView.Caption
        Dim split As New SplitContainer() With {.Dock = DockStyle.Fill}
        Me.Controls.Add(split)
        split.SplitterDistance = 250
        Me.LeftGrid = AddGrid(leftView, split.Panel1)
        Me.Grid = AddGrid(rightView, split.Panel2)
    End Sub

    Public Property LeftGrid As EntityGrid

    ''' <summary>
    ''' Shows in the given view only the rows whose column equals the entity selected on the left.
    ''' </summary>
    Public Sub AddLeftSelectionFilter(view As IEntityView, columnKey As Object)
        _filters.Add(New SelectionViewFilter(Me.LeftGrid, view, columnKey) With {.SelectionSource = Me.LeftGrid})
    End Sub
End Class
