' Holds IThreatProfile, which lists disabled facilities and power lines, offers a per-item check
' for each, and carries a Double weight and an untyped Tag.
Namespace Model
    ''' <summary>
    ''' Represents a threat
    ''' </summary>
    Public Interface IThreatProfile
        ReadOnly Property DisabledFacilities As IReadOnlyCollection(Of Facility)
        ReadOnly Property DisabledPowerLines As IReadOnlyCollection(Of PowerLine)
        Function IsLineDisabled(ByVal line As PowerLine) As Boolean
        Function IsFacilityDisabled(ByVal facility As Facility) As Boolean
        ReadOnly Property Weight As Double
        ReadOnly Property Tag As Object
    End Interface

End Namespace
