' Pairs a multi-grid design with its burden, both fixed at construction. Cost is not stored but
' read from the base grid's total cost each time it is asked for.
Imports DravotixInterfaceLibrary.StdLib.Unit
Imports Dravotix.ReNCAT.Grid


Namespace Results


    Public Class Solution
        ''' <summary>
        ''' The burden is kept as given, with no check here for infinity or NaN.
        ''' </summary>
        Public Sub New(multigrid As Grid.IMultiGridDesign, burden As Double)
            _MultiGrid = multigrid
            _Burden = burden
        End Sub

        Private _MultiGrid As Grid.IMultiGridDesign
        Public ReadOnly Property MultiGrid As Grid.IMultiGridDesign
            Get
                Return _MultiGrid
            End Get
        End Property

        Private _Burden As Double
        Public ReadOnly Property Burden As Double
            Get
                Return _Burden
            End Get
        End Property

        Public ReadOnly Property Cost As Decimal
            Get
                Return MultiGrid.BaseGrid.TotalCost
            End Get
        End Property

    End Class

End Namespace
