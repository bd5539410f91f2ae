' Records one weighted scenario of disabled facilities and power lines. Callers fill the public
' sets directly, and interface consumers get read-only views and membership checks over those same
' sets.
Namespace Model
    Friend Class ThreatProfile
        Implements IThreatProfile

        ''' <summary>
        ''' Weight stays 0 until a caller sets it.
        ''' </summary>
        Public Property Weight As Double = 0 Implements IThreatProfile.Weight

        Public ReadOnly Property DisabledFacilities As New HashSet(Of Facility)

        Public ReadOnly Property DisabledPowerLines As New HashSet(Of PowerLine)

        Public Property Tag As Object Implements IThreatProfile.Tag

        ''' <summary>
        ''' Returns the same set typed as a read-only collection, so interface users see later
        ''' additions but get no Add through the interface.
        ''' </summary>
        Private ReadOnly Property IThreatProfile_DisabledFacilities As IReadOnlyCollection(Of Facility) Implements IThreatProfile.DisabledFacilities
            Get
                Return DisabledFacilities
            End Get
        End Property

        Private ReadOnly Property IThreatProfile_DisabledPowerLines As IReadOnlyCollection(Of PowerLine) Implements IThreatProfile.DisabledPowerLines
            Get
                Return DisabledPowerLines
            End Get
        End Property

        ''' <summary>
        ''' A line counts as disabled only if it is in the set; absence means the line is in
        ''' service.
        ''' </summary>
        Public Function IsLineDisabled(line As PowerLine) As Boolean Implements IThreatProfile.IsLineDisabled
            Return DisabledPowerLines.Contains(line)
        End Function

        Public Function IsFacilityDisabled(facility As Facility) As Boolean Implements IThreatProfile.IsFacilityDisabled
            Return DisabledFacilities.Contains(facility)
        End Function
    End Class
End Namespace
