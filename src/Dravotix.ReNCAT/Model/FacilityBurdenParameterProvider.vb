' Stores two effort values for each facility, for use in burden calculations. Each facility must
' have its values set exactly once before either getter is called for it.
Imports Dravotix.ReNCAT.Evaluation.Burden

Namespace Model
Friend Class FacilityBurdenParameterProvider
    Implements IFacilityBurdenParameterProvider
    ' This provides an implementation of IFacilityBurdenParameterProvider which stores burden calculation 
    ' parameters which are specific to a particular facility

    Private _parameterMap As New Dictionary(Of Facility, BurdenParameter)

    Public Sub SetBurdenParameters(facility As Facility, zeroDistanceEffort As Double, effortPerFoot As Double)
        ' Dictionary.Add throws ArgumentException if the facility already has parameters, so
        ' values cannot be replaced.
        _parameterMap.Add(facility, New BurdenParameter With {.ZeroDistanceEffort = zeroDistanceEffort, .EffortPerFoot = effortPerFoot})
    End Sub

    Public Function GetZeroDistanceEffort(facility As Facility) As Double Implements IFacilityBurdenParameterProvider.GetZeroDistanceEffort
        ' The indexer throws KeyNotFoundException for a facility that SetBurdenParameters has not
        ' been called for.
        Return _parameterMap(facility).ZeroDistanceEffort
    End Function

    Public Function GetDistanceEffortPerFoot(facility As Facility) As Double Implements IFacilityBurdenParameterProvider.GetDistanceEffortPerFoot
        Return _parameterMap(facility).EffortPerFoot
    End Function

    Private Structure BurdenParameter
        Public ZeroDistanceEffort As Double
        Public EffortPerFoot As Double
    End Structure
End Class
End Namespace
