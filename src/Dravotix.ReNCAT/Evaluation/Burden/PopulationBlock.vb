' Holds one population block's name, centroid, attainment factor and weight, all set once in the
' constructor and read-only afterwards. Tag is the only member that can be changed later.
Imports Dravotix.ReNCAT.Burden
Imports Dravotix.ReNCAT.Model
Imports Dravotix.MADS.GeoCoordinates

Namespace Evaluation.Burden
''' <summary>
''' Default implementation of <see cref="IPopulationBlock"/>
''' </summary>
Public Class PopulationBlock
    Implements IPopulationBlock

    Public Sub New(name As String, centroid As GeoCoordinate, attainmentFactor As Double, weight As Double)
        Me.Name = name
        Me.Centroid = centroid
        Me.AttainmentFactor = attainmentFactor
        Me.Weight = weight
    End Sub

    ''' <summary>
    ''' This class never reads Tag, so callers can attach any object to it.
    ''' </summary>
    Public Property Tag As Object Implements IPopulationBlock.Tag

    Public ReadOnly Property Name As String Implements IPopulationBlock.Name

    Public ReadOnly Property Centroid As GeoCoordinate Implements IPopulationBlock.Centroid

    Public ReadOnly Property AttainmentFactor As Double Implements IPopulationBlock.AttainmentFactor

    ''' <summary>
    ''' When Weight is 0, BurdenCalculator.CalculateBlockServiceBurden returns 0 for the block
    ''' without calling its inner calculator.
    ''' </summary>
    Public ReadOnly Property Weight As Double Implements IPopulationBlock.Weight


End Class
End Namespace
