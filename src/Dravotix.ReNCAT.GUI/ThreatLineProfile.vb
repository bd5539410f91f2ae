' Holds the power lines a threat damages outright in a set, and the lines damaged unless hardened,
' each with a hardening cost and power source. Only the first set is consulted by IsLineDamaged.
Imports Dravotix.ReNCAT.Model

Public Class ThreatLineProfile

    Public Sub DamageLine(line As PowerLine)
        _exclusions.Add(line)
    End Sub

    Public Sub DamageLineUnlessHardened(line As PowerLine, hardenCost As Double, expressPowerSource As PowerSource)
        ' Dictionary.Add throws if the same line is added twice.
        _mustHarden.Add(line, (hardenCost, expressPowerSource))
    End Sub

    Public Function IsLineDamaged(line As PowerLine) As Boolean
        Return _exclusions.Contains(line)
    End Function

    Private ReadOnly _exclusions As New HashSet(Of ReNCAT.Model.PowerLine)
    Private ReadOnly _mustHarden As New Dictionary(Of PowerLine, (Double, PowerSource))
End Class
