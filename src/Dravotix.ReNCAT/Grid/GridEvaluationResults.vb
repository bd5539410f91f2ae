' Holds the result of evaluating a grid: a total cost, plus a collection of contexts, each paired
' with a Double weight. Both setters are Protected, so only derived classes can fill them in.
Imports Dravotix.ReNCAT.Evaluation.Burden

Namespace Grid
    Public Class GridEvaluationResults
        Private _totalCost As Double

        Private _contexts As IReadOnlyCollection(Of (Double, IFacilityServiceContext))

        Public Sub New()
            ' Starts as an empty array, so the property is never Nothing before a derived class
            ' sets it.
            Me._contexts = New (Double, IFacilityServiceContext)() {}
        End Sub

        Public Property TotalCost As Double
            Get
                Return _totalCost
            End Get
            Protected Set(value As Double)
                _totalCost = value
            End Set
        End Property

        Public Property WeightedPowerContexts As IReadOnlyCollection(Of (Double, IFacilityServiceContext))
            Get
                Return _contexts
            End Get
            Protected Set(value As IReadOnlyCollection(Of (Double, IFacilityServiceContext)))
                _contexts = value
            End Set
        End Property
    End Class
End Namespace
